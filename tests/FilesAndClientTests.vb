Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Xml
Imports 淘客采集大师.Runing
Imports 淘客采集大师.Runing.AcquisitionResult

''' <summary>The shared file, page and database helpers of AppUtilities.</summary>
Public Class AppUtilitiesTests
    Implements IDisposable

    ''' <summary>
    ''' Path.GetTempFileName creates an empty file at once. Each test instance gets its own file,
    ''' which Dispose deletes.
    ''' </summary>
    Private ReadOnly _file As String = Path.GetTempFileName()
    Private _listener As HttpListener

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(_file)
        ' The listener exists only when a test has called ServePages.
        If _listener IsNot Nothing Then _listener.Close()
    End Sub

    <Fact>
    Public Sub ATextFileIsReadWithoutItsByteOrderMark()
        ' UTF8Encoding(True) writes a byte order mark, so the check shows that ReadTextFile drops
        ' it. The second write uses UTF-16 little-endian, whose mark has different bytes.
        File.WriteAllText(_file, "连衣裙", New UTF8Encoding(True))
        Assert.Equal("连衣裙", AppUtilities.ReadTextFile(_file))
        File.WriteAllText(_file, "连衣裙", Encoding.Unicode)
        Assert.Equal("连衣裙", AppUtilities.ReadTextFile(_file))
    End Sub

    <Fact>
    Public Sub AScriptWithAFailedStatementReportsItsError()
        ' This test runs against the live database from DatabaseTests, so that server must be
        ' running.
        Dim connection As String = DatabaseTests.TestDatabase().ConnStr
        ' Joining two statements with the text this entry returns makes a script of two statements
        ' for ExecuteScript.
        Dim separator As String = StringTable.GetString(305089400)
        Dim message As String = Nothing
        ' On success ExecuteScript returns True and leaves message empty. The second call fails on
        ' its second statement, and message then carries the database's error naming the table.
        Assert.True(AppUtilities.ExecuteScript(connection, "SELECT 1" & separator & "SELECT 2", message))
        Assert.Equal(String.Empty, message)
        Assert.False(AppUtilities.ExecuteScript(connection, "SELECT 1" & separator & "SELECT * FROM no_such_table", message))
        Assert.Contains("no_such_table", message)
    End Sub

    ''' <summary>Serves every request on 127.0.0.1 a page that shows the cookies the request brought.</summary>
    Private Function ServePages() As Integer
        ' Random.Next excludes its upper bound, so the port lies between 20000 and 39999. If that
        ' port is already in use, Start throws.
        Dim port As Integer = New Random().Next(20000, 40000)
        _listener = New HttpListener
        ' The + prefix matches any host name, so a request addressed to shop.invalid that arrives
        ' through the proxy still reaches this listener.
        _listener.Prefixes.Add("http://+:" & port & "/")
        _listener.Start()
        ' The thread captures this local copy, so it keeps the listener it was started with even
        ' if _listener is later replaced.
        Dim listener As HttpListener = _listener
        Call New Threading.Thread(Sub()
                                      Try
                                          ' Requests are answered one at a time until GetContext
                                          ' throws. That happens when Dispose closes the listener,
                                          ' and the empty Catch then lets the thread end.
                                          Do
                                              Dim context As HttpListenerContext = listener.GetContext()
                                              ' The page echoes the raw Cookie header, so the test
                                              ' reads back exactly what the client sent, for
                                              ' example session=abc.
                                              Dim body() As Byte = Encoding.UTF8.GetBytes("<html><body><p>" & context.Request.Headers("Cookie") & "</p></body></html>")
                                              context.Response.ContentType = "text/html; charset=utf-8"
                                              ' ContentLength64 is set before the body is written,
                                              ' so the client knows where the body ends.
                                              context.Response.ContentLength64 = body.Length
                                              context.Response.OutputStream.Write(body, 0, body.Length)
                                              context.Response.Close()
                                          Loop
                                      Catch ex As Exception
                                      End Try
                                  End Sub) With {.IsBackground = True}.Start()
        Return port
    End Function

    <Fact>
    Public Sub APageIsFetchedWithTheCookiesAndTheProxyItIsGiven()
        Dim port As Integer = ServePages()
        Dim cookies As New CookieContainer
        cookies.Add(New Cookie("session", "abc", "/", "127.0.0.1"))
        Dim page As XmlDocument = AppUtilities.FetchWebPageAsXml("http://127.0.0.1:" & port & "/", Encoding.UTF8, cookies, Nothing)
        Assert.Equal("session=abc", page.SelectSingleNode("//p").InnerText)
        ' A host that no name server knows, reached through the proxy on this machine.
        page = AppUtilities.FetchWebPageAsXml("http://shop.invalid:" & port & "/", Encoding.UTF8, Nothing, New WebProxy("127.0.0.1", port))
        ' Only the arrival of a page is checked. The proxy is this same listener, so the request
        ' reaches it even though the host name resolves nowhere.
        Assert.NotNull(page)
    End Sub

    <Fact>
    Public Sub PagesQueriedOneAfterAnotherAllAnswer()
        ' ServePages runs first, so url carries the port it picked.
        Dim url As String = "http://127.0.0.1:" & ServePages() & "/"
        ' More queries than the connections kept open to one server.
        Dim queries As Threading.Tasks.Task(Of String) = Threading.Tasks.Task.Run(Function() String.Join("|", Enumerable.Range(0, 4).Select(Function(i) AppUtilities.QueryWebPageXPath(url, "//p"))))
        ' This waits twenty seconds. A False result means at least one query did not return within
        ' that time.
        Assert.True(queries.Wait(20000))
        ' Removing the text this entry returns must leave only "|||". That holds only if each of
        ' the four answers held nothing but that text.
        Assert.Equal("|||", queries.Result.Replace(StringTable.GetString(305097010), String.Empty))
    End Sub
