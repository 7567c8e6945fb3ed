''' <summary>
''' Signs in against a local sign-in server through the Loading window, then checks what the main
''' window, AppUtilities and the saved settings hold afterwards. SignIn and ChangePassword drive the
''' real forms, PumpUntil runs the message loop until a condition holds, and DismissMessageBoxes
''' answers boxes while collecting their texts. The server belongs to the test instance and is
''' stopped in Dispose. Dispose also closes windows and clears the remembered AutoLogin, so a
''' password remembered in one test cannot sign in the next.
''' </summary>
Public Class SignInTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own server; the "0" given
    ''' here is the value the first test expects back as AppUtilities.UserName.
    ''' </summary>
    Private ReadOnly _server As SignInServer = StartSignInServer("0")

    Public Sub Dispose() Implements IDisposable.Dispose
        _server.Stop()
        CloseWindows()
        淘客采集大师.My.MySettings.Default.AutoLogin = String.Empty
    End Sub

    <Fact>
    Public Sub SigningInOpensTheMainWindowAtTheAnsweredLevel()
        Dim login As Loading = SignIn("demo", "demo")
        Assert.True(PumpUntil(Function() OpenForm(Of Form1)() IsNot Nothing))
        Assert.Equal("0", AppUtilities.UserName)
        Assert.Equal("", AppUtilities.ApplicationTitle)
        ' ServerName holds tab-separated fields, and the second is the password, which the
        ' password-change test watches change.
        Assert.Equal("demo", Split(AppUtilities.ServerName, vbTab)(1))
        ' Once the main window opens, the sign-in window is no longer visible.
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

    ''' <summary>Opens 修改密码 from the main window's menu and clicks 确认 (ConfirmButton) on the passwords.</summary>
    Private Shared Function ChangePassword(ByVal oldPassword As String, ByVal newPassword As String) As 修改密码
        Runing.GetChangePasswordMenuItem().PerformClick()
        Dim dialog As 修改密码 = OpenForm(Of 修改密码)()
        dialog.OldPasswordTextBox.Text = oldPassword
        dialog.NewPasswordTextBox.Text = newPassword
        dialog.ConfirmPasswordTextBox.Text = newPassword
        ' Returns without waiting for the reply; callers pump the message loop until it arrives.
        dialog.ConfirmButton.PerformClick()
        Return dialog
    End Function

    <Fact>
    Public Sub EachPasswordChangeChecksTheOldOneAnswersOnceAndIsTheRememberedPassword()
        Dim login As New Loading
        login.Show()
        login.AccountTextBox.Text = "demo"
        login.PasswordTextBox.Text = "demo"
        ' Ticking this makes the account remembered, which the fresh Loading window at the end of
        ' the test relies on.
        login.RememberCheckBox.Checked = True
        login.LoginButton.PerformClick()
        Assert.True(PumpUntil(Function() OpenForm(Of Form1)() IsNot Nothing))
        Dim messages As List(Of String) = DismissMessageBoxes()
        ' A wrong old password must give one message and leave the password in ServerName as
        ' "demo".
        Dim dialog As 修改密码 = ChangePassword("wrong", "secret")
        Assert.True(PumpUntil(Function() messages.Count = 1))
        Assert.Equal("demo", Split(AppUtilities.ServerName, vbTab)(1))
        dialog.Close()
        ' Closed dialogs answer no more: each change shows one box.
        For Each change As String() In {New String() {"demo", "secret"}, New String() {"secret", "abc123"}}
            messages.Clear()
            dialog = ChangePassword(change(0), change(1))
            ' The dialog being disposed is the sign that the change was accepted.
            Assert.True(PumpUntil(Function() dialog.IsDisposed))
            Assert.Equal(1, messages.Count)
            Assert.Equal(change(1), Split(AppUtilities.ServerName, vbTab)(1))
        Next
        ' The next start signs in with the fields it fills in.
        CloseWindows()
        login = New Loading
        login.Show()
        ' Nothing has been typed into this window, so the sign-in can only succeed with the
        ' remembered account, whose password is abc123 by now.
        login.LoginButton.PerformClick()
        Assert.True(PumpUntil(Function() OpenForm(Of Form1)() IsNot Nothing))
    End Sub

    <Fact>
    Public Sub TheSettingsSavedOnExitAreReadAtTheNextStart()
        Dim settings As 淘客采集大师.My.MySettings = 淘客采集大师.My.MySettings.Default
        ' A first start: no settings file yet (Mono keeps it in a folder named after the program),
        ' so every setting is its default when the program saves them on exit.
        For Each file As String In IO.Directory.GetFiles(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "user.config", IO.SearchOption.AllDirectories)
            ' Only settings folders whose names start with this program's domain name and an
            ' underscore are removed.
            If IO.Path.GetFileName(IO.Path.GetDirectoryName(file)).StartsWith(AppDomain.CurrentDomain.FriendlyName & "_") Then IO.File.Delete(file)
        Next
        ' Drops the values already loaded, so Save writes the defaults.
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
        ' Simulates the server refusing the registration: a string-table prefix followed by the
        ' address and database, separated by "/".
        OpenForm(Of Form1)().SendMessage(StringTable.GetString(305073313) & "127.0.0.1/taoke")
        Assert.True(PumpUntil(Function() messages.Count = 1))
        ' The box of Runing.ShowInfoMessage, under its title.
        Assert.EndsWith(StringTable.GetString(305070901), messages(0))
        ' After the refusal the application title must still be empty.
        Assert.Equal(String.Empty, AppUtilities.ApplicationTitle)
    End Sub
End Class
