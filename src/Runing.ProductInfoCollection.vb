' Collects product listings from Taobao, either by scraping search result pages or by calling the
' TOP item search API, and turns each new listing into a record on an AcquisitionResult. Both
' collectors share the task's list of completed ids: they read it at the start, extend it as
' listings are accepted, and write it back through SetCompleteResultIds so later runs skip those
' listings. Progress is logged by posting AppendLog to the main form with BeginInvoke, so these
' routines can run off the UI thread. FetchShopDetails adds shop fields to a record through a TOP
' shop request and uses StripDelimitedSections to clean the shop description. ParseRates scrapes
' rate pages and can de-duplicate and shuffle the rates it finds.
Imports System.Web
Imports System.Text.RegularExpressions
Imports Ahx
Imports Top.Api.Util
Imports Top.Api
Imports Top.Api.Request
Imports Top.Api.Response
Imports System.Threading
Partial Public Module Runing

    '这是主体函数,多线程启动后,线程执行体
    Public Function RunPidAcquisition(ByVal task As AcquisitionTask) As AcquisitionResult
        '添加记录日志
        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), Date.Now & "_" & task.Line & "_" + task.GetCaseName())
        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), Date.Now & "_" & task.Line & "_" + "组装完成采集列表页地址")
        ' The result carries the task's upload rule, case name and website, and each record below
        ' points back to it through SetResult.
        Dim result As New AcquisitionResult(task)
        result.UploadRule = task.GetUploadRules
        result.CaseName = task.GetCaseName()
        result.Website = task.GetWebsite()

        ' Tags are created only when the upload rule lists at least one tag. Otherwise Tags keeps
        ' whatever the constructor gave it.
        If task.GetUploadRules.GetTagList.Length > 0 Then
            result.Tags = New AcquisitionResult.TagSet
            result.Tags.TagText = task.GetUploadRules.GetTypeId
        End If

        Dim seenIds As New List(Of String) '存放已采集的淘宝卖家Sid
        
        ' The seen-id list starts with the ids from earlier runs, so listings collected before are
        ' skipped, and it is handed back through SetCompleteResultIds at the end.
        Dim completedIds As String() = New String(task.GetCompleteResultIds.Count - 1) {}
        ' With no earlier ids, Count - 1 is -1, the array is empty, and nothing is added.
        task.GetCompleteResultIds.CopyTo(completedIds)
        seenIds.AddRange(completedIds)
        ' If the task has no "采集页数" key, pageCount stays 0 and no page is requested at all.
        Dim pageCount As Integer
        Dim filterQuery As String = String.Empty '所有过滤模式累加的值
        ' The pieces are appended in the dictionary's iteration order. A non-numeric page count
        ' makes CInt throw out of this function.
        For Each kv As KeyValuePair(Of String, String) In task.PidAcquisition
            Select Case kv.Key
                Case "采集页数"
                    pageCount = CInt(kv.Value)
                Case "过滤"
                    filterQuery += "关键字_" & kv.Value
                Case "销量"
                    ' Sales are only filtered when the value holds a hyphen. For example, "10-200"
                    ' appends "，销量10-200的宝贝", while "10" adds nothing.
                    Dim range As String() = kv.Value.Split("-"c)
                    If range.Length > 1 Then
                        filterQuery += "，销量" & range(0) & "-" & range(1) & "的宝贝"
                    End If
                Case "信用"
                    filterQuery += "，信用不低于" & kv.Value
                Case "历史成交最小值"
                    ' Only the part before the first hyphen is used, so "5-" appends "，历史累计成交5".
                    filterQuery += "，历史累计成交" & kv.Value.Split("-"c)(0)
                Case "关键字采集url"
                    filterQuery += "&q=" & kv.Value
                Case Else
                    ' Any other key appends the text before its first "|". For "3|x" that is
                    ' "，最多采集3页内容".
                    filterQuery += "，最多采集" & kv.Value.Split("|"c)(0) & "页内容"

            End Select
        Next
        For page As Integer = 0 To pageCount - 1
            GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), Date.Now & "_" & task.Line & "_" + "第" & page + 1 & "页采集开始")
            ' Pages are offset by 40 items: the first page has no pageNo, and the third (page = 2)
            ' appends "&pageNo=80".
            Dim pageUrl As String = "" + task.GetUploadRules.GetPid + filterQuery & IIf(page > 0, "&pageNo=" & page * 40, String.Empty)
            Dim pageHtml As String = GetHtml(pageUrl, Nothing, Nothing, Nothing, True)
            ' Each match is one listing block. Singleline lets a block span lines, and group 1,
            ' the text between "item-pic" and the marker, becomes the listing id.
            Dim listings As MatchCollection = Regex.Matches(pageHtml, "<div class=""product item-pic(.+?)w5 * marketing"">", RegexOptions.Singleline)

            For Each listing As Match In listings
                ' Any exception while reading a listing skips only that listing. For example, if
                ' the thumbnail regex finds nothing, index (0) throws, and an empty price makes
                ' CSng("") throw.
                Try
                    Dim listingId As String = listing.Groups(1).Value
                    ' The link holds only the numeric id captured after "id=" in the thumbnail
                    ' anchor, not a full URL.
                    Dim link As String = Regex.Matches(listing.Value, "<div class=""product-thum""><a.+?id=(\d+)")(0).Groups(1).Value.Split("&"c)(0)
                    Dim picUrl As String = Regex.Match(listing.Value, "cy:&apos;(.+?)&apos;").Groups(1).Value
                    Dim sales As String = Regex.Match(listing.Value, "月销量(\d+)").Groups(1).Value
                    Dim price As String = Regex.Match(listing.Value, "co:(\d+)").Groups(1).Value
                    Dim seller As String = Regex.Match(listing.Value, "g:&apos;(.+?)&apos;").Groups(1).Value
                    ' When the seller text contains that percent-encoded sequence, it is
                    ' URL-decoded as UTF-8. Otherwise it is kept as captured.
                    If seller.Contains("%E4%B8%AD%E5%9B%BD") Then seller = System.Web.HttpUtility.UrlDecode(seller, System.Text.Encoding.GetEncoding("utf-8"))
                    ' This check covers ids from earlier runs and from earlier pages of this run.
                    ' The id is recorded before the record is built.
                    If seenIds.Contains(listingId) Then
                        Continue For
                    Else
                        seenIds.Add(listingId)
                        Dim picFolder As String = String.Empty
                        If task.GetPicLocation.Length > 0 Then
                            ' A separator is added only when the picture location lacks a trailing
                            ' one. So "D:\pics" and "D:\pics\" both lead to "D:\pics\" plus the
                            ' date folder from ConvertDateTokens and a final separator.
                            picFolder = task.GetPicLocation() & IIf(task.GetPicLocation.Substring(task.GetPicLocation.Length - 1, 1) <> System.IO.Path.DirectorySeparatorChar, System.IO.Path.DirectorySeparatorChar, String.Empty) & ConvertDateTokens(task.GetUploadRules.GetDateFolderFormat, Date.Now) & System.IO.Path.DirectorySeparatorChar
                            If Not System.IO.Directory.Exists(picFolder) Then System.IO.Directory.CreateDirectory(picFolder)
                        End If
                        Dim record As New AcquisitionResult.Record
                        With record
                            .SetNick(seller)
                            .SetSendDate(Now())
                            .SetLink(link)
                            .SetPicUrl(picUrl)
                            ' Synopsis and title both take the monthly sales figure, so the log
                            ' line after Add prints that number.
                            .SetSynopsis(sales)
                            .SetTitle(sales)
                            .SetPrice(CSng(price))
                            .SetId(listingId)
                            .SetShopLink(String.Empty)
                            .SetShopNick(seller)
                            .SetOnSale(True)
                            .SetResult(result)
                            .SetPicAddress(picFolder)
                            .SetPicFtpUrl(task.GetUploadRules.GetMediasDir)
                        End With
                        result.Records.Add(record)
                        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), Date.Now & "_" & task.Line & "_" + "采集到宝贝Pid:" & record.GetTitle())
                    End If
                Catch ex As Exception

                End Try
            Next
            ' The one-second pause spaces out page requests. It also runs after the last page.
            System.Threading.Thread.Sleep(1000)
        Next
        ' The list written back holds the earlier ids plus every id accepted in this run.
        task.SetCompleteResultIds(seenIds)
        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), Date.Now & "_" & task.Line & "_" + "当前任务采集到" & result.Records.Count & "个宝贝数据")
        Return result
    End Function
    
    '加工小标题描述
    Public Sub FetchShopDetails(ByVal text As String, ByRef shopIds As List(Of String), ByRef record As AcquisitionResult.Record)
        ' The app key and secret come from the record's result, so SetResult must have been called
        ' on the record before this method runs.
        Dim client As ITopClient = New DefaultTopClient(TopServerUrl, record.GetResult.UploadRule.GetAppKey, record.GetResult.UploadRule.GetAppSecret)
        Dim request As New ShopGetRequest
        request.Fields = "cid,sid,title,nick,desc,bulletin,pic_path,created,modified"
        request.Nick = record.GetShopNick
        Dim response As ShopGetResponse = Nothing
        Try
            response = client.Execute(request)
        Catch ex As Exception
            GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), Date.Now & "_" & record.GetResult.Task.Line & "_" & "获取店铺信息" & record.GetShopNick & "出错")
        End Try
        ' On a thrown call or an error response, the record is left unchanged.
        If response Is Nothing OrElse response.IsError Then
            GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), Date.Now & "_" & record.GetResult.Task.Line & "_" & "获取店铺信息" & record.GetShopNick & "出错")
            Exit Sub
        End If
        ' shopIds is shared across calls, so only the first record seen for a given shop id gets
        ' the shop fields. Later records of the same shop get none.
        If Not shopIds.Contains(response.Shop.Sid) Then
            With record
                .SetShopPicPath("http://img.search.tbcdn.cn/s.jpg?img=" + response.Shop.PicPath)
                ' Entity-escaped brackets are first turned into real ones, so
                ' StripDelimitedSections can remove every "<...>" section from the description.
                .SetShopDesc(StripDelimitedSections(response.Shop.Desc.Replace("&lt;", "<").Replace("&gt;", ">"), "<", ">").Replace("<[^>]>", String.Empty).Replace("alt>", String.Empty))
                .SetShopTitle(response.Shop.Title.Replace(" ", String.Empty).Replace(" ", String.Empty))
            End With
            shopIds.Add(response.Shop.Sid)
        End If
    End Sub


    '删除字符串中左右标签间的所有匹配的内容
    Public Function StripDelimitedSections(ByVal text As String, ByVal opening As String, ByVal closing As String) As String
        ' openAt is always the first opening in the current text, while closeAt is searched from
        ' searchFrom. Each pass removes one section until no opening or no later closing remains.
        Dim openAt, innerOpenAt, closeAt, searchFrom As Integer
        searchFrom = 0
        While (True)
            openAt = text.IndexOf(opening, 0)
            If openAt < 0 Then Exit While
            closeAt = text.IndexOf(closing, searchFrom)
            If closeAt < 0 Then Exit While
            ' A closing before the first opening is stepped past. For ">a<b>", open is 2 and close
            ' is 0, so searchFrom becomes 2, the next close is 4, and the text becomes ">a".
            If closeAt < openAt Then
                searchFrom += openAt
                Continue While
            Else
                searchFrom = 0
                innerOpenAt = text.Substring(0, closeAt).LastIndexOf(opening)
                ' For nested openings the innermost section goes first. "<a<b>c>" becomes "<ac>"
                ' and then "".
                If innerOpenAt > openAt AndAlso closeAt > innerOpenAt Then
                    text = text.Remove(innerOpenAt, closeAt - innerOpenAt + 1)
                Else
                    text = text.Remove(openAt, closeAt + 1 - openAt)
                End If
            End If
            If openAt < 0 Then Exit While
        End While
        Return text
    End Function
    '组装并采集评论地址获取评论列表
    Public Function ParseRates(ByVal userId As String, ByVal itemId As String, ByVal task As AcquisitionTask, ByVal pageLimit As Integer) As List(Of AcquisitionResult.Rate)
        Dim seenKeys As List(Of String)
        Dim randomOrder As Boolean
        Dim pageNo As Integer
        Dim rates As List(Of AcquisitionResult.Rate)
        ' Rate pages are numbered from 1, and the page number is appended to this base URL.
        Dim baseUrl As String = "http://rate.taobao.com/member_rate.htm?user_id=" & userId & "&auction_id=" & itemId & "&currentPageNum="
        rates = New List(Of AcquisitionResult.Rate)
        seenKeys = Nothing
        randomOrder = task.GetRateRandom
        ' The seen-key list exists only in random mode and is only read in that mode.
        If randomOrder = True Then seenKeys = New List(Of String)
        pageNo = 1
        Do
            Dim pageUrl As String = baseUrl & pageNo
            Dim html As String = GetHtml(pageUrl, Nothing, Nothing, Nothing, True)
            ' Without Singleline, a container must lie on one line of HTML to match.
            Dim containers As MatchCollection = Regex.Matches(html, "<div class=""rate-detail-container"">(.+?)<div class=""J_MEmberDetail"">")
            If containers.Count > 0 Then
                For index As Integer = 0 To containers.Count - 1
                    Dim nicks As MatchCollection = Regex.Matches(containers(index).Groups(1).Value, "<div class=""user-nick""><a href=""(.+?)"" class=""member-info"".*?>(.+?)</a>")
                    Dim contents As MatchCollection = Regex.Matches(containers(index).Groups(1).Value, "<p class=""tb-r-r-content"" data-spm-anchor-id=""""><a href="""">(.+?)</a>")
                    Dim times As MatchCollection = Regex.Matches(containers(index).Groups(1).Value, "<p class=""rate-time"">(.+?)</p>")
                    Dim attributes As MatchCollection = Regex.Matches(containers(index).Groups(1).Value, "<p class=""attribute"">(.+?)</p>")
                    Dim replies As MatchCollection = Regex.Matches(containers(index).Groups(1).Value, "data-spm-anchor-id="""">(.+?)</p>")
                    Dim fromItems As MatchCollection = Regex.Matches(containers(index).Groups(1).Value, "fromItem\=(\d+)")
                    ' A rate is built from the first match of each pattern. If any needed pattern
                    ' has no match, indexing throws and that rate is skipped.
                    Try
                        Dim rate As New AcquisitionResult.Rate
                        With rate
                            .Nick = nicks(0).Groups(2).Value
                            .Score = contents(0).Groups(1).Value
                            .Content = contents(0).Groups(1).Value
                            .Date = times(0).Groups(1).Value
                            .Reply = replies(0).Groups(1).Value
                            .ReplyDate = fromItems(0).Groups(1).Value.Replace("&gt;", "").Replace("&lt;", "")
                        End With
                        If randomOrder Then
                            ' Duplicates are judged by nick and reply joined together, and only in
                            ' random mode. Outside it, every parsed rate is kept.
                            If Not seenKeys.Contains(rate.Nick & rate.Reply) Then
                                seenKeys.Add(rate.Nick & rate.Reply)
                                rates.Add(rate)
                            End If
                        Else
                            rates.Add(rate)
                        End If

                    Catch ex As Exception

                    End Try

                Next
                pageNo += 1
                ' The loop stops after pageLimit pages or at the first page with no containers.
                ' Because the check follows the increment, page 1 is fetched even when pageLimit
                ' is 0.
                If pageNo > pageLimit Then Exit Do
            Else
                Exit Do
            End If
        Loop
        '上面是抽取上面代码，下面是完成抽取后的处理
        If (randomOrder) Then
            Dim shuffled As New List(Of AcquisitionResult.Rate)
            Dim random As New System.Random()
            Randomize()
            ' Picking a random remaining index and removing it gives every order the same chance.
            ' The shuffled list then replaces the original.
            While rates.Count <> 0
                Dim pick As Integer = random.Next(0, rates.Count)
                shuffled.Add(rates(pick))
                rates.RemoveAt(pick)
            End While
            rates = shuffled
        End If

        Return rates
    End Function
    ''' <summary>
    ''' 商品信息JS tasks with API parameters: the item search of the TOP gateway is asked with the
    ''' task's parameters, page by page from Page.X for Page.Y pages, and each item not collected
    ''' before becomes a record.
    ''' </summary>
    Public Function RunApiAcquisition(ByVal task As AcquisitionTask) As AcquisitionResult
        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), Date.Now & "_" & task.Line & "_" + task.GetCaseName())
        Dim result As New AcquisitionResult(task)
        result.UploadRule = task.GetUploadRules
        result.CaseName = task.GetCaseName()
        result.Website = task.GetWebsite()
        If task.GetUploadRules.GetTagList.Length > 0 Then
            result.Tags = New AcquisitionResult.TagSet
            result.Tags.TagText = task.GetUploadRules.GetTypeId
        End If
        Dim seen As New List(Of String)(task.GetCompleteResultIds())
        Dim client As New DefaultTopClient(TopServerUrl, task.GetUploadRules.GetAppKey, task.GetUploadRules.GetAppSecret)
        ' Both bounds are raised to at least 1. For example, X = 0 and Y = 3 asks pages 1 to 3,
        ' and X = 4 and Y = 0 asks only page 4.
        Dim firstPage As Integer = Math.Max(task.GetPage.X, 1)
        For page As Integer = firstPage To firstPage + Math.Max(task.GetPage.Y, 1) - 1
            Dim req As New TaobaokeItemsGetRequest
            For Each kv As KeyValuePair(Of String, String) In task.ApiAcquisition
                req.Parameters(kv.Key) = kv.Value
            Next
            ' The page parameter is set after the task's own parameters, so it overrides a task
            ' key of the same name.
            req.Parameters(StringTable.GetString(305097916)) = CStr(page)
            ' The call is not guarded, so a thrown exception leaves this function and no ids are
            ' written back.
            Dim rsp As TaobaokeItemsGetResponse = client.Execute(req)
            ' Collection stops at the first error or empty page, and the records gathered so far
            ' are kept.
            If rsp.IsError OrElse rsp.TaobaokeItems.Count = 0 Then Exit For
            For Each item As Top.Api.Domain.TaobaokeItem In rsp.TaobaokeItems
                If seen.Contains(CStr(item.NumIid)) Then Continue For
                seen.Add(CStr(item.NumIid))
                Dim folder As String = String.Empty
                If task.GetPicLocation.Length > 0 Then
                    ' Path.Combine adds a separator only when the location lacks one.
                    folder = System.IO.Path.Combine(task.GetPicLocation(), ConvertDateTokens(task.GetUploadRules.GetDateFolderFormat, Date.Now)) & System.IO.Path.DirectorySeparatorChar
                    If Not System.IO.Directory.Exists(folder) Then System.IO.Directory.CreateDirectory(folder)
                End If
                Dim record As New AcquisitionResult.Record
                With record
                    .SetId(CStr(item.NumIid))
                    .SetTitle(item.Title)
                    .SetSynopsis(item.Title)
                    .SetNick(item.Nick)
                    .SetShopNick(item.Nick)
                    .SetLink(item.ClickUrl)
                    .SetShopLink(item.ShopClickUrl)
                    .SetPicUrl(item.PicUrl)
                    ' Val reads the leading number of the price text, so a non-numeric price gives
                    ' 0 instead of throwing.
                    .SetPrice(CSng(Val(item.Price)))
                    .SetSendDate(Now())
                    .SetOnSale(True)
                    .SetResult(result)
                    .SetPicAddress(folder)
                    .SetPicFtpUrl(task.GetUploadRules.GetMediasDir)
                End With
                result.Records.Add(record)
            Next
        Next
        task.SetCompleteResultIds(seen)
        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), Date.Now & "_" & task.Line & "_" + "当前任务采集到" & result.Records.Count & "个宝贝数据")
        Return result
    End Function

End Module