End Class

''' <summary>The sign-in client's connection and its listening thread.</summary>
Public Class MyClientTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance starts its own sign-in server at level "0" and stops it in Dispose.
    ''' </summary>
    Private ReadOnly _server As SignInServer = StartSignInServer("0")
    Private ReadOnly _form As New Form
    Private _client As MyClient

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The client is disconnected before the server stops, and the form the client was given is
        ' disposed last.
        If _client IsNot Nothing Then _client.DisConnect()
        _server.Stop()
        _form.Dispose()
    End Sub

    Private Function NewClient() As MyClient
        ' The form is shown before the client that is handed it is built. The port comes from the
        ' application's saved settings, which is where the test server must be listening.
        _form.Show()
        Return New MyClient("127.0.0.1", 淘客采集大师.My.MySettings.Default.ServerPort, String.Empty, _form)
    End Function

    <Fact>
    Public Sub ListeningWithNoConnectionReportsTheDisconnection()
        _client = NewClient()
        Dim states As New List(Of String)
        ' The handler keeps only the state argument of each change.
        AddHandler _client.StateChangeed, Sub(state, info) states.Add(state)
        ' Connet is never called here, so Listen runs with no connection. It must raise exactly
        ' one state change and leave IsConnected False.
        _client.Listen()
        Assert.Equal(1, states.Count)
        Assert.False(_client.IsConnected)
    End Sub

    <Fact>
    Public Sub ConnectingAgainKeepsTheNewConnection()
        _client = NewClient()
        Dim answers As New List(Of String)
        AddHandler _client.ReceivMessage, Sub(msg) answers.Add(msg)
        ' Each connection replaces the one before, whose thread then ends.
        For i As Integer = 1 To 10
            ' Each pass connects again while the earlier connection is still open.
            Assert.True(_client.Connet())
            ' The wait of about 100 ms runs through PumpUntil. Any state change raised by the
            ' replaced connection's thread then has time to arrive before IsConnected is checked.
            Dim until As Date = Date.Now.AddMilliseconds(100)
            PumpUntil(Function() Date.Now > until)
            Assert.True(_client.IsConnected)
        Next
        ' The sign-in request puts the user name and password apart with a tab. A True result
        ' means the message was sent.
        Assert.True(_client.SetMessage("[登录]demo" & vbTab & "demo"))
        Assert.True(PumpUntil(Function() answers.Count = 1))
        ' The reply must be the success answer, delivered through the last connection kept.
        Assert.StartsWith("[登录成功]", answers(0))
    End Sub
