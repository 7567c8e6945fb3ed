Public Class SignInTests
    Implements IDisposable

    Private ReadOnly _server As SignInServer = StartSignInServer("0")

    Public Sub Dispose() Implements IDisposable.Dispose
        _server.Stop()
        CloseWindows()
    End Sub

    <Fact>
    Public Sub SigningInOpensTheMainWindowAtTheAnsweredLevel()
        Dim login As Loading = SignIn("demo", "demo")
        Assert.True(PumpUntil(Function() OpenForm(Of Form1)() IsNot Nothing))
        Assert.Equal("0", AppUtilities.UserName)
        Assert.Equal("", AppUtilities.ApplicationTitle)
        Assert.Equal("demo", Split(AppUtilities.ServerName, vbTab)(1))
        Assert.False(login.Visible)
        Assert.True(OpenForm(Of Form1)().Client.IsConnected)
    End Sub

    <Fact>
    Public Sub AWrongPasswordIsRefusedAndTheSignInWindowStays()
        Dim messages As List(Of String) = DismissMessageBoxes()
        Dim login As Loading = SignIn("demo", "wrong")
        Assert.True(PumpUntil(Function() messages.Count > 0))
        Assert.Null(OpenForm(Of Form1)())
        Assert.True(login.Visible)
    End Sub

    <Fact>
    Public Sub ChangingThePasswordChecksTheOldOneAndTakesTheServersAnswer()
        SignIn("demo", "demo")
        Assert.True(PumpUntil(Function() OpenForm(Of Form1)() IsNot Nothing))
        Dim main As Form1 = OpenForm(Of Form1)()
        Dim messages As List(Of String) = DismissMessageBoxes()
        ' Wired as Runing's OnChangePasswordClick wires it.
        Dim dialog As New 修改密码 With {.Client = main.Client, .Pwd = Split(AppUtilities.ServerName, vbTab)(1)}
        AddHandler main.ResetPasswordOk, AddressOf dialog.ResetOk
        AddHandler main.ResetPasswordErr, AddressOf dialog.ResetErr
        dialog.Show()
        dialog.TextBox1.Text = "wrong"
        dialog.TextBox2.Text = "secret"
        dialog.TextBox3.Text = "secret"
        ' Button2 is the one labelled 确认.
        dialog.Button2.PerformClick()
        Assert.True(PumpUntil(Function() messages.Count = 1))
        Assert.Equal("demo", Split(AppUtilities.ServerName, vbTab)(1))

        dialog.TextBox1.Text = "demo"
        dialog.Button2.PerformClick()
        Assert.True(PumpUntil(Function() dialog.IsDisposed))
        Assert.Equal("secret", Split(AppUtilities.ServerName, vbTab)(1))
    End Sub

    <Fact>
    Public Sub TheSettingsSavedOnExitAreReadAtTheNextStart()
        Dim settings As 淘客采集大师.My.MySettings = 淘客采集大师.My.MySettings.Default
        ' A first start: no settings file yet (Mono keeps it in a folder named after the program),
        ' so every setting is its default when the program saves them on exit.
        For Each file As String In IO.Directory.GetFiles(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "user.config", IO.SearchOption.AllDirectories)
            If IO.Path.GetFileName(IO.Path.GetDirectoryName(file)).StartsWith(AppDomain.CurrentDomain.FriendlyName & "_") Then IO.File.Delete(file)
        Next
        settings.Reload()
        ' A sign-in without 记住密码.
        settings.AutoLogin = String.Empty
        settings.Save()
        settings.Reload()
        Assert.Equal("127.0.0.1", settings.ServerAddress)
        Assert.Equal(8700, settings.ServerPort)
    End Sub

    <Fact>
    Public Sub TheServersRefusalOfADatabaseRegistrationIsShownAndChangesNothing()
        SignIn("demo", "demo")
        Assert.True(PumpUntil(Function() OpenForm(Of Form1)() IsNot Nothing))
        Dim messages As List(Of String) = DismissMessageBoxes()
        OpenForm(Of Form1)().SendMessage(StringTable.GetString(305073313) & "127.0.0.1/taoke")
        Assert.True(PumpUntil(Function() messages.Count = 1))
        ' The box of Runing.ShowInfoMessage, under its title.
        Assert.EndsWith(StringTable.GetString(305070901), messages(0))
        Assert.Equal(String.Empty, AppUtilities.ApplicationTitle)
    End Sub
End Class
