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
    Public Function RunPidAcquisition(ByVal e As AcquisitionTask) As AcquisitionResult
        '添加记录日志
        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), Date.Now & "_" & e.Line & "_" + e.GetCaseName())
        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), Date.Now & "_" & e.Line & "_" + "组装完成采集列表页地址")
        Dim k As New AcquisitionResult(e)
        k.UploadRule = e.GetUploadRules
        k.CaseName = e.GetCaseName()
        k.Website = e.GetWebsite()

        If e.GetUploadRules.axf.Length > 0 Then
            k.Tags = New AcquisitionResult.TagSet
            k.Tags.TagText = e.GetUploadRules.axp
        End If

        Dim by As New List(Of String) '存放已采集的淘宝卖家Sid
        
        ' The seen-id list starts with the ids from earlier runs, so listings collected before are
        ' skipped, and it is handed back through SetAcqTimes at the end.
        Dim do_ As String() = New String(e.GetCompleteResultIds.Count - 1) {}
        e.GetCompleteResultIds.CopyTo(do_)
        by.AddRange(do_)
        Dim in_ As Integer
        Dim if_ As String = String.Empty '所有过滤模式累加的值
        For Each kv As KeyValuePair(Of String, String) In e.PidAcquisition
            Select Case kv.Key
                Case "采集页数"
                    ' CInt throws on a non-numeric page count, which ends the whole task.
                    in_ = CInt(kv.Value)
                Case "过滤"
                    if_ += "关键字_" & kv.Value
                Case "销量"
                    Dim add As String() = kv.Value.Split("-"c)
                    If add.Length > 1 Then
                        if_ += "，销量" & add(0) & "-" & add(1) & "的宝贝"
                    End If
                Case "信用"
                    if_ += "，信用不低于" & kv.Value
                Case "历史成交最小值"
                    ' Only the lower bound before "-" is used.
                    if_ += "，历史累计成交" & kv.Value.Split("-"c)(0)
                Case "关键字采集url"
                    if_ += "&q=" & kv.Value
                Case Else
                    ' Any other key contributes the text before its first "|".
                    if_ += "，最多采集" & kv.Value.Split("|"c)(0) & "页内容"

            End Select
        Next
        ' The page count stays zero when the "采集页数" entry is absent, and then no page is fetched.
        For alp As Integer = 0 To in_ - 1
            GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), Date.Now & "_" & e.Line & "_" + "第" & alp + 1 & "页采集开始")
            ' Pages are offset by 40 items: the first page has no pageNo, and the third (alp = 2)
            ' appends "&pageNo=80".
            Dim bfp As String = "" + e.GetUploadRules.GetPid + if_ & IIf(alp > 0, "&pageNo=" & alp * 40, String.Empty)
            Dim bfq As String = GetHtml(bfp, Nothing, Nothing, Nothing, True)
            Dim bfr As MatchCollection = Regex.Matches(bfq, "<div class=""product item-pic(.+?)w5 * marketing"">", RegexOptions.Singleline)

            For Each bfs As Match In bfr
                ' Any failure while parsing one listing, such as CSng on an empty price, skips
                ' that listing without logging.
                Try
                    Dim bft As String = bfs.Groups(1).Value
                    Dim bfu As String = Regex.Matches(bfs.Value, "<div class=""product-thum""><a.+?id=(\d+)")(0).Groups(1).Value.Split("&"c)(0)
                    Dim bfw As String = Regex.Match(bfs.Value, "cy:&apos;(.+?)&apos;").Groups(1).Value
                    Dim bfv As String = Regex.Match(bfs.Value, "月销量(\d+)").Groups(1).Value
                    Dim bfx As String = Regex.Match(bfs.Value, "co:(\d+)").Groups(1).Value
                    Dim bfz As String = Regex.Match(bfs.Value, "g:&apos;(.+?)&apos;").Groups(1).Value
                    ' The seller value is URL-decoded as UTF-8 only when it contains this
                    ' percent-encoded sequence. Otherwise it is kept as it is.
                    If bfz.Contains("%E4%B8%AD%E5%9B%BD") Then bfz = System.Web.HttpUtility.UrlDecode(bfz, System.Text.Encoding.GetEncoding("utf-8"))
                    ' An id already in the list is skipped; every new id is added before its
                    ' record is built, so a listing repeated on later pages is collected once.
                    If by.Contains(bft) Then
                        Continue For
                    Else
                        by.Add(bft)
                        Dim bga As String = String.Empty
                        If e.GetPicLocation.Length > 0 Then
                            ' A separator is added only when the picture path doesn't already end
                            ' with one. "D:\pics" becomes "D:\pics\<dated folder>\".
                            bga = e.GetPicLocation() & IIf(e.GetPicLocation.Substring(e.GetPicLocation.Length - 1, 1) <> System.IO.Path.DirectorySeparatorChar, System.IO.Path.DirectorySeparatorChar, String.Empty) & ConvertDateTokens(e.GetUploadRules.axo, Date.Now) & System.IO.Path.DirectorySeparatorChar
                            If Not System.IO.Directory.Exists(bga) Then System.IO.Directory.CreateDirectory(bga)
                        End If
                        Dim bgb As New AcquisitionResult.Record
                        With bgb
                            .SetNick(bfz)
                            .SetSendDate(Now())
                            .SetLink(bfu)
                            .SetPicUrl(bfw)
                            .SetSynopsis(bfv)
                            .SetTitle(bfv)
                            .SetPrice(CSng(bfx))
                            .SetId(bft)
                            .SetShopLink(String.Empty)
                            .SetShopNick(bfz)
                            .SetOnSale(True)
                            .SetResult(k)
                            .SetPicAddress(bga)
                            .SetPicFtpUrl(e.GetUploadRules.axn)
                        End With
                        k.Records.Add(bgb)
                        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), Date.Now & "_" & e.Line & "_" + "采集到宝贝Pid:" & bgb.GetTitle())
                    End If
                Catch ex As Exception

                End Try
            Next
            ' Waits one second between result pages.
            System.Threading.Thread.Sleep(1000)
        Next
        e.SetAcqTimes(by)
        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), Date.Now & "_" & e.Line & "_" + "当前任务采集到" & k.Records.Count & "个宝贝数据")
        Return k
    End Function
    
    '加工小标题描述
    Public Sub CollectShop(ByVal e As String, ByRef as_ As List(Of String), ByRef by As AcquisitionResult.Record)
        Dim do_ As ITopClient = New DefaultTopClient(AppKey, by.GetResult.UploadRule.GetAppKey, by.GetResult.UploadRule.GetAppSecret)
        Dim if_ As New ShopGetRequest
        if_.Fields = "cid,sid,title,nick,desc,bulletin,pic_path,created,modified"
        if_.Nick = by.GetShopNick
        Dim in_ As ShopGetResponse = Nothing
        Try
            in_ = do_.Execute(if_)
        Catch ex As Exception
            GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), Date.Now & "_" & by.GetResult.Task.Line & "_" & "获取店铺信息" & by.GetShopNick & "出错")
        End Try
        ' An exception and an error response end the same way: the failure is logged and the
        ' record keeps no shop fields.
        If in_ Is Nothing OrElse in_.IsError Then
            GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), Date.Now & "_" & by.GetResult.Task.Line & "_" & "获取店铺信息" & by.GetShopNick & "出错")
            Exit Sub
        End If
        ' The shop id list is passed in by reference and grows across calls, so only the first
        ' record from each shop gets the shop picture, description and title.
        If Not as_.Contains(in_.Shop.Sid) Then
            With by
                .SetShopPicPath("http://img.search.tbcdn.cn/s.jpg?img=" + in_.Shop.PicPath)
                .SetShopDesc(StripDelimitedSections(in_.Shop.Desc.Replace("&lt;", "<").Replace("&gt;", ">"), "<", ">").Replace("<[^>]>", String.Empty).Replace("alt>", String.Empty))
                .SetShopTitle(in_.Shop.Title.Replace(" ", String.Empty).Replace(" ", String.Empty))
            End With
            as_.Add(in_.Shop.Sid)
        End If
    End Sub


    '删除字符串中左右标签间的所有匹配的内容
    Public Function StripDelimitedSections(ByVal e As String, ByVal as_ As String, ByVal by As String) As String
        Dim if_, in_, is_, on_ As Integer
        on_ = 0
        While (True)
            if_ = e.IndexOf(as_, 0)
            If if_ < 0 Then Exit While
            is_ = e.IndexOf(by, on_)
            If is_ < 0 Then Exit While
            If is_ < if_ Then
                on_ += if_
                Continue While
            Else
                on_ = 0
                in_ = e.Substring(0, is_).LastIndexOf(as_)
                ' When another opening delimiter lies between the first one and the closing one,
                ' only the innermost span is removed. "a<b<c>d" loses "<c>" and keeps "a<bd".
                If in_ > if_ AndAlso is_ > in_ Then
                    e = e.Remove(in_, is_ - in_ + 1)
                Else
                    e = e.Remove(if_, is_ + 1 - if_)
                End If
            End If
            If if_ < 0 Then Exit While
        End While
        Return e
    End Function
    '组装并采集评论地址获取评论列表
    Public Function ParseRates(ByVal e As String, ByVal as_ As String, ByVal by As AcquisitionTask, ByVal do_ As Integer) As List(Of AcquisitionResult.Rate)
        Dim if_ As List(Of String)
        Dim in_ As Boolean
        Dim on_ As Integer
        Dim or_ As List(Of AcquisitionResult.Rate)
        Dim add_ As String = "http://rate.taobao.com/member_rate.htm?user_id=" & e & "&auction_id=" & as_ & "&currentPageNum="
        or_ = New List(Of AcquisitionResult.Rate)
        if_ = Nothing
        in_ = by.GetRateRandom
        If in_ = True Then if_ = New List(Of String)
        on_ = 1
        Do
            Dim and_ As String = add_ & on_
            Dim bfp As String = GetHtml(and_, Nothing, Nothing, Nothing, True)
            Dim bfq As MatchCollection = Regex.Matches(bfp, "<div class=""rate-detail-container"">(.+?)<div class=""J_MEmberDetail"">")
            If bfq.Count > 0 Then
                For bfr As Integer = 0 To bfq.Count - 1
                    Dim bfs As MatchCollection = Regex.Matches(bfq(bfr).Groups(1).Value, "<div class=""user-nick""><a href=""(.+?)"" class=""member-info"".*?>(.+?)</a>")
                    Dim bft As MatchCollection = Regex.Matches(bfq(bfr).Groups(1).Value, "<p class=""tb-r-r-content"" data-spm-anchor-id=""""><a href="""">(.+?)</a>")
                    Dim bfu As MatchCollection = Regex.Matches(bfq(bfr).Groups(1).Value, "<p class=""rate-time"">(.+?)</p>")
                    Dim bfv As MatchCollection = Regex.Matches(bfq(bfr).Groups(1).Value, "<p class=""attribute"">(.+?)</p>")
                    Dim bfw As MatchCollection = Regex.Matches(bfq(bfr).Groups(1).Value, "data-spm-anchor-id="""">(.+?)</p>")
                    Dim bfx As MatchCollection = Regex.Matches(bfq(bfr).Groups(1).Value, "fromItem\=(\d+)")
                    ' A review missing any field throws on the index and is skipped silently.
                    Try
                        Dim bfy As New AcquisitionResult.Rate
                        With bfy
                            .Nick = bfs(0).Groups(2).Value
                            .Score = bft(0).Groups(1).Value
                            .Content = bft(0).Groups(1).Value
                            .Date = bfu(0).Groups(1).Value
                            .Reply = bfw(0).Groups(1).Value
                            .ReplyDate = bfx(0).Groups(1).Value.Replace("&gt;", "").Replace("&lt;", "")
                        End With
                        If in_ Then
                            ' Random mode also drops reviews whose nick and reply match one
                            ' already kept. Ordered mode keeps duplicates.
                            If Not if_.Contains(bfy.Nick & bfy.Reply) Then
                                if_.Add(bfy.Nick & bfy.Reply)
                                or_.Add(bfy)
                            End If
                        Else
                            or_.Add(bfy)
                        End If

                    Catch ex As Exception

                    End Try

                Next
                on_ += 1
                ' The first page is always fetched, even when the page limit is zero or less.
                ' Paging also stops at the first page with no matching reviews.
                If on_ > do_ Then Exit Do
            Else
                Exit Do
            End If
        Loop
        '上面是抽取上面代码，下面是完成抽取后的处理
        If (in_) Then
            Dim rr As New List(Of AcquisitionResult.Rate)
            Dim rd As New System.Random()
            Randomize()
            ' Shuffles by repeatedly moving a random remaining review into the new list until none
            ' is left.
            While or_.Count <> 0
                Dim r As Integer = rd.Next(0, or_.Count)
                rr.Add(or_(r))
                or_.RemoveAt(r)
            End While
            or_ = rr
        End If

        Return or_
    End Function
    ''' <summary>
    ''' 商品信息JS tasks with API parameters: the item search of the TOP gateway is asked with the
    ''' task's parameters, page by page from Page.X for Page.Y pages, and each item not collected
    ''' before becomes a record.
    ''' </summary>
    Public Function RunApiAcquisition(ByVal e As AcquisitionTask) As AcquisitionResult
        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), Date.Now & "_" & e.Line & "_" + e.GetCaseName())
        Dim k As New AcquisitionResult(e)
        k.UploadRule = e.GetUploadRules
        k.CaseName = e.GetCaseName()
        k.Website = e.GetWebsite()
        If e.GetUploadRules.axf.Length > 0 Then
            k.Tags = New AcquisitionResult.TagSet
            k.Tags.TagText = e.GetUploadRules.axp
        End If
        Dim seen As New List(Of String)(e.GetCompleteResultIds())
        Dim client As New DefaultTopClient(AppKey, e.GetUploadRules.GetAppKey, e.GetUploadRules.GetAppSecret)
        Dim firstPage As Integer = Math.Max(e.GetPage.X, 1)
        For page As Integer = firstPage To firstPage + Math.Max(e.GetPage.Y, 1) - 1
            Dim req As New TaobaokeItemsGetRequest
            For Each kv As KeyValuePair(Of String, String) In e.ApiAcquisition
                req.Parameters(kv.Key) = kv.Value
            Next
            req.Parameters(StringTable.GetString(305097916)) = CStr(page)
            Dim rsp As TaobaokeItemsGetResponse = client.Execute(req)
            If rsp.IsError OrElse rsp.TaobaokeItems.Count = 0 Then Exit For
            For Each item As Top.Api.Domain.TaobaokeItem In rsp.TaobaokeItems
                If seen.Contains(CStr(item.NumIid)) Then Continue For
                seen.Add(CStr(item.NumIid))
                Dim folder As String = String.Empty
                If e.GetPicLocation.Length > 0 Then
                    folder = System.IO.Path.Combine(e.GetPicLocation(), ConvertDateTokens(e.GetUploadRules.axo, Date.Now)) & System.IO.Path.DirectorySeparatorChar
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
                    .SetPrice(CSng(Val(item.Price)))
                    .SetSendDate(Now())
                    .SetOnSale(True)
                    .SetResult(k)
                    .SetPicAddress(folder)
                    .SetPicFtpUrl(e.GetUploadRules.axn)
                End With
                k.Records.Add(record)
            Next
        Next
        e.SetAcqTimes(seen)
        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), Date.Now & "_" & e.Line & "_" + "当前任务采集到" & k.Records.Count & "个宝贝数据")
        Return k
    End Function

End Module
