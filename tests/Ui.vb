Imports System.IO
Imports System.Net
Imports System.Net.Sockets

''' <summary>Helpers for driving the program's windows on the test's own thread.</summary>
Public Module Ui
    ''' <summary>Pumps this thread's window messages until the condition holds or thirty seconds pass (a first database connection under Mono can take over ten).</summary>
    Public Function PumpUntil(ByVal condition As Func(Of Boolean)) As Boolean
        Dim deadline As Date = Date.Now.AddSeconds(30)
        Do Until condition()
            If Date.Now > deadline Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Return True
    End Function

    Private ReadOnly _messages As New List(Of String)
    <ThreadStatic> Private _dismisser As Timer
    Private _answer As String
    ''' <summary>How many of the closed message boxes another thread had opened.</summary>
    Public BoxesOffThisThread As Integer

    ''' <summary>
    ''' From now on closes every message box that this thread opens (or clicks its button whose text
    ''' is answer, such as "OK"); returns their texts, oldest first.
    ''' </summary>
    Public Function DismissMessageBoxes(Optional ByVal answer As String = Nothing) As List(Of String)
        _messages.Clear()
        BoxesOffThisThread = 0
        _answer = answer
        If _dismisser IsNot Nothing Then Return _messages
        _dismisser = New Timer With {.Interval = 50}
        AddHandler _dismisser.Tick, Sub()
                                        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                            If f.GetType().Name.Contains("MessageBox") Then
                                                If f.InvokeRequired Then BoxesOffThisThread += 1
                                                _messages.Add(String.Join(" ", f.Controls.Cast(Of Control)().Select(Function(c) c.Text)) & f.Text)
                                                Dim button As Button = f.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text = _answer)
                                                If button IsNot Nothing Then button.PerformClick() Else f.Close()
                                            End If
                                        Next
                                    End Sub
        _dismisser.Start()
        Return _messages
    End Function

    ''' <summary>Starts the sign-in stand-in on a free port of this machine with one account, demo/demo.</summary>
    Public Function StartSignInServer(ByVal level As String) As SignInServer
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Dim accounts As String = Path.GetTempFileName()
        File.WriteAllText(accounts, "demo" & vbTab & "demo" & vbLf)
        Dim server As New SignInServer(accounts, level)
        server.Start(port)
        淘客采集大师.My.MySettings.Default.ServerAddress = "127.0.0.1"
        淘客采集大师.My.MySettings.Default.ServerPort = port
        Return server
    End Function

    Public Function SignIn(ByVal account As String, ByVal password As String) As Loading
        Dim form As New Loading
        form.Show()
        form.AccountTextBox.Text = account
        form.PasswordTextBox.Text = password
        form.LoginButton.PerformClick()
        Return form
    End Function

    ''' <summary>Closes the program's windows and their connections, as quitting would.</summary>
    Public Sub CloseWindows()
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If TypeOf f Is Loading AndAlso CType(f, Loading).Client IsNot Nothing Then CType(f, Loading).Client.DisConnect()
            f.Close()
            f.Dispose()
        Next
    End Sub

    ''' <summary>Serves one answer on 127.0.0.1 and answers its address.</summary>
    Public Function ServeOnce(ByVal body() As Byte, ByVal contentType As String) As String
        Dim listener As New HttpListener
        Dim port As Integer = New Random().Next(20000, 40000)
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        listener.BeginGetContext(Sub(ar)
                                     Dim context As HttpListenerContext = listener.EndGetContext(ar)
                                     context.Response.ContentType = contentType
                                     context.Response.ContentLength64 = body.Length
                                     context.Response.OutputStream.Write(body, 0, body.Length)
                                     context.Response.Close()
                                 End Sub, Nothing)
        Return "http://127.0.0.1:" & port & "/"
    End Function

    ''' <summary>Opens the main window as Loading does after a free-level sign-in.</summary>
    Public Function StartMainWindow() As Form1
        AppUtilities.UserName = "0"
        AppUtilities.ApplicationTitle = String.Empty
        ' One main window a process in the program: a window of an earlier test leaves its panels
        ' behind, so they are dropped as a new process would not have them.
        Runing.SetTaskManageGroup(Nothing)
        Runing.SetViewCollectGroup(Nothing)
        Dim main As New Form1
        Runing.MainForm = main
        main.Show()
        Return main
    End Function

    ''' <summary>
    ''' Opens the main window and its settings panel with the tests' website database licensed, as
    ''' the server grants a paid database. messages is the list DismissMessageBoxes fills, cleared
    ''' once the panel is usable.
    ''' </summary>
    Public Function OpenPanelOnTheTestDatabase(ByRef messages As List(Of String)) As OptionsPanel
        StartMainWindow()
        Dim database As Runing.ApplicationData.DataBaseInfo = DatabaseTests.TestDatabase()
        Runing.AppData.GetDataBaseInfos()(database.Caption) = database
        AppUtilities.ApplicationTitle = database.Address & StringTable.GetString(305088618) & database.DataBase
        Dim shown As List(Of String) = DismissMessageBoxes()
        messages = shown
        Runing.GetTaskManageButton().PerformClick()
        ' Choosing the database loads its tables in the background, which this database lacks:
        ' the program says so on the window's thread, and the panel is usable once that message
        ' is closed.
        Assert.True(PumpUntil(Function() shown.Count = 1 AndAlso Runing.GetMainForm().Enabled))
        Assert.Equal(0, BoxesOffThisThread)
        shown.Clear()
        Return Runing.GetTaskManageGroup()
    End Function

    ''' <summary>Brings a button's (or tool-strip button's) tab pages to the front, as a user would, and clicks it.</summary>
    Public Sub ClickOnItsTab(ByVal button As Object)
        ShowItsTab(If(TypeOf button Is ToolStripItem, CType(button, ToolStripItem).Owner, CType(button, Control)))
        button.PerformClick()
    End Sub

    ''' <summary>Brings the tab pages that hold a control to the front.</summary>
    Public Sub ShowItsTab(ByVal control As Control)
        While control IsNot Nothing
            If TypeOf control Is TabPage Then CType(control.Parent, TabControl).SelectedTab = CType(control, TabPage)
            control = control.Parent
        End While
    End Sub

    Public Function OpenForm(Of T As Form)() As T
        Return Application.OpenForms.OfType(Of T)().LastOrDefault()
    End Function
End Module
