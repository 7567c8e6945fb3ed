Partial Public Class 修改密码
    ''' <summary>
    ''' Connection used to send the change request; when it is Nothing, clicking Confirm does
    ''' nothing at all.
    ''' </summary>
    Public Client As MyClient
    ''' <summary>
    ''' The old-password check compares against this value, so the caller must set it before the
    ''' user confirms.
    ''' </summary>
    Public CurrentPassword As String = String.Empty
    ''' <summary>
    ''' Clears only the three text boxes; CurrentPassword and the connection are left as they are.
    ''' </summary>
    Private Sub Reset(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ResetButton.Click
        OldPasswordTextBox.Text = String.Empty
        NewPasswordTextBox.Text = String.Empty
        ConfirmPasswordTextBox.Text = String.Empty
    End Sub
    ''' <summary>
    ''' Checks run in a fixed order, and the first failure shows a warning and moves focus to the
    ''' box that caused it.
    ''' </summary>
    Private Sub OnConfirmClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConfirmButton.Click
        If Client IsNot Nothing Then
            If Client.IsConnected = False Then
                ' Tries to reconnect if the connection dropped, and stops before any input checks
                ' when that attempt fails.
                If Client.Connet() = False Then
                    MessageBox.Show("请检查网络，或通讯服务器未能连接！", "连接服务器", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return
                End If
            End If
            If OldPasswordTextBox.Text.Length > 0 Then
                If NewPasswordTextBox.Text.Length > 0 Then
                    If ConfirmPasswordTextBox.Text.Length > 0 Then
                        If NewPasswordTextBox.Text = ConfirmPasswordTextBox.Text Then
                            If OldPasswordTextBox.Text = CurrentPassword Then
                                ' Sends the new password after the "[修改密码]" prefix;
                                ' CurrentPassword is not updated here and the form stays open.
                                Client.SetMessage("[修改密码]" & NewPasswordTextBox.Text)
                            Else
                                MessageBox.Show("原密码错误！", "修改密码", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                OldPasswordTextBox.Focus()
                            End If
                        Else
                            MessageBox.Show("两次输入密码不一致！", "修改密码", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            ConfirmPasswordTextBox.Focus()
                        End If
                    Else
                        MessageBox.Show("确认密码不能为空！", "修改密码", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        ConfirmPasswordTextBox.Focus()
                    End If
                Else
                    MessageBox.Show("新密码不能为空！", "修改密码", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    NewPasswordTextBox.Focus()
                End If
            Else
                MessageBox.Show("旧密码不能为空！", "修改密码", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                OldPasswordTextBox.Focus()
            End If
        End If
    End Sub

    Private Sub 修改密码_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Disposes the form once it closes, so a closed instance cannot be shown again.
        Me.Dispose()
    End Sub
End Class
