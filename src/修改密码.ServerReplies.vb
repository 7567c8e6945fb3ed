Imports System.CodeDom.Compiler
Partial Public Class 修改密码
    ''' <summary>
    ''' Puts the new password into the second tab-separated field of AppUtilities.ServerName,
    ''' keeping fields one and three.
    ''' </summary>
    Public Sub ResetOk()
        Dim record As String() = Split(AppUtilities.ServerName, vbTab)
        ' Needs at least three fields, or record(2) throws; any fields past the third are dropped.
        AppUtilities.ServerName = record(0) & vbTab & NewPasswordTextBox.Text & vbTab & record(2)
        ' Where 记住密码 was ticked, the sign-in window fills in the new password.
        If My.Settings.AutoLogin <> String.Empty Then My.Settings.AutoLogin = record(0) & vbTab & NewPasswordTextBox.Text
        MessageBox.Show("密码更新成功！", "修改密码", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Me.Close()
    End Sub
    Public Sub ResetErr()
        MessageBox.Show("密码更新失败！", "修改密码", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub
End Class
