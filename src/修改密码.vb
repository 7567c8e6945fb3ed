Partial Public Class 修改密码
    Public Client As MyClient
    Public Pwd As String = String.Empty
    Private Sub Reset(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        TextBox1.Text = String.Empty
        TextBox2.Text = String.Empty
        TextBox3.Text = String.Empty
    End Sub
    Private Sub BtnOK(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        If Client IsNot Nothing Then
            If Client.IsConnected = False Then
                If Client.Connet() = False Then
                    MessageBox.Show("请检查网络，或通讯服务器未能连接！", "连接服务器", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return
                End If
            End If
            If TextBox1.Text.Length > 0 Then
                If TextBox2.Text.Length > 0 Then
                    If TextBox3.Text.Length > 0 Then
                        If TextBox2.Text = TextBox3.Text Then
                            If TextBox1.Text = Pwd Then
                                Client.SetMessage("[修改密码]" & TextBox2.Text)
                            Else
                                MessageBox.Show("原密码错误！", "修改密码", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                TextBox1.Focus()
                            End If
                        Else
                            MessageBox.Show("两次输入密码不一致！", "修改密码", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            TextBox3.Focus()
                        End If
                    Else
                        MessageBox.Show("确认密码不能为空！", "修改密码", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        TextBox3.Focus()
                    End If
                Else
                    MessageBox.Show("新密码不能为空！", "修改密码", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    TextBox2.Focus()
                End If
            Else
                MessageBox.Show("旧密码不能为空！", "修改密码", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                TextBox1.Focus()
            End If
        End If
    End Sub

    Private Sub 修改密码_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Me.Dispose()
    End Sub
End Class
