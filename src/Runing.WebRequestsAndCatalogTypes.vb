' Fetches web pages, percent-encodes and decodes URLs, calls the Top API, and holds the catalog
' types that describe fields and entries. GetHtml adds a scheme, optionally encodes the URL
' through UrlEncodeText, and hands the request to ReadResponse, which sets the headers, reads the
' body and un-gzips it. GetItemInitId and GetItemInitIdOfItem pull an id out of that text with a
' regex, and GetItemDetailsBatch sends ids to GetItemDetail in groups of ten. SourceCatalog owns
' the field sets and the entry tree. CatalogField reads its values from the owner's current record
' or rate, and CatalogNode turns its column/value pairs into SQL, resolving references through
' those fields and through rows that other entries fetched.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web

Partial Public Module Runing

#Region "Private Runing"

    ''' <summary>
    ''' Handles the filter combo; cb.Tag must hold the CheckedListBox and the collect-info panel's
    ''' Tag the AcquisitionResult. List item i is taken to be Records(i) for the first Records.Count
    ''' items, and any later items are the extra entries that "更新商品信息" picks.
    ''' </summary>
    Private Sub FilterComboSelected(ByVal sender As Object, ByVal e As EventArgs)
        Dim cb As ComboBox = CType(sender, ComboBox)
        If cb.SelectedItem IsNot Nothing Then
            Dim clb As CheckedListBox = CType(cb.Tag, CheckedListBox)
            Dim result As AcquisitionResult = CType(GetViewCollectInfoPanel().Tag, AcquisitionResult)
            ' Every option except "反选" only adds checks; items already checked stay checked, so
            ' picking "未上传" and then "已上传" leaves both groups checked.
            Select Case CStr(cb.SelectedItem)
                Case "反选"
                    ' _allChecked is shared between calls: each "反选" flips it and sets every item
                    ' to the new value, whatever marks the items had before.
                    _allChecked = Not _allChecked
                    For i As Integer = 0 To clb.Items.Count - 1
                        clb.SetItemChecked(i, _allChecked)
                    Next
                Case "未上传"
                    ' Records marked 采集完成 are checked by index; if the list holds fewer items than
                    ' Records, SetItemChecked throws.
                    For i As Integer = 0 To result.Records.Count - 1
                        If result.Records(i).GetAcquisitionInfo() = AcquisitionResult.AcquisitionErrInfo.采集完成 Then clb.SetItemChecked(i, True)
                    Next
                Case "已上传"
                    For i As Integer = 0 To result.Records.Count - 1
                        If result.Records(i).GetAcquisitionInfo() = AcquisitionResult.AcquisitionErrInfo.已上传 Then clb.SetItemChecked(i, True)
                    Next
                Case "更新商品信息"
                    ' Starts at Records.Count: with 5 records and 8 items, items 5, 6 and 7 are
                    ' checked; with no extra items the loop runs zero times.
                    For j As Integer = result.Records.Count To clb.Items.Count - 1
                        clb.SetItemChecked(j, True)
                    Next
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Enables or disables every control in the checkbox's Tag list to match its Checked state; Tag
    ''' must hold a List(Of Control).
    ''' </summary>
    Private Sub ToggleControlsEnabled(ByVal sender As Object, ByVal e As EventArgs)
        Dim chb As CheckBox = CType(sender, CheckBox)
        Dim lc As List(Of Control) = CType(chb.Tag, List(Of Control))
        For i As Integer = 0 To lc.Count - 1
            lc(i).Enabled = chb.Checked
        Next
    End Sub

#End Region

#Region "Public Runing"

    ''' <summary>
    ''' Retries pictures only for records marked 下载图片失败, using one DownloadClient to save each
    ''' picture from GetPicUrl to GetPicAddress; other records are left untouched.
    ''' </summary>
    Public Sub DownloadPictures(ByVal records As List(Of AcquisitionResult.Record))
        Dim downloader As New DownloadClient
        For Each item As AcquisitionResult.Record In records
            If item.GetAcquisitionInfo() = AcquisitionResult.AcquisitionErrInfo.下载图片失败 Then
                Try
                    ' A malformed picture URL throws in the Uri constructor and is handled like a
                    ' failed download.
                    downloader.DownloadFile(New Uri(item.GetPicUrl()), item.GetPicAddress())
                    ' The picture is there now, so the record is a collected one again.
                    item.SetAcquisitionInfo(AcquisitionResult.AcquisitionErrInfo.采集完成)
                Catch ex As Exception
                    ' The record keeps 下载图片失败, so a later call tries it again.
                    item.SetAcquisitionInfo(AcquisitionResult.AcquisitionErrInfo.下载图片失败)
                End Try
            End If
        Next
    End Sub


    ''' <summary>
    ''' Returns the page text, or an empty string on any failure; the cookie container and proxy
    ''' pass through unchanged to ReadResponse.
    ''' </summary>
    Public Function GetHtml(ByVal url As String, ByVal cookiecollection As CookieContainer, ByVal proxy As WebProxy, ByVal textEncoding As Encoding, ByVal isGetRealUrl As Boolean) As String
        If url.IndexOf("http://") = -1 AndAlso url.IndexOf("https://") = -1 Then url = "http://" & url
        If isGetRealUrl = True Then
            ' With isGetRealUrl, characters outside the single-byte range are percent-encoded with
            ' no extra prefix; if encoding fails it returns an empty string, Create then throws,
            ' and the catch below reports it.
            url = UrlEncodeText(url, String.Empty)
        End If
        Dim request As HttpWebRequest
        Try
            request = CType(HttpWebRequest.Create(url), HttpWebRequest)
            If textEncoding Is Nothing Then
                textEncoding = Encoding.Default
            End If
            ' ReadResponse catches its own errors, so this catch mainly sees failures from
            ' creating the request, such as an invalid URI.
            Return ReadResponse(request, cookiecollection, textEncoding, proxy)
        Catch ex As Exception
            SendToForm("GetHTML发生错误：" & ex.Message)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Sends a GET with the given cookies and proxy and reads the whole body as text. request is
    ''' ByRef because the Finally block aborts it and sets the caller's variable to Nothing. Any
    ''' error returns an empty string without a message.
    ''' </summary>
    Public Function ReadResponse(ByRef request As HttpWebRequest, ByVal Cookies As CookieContainer, ByVal textEncoding As Encoding, ByVal proxy As WebProxy) As String
        Dim response As HttpWebResponse = Nothing
        Dim sr As StreamReader = Nothing
        Dim html As String
        Dim stream As Stream
        Dim str As String
        Try
            '设置参数
            request.Method = "GET"
            request.Accept = "*/*"
            request.Headers.Add(HttpRequestHeader.AcceptLanguage, "sdch,zh-CN;q=0.8")
            request.UserAgent = "User-Agent: Mozilla/4.0 (compatible; MSIE 7.0; Windows NT 5.1; CIBA)"
            request.Headers.Add(HttpRequestHeader.AcceptEncoding, "gzip, deflate")
            request.KeepAlive = False
            ' A Nothing container means no cookies are sent or stored for this request.
            request.CookieContainer = Cookies
            request.Proxy = proxy  '设置代理
            request.ProtocolVersion = HttpVersion.Version11
            ' Turns off the Expect: 100-continue handshake on this request's service point.
            request.ServicePoint.Expect100Continue = False

            response = CType(request.GetResponse(), HttpWebResponse)
            ' ContentEncoding==gzip表示返回的网页编码是gzip格式
            If response.ContentEncoding = "gzip" Then
                stream = New Compression.GZipStream(response.GetResponseStream(), Compression.CompressionMode.Decompress)
            Else
                stream = response.GetResponseStream()
            End If
            ' The caller's encoding decodes the bytes; GetHtml passes Encoding.Default when it got
            ' none.
            sr = New StreamReader(stream, textEncoding)
            str = sr.ReadToEnd()
            html = str
            Return html
        Catch ex As Exception
            Return String.Empty
        Finally
            ' Closing the reader also closes the stream it wraps; the response and request are
            ' released afterwards, whether the read succeeded or threw.
            If sr IsNot Nothing Then
                sr.Close()
                sr.Dispose()
                sr = Nothing
            End If
            If response IsNot Nothing Then
                response.Close()
                response = Nothing
            End If
            If request IsNot Nothing Then
                ' Abort after a completed read just drops the request; setting it to Nothing
                ' clears the caller's variable through ByRef.
                request.Abort()
                request = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Builds a percent-encoded copy of pstrURL in the system's default ANSI code page. Characters
    ''' for which Asc gives a positive code are copied as they are. Any other character is written
    ''' as two "%" + pstrHead + hex groups, one per byte; Asc gives negative values for many
    ''' double-byte characters in a DBCS code page.
    ''' </summary>
    Public Function UrlEncodeText(ByVal pstrURL As String, ByVal pstrHead As String) As String
        Dim strTmp, strTmpCode, strCharStr, strHexCode As String
        Dim strASC As Byte()
        Dim intLoop, intAsc As Long
        strTmp = String.Empty
        strTmp = pstrURL
        strCharStr = String.Empty

        Try
            ' Len and the 1-based counter visit each UTF-16 character once; Substring takes it at
            ' index intLoop - 1.
            For intLoop = 1 To Len(strTmp)
                strTmpCode = strTmp.Substring(intLoop - 1, 1)
                intAsc = Asc(strTmpCode)
                '先判断是不是数字或小写则直接输入
                If (intAsc > 0) Then
                    strCharStr = strCharStr & strTmpCode
                Else
                    strASC = System.Text.Encoding.Default.GetBytes(strTmpCode)
                    ' Exactly two bytes are read: a character with bytes &HB0 and &HA1 gives
                    ' "%B0%A1" when pstrHead is empty. A character that encodes to one byte makes
                    ' strASC(1) throw, and the whole call returns an empty string.
                    For lngIdx As Long = 0 To 1
                        '标记是字符串，并在地址头加%让他变成URL可用字符串
                        strHexCode = Hex(strASC(lngIdx))

                        ' Hex drops leading zeros, so byte &H0A gives "A", which is padded here to
                        ' "0A".
                        If (Len(strHexCode) < 2) Then
                            strHexCode = "0" & strHexCode
                        End If

                        strCharStr = strCharStr & "%" & pstrHead & strHexCode
                    Next
                End If
            Next
            Return strCharStr
        Catch ex As Exception
            ' The failure is reported to the form and the partial result is dropped.
            SendToForm("ConvertUtf8发生错误：" & ex.Message)
            Return String.Empty
        End Try

    End Function

    ''' <summary>
    ''' Decodes %XX sequences with the GB2312 code page, so a byte pair such as "%B0%A1" becomes one
    ''' double-byte character; this reverses UrlEncodeText only where the system's default code page
    ''' is the same.
    ''' </summary>
    Public Function DecodeUrl(ByVal url As String) As String
        Dim str As String = String.Empty
        str = HttpUtility.UrlDecode(url, System.Text.Encoding.GetEncoding(("GB2312")))
        Return str
    End Function

    ''' <summary>
    ''' Builds a GET request with fixed browser headers and no proxy; AllowAutoRedirect is off so
    ''' the caller receives each redirect response itself and can read its Location header.
    ''' </summary>
    Private Function CreateRequest(ByVal URL As Uri) As HttpWebRequest
        Dim webReq As HttpWebRequest = CType(WebRequest.Create(URL), HttpWebRequest)
        webReq.UserAgent = "Mozilla/5.0 (Windows NT 5.1; rv:16.0) Gecko/20100101 Firefox/16.0"
        webReq.Accept = "*/*"
        webReq.Proxy = Nothing      '代理
        webReq.Headers(HttpRequestHeader.AcceptLanguage) = "zh-CN,zh;q=0.8,en-US;q=0.5,en;q=0.3"
        webReq.AllowAutoRedirect = False    '设置自动跳转
        Return webReq
    End Function

    ''' <summary>
    ''' Follows a chain of redirects by hand and returns the last Location, or an empty string when
    ''' any step fails or the expected parameter is absent.
    ''' </summary>
    Private Function GetRealUrl(ByVal _url As String) As String
        If String.IsNullOrEmpty(_url) Then
            Return String.Empty
        End If
        Try
            Dim target As New Uri(_url, UriKind.Absolute)
            ' First hop: the response is closed at once and only its Location header is used.
            Dim rep As HttpWebResponse = CType(CreateRequest(target).GetResponse(), HttpWebResponse)
            rep.Close()
            Dim oldurl As String = rep.Headers(HttpResponseHeader.Location)
            ' Keeps the text from "num_iid=" onward; if Location is Nothing or lacks that
            ' parameter, this line throws and the catch returns an empty string.
            Dim num As String = oldurl.Substring(oldurl.IndexOf("num_iid="))
            ' Only a pair named num_iid that splits into exactly two parts counts; "num_iid=a=b"
            ' splits into three parts and is skipped.
            For Each item As String In num.Split("&"c)
                If item.Length > 0 Then
                    Dim Params As String() = item.Split("="c)
                    If Params.Length = 2 AndAlso Params(0) = "num_iid" Then
                        target = New Uri(oldurl, UriKind.Absolute)
                        ' Second hop: requests the first Location again, with redirects still off,
                        ' and discards the response.
                        rep = CType(CreateRequest(target).GetResponse(), HttpWebResponse)
                        rep.Close()
                        '第二次跳转
                        target = New Uri(HttpUtility.UrlDecode(Params(1)), UriKind.Absolute)
                        Dim req2 As HttpWebRequest = CreateRequest(target)
                        ' Only this third request gets a 10-second timeout (10000 ms) and the
                        ' first Location as its Referer.
                        req2.Timeout = 10000
                        req2.Referer = oldurl
                        rep = CType(req2.GetResponse(), HttpWebResponse)

                        '获取第三次跳转地址
                        oldurl = rep.Headers(HttpResponseHeader.Location)
                        rep.Close()
                        Return oldurl
                    End If
                End If
            Next
            ' Reached when no usable num_iid pair follows the first "num_iid=".
            Return String.Empty
        Catch e As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Fetches the page with isGetRealUrl True and returns the digits after "item_init.htm?id=",
    ''' "?detail_id=" or "?item_num="; with no match, or an empty page after a failed fetch,
    ''' Groups(1).Value is an empty string.
    ''' </summary>
    Public Function GetItemInitId(ByVal url As String) As String
        Dim html As String = GetHtml(url, Nothing, Nothing, Nothing, True)        '获取网页源码
        ' \d* also allows zero digits, so "item_init.htm?id=&" matches with an empty capture; the
        ' dot before htm is unescaped and matches any character.
        Dim num_iid As String = Regex.Match(html, "item_init.htm\?(?:id|detail_id|item_num)=(\d*)").Groups(1).Value
        Return num_iid
    End Function

    Public Function GetItemInitIdOfItem(ByVal itemId As String) As String
        ' Same extraction as GetItemInitId, on the item page address built from itemId.
        Dim html As String = GetHtml("http://item.taobao.com/item.htm?id=" & itemId, Nothing, Nothing, Nothing, True)      '获取网页源码
        Dim num_iid As String = Regex.Match(html, "item_init.htm\?(?:id|detail_id|item_num)=(\d*)").Groups(1).Value
        Return num_iid
    End Function

    ''' <summary>
    ''' Queries details in groups of ten ids: 23 ids become calls for 10, 10 and 3 ids, each group
    ''' joined with commas. A group whose call throws is skipped, so the array holds one response
    ''' per successful group, in order. An empty input gives an empty array.
    ''' </summary>
    Public Function GetItemDetailsBatch(ByVal num_iids() As String, ByVal rules As UpRules) As Top.Api.Response.TaobaokeItemsDetailGetResponse()
        Dim TaobaokeItemsDetailGetList As New List(Of Top.Api.Response.TaobaokeItemsDetailGetResponse)
        Dim temp As New List(Of String)
        temp.AddRange(num_iids)
        While temp.Count <> 0        '每次最多只能查找十个
            Dim ids As String
            ' Exactly ten remaining ids go through the Else branch as one group; only lists longer
            ' than ten are cut.
            If temp.Count > 10 Then
                Dim temp2(9) As String
                ' temp.ToArray copies the whole list each round, and only its first ten elements
                ' reach temp2.
                Array.Copy(temp.ToArray, temp2, 10)
                ids = Join(temp2, ",")
                temp.RemoveRange(0, 10)
            Else
                ids = Join(temp.ToArray, ",")
                temp.Clear()
            End If
            Try
                TaobaokeItemsDetailGetList.Add(GetItemDetail(ids, rules))
            Catch ex As Exception

            End Try
        End While
        Return TaobaokeItemsDetailGetList.ToArray
    End Function

    ''' <summary>
    ''' Asks the Top API for num_iid and price of one id or a comma-joined list of ids. A new client
    ''' is built on each call from the rules' key and secret, and exceptions from Execute are not
    ''' caught here.
    ''' </summary>
    Public Function GetItemDetail(ByVal num_iid As String, ByVal rules As UpRules) As Top.Api.Response.TaobaokeItemsDetailGetResponse
        Dim fieldsStr As String = "num_iid,price"
        Dim client As Top.Api.ITopClient = New Top.Api.DefaultTopClient(TopServerUrl, rules.GetAppKey(), rules.GetAppSecret())
        Dim req As Top.Api.Request.TaobaokeItemsDetailGetRequest = New Top.Api.Request.TaobaokeItemsDetailGetRequest
        req.Fields = fieldsStr
        req.NumIids = num_iid
        Dim rsp As Top.Api.Response.TaobaokeItemsDetailGetResponse = client.Execute(Of Top.Api.Response.TaobaokeItemsDetailGetResponse)(req)
        Return rsp
    End Function

    ''' <summary>
    ''' Lists the item categories under parent_cid, with id, parent, name and parent flag. Like the
    ''' calls below, it builds a fresh client from the given key and secret and returns the response
    ''' as it comes.
    ''' </summary>
    Public Function GetItemCategories(ByVal appKey As String, ByVal appSecret As String, ByVal parent_cid As Long) As Top.Api.Response.ItemcatsGetResponse
        Dim fieldsStr As String = "cid,parent_cid,name,is_parent"
        Dim client As Top.Api.ITopClient = New Top.Api.DefaultTopClient(TopServerUrl, appKey, appSecret)
        Dim req As Top.Api.Request.ItemcatsGetRequest = New Top.Api.Request.ItemcatsGetRequest
        req.Fields = fieldsStr
        req.ParentCid = parent_cid
        Dim rsp As Top.Api.Response.ItemcatsGetResponse = client.Execute(Of Top.Api.Response.ItemcatsGetResponse)(req)
        Return rsp
    End Function

    ''' <summary>
    ''' Requests all areas with id, type, name, parent id and zip; no filter is set on the request.
    ''' </summary>
    Public Function GetAreas(ByVal appKey As String, ByVal appSecret As String) As Top.Api.Response.AreasGetResponse
        Dim fieldsStr As String = "id,type,name,parent_id,zip"
        Dim client As Top.Api.ITopClient = New Top.Api.DefaultTopClient(TopServerUrl, appKey, appSecret)
        Dim req As Top.Api.Request.AreasGetRequest = New Top.Api.Request.AreasGetRequest
        req.Fields = fieldsStr
        Dim rsp As Top.Api.Response.AreasGetResponse = client.Execute(Of Top.Api.Response.AreasGetResponse)(req)
        Return rsp
    End Function


    ''' <summary>
    ''' Requests the shop category list with the same four fields as the item categories.
    ''' </summary>
    Public Function GetShopCategories(ByVal appKey As String, ByVal appSecret As String) As Top.Api.Response.ShopcatsListGetResponse
        Dim fieldsStr As String = "cid,parent_cid,name,is_parent"
        Dim client As Top.Api.ITopClient = New Top.Api.DefaultTopClient(TopServerUrl, appKey, appSecret)
        Dim req As Top.Api.Request.ShopcatsListGetRequest = New Top.Api.Request.ShopcatsListGetRequest
        req.Fields = fieldsStr
        Dim rsp As Top.Api.Response.ShopcatsListGetResponse = client.Execute(Of Top.Api.Response.ShopcatsListGetResponse)(req)
        Return rsp
    End Function

    ''' <summary>
    ''' Requests one shop by nick; the field list keeps the spaces after each comma as written.
    ''' </summary>
    Public Function GetShop(ByVal appKey As String, ByVal appSecret As String, ByVal nick As String) As Top.Api.Response.ShopGetResponse
        Dim fieldsStr As String = "sid, cid, nick, title, desc, bulletin, created, modified, shop_score, pic_path, shop_type, site_id, open_status"
        Dim client As Top.Api.ITopClient = New Top.Api.DefaultTopClient(TopServerUrl, appKey, appSecret)
        Dim req As Top.Api.Request.ShopGetRequest = New Top.Api.Request.ShopGetRequest
        req.Fields = fieldsStr
        req.Nick = nick
        Dim rsp As Top.Api.Response.ShopGetResponse = client.Execute(Of Top.Api.Response.ShopGetResponse)(req)
        Return rsp
    End Function

