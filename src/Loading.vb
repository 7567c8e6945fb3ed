''' <summary>
''' The sign-in window the program starts with. It signs in to the server that My.Settings names,
''' sets the account globals of AppUtilities from the answer and gives way to the main window.
''' </summary>
Public Class Loading
    Inherits System.Windows.Forms.Form

    Public AccountTextBox As New TextBox With {.Location = New Point(90, 20), .Width = 180}
    Public PasswordTextBox As New TextBox With {.Location = New Point(90, 55), .Width = 180, .UseSystemPasswordChar = True}
    Public RememberCheckBox As New CheckBox With {.Location = New Point(90, 88), .Text = "记住密码", .AutoSize = True}
    Public WithEvents LoginButton As New Button With {.Location = New Point(90, 120), .Text = "登录"}
    Public WithEvents Client As MyClient

    Public Sub New()
        Text = "登录"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(300, 165)
        Controls.Add(New Label With {.Location = New Point(20, 23), .Text = "用户名：", .AutoSize = True})
        Controls.Add(New Label With {.Location = New Point(20, 58), .Text = "密码：", .AutoSize = True})
        Controls.AddRange(New Control() {AccountTextBox, PasswordTextBox, RememberCheckBox, LoginButton})
        AcceptButton = LoginButton
        Dim saved() As String = Split(My.Settings.AutoLogin, vbTab)
        If saved.Length = 2 Then
            AccountTextBox.Text = saved(0)
            PasswordTextBox.Text = saved(1)
            RememberCheckBox.Checked = True
        End If
    End Sub

    Private Sub OnLoginClick(ByVal sender As Object, ByVal e As EventArgs) Handles LoginButton.Click
        If Client Is Nothing Then Client = New MyClient(My.Settings.ServerAddress, My.Settings.ServerPort, String.Empty, Me)
        If Not Client.IsConnected AndAlso Not Client.Connet() Then
            MessageBox.Show("请检查网络，或通讯服务器未能连接！", "连接服务器", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        LoginButton.Enabled = False
        Client.SetMessage("[登录]" & AccountTextBox.Text & vbTab & PasswordTextBox.Text)
    End Sub

    ''' <summary>
    ''' The answer is "[登录成功]" with the level, the licensed databases (a comma list) and the most
    ''' databases allowed, tab-separated; or "[登录失败]" with the reason.
    ''' </summary>
    Private Sub OnReceive(ByVal msg As String) Handles Client.ReceivMessage
        LoginButton.Enabled = True
        If msg.StartsWith("[登录失败]") Then
            MessageBox.Show(msg.Substring(6), "登录", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        If Not msg.StartsWith("[登录成功]") Then Return
        Dim answer() As String = Split(msg.Substring(6), vbTab)
        AppUtilities.UserName = answer(0)
        AppUtilities.ApplicationTitle = answer(1)
        AppUtilities.RetryCount = CInt(answer(2))
        AppUtilities.ServerName = AccountTextBox.Text & vbTab & PasswordTextBox.Text & vbTab & My.Settings.ServerAddress
        My.Settings.AutoLogin = IIf(RememberCheckBox.Checked, AccountTextBox.Text & vbTab & PasswordTextBox.Text, String.Empty)
        Dim main As New Form1
        main.Client = Client
        Client = Nothing
        Runing.MainForm = main
        ' This window stays the application's main form: closing the main window closes it, and so
        ' ends the program.
        AddHandler main.FormClosed, Sub() Close()
        Hide()
        main.Show()
    End Sub
End Class
