Imports System.CodeDom.Compiler
Partial Public Class 修改密码
    Public Sub ResetOk()
        Dim x As String() = Split(AppUtilities.ServerName, vbTab)
        AppUtilities.ServerName = x(0) & vbTab & TextBox2.Text & vbTab & x(2)
        ' Where 记住密码 was ticked, the sign-in window fills in the new password.
        If My.Settings.AutoLogin <> String.Empty Then My.Settings.AutoLogin = x(0) & vbTab & TextBox2.Text
        MessageBox.Show("密码更新成功！", "修改密码", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Me.Close()
    End Sub
    Public Sub ResetErr()
        MessageBox.Show("密码更新失败！", "修改密码", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub
End Class
