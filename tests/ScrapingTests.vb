Imports System.Drawing
Imports System.Net
Imports System.Text
Imports System.Threading

''' <summary>Collection from web pages: paging, reviews and the shop fields of collected records.</summary>
Public Class ScrapingTests
    Implements IDisposable

    ''' <summary>
    ''' These shared values are saved when the instance is made, because tests change them. Dispose
    ''' restores them.
    ''' </summary>
    Private ReadOnly _unsafeChars As List(Of Char) = Runing._unsafeChars
    Private ReadOnly _publish As Boolean = Runing.OptionEnabled
    Private _site As HttpListener
    ' The review site's pages come from this address on this machine.
    Private Shared _rateSite As String

    Public Sub Dispose() Implements IDisposable.Dispose
        Runing._unsafeChars = _unsafeChars
        Runing.OptionEnabled = _publish
        ' Only tests that called ServeAlways have a listener to close.
        If _site IsNot Nothing Then _site.Close()
        CloseWindows()
    End Sub

    ''' <summary>
    ''' Every request under the registered prefix is answered from _rateSite, whatever URI it names.
    ''' The field is shared so this nested class can read it.
    ''' </summary>
    Private Class RateSite
        Implements IWebRequestCreate
        Public Function Create(ByVal uri As Uri) As WebRequest Implements IWebRequestCreate.Create
            Return WebRequest.CreateHttp(_rateSite)
        End Function
    End Class

    ''' <summary>Serves the same page to every request on 127.0.0.1 until the test ends; answers its address.</summary>
    Private Function ServeAlways(ByVal body As String) As String
        ' The body is encoded once and written whole for every request.
        Dim bytes As Byte() = Encoding.UTF8.GetBytes(body)
        ' The port lies between 40000 and 49999, a range apart from the one ServeRedirects uses.
        Dim port As Integer = New Random().Next(40000, 50000)
        _site = New HttpListener
        _site.Prefixes.Add("http://127.0.0.1:" & port & "/")
        _site.Start()
        ' The callback keeps its own listener even after a later call replaces _site.
        Dim listener As HttpListener = _site
        Dim answer As AsyncCallback = Nothing
        answer = Sub(ar)
                     Dim context As HttpListenerContext
                     Try
                         context = listener.EndGetContext(ar)
                         listener.BeginGetContext(answer, Nothing)
                     Catch
                         ' EndGetContext throws once the listener is closed, and the callback then
                         ' ends quietly.
                         Return
                     End Try
                     context.Response.ContentLength64 = bytes.Length
                     context.Response.OutputStream.Write(bytes, 0, bytes.Length)
                     context.Response.Close()
                 End Sub
        listener.BeginGetContext(answer, Nothing)
        Return "http://127.0.0.1:" & port & "/"
    End Function

    Private Shared Function NewTask(ByVal url As String, ByVal keyword As String) As Runing.AcquisitionTask
        Dim task As New Runing.AcquisitionTask
        task.SetUrl(url)
        task.SetKeyword(keyword)
        ' No end page.
        task.SetPage(New Point(1, 0))
        task.SetPicLocation(String.Empty)
        ' The empty date folder format and the /uploads media folder keep the rule free of presets
        ' for these pages.
        task.SetUploadRules(New Runing.UpRules("规则") With {.TagList = String.Empty, .MediasDir = "/uploads", .DateFolderFormat = String.Empty})
        Return task
    End Function

    ''' <summary>Runs the collection on its own thread; answers whether it returned within twenty seconds.</summary>
    Private Shared Function Returns(ByVal collect As Func(Of Runing.AcquisitionResult)) As Boolean
        ' A background thread keeps a hung collection from keeping the test process alive.
        Dim worker As New Thread(Sub() collect()) With {.IsBackground = True}
        worker.Start()
        ' Twenty seconds is the limit; a collection still running after that counts as not
        ' returning.
        If worker.Join(20000) Then Return True
        worker.Abort()
        Return False
    End Function

    <Fact>
    Public Sub AWebPageTaskWithoutKeywordCollectsAFirstPageThatHasNoPager()
        StartMainWindow()
        Dim task As Runing.AcquisitionTask = NewTask(ServeOnce(Encoding.UTF8.GetBytes("<html><body><p>没有宝贝</p></body></html>"), "text/html; charset=utf-8"), String.Empty)
        ' A page with no list and no pager yields no records, and the collection ends after it.
        Assert.Empty(Runing.RunWebPageAcquisition(task).Records)
    End Sub

    <Fact>
    Public Sub CollectionWithoutAnEndPageStopsWhereNoResultListCanBeRead()
        StartMainWindow()
        ' A category page whose data holds no list.
        Dim url As String = ServeAlways("{""" & StringTable.GetString(305096258) & """:{}}")
        ' The same body answers every request. Returning within 20 seconds shows the collection
        ' stopped on the empty list.
        Assert.True(Returns(Function() Runing.RunCategoryJsAcquisition(NewTask(url & "?page=", "裙"))))
        ' Closed so the next ServeAlways can create a new listener in _site.
        _site.Close()
        ' A task address without a query part.
        Assert.True(Returns(Function() Runing.RunCategoryApiAcquisition(NewTask("http://127.0.0.1/list", String.Empty))))
        ' A hot-item page with an empty result block.
        url = ServeAlways("<html><body><div class=""bd""></div></body></html>")
        ' A page whose result block is empty.
        Assert.True(Returns(Function() Runing.RunHotItemAcquisition(NewTask(url, String.Empty))))
        ' A hot-item page that cannot be fetched.
        _site.Close()
        ' The listener is closed, so this fetch fails and the collection must still return.
        Assert.True(Returns(Function() Runing.RunHotItemAcquisition(NewTask(url, String.Empty))))
    End Sub

    <Fact>
    Public Sub AReviewIsReadIntoItsFields()
        StartMainWindow()
        ' The page holds one review's nick, content, time and attribute, ending where the member
        ' detail block opens.
        _rateSite = ServeOnce(Encoding.UTF8.GetBytes("<div class=""rate-detail-container""><div class=""user-nick""><a href=""http://rate.taobao.com/u1.htm"" class=""member-info"" target=""_blank"">买家甲</a></div>" &
            "<p class=""tb-r-r-content"" data-spm-anchor-id=""""><a href="""">质量很好</a></p><p class=""rate-time"">2013-03-08 10:20</p><p class=""attribute"">颜色:红色</p>" &
            "<a href=""http://item.taobao.com/item.htm?fromItem=7"">宝贝</a><div class=""J_MEmberDetail"">"), "text/html; charset=utf-8")
        ' The review address's requests now go through RateSite, so they read the page served
        ' above.
        WebRequest.RegisterPrefix("http://rate.taobao.com/", New RateSite)

        ' Exactly one rate must be parsed from the page.
        Dim rate As Runing.AcquisitionResult.Rate = Assert.Single(Runing.ParseRates("42", "7", New Runing.AcquisitionTask, 1))
        Assert.Equal("买家甲", rate.Nick)
        Assert.Equal("质量很好", rate.Content)
        Assert.Equal("2013-03-08 10:20", rate.Date)
    End Sub

    <Fact>
    Public Sub AShopTaskKeepsTheShopDescriptionWhenUnsafeCharactersAreRemoved()
        StartMainWindow()
        ' With only ★ counted as unsafe, just that character is removed from the text.
        Runing.OptionEnabled = False
        Runing._unsafeChars = New List(Of Char) From {"★"c}
        Dim task As Runing.AcquisitionTask = NewTask(String.Empty, String.Empty)
        task.ApiShopAcquisition = New Dictionary(Of String, String)
        Dim result As New Runing.AcquisitionResult(task) With {.UploadRule = task.GetUploadRules()}
        Dim record As New Runing.AcquisitionResult.Record
        record.SetTitle("连衣裙")
        record.SetShopTitle("★小店")
        record.SetShopDesc("只卖★裙子")
        record.SetResult(result)
        result.Records.Add(record)

        ' The overload taking one Object is chosen by its parameter types.
        GetType(Runing).GetMethod("FinishAcquisition", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static, Nothing, {GetType(Object)}, Nothing).Invoke(Nothing, {result})
        ' The ★ is removed, but the rest of the description stays.
        Assert.Equal("只卖裙子", record.GetShopDesc())
        Assert.Equal("小店", record.GetShopTitle())
    End Sub
End Class