#End Region

#Region "类"
#Region "编辑条件"

    ''' <summary>
    ''' Plain holder of four public values with no behavior of its own.
    ''' </summary>
    Public NotInheritable Class CollectOptions
        Public SourceUrl As String        '过滤表达式
        Public TargetPath As String        '运算符
        Public Pattern As String        '目标值
        Public Enabled As Boolean       '不包含目标值
    End Class

#End Region

    Partial Public NotInheritable Class SourceCatalog
        ''' <summary>
        ''' A catalog keeps three field sets keyed by field name: PrimaryFields for system values of
        ''' a record, SecondaryFields for values of its current rate, and ExtraFields for user tags.
        ''' It also holds the Nodes tree that entries resolve references against. Only the name
        ''' constructor sets TemplateName.
        ''' </summary>
        Public TemplateName As String
        Public Description As String
        Public DatabaseName As String
        Public PrimaryFields As Dictionary(Of String, CatalogField)
        Public SecondaryFields As Dictionary(Of String, CatalogField)
        Public ExtraFields As Dictionary(Of String, CatalogField)
        ''' <summary>
        ''' Top-level entries; ResolveValue looks up other entries here by name through FindEntry.
        ''' </summary>
        Public Nodes As Dictionary(Of String, CatalogNode)
        ''' <summary>
        ''' Records is not created by any constructor here and stays Nothing until assigned.
        ''' </summary>
        Public Records As List(Of AcquisitionResult.Record)
        Private _recordIndex As Integer
        Private _rateIndex As Integer
        Private _indexChangedHandler As IndexChangedHandler
        Private _indexHandler As IndexHandler
        Private _writer As ResetHandler
        Private _merger As ActionHandler

        ''' <summary>
        ''' Creates empty field sets with no predefined fields; TemplateName stays Nothing.
        ''' </summary>
        Public Sub New()
            PrimaryFields = New Dictionary(Of String, CatalogField)
            ExtraFields = New Dictionary(Of String, CatalogField)
            Nodes = New Dictionary(Of String, CatalogNode)
            SecondaryFields = New Dictionary(Of String, CatalogField)
        End Sub

        ''' <summary>
        ''' Predefines the system fields. Each key equals the field's Name, and
        ''' CatalogField.GetValue matches that Name against the same string table entries, so a key
        ''' changed here must change there too. ExtraFields starts empty, for user tags.
        ''' </summary>
        Public Sub New(ByVal name As String)
            TemplateName = name
            PrimaryFields = New Dictionary(Of String, CatalogField)
            ExtraFields = New Dictionary(Of String, CatalogField)
            Nodes = New Dictionary(Of String, CatalogNode)
            ' 18 record fields, all Text and none a key; Add throws if two string table entries
            ' return the same text.
            With PrimaryFields
                .Add(StringTable.GetString(305087454), New CatalogField(StringTable.GetString(305087454), StringTable.GetString(305089285), ValueKind.Text, Me, False))
                .Add(StringTable.GetString(305087443), New CatalogField(StringTable.GetString(305087443), StringTable.GetString(305089300), ValueKind.Text, Me, False))
                .Add(StringTable.GetString(305086982), New CatalogField(StringTable.GetString(305086982), StringTable.GetString(305100001), ValueKind.Text, Me, False))
                .Add(StringTable.GetString(305087397), New CatalogField(StringTable.GetString(305087397), StringTable.GetString(305100018), ValueKind.Text, Me, False))
                .Add(StringTable.GetString(305087019), New CatalogField(StringTable.GetString(305087019), StringTable.GetString(305099997), ValueKind.Text, Me, False))
                .Add(StringTable.GetString(305087034), New CatalogField(StringTable.GetString(305087034), StringTable.GetString(305099942), ValueKind.Text, Me, False))
                .Add(StringTable.GetString(305087416), New CatalogField(StringTable.GetString(305087416), StringTable.GetString(305099913), ValueKind.Text, Me, False))
                .Add(StringTable.GetString(305087487), New CatalogField(StringTable.GetString(305087487), StringTable.GetString(305099920), ValueKind.Text, Me, False))
                .Add(StringTable.GetString(305087002), New CatalogField(StringTable.GetString(305087002), StringTable.GetString(305099899), ValueKind.Text, Me, False))
                .Add(StringTable.GetString(305087390), New CatalogField(StringTable.GetString(305087390), StringTable.GetString(305099852), ValueKind.Text, Me, False))
                .Add(StringTable.GetString(305087470), New CatalogField(StringTable.GetString(305087470), StringTable.GetString(305099869), ValueKind.Text, Me, False))
                .Add(StringTable.GetString(305087368), New CatalogField(StringTable.GetString(305087368), StringTable.GetString(305099822), ValueKind.Text, Me, False))
                .Add(StringTable.GetString(305087306), New CatalogField(StringTable.GetString(305087306), StringTable.GetString(305099837), ValueKind.Text, Me, False))
                ' This field's value is the record's rate count, and its name string also serves
                ' as the rate category in ResolveValue.
                .Item(StringTable.GetString(305087306)).IsUnique = True
                .Add(StringTable.GetString(305087334), New CatalogField(StringTable.GetString(305087334), StringTable.GetString(305099790), ValueKind.Text, Me, False))
                .Add(StringTable.GetString(305087381), New CatalogField(StringTable.GetString(305087381), StringTable.GetString(305099803), ValueKind.Text, Me, False))
                .Add(StringTable.GetString(305089689), New CatalogField(StringTable.GetString(305089689), StringTable.GetString(305100264), ValueKind.Text, Me, False))
                .Add(StringTable.GetString(305089641), New CatalogField(StringTable.GetString(305089641), StringTable.GetString(305100281), ValueKind.Text, Me, False))
                .Add(StringTable.GetString(305089658), New CatalogField(StringTable.GetString(305089658), StringTable.GetString(305100234), ValueKind.Text, Me, False))
            End With
            SecondaryFields = New Dictionary(Of String, CatalogField)
            ' Six rate fields, which GetValue reads from the current rate.
            With SecondaryFields
                .Add(StringTable.GetString(305089151), New CatalogField(StringTable.GetString(305089151), StringTable.GetString(305100207), ValueKind.Text, Me, False))
                .Add(StringTable.GetString(305089103), New CatalogField(StringTable.GetString(305089103), StringTable.GetString(305100222), ValueKind.Text, Me, False))
                .Add(StringTable.GetString(305089117), New CatalogField(StringTable.GetString(305089117), StringTable.GetString(305100169), ValueKind.Text, Me, False))
                .Add(StringTable.GetString(305089059), New CatalogField(StringTable.GetString(305089059), StringTable.GetString(305100176), ValueKind.Text, Me, False))
                .Add(StringTable.GetString(305089039), New CatalogField(StringTable.GetString(305089039), StringTable.GetString(305100129), ValueKind.Text, Me, False))
                .Add(StringTable.GetString(305089052), New CatalogField(StringTable.GetString(305089052), StringTable.GetString(305100146), ValueKind.Text, Me, False))
            End With
        End Sub

        ''' <summary>
        ''' Leaves every field set and Nodes Nothing, so code reading them on such an instance must
        ''' check for Nothing first.
        ''' </summary>
        Public Sub New(ByVal source As AcquisitionResult.Record)
        End Sub

        ''' <summary>
        ''' A field of the catalog: a system field reads its value from the owner's current record
        ''' or rate, while a user tag builds its value from its own text and its linked fields.
        ''' </summary>
        Public NotInheritable Class CatalogField
            Public Name As String
            Public Caption As String
            Public Kind As ValueKind
            Public IsKey As Boolean
            Public MinLength As Integer
            Public MaxLength As Integer
            Public IsHidden As Boolean
            Public IsReadOnly As Boolean
            Public IsUnique As Boolean
            Public DefaultValue As String
            Public Hint As String
            Public IsNullable As Boolean
            Public Options As List(Of FieldOption)
            Public Children As Dictionary(Of String, CatalogField)
            Public Owner As SourceCatalog

            ''' <summary>
            ''' Options starts empty; Children stays Nothing until AddLink.
            ''' </summary>
            Public Sub New(ByVal fieldName As String, ByVal captionText As String, ByVal fieldKind As ValueKind, ByVal catalog As SourceCatalog, ByVal primary As Boolean)
                Name = fieldName
                IsKey = primary
                Caption = captionText
                Kind = fieldKind
                Owner = catalog
                Options = New List(Of FieldOption)
            End Sub

            ''' <summary>
            ''' Caption stays Nothing with this constructor.
            ''' </summary>
            Public Sub New(ByVal fieldName As String, ByVal fieldKind As ValueKind, ByVal catalog As SourceCatalog, ByVal primary As Boolean)
                Name = fieldName
                IsKey = primary
                Kind = fieldKind
                Owner = catalog
                Options = New List(Of FieldOption)
            End Sub

            ''' <summary>
            ''' Cached result of GetExtraValue; Nothing means it has not yet been computed for the
            ''' current record.
            ''' </summary>
            Private _value As String

            ''' <summary>
            ''' Links a field that this tag's match or separator text refers to; the key is the
            ''' reference as it stands in that text.
            ''' </summary>
            Public Sub AddLink(ByVal key As String, ByVal field As CatalogField)
                ' Created on the first link; a second link with the same key replaces the first.
                If Children Is Nothing Then Children = New Dictionary(Of String, CatalogField)
                Children(key) = field
            End Sub

            ''' <summary>
            ''' The value of a system field in the owner's current record: PrimaryFields read the
            ''' record, SecondaryFields its current rate. The field name while no record is loaded.
            ''' </summary>
            Public Function GetValue() As String
                Dim record As AcquisitionResult.Record = Owner.GetCurrentRecord()
                ' With no record loaded, even rate field names come back as themselves.
                If record Is Nothing Then Return Name
                Select Case Name
                    Case StringTable.GetString(305087454) : Return record.GetNick()
                    Case StringTable.GetString(305087443) : Return record.GetSendDate()
                    Case StringTable.GetString(305086982) : Return record.GetTitle()
                    Case StringTable.GetString(305087397) : Return record.GetPicUrl()
                    Case StringTable.GetString(305087019) : Return record.GetPicAddress()
                    Case StringTable.GetString(305087034) : Return record.GetLitPicAddress()
                    Case StringTable.GetString(305087416) : Return record.GetPicFtpUrl()
                    Case StringTable.GetString(305087487) : Return record.GetLink()
                    Case StringTable.GetString(305087002) : Return CStr(record.GetPrice())
                    Case StringTable.GetString(305087390) : Return record.GetId()
                    Case StringTable.GetString(305087470) : Return record.GetSynopsis()
                    Case StringTable.GetString(305087368) : Return record.GetTag()
                    ' A record whose Rates is Nothing counts as 0.
                    Case StringTable.GetString(305087306) : Return CStr(If(record.Rates Is Nothing, 0, record.Rates.Count))
                    Case StringTable.GetString(305087334) : Return record.GetShopNick()
                    Case StringTable.GetString(305087381) : Return record.GetShopLink()
                    Case StringTable.GetString(305089689) : Return record.GetShopTitle()
                    Case StringTable.GetString(305089641) : Return record.GetShopDesc()
                    Case StringTable.GetString(305089658) : Return record.GetShopPicPath()
                End Select
                ' Reached only when Name matches none of the record fields above.
                Dim rate As AcquisitionResult.Rate = Owner.GetCurrentRate()
                If rate Is Nothing Then Return String.Empty
                Select Case Name
                    Case StringTable.GetString(305089151) : Return rate.Nick
                    Case StringTable.GetString(305089103) : Return rate.Score
                    Case StringTable.GetString(305089117) : Return rate.Content
                    Case StringTable.GetString(305089059) : Return rate.Date
                    Case StringTable.GetString(305089039) : Return rate.Reply
                    Case StringTable.GetString(305089052) : Return rate.ReplyDate
                End Select
                ' A name found in neither set gives an empty string.
                Return String.Empty
            End Function

            ''' <summary>
            ''' The value of a user tag (ExtraFields) for the current record: a number tag gives its
            ''' number, any other tag its match text (IsNullable) or separator text with each linked
            ''' reference replaced by the linked field's value. It is kept until ResetValue, and a
            ''' tag that refers to itself sees an empty value.
            ''' </summary>
            Public Function GetExtraValue() As String
                If _value Is Nothing Then
                    ' Set before links are resolved, so a tag reached again through its own links,
                    ' directly or through a cycle, gets an empty string instead of recursing
                    ' without end.
                    _value = String.Empty
                    ' A 数值 tag with MinLength 3 yields "3"; a text tag uses Hint when IsNullable
                    ' is set, otherwise DefaultValue.
                    Dim text As String = If(Kind = ValueKind.数值, CStr(MinLength), If(IsNullable, Hint, DefaultValue))
                    If text Is Nothing Then text = String.Empty
                    If Children IsNot Nothing Then
                        For Each link As KeyValuePair(Of String, CatalogField) In Children
                            ' Each link key is replaced in turn, case-sensitively and at every
                            ' occurrence: text "P-K" with a link "K" whose field gives "7" becomes
                            ' "P-7". A linked user tag gives its cached value, and any other field
                            ' gives its system value.
                            text = text.Replace(link.Key, If(Owner.ExtraFields.ContainsValue(link.Value), link.Value.GetExtraValue(), link.Value.GetValue()))
                        Next
                    End If
                    _value = text
                End If
                Return _value
            End Function

            Public Sub ResetValue()
                ' Must run for each user tag when the current record changes; otherwise
                ' GetExtraValue keeps returning the value computed for the earlier record.
                _value = Nothing
            End Sub

            ''' <summary>
            ''' Key/text pair for a choice offered for a field.
            ''' </summary>
            Public NotInheritable Class FieldOption
                Public Key As String
                Public Text As String

                Public Sub New(ByVal optionKey As String, ByVal optionText As String)
                    Key = optionKey
                    Text = optionText
                End Sub
            End Class
        End Class

        ''' <summary>
        ''' An entry of the catalog tree: a named node that maps columns (OpenTags) to values
        ''' (CloseTags) in the table named by Url. It links to its parent, siblings and children,
        ''' and keeps the rows its last query fetched.
        ''' </summary>
        Public NotInheritable Class CatalogNode
            Public Enum EntryKind
                None
                TagList
                Html
                Text
                提取行
                提取列
                标签
                Field
                Table
                View
                Group
                RecordSet
                RateSet
                Value
                Attribute
            End Enum

            Public Depth As Integer
            Public Owner As SourceCatalog
            Public Name As String
            Public Children As Dictionary(Of String, CatalogNode)
            Public Parent As CatalogNode
            Public PreviousSibling As CatalogNode
            Public NextSibling As CatalogNode
            Public Kind As EntryKind
            Public Label As String
            Public Fields As Dictionary(Of String, CatalogField)
            Public Field As CatalogField
            Public Url As String
            ''' <summary>
            ''' OpenTags(i) is the column for CloseTags(i); the two lists must stay the same length,
            ''' because GetQuery and GetDisplayText index them together.
            ''' </summary>
            Public OpenTags As List(Of String)
            Public CloseTags As List(Of String)
            Public FirstChild As CatalogNode
            Public LastChild As CatalogNode
            Public IsLeaf As Boolean

            ''' <summary>
            ''' Tag lists and Children start empty, and Kind stays None.
            ''' </summary>
            Public Sub New(ByVal catalog As SourceCatalog, ByVal entryName As String)
                OpenTags = New List(Of String)
                CloseTags = New List(Of String)
                Children = New Dictionary(Of String, CatalogNode)
                Name = entryName
                Owner = catalog
            End Sub

            Public Sub New(ByVal catalog As SourceCatalog, ByVal entryName As String, ByVal address As String)
                OpenTags = New List(Of String)
                CloseTags = New List(Of String)
                Children = New Dictionary(Of String, CatalogNode)
                Name = entryName
                Url = address
                Owner = catalog
            End Sub

            Public Sub New(ByVal catalog As SourceCatalog, ByVal entryName As String, ByVal address As String, ByVal openTag As String, ByVal closeTag As String)
                OpenTags = New List(Of String)
                CloseTags = New List(Of String)
                Children = New Dictionary(Of String, CatalogNode)
                Name = entryName
                ' The column is wrapped in one delimiter string and the value in another, the same
                ' wrapping AddTag uses.
                OpenTags.Add(StringTable.GetString(305089533) & openTag & StringTable.GetString(305089533))
                CloseTags.Add(StringTable.GetString(305089244) & closeTag & StringTable.GetString(305089244))
                Url = address
                Owner = catalog
            End Sub

            ''' <summary>
            ''' The only constructor that sets Kind, to Field, so that Label is shown in the tree
            ''' instead of Name.
            ''' </summary>
            Public Sub New(ByVal catalog As SourceCatalog, ByVal entryName As String, ByVal address As String, ByVal labelText As String, ByVal entryField As CatalogField)
                OpenTags = New List(Of String)
                CloseTags = New List(Of String)
                Children = New Dictionary(Of String, CatalogNode)
                Name = entryName
                Url = address
                Label = labelText
                Kind = EntryKind.Field
                Owner = catalog
                Field = entryField
            End Sub

            ''' <summary>
            ''' Rows from the last query of this entry; other entries read column values from its
            ''' first row in ResolveValue.
            ''' </summary>
            Private _table As DataTable

            ''' <summary>
            ''' Adds a column and its value, wrapped the way the constructor wraps them.
            ''' </summary>
            Public Sub AddTag(ByVal tag As String, ByVal value As String)
                ' Adds to both lists together so OpenTags and CloseTags stay in step.
                OpenTags.Add(StringTable.GetString(305089533) & tag & StringTable.GetString(305089533))
                CloseTags.Add(StringTable.GetString(305089244) & value & StringTable.GetString(305089244))
            End Sub

            ''' <summary>
            ''' Keeps a field that this entry's tag text refers to, under the reference text.
            ''' </summary>
            Public Sub AddTag(ByVal key As String, ByVal linked As CatalogField)
                ' Links go to Fields only; GetQuery and GetDisplayText do not read it.
                If Fields Is Nothing Then Fields = New Dictionary(Of String, CatalogField)
                Fields(key) = linked
            End Sub

            ''' <summary>
            ''' The rows the last query of this entry returned; later entries read their values.
            ''' </summary>
            Public Sub SetTable(ByVal table As DataTable)
                _table = table
            End Sub

            ''' <summary>
            ''' The SQL of this entry for the table named in Url: Value and Attribute entries look a
            ''' row up (SELECT ... WHERE column=value AND ...), the others insert one row. Values are
            ''' resolved for the current record (ResolveValue) unless forDisplay is True. Empty
            ''' when the entry has no columns. The callers run it as text, so values are escaped the
            ''' way the uploaders escape them.
            ''' </summary>
            Public Function GetQuery(Optional ByVal forDisplay As Boolean = False) As String
                ' Values are taken from CloseTags in order, so values(i) pairs with OpenTags(i).
                If OpenTags.Count = 0 Then Return String.Empty
                Dim values As New List(Of String)
                For Each value As String In CloseTags
                    values.Add(If(forDisplay, value, ResolveValue(value)))
                Next
                ' Url is wrapped the same way as the column names.
                Dim table As String = StringTable.GetString(305089533) & Url & StringTable.GetString(305089533)
                ' With columns c1, c2, values v1, v2 and table t (wrapping left out), a Value
                ' entry gives "SELECT * FROM t WHERE c1=v1 AND c2=v2".
                If Kind = EntryKind.Value OrElse Kind = EntryKind.Attribute Then
                    Dim conditions As New List(Of String)
                    For i As Integer = 0 To OpenTags.Count - 1
                        conditions.Add(OpenTags(i) & "=" & values(i))
                    Next
                    Return "SELECT * FROM " & table & " WHERE " & Join(conditions.ToArray(), " AND ")
                End If
                ' Every other kind, None included, gives "INSERT INTO t (c1,c2) VALUES (v1,v2)".
                Return "INSERT INTO " & table & " (" & Join(OpenTags.ToArray(), ",") & ") VALUES (" & Join(values.ToArray(), ",") & ")"
            End Function

            ''' <summary>
            ''' The tree text: the name (a Field entry shows its label; the tree adds the name),
            ''' then each column with its value, as stored when forDisplay is True, otherwise as it
            ''' is for the current record.
            ''' </summary>
            Public Function GetDisplayText(ByVal forDisplay As Boolean) As String
                Dim text As String = If(Kind = EntryKind.Field, Label, Name)
                Dim pairs As New List(Of String)
                For i As Integer = 0 To OpenTags.Count - 1
                    pairs.Add(OpenTags(i) & "=" & If(forDisplay, CloseTags(i), ResolveValue(CloseTags(i))))
                Next
                ' With no columns, the text is just the label or the name.
                If pairs.Count > 0 Then text &= " " & Join(pairs.ToArray(), ", ")
                Return text
            End Function

            ''' <summary>
            ''' A stored value 'category.field' (as the drop on the field tree stores it) becomes
            ''' the quoted, escaped value of that field: a system field, a user tag or a rate field
            ''' by its category, or a column of the row another entry last fetched. Any other value
            ''' is kept as written.
            ''' </summary>
            Private Function ResolveValue(ByVal value As String) As String
                ' Values are stored wrapped in this delimiter by the constructor and AddTag, so it
                ' is stripped before the reference is read; a value too short to hold two
                ' delimiters is used as it stands.
                Dim quote As String = StringTable.GetString(305089244)
                Dim reference As String = value
                If reference.Length >= 2 * quote.Length AndAlso reference.StartsWith(quote) AndAlso reference.EndsWith(quote) Then reference = reference.Substring(quote.Length, reference.Length - 2 * quote.Length)
                Dim separator As String = StringTable.GetString(305094370)
                Dim at As Integer = reference.IndexOf(separator)
                ' A value with no separator, or one that starts with it, is not a reference and is
                ' returned unchanged.
                If at <= 0 Then Return value
                ' The split happens at the first separator only: "A<sep>B<sep>C" gives category
                ' "A" and name "B<sep>C".
                Dim category As String = reference.Substring(0, at)
                Dim name As String = reference.Substring(at + separator.Length)
                Dim result As String = Nothing
                Select Case category
                    Case StringTable.GetString(305089435)
                        If Owner.PrimaryFields.ContainsKey(name) Then result = Owner.PrimaryFields(name).GetValue()
                    Case StringTable.GetString(305089381)
                        If Owner.ExtraFields.ContainsKey(name) Then result = Owner.ExtraFields(name).GetExtraValue()
                    ' The rate category uses the same string as the rate-count field's name.
                    Case StringTable.GetString(305087306)
                        If Owner.SecondaryFields.ContainsKey(name) Then result = Owner.SecondaryFields(name).GetValue()
                    Case Else
                        ' Any other category is taken as the name of another entry, which
                        ' FindEntry looks up in Owner.Nodes; only the first row of that entry's
                        ' last fetched table is read, and an entry that has fetched nothing leaves
                        ' the value unchanged.
                        Dim source As CatalogNode = FindEntry(Owner.Nodes, category)
                        If source IsNot Nothing AndAlso source._table IsNot Nothing AndAlso source._table.Rows.Count > 0 AndAlso source._table.Columns.Contains(name) Then result = Convert.ToString(source._table.Rows(0)(name))
                End Select
                ' Unknown fields or columns keep the stored value as written, delimiters included.
                If result Is Nothing Then Return value
                ' Two replacements escape the field value, and every delimiter inside it is
                ' replaced, before the value is wrapped in the delimiter again.
                Return quote & result.Replace(StringTable.GetString(305093644), StringTable.GetString(305088009)).Replace(quote, StringTable.GetString(305089236)) & quote
            End Function
        End Class

        Partial Public NotInheritable Class CatalogBinding
            ''' <summary>
            ''' Copy of the source dictionary's pairs, in its enumeration order.
            ''' </summary>
            Public Entries As List(Of KeyValuePair(Of String, CatalogNode))
            Public Database As ApplicationData.DataBaseInfo
            Public CurrentNode As CatalogNode
            ''' <summary>
            ''' Index path to CurrentNode; it starts as [0], the first entry.
            ''' </summary>
            Public PathIndices As List(Of Integer)
            Public TreeNodes As TreeNodeCollection
            Public Level As Integer
            Private _isBuilt As Boolean
            Private _nodeCount As Integer
            Private _stoppedHandler As ChangedHandler
            Private _callback As CompletedHandler

            ''' <summary>
            ''' source must hold at least one entry: with Nothing or an empty dictionary, Entries(0)
            ''' throws ArgumentOutOfRangeException. nodes is optional and may stay Nothing.
            ''' </summary>
            Public Sub New(ByVal source As Dictionary(Of String, CatalogNode), ByVal databaseInfo As ApplicationData.DataBaseInfo, Optional ByVal nodes As TreeNodeCollection = Nothing)
                Entries = New List(Of KeyValuePair(Of String, CatalogNode))
                If source IsNot Nothing Then
                    For Each pair As KeyValuePair(Of String, CatalogNode) In source
                        Entries.Add(pair)
                    Next
                End If
                CurrentNode = Entries(0).Value
                PathIndices = New List(Of Integer)
                PathIndices.Add(0)
                Database = databaseInfo
                TreeNodes = nodes
            End Sub

            ''' <summary>
            ''' Reports _isBuilt; the constructor does not set it, so a new binding reports False.
            ''' </summary>
            Public Function IsBuilt() As Boolean
                Return _isBuilt
            End Function
        End Class
    End Class
#End Region

End Module