End Class

''' <summary>A collection result written to its file.</summary>
Public Class ResultExportTests
    Implements IDisposable

    ''' <summary>
    ''' The global key is saved here and restored in Dispose, because the constructor replaces it
    ''' for every test in this class.
    ''' </summary>
    Private ReadOnly _configKey As String = AppUtilities.ConfigKey
    ''' <summary>
    ''' A GUID without dashes makes the folder name unique per instance, so separate runs do not
    ''' share output.
    ''' </summary>
    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), "ResultExportTests" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        ' A fixed key, so the file written with it can be decrypted below using
        ' AppUtilities.ConfigKey.
        AppUtilities.ConfigKey = "TestKey8"
        Directory.CreateDirectory(_folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        AppUtilities.ConfigKey = _configKey
        ' The True argument deletes the folder together with everything written into it.
        Directory.Delete(_folder, True)
        CloseWindows()
    End Sub

    ''' <summary>
    ''' Builds a result holding one record with one rate. The rate's six field values all differ, so
    ''' each one can be found in the written file.
    ''' </summary>
    Private Shared Function NewResult(ByVal task As AcquisitionTask) As AcquisitionResult
        ' The task and the result are given the same case name.
        task.SetCaseName("女装")
        Dim result As New AcquisitionResult(task) With {.UploadRule = New UpRules("规则") With {.Typeid = "1"}, .Website = "http://shop.example", .CaseName = "女装"}
        Dim record As New Record
        record.Rates = New List(Of Rate) From {New Rate With {.Nick = "买家", .Score = "5", .Content = "很好", .Date = "2024-05-02", .Reply = "谢谢", .ReplyDate = "2024-05-03"}}
        result.Records.Add(record)
        Return result
    End Function

    <Fact>
    Public Sub EachRateFieldIsWrittenUnderTheNameTheReaderTakesItFrom()
        Dim task As New AcquisitionTask
        task.SetDataLocation(_folder)
        Dim result As AcquisitionResult = NewResult(task)
        ' The records are written under the task's data location, and ResultFilePath then names
        ' that file.
        result.ExportRecordsToFile(task)
        ' The names LoadFromXml reads Score, Content, Date, Reply and ReplyDate from (digits under
        ' the stand-in, which no XML reader takes as names: the text is searched).
        Dim text As String = AppUtilities.DecryptFile(result.ResultFilePath, AppUtilities.ConfigKey)
        Dim fields As String() = {"5", "很好", "2024-05-02", "谢谢", "2024-05-03"}
        ' The five ids give element names in the same order as fields, so names(i) pairs with
        ' fields(i).
        Dim names As String() = {305087326, 305087313, 305087292, 305087245, 305087263}.Select(Function(id) StringTable.GetString(id)).ToArray()
        ' Nick must come first, then the five elements in this order, then the closing Rate tag
        ' directly after. Any reordering or extra field between them fails the check.
        Assert.Contains("<Nick>买家</Nick>" & String.Concat(names.Select(Function(name, i) "<" & name & ">" & fields(i) & "</" & name & ">")) & "</Rate>", text)
    End Sub

    <Fact>
    Public Sub AFailedExportIsLogged()
        ' The main window is needed because the failure is reported in its task log list box.
        StartMainWindow()
        Dim task As New AcquisitionTask
        ' This subfolder is never created, so writing the result file fails.
        task.SetDataLocation(Path.Combine(_folder, "无此目录"))
        Dim result As AcquisitionResult = NewResult(task)
        result.ExportRecordsToFile(task)
        ' The failed export leaves no file, and the log line must name the path that could not be
        ' written.
        Assert.False(File.Exists(result.ResultFilePath))
        ' PumpUntil keeps checking because the log line may arrive after ExportRecordsToFile
        ' returns.
        Assert.True(PumpUntil(Function() GetTaskLogListBox().Items.Cast(Of String)().Any(Function(line) line.Contains(result.ResultFilePath))))
    End Sub
End Class

''' <summary>Tasks started, checked and stopped.</summary>
Public Class TaskStateTests
    Implements IDisposable

    ''' <summary>
    ''' In VB these initializers run before the constructor body, so the shared dictionary and queue
    ''' are saved before being swapped for empty ones, and Dispose puts them back.
    ''' </summary>
    Private ReadOnly _tasks As Dictionary(Of String, AcquisitionTask) = Runing.Tasks
    Private ReadOnly _queue As List(Of AcquisitionTask) = Runing.TaskQueue

    Public Sub New()
        StartMainWindow()
        ' The collections are replaced after the window starts, so each test begins with an empty
        ' task set and an empty queue.
        Runing.Tasks = New Dictionary(Of String, AcquisitionTask)
        Runing.TaskQueue = New List(Of AcquisitionTask)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each task As AcquisitionTask In Runing.Tasks.Values
            ' Each task's run timer is stopped so that none fires after the test.
            task.GetTimeRun().Stop()
        Next
        Runing.Tasks = _tasks
        Runing.TaskQueue = _queue
        CloseWindows()
    End Sub

    ''' <summary>
    ''' Builds an enabled task with the given run times and registers it under its caption. The
    ''' caption is the dictionary key, so a second task with the same caption would make Add throw.
    ''' </summary>
    Private Shared Function NewTask(ByVal caption As String, ByVal ParamArray times() As Date) As AcquisitionTask
        Dim task As New AcquisitionTask
        task.SetCaption(caption)
        task.SetUploadRules(New UpRules("规则") With {.Database = "主站", .WatermarkPreset = "", .KeyLinkTable = "", .TagList = ""})
        task.GetAcqTimes().AddRange(times)
        task.SetExecute(True)
        Runing.Tasks.Add(caption, task)
        Return task
    End Function

    <Fact>
    Public Sub ATaskStartedWhileAnotherRunsWaitsQueuedAndStoppingItTakesItOffTheQueue()
        Dim running As AcquisitionTask = NewTask("甲")
        ' 甲 is marked as collecting and put in the queue by hand, so 乙 finds a task already
        ' running.
        running.SetState(MissionState.采集中)
        Runing.TaskQueue.Add(running)
        Dim waiting As AcquisitionTask = NewTask("乙")
        ' With 甲 running, 乙 is appended to the queue in the queued state instead of starting.
        waiting.ExecuteMission(2)
        Assert.Equal(MissionState.排队中, waiting.GetState())
        Assert.Equal({running, waiting}, Runing.TaskQueue)
        ' SetExecute(False) both stops 乙 and takes it off the queue, leaving 甲 in place.
        waiting.SetExecute(False)
        Assert.Equal(MissionState.停止, waiting.GetState())
        Assert.Equal({running}, Runing.TaskQueue)
    End Sub

    <Fact>
    Public Sub ATaskWhoseChecksFailIsMarkedFailedAtEachRun()
        ' A site the settings do not hold.
        Dim unknownSite As AcquisitionTask = NewTask("甲", Date.Now.AddMinutes(10))
        ' The preset names a site that the settings do not hold, so the task's checks reject it.
        unknownSite.GetUploadRules().WatermarkPreset = "无此站点"
        unknownSite.ExecuteMission(1)
        ' The failed check sets the error state. The test then waits for a log line made of this
        ' entry's text followed by the caption.
        Assert.Equal(MissionState.采集出错, unknownSite.GetState())
        Assert.True(PumpUntil(Function() GetTaskLogListBox().Items.Cast(Of String)().Any(Function(line) line.Contains(StringTable.GetString(305089584) & "甲"))))
        ' An advanced-upload project whose file is missing, at the first run and the next.
        Dim noProject As AcquisitionTask = NewTask("乙", Date.Now.AddMinutes(10))
        ' The GUID suffix ensures no project file of this name exists.
        noProject.SetCatalogName("无此方案" & Guid.NewGuid().ToString("N"))
        ' Running twice shows the failure is reported again at the next run, not only the first.
        noProject.ExecuteMission(2)
        noProject.ExecuteMission(2)
        Assert.Equal(MissionState.采集出错, noProject.GetState())
        ' The run timer ends up disabled, so the failed task does not fire again.
        Assert.False(noProject.GetTimeRun().Enabled)
    End Sub
End Class
