Imports System.Drawing
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports 淘客采集大师.Runing
Imports 淘客采集大师.Runing.SourceCatalog

''' <summary>The result viewer, the upload-rule editors, the picture and address helpers and the advanced upload's run.</summary>
Public Class ResultAndUploadTests
    Implements IDisposable

    ''' <summary>
    ''' These are the tables a test creates in the shared test database. Dispose drops each one.
    ''' </summary>
    Private ReadOnly _tables As New List(Of String)

    Public Sub Dispose() Implements IDisposable.Dispose
        DismissMessageBoxes()
        Dim err As String = String.Empty
        For Each table As String In _tables
            ' IF EXISTS keeps Dispose from failing when a test stopped before creating its table.
            ' Errors here are ignored.
            AppUtilities.ExecuteScript(DatabaseTests.TestDatabase().ConnStr, "DROP TABLE IF EXISTS `" & table & "`", err)
        Next
        CloseWindows()
    End Sub

    ''' <summary>
    ''' This reaches a private shared method of Runing by name. If no method has that name,
    ''' GetMethod returns Nothing and the call throws. Two overloads with that name make GetMethod
    ''' throw AmbiguousMatchException.
    ''' </summary>
    Private Shared Function Invoke(ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return GetType(Runing).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, args)
    End Function

    ''' <summary>Runs statements on the tests' database.</summary>
    Private Shared Sub Execute(ByVal ParamArray statements() As String)
        Dim err As String = String.Empty
        For Each statement As String In statements
            ' The loop stops at the first failing statement, and the assert carries err as its
            ' message.
            Assert.True(AppUtilities.ExecuteScript(DatabaseTests.TestDatabase().ConnStr, statement, err), err)
        Next
    End Sub

    <Fact>
    Public Sub Ticking过滤FillsTheBoxWithTheBlankCategorysIdOfTheChosenDatabase()
        StartMainWindow()
        DismissMessageBoxes()
        Runing.GetTaskManageButton().PerformClick()
        Dim panel As OptionsPanel = Runing.GetTaskManageGroup()
        ' "t", then 12 hex digits, then "_" gives a table name no other run shares, for example
        ' t1a2b3c4d5e6f_category.
        Dim prefix As String = "t" & Guid.NewGuid().ToString("N").Substring(0, 12) & "_"
        _tables.Add(prefix & "category")
        Execute("CREATE TABLE `" & prefix & "category` (categoryid INT, category VARCHAR(20))",
                "INSERT INTO `" & prefix & "category` VALUES (8, '女装')")
        Dim t As ApplicationData.DataBaseInfo = DatabaseTests.TestDatabase()
        ' This copy of the test database differs only in its table prefix, so the panel reads this
        ' test's category table.
        Dim database As New ApplicationData.DataBaseInfo(t.Caption, t.Address, t.Port, t.DataBase, t.User, t.Password, prefix, ApplicationData.DataType.MySql)
        panel.FilterComboBox.Items.Add(New KeyValuePair(Of String, ApplicationData.DataBaseInfo)(database.Caption, database))
        panel.FilterComboBox.SelectedIndex = 0

        ' No blank category yet: the box stays empty.
        panel.UseRules.Checked = True
        ' The only category row is named 女装, so no blank category exists and the box stays empty.
        Assert.Equal(String.Empty, panel.FilterValueTextBox.Text)

        ' A category named by a single space counts as blank; its id is 7.
        Execute("INSERT INTO `" & prefix & "category` VALUES (7, ' ')")
        ' Unchecking and checking again raises a second change to checked, so the box is filled
        ' anew from the table, which now holds 7.
        panel.UseRules.Checked = False
        panel.UseRules.Checked = True
        Assert.Equal("7", panel.FilterValueTextBox.Text)
    End Sub

    <Fact>
    Public Sub TheUploadRuleEditorsStandOneBelowTheOther()
        ' The host panel is never shown. Each editor's Top and Bottom are still set when it is
        ' added.
        Dim host As New Panel
        ' DataType holds four pairs and the watermark fields are set, so the editors need many
        ' rows.
        Dim rules As New UpRules("规则") With {.DataType = "a=1;b=2;c=3;d=4", .UploadUrl = "u=pics", .SaveName = "s=name", .ImageType = "i=1",
                                               .Watermark = True, .WaterText = "水印", .WaterFileName = "w", .WaterPass = "p", .WaterPath = "50"}
        Invoke("BuildUpRuleEditors", host, rules)
        ' Labels and text boxes are checked as two separate columns, each in the order they were
        ' added. Each control must start at or below the previous one's bottom, so none overlap.
        For Each column As Control() In {host.Controls.OfType(Of Label)().ToArray(), host.Controls.OfType(Of TextBox)().ToArray()}
            For i As Integer = 1 To column.Length - 1
                Assert.True(column(i).Top >= column(i - 1).Bottom, column(i).Text & " at " & column(i).Top & ", above it ends at " & column(i - 1).Bottom)
            Next
        Next
    End Sub

    <Fact>
    Public Sub ChoosingARecordInTheResultListLeavesAPageWithoutItsElementAsItIs()
        StartMainWindow()
        Runing.BuildBrowserPanels()
        ' The result has no task; only its site, case name and two titled records are shown.
        Dim result As New AcquisitionResult(Nothing) With {.Website = "http://shop.example", .CaseName = "连衣裙"}
        For Each title As String In {"甲", "乙"}
            Dim record As New AcquisitionResult.Record
            record.SetTitle(title)
            result.Records.Add(record)
        Next
        ' As 自动 shows an opened result file.
        Runing.GetViewCollectBrowser().DocumentText = "<html><body><p>甲</p><p>乙</p></body></html>"
        ' The summary puts a group box with a checked list of the records into the info panel.
        Invoke("ShowResultSummary", result)
        Dim list As CheckedListBox = Runing.GetViewCollectInfoPanel().Controls.OfType(Of GroupBox)().Single().Controls.OfType(Of CheckedListBox)().Single()
        ' The page holds only paragraphs, so the chosen record has no element there. Choosing it
        ' must keep the selection and change nothing.
        list.SelectedIndex = 1
        Assert.Equal(1, list.SelectedIndex)
    End Sub

    ''' <summary>
    ''' Answers on 127.0.0.1 each path with a redirect to the address given for it (or an empty page
    ''' for a path without one); returns the server's address.
    ''' </summary>
    Private Shared Function ServeRedirects(ByVal redirects As Func(Of String, Dictionary(Of String, String))) As String
        Dim listener As New HttpListener
        ' Next's upper bound is exclusive, so the port lies between 20000 and 39999. If the port
        ' is already taken, Start throws.
        Dim port As Integer = New Random().Next(20000, 40000)
        Dim address As String = "http://127.0.0.1:" & port & "/"
        listener.Prefixes.Add(address)
        listener.Start()
        ' The targets are built only once the address is known, so a redirect can point back into
        ' this same server.
        Dim targets As Dictionary(Of String, String) = redirects(address)
        Dim answer As AsyncCallback = Nothing
        answer = Sub(ar)
                     Dim context As HttpListenerContext = listener.EndGetContext(ar)
                     ' Listening is re-armed before this request is answered, so a client
                     ' following the redirect finds the server listening.
                     listener.BeginGetContext(answer, Nothing)
                     If targets.ContainsKey(context.Request.Url.AbsolutePath) Then
                         context.Response.StatusCode = 302
                         context.Response.RedirectLocation = targets(context.Request.Url.AbsolutePath)
                     End If
                     ' A path with a target gets a 302 with an empty body. Any other path gets the
                     ' default 200 with an empty body.
                     context.Response.ContentLength64 = 0
                     context.Response.Close()
                 End Sub
        listener.BeginGetContext(answer, Nothing)
        Return address
    End Function

    <Fact>
    Public Sub AShortLinkIsFollowedThroughItsItemIdParameterToTheItemAddress()
        ' The chain is /s, then a 302 to /jump with num_iid holding the escaped address of /item.
        ' /jump has no target and answers an empty page. The expected item address is reached only
        ' by reading num_iid and following the 302 from /item.
        Dim server As String = ServeRedirects(Function(address) New Dictionary(Of String, String) From {
            {"/s", address & "jump?tu=1&num_iid=" & Uri.EscapeDataString(address & "item") & "&x=2"},
            {"/item", "http://item.example/item.htm?id=123"}})
        Assert.Equal("http://item.example/item.htm?id=123", Invoke("GetRealUrl", server & "s"))
    End Sub

    <Fact>
    Public Sub ASecureAddressIsFetchedOverItsOwnScheme()
        ' Port 0 lets the system pick a free port, which is read back from LocalEndpoint.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Try
            Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
            ' The fetch runs on a pool thread so this thread can pump messages while it waits.
            Dim fetch = Threading.Tasks.Task.Run(Function() Runing.GetHtml("https://127.0.0.1:" & port & "/item.htm", Nothing, Nothing, Nothing, False))
            ' The request comes to this port (and gets no page: nothing here speaks TLS).
            Assert.True(PumpUntil(Function() listener.Pending() OrElse fetch.IsCompleted))
            ' A pending connection shows the https address was dialled on the given port.
            Assert.True(listener.Pending())
            listener.AcceptTcpClient().Close()
            ' Closing the accepted client ends the handshake. GetHtml must then give up within 30
            ' seconds and return an empty string.
            Assert.True(fetch.Wait(30000))
            Assert.Equal(String.Empty, fetch.Result)
        Finally
            listener.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub APictureFetchedOnRetryClearsItsRecordsFailedDownload()
        Dim png As New MemoryStream
        ' Call is needed here because a statement cannot begin with a New expression.
        Call New Bitmap(4, 2).Save(png, Imaging.ImageFormat.Png)
        ' GetTempFileName creates an empty file. Its length matches the PNG's only if the download
        ' overwrote it.
        Dim file As String = Path.GetTempFileName()
        Try
            Dim record As New AcquisitionResult.Record
            record.SetPicUrl(ServeOnce(png.ToArray(), "image/png") & "1.png")
            record.SetPicAddress(file)
            ' The record starts marked as a failed download. A successful retry must set it back
            ' to 采集完成.
            record.SetAcquisitionInfo(AcquisitionResult.AcquisitionErrInfo.下载图片失败)
            Runing.DownloadPictures(New List(Of AcquisitionResult.Record) From {record})
            Assert.Equal(png.Length, New FileInfo(file).Length)
            Assert.Equal(AcquisitionResult.AcquisitionErrInfo.采集完成, record.GetAcquisitionInfo())
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub AValueLookupThatFailsStopsTheAdvancedUploadAndBuildsNoRecordLine()
        StartMainWindow()
        ' The test database is registered under the name the catalog quotes.
        Runing.AppData.GetDataBaseInfos()("测试库") = DatabaseTests.TestDatabase()
        Dim catalog As New SourceCatalog("方案") With {.DatabaseName = "测试库"}
        ' One empty record gives the chain a row to run against.
        catalog.Records = New List(Of AcquisitionResult.Record) From {New AcquisitionResult.Record}
        ' A lookup in a table the database does not have.
        Dim lookup As New CatalogNode(catalog, "查找", "missing" & Guid.NewGuid().ToString("N")) With {.Kind = CatalogNode.EntryKind.Value}
        ' The tag gives the lookup a column to read, so it actually queries the missing table.
        lookup.AddTag("id", "1")

        ' At the top of the chain.
        Assert.False(New CatalogBinding(New Dictionary(Of String, CatalogNode) From {{"查找", lookup}}, DatabaseTests.TestDatabase()).RunAll())

        ' Under a record set, before the row it would feed.
        Dim goods As New CatalogNode(catalog, "商品") With {.Kind = CatalogNode.EntryKind.RecordSet}
        ' An insert into goods, reached after the lookup fails.
        Dim insert As New CatalogNode(catalog, "写入", "goods")
        insert.AddTag("title", "1")
        ' The sibling link and the order of Children both put the lookup before the insert.
        lookup.NextSibling = insert
        goods.Children.Add("查找", lookup)
        goods.Children.Add("写入", insert)
        Dim binding As New CatalogBinding(New Dictionary(Of String, CatalogNode) From {{"商品", goods}}, DatabaseTests.TestDatabase())
        ' Nothing is returned, not a partial list, so no record line is built.
        Assert.Null(binding.CollectEntries(goods))
    End Sub
End Class
