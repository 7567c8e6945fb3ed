' Post-processes a batch of acquired product records in place. Each record is checked against a
' remote lookup, can get keyword image markup in its synopsis and tags from a named tag list, can
' have words substituted in its title and synopsis, and can have rate data fetched for its item. A
' record that fails a check is flagged, added to the result's error list and skipped for every
' later step. FetchFirstMatch and ContainsMatch both request a page with the cookie set from
' CreateCookies and scan the returned HTML with regular expressions. Progress is posted to
' AppendLog on the main form through BeginInvoke, so the list box is updated on the UI thread
' while the loop runs elsewhere.
Imports SharpICTCLAS
Imports System.Text.RegularExpressions
Imports System.Web
Imports 淘客采集大师.Runing.ApplicationData
Imports System.Net
Imports System.Runtime.InteropServices
Partial Public Module Runing

#Region "向客户指定数据源发起采集"
    ''' <summary>
    ''' Works by index so each log line can report how many records remain as Count - I; with 10
    ''' records, at I = 3 the log says 7 remain. A failed record stays in Records and is also added
    ''' to ErrRecords, so the loop never changes the collection and its indices stay valid.
    ''' </summary>
    Public Sub FilterAndRewriteRecords(ByVal result As AcquisitionResult)
        For I As Integer = 0 To result.Records.Count - 1
            Dim checkUrl As String = String.Empty
            Dim link As String = String.Empty
            Dim exists As Boolean = True
            Try
                ' A record without an id is rejected only when the task limits itself to shopping
                ' items. Otherwise it skips the lookup and still goes through the tag and rewrite
                ' steps.
                If result.Records(I).GetId().Length = 0 AndAlso result.Task.GetOnlyShopping() Then
                    result.Records(I).SetAcquisitionInfo(AcquisitionResult.AcquisitionErrInfo.不符合过滤条件)
                    result.ErrRecords.Add(result.Records(I))
                    Continue For
                End If
                If result.Records(I).GetId().Length > 0 Then
                    ' The lookup URL is the upload rule's pid followed by the record title, passed
                    ' through UrlEncodeText. An empty return counts as a failed record.
                    checkUrl = UrlEncodeText("" & result.UploadRule.GetPid() & "" & result.Records(I).GetTitle(), String.Empty)
                    If checkUrl.Length = 0 Then
                        result.Records(I).SetAcquisitionInfo(AcquisitionResult.AcquisitionErrInfo.不符合过滤条件)
                        result.ErrRecords.Add(result.Records(I))
                        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {Date.Now & " 解析爬虫" & result.Task.Line & " 失败,详细：当前产品的ID：" & result.Records(I).GetId() & " 剩余" & result.Records.Count - I & "个解析"})
                        ' Jumps to the EndFor label just before Next, so all later steps are
                        ' skipped for this record, the same as the Continue For above.
                        GoTo EndFor
                    Else
                        ' There are two lookup modes. When this flag is set, the page only has to
                        ' contain an entry for the id. Otherwise, the code text inside that entry
                        ' becomes the record's link.
                        If result.UploadRule.GetIsTDJPid() Then
                            exists = ContainsMatch(checkUrl, result.Records(I).GetId())
                            If exists = False Then
                                result.Records(I).SetAcquisitionInfo(AcquisitionResult.AcquisitionErrInfo.不符合过滤条件)
                                result.ErrRecords.Add(result.Records(I))
                                GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {Date.Now & " 解析爬虫" & result.Task.Line & " 失败,详细：数据有重复，标题：" & result.Records(I).GetId() & " 剩余" & result.Records.Count - I & "个解析"})
                                GoTo EndFor
                            End If
                        Else
                            link = FetchFirstMatch(checkUrl, result.Records(I).GetId())
                            If link.Length = 0 Then
                                result.Records(I).SetAcquisitionInfo(AcquisitionResult.AcquisitionErrInfo.不符合过滤条件)
                                result.ErrRecords.Add(result.Records(I))
                                GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {Date.Now & " 解析爬虫" & result.Task.Line & " 失败,详细：当前产品的ID：" & result.Records(I).GetId() & " 剩余" & result.Records.Count - I & "个解析"})
                                GoTo EndFor
                            Else
                                result.Records(I).SetLink(link)
                                GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {Date.Now & " 解析爬虫" & result.Task.Line & " 成功,详细：标题:" & result.Records(I).GetId() & " 剩余" & result.Records.Count - I & "个解析"})
                            End If
                        End If
                    End If
                End If
                ' A non-empty key-link table name selects a dictionary from AppData. Any failure
                ' here, such as an unknown table name, is swallowed and the record moves on.
                If result.UploadRule.GetKeyLinkTable().Length > 0 Then
                    Try
                        Dim record As AcquisitionResult.Record = result.Records(I)
                        Dim synopsis As String = record.GetSynopsis()
                        ' The synopsis is passed ByRef as a local copy, so it must be written back
                        ' with SetSynopsis afterwards.
                        ReplaceSpinTokens(result.UploadRule.GetKeyLinkTable(), synopsis)
                        record.SetSynopsis(synopsis)
                    Catch ex As Exception

                    End Try


                End If
                ' Tags are generated only when the rule names a tag list and the record has no tag
                ' yet. Because of short-circuiting, GetTag().Length is only read when the tag is
                ' not Nothing.
                If (result.UploadRule.GetTagList().Length > 0 AndAlso result.Records(I).GetTag() Is Nothing) OrElse (result.UploadRule.GetTagList().Length > 0 AndAlso result.Records(I).GetTag().Length = 0) Then
                    Try
                        result.Records(I).SetTag(PickRandomTags(result.Records(I)))
                    Catch ex As Exception

                    End Try


                End If
                If result.UploadRule.GetRewriteTitle() Then
                    ' Randomize reseeds VB's Rnd from the system timer.
                    Randomize()
                    Try
                        ' The title is segmented into words. Any word that is a key in the keyword
                        ' groups is swapped for that group's replacement, and the words are
                        ' rejoined with no separator. A Nothing result leaves the title as it was.
                        Dim words() As String = AppData.Segment(result.Records(I).GetTitle())
                        If Not words Is Nothing Then
                            For j As Integer = 0 To UBound(words)
                                If AppData.GetKeywordGroups().ContainsKey(words(j)) Then
                                    words(j) = AppData.GetKeywordGroups()(words(j)).GetReplacement()
                                End If
                            Next
                            result.Records(I).SetTitle(Join(words, String.Empty))
                        End If
                    Catch ex As Exception
                    End Try
                End If
                If result.UploadRule.GetRewriteContent() Then
                    Randomize()
                    Try
                        ' This runs after the key-link step, so any img markup inserted earlier is
                        ' segmented and may be substituted too.
                        Dim words() As String = AppData.Segment(result.Records(I).GetSynopsis())
                        If Not words Is Nothing Then
                            For j As Integer = 0 To UBound(words)
                                If AppData.GetKeywordGroups().ContainsKey(words(j)) Then
                                    words(j) = AppData.GetKeywordGroups()(words(j)).GetReplacement()
                                End If
                            Next
                            result.Records(I).SetSynopsis(Join(words, String.Empty))
                        End If
                    Catch ex As Exception
                    End Try
                End If
                ' Rate analysis runs only when the task's rate page count is positive and the
                ' record has an id.
                If result.Task.GetRatePage() > 0 AndAlso result.Records(I).GetId().Length > 0 Then
                    GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {Date.Now & " 解析爬虫" & result.Task.Line & " 爬虫开始分析内容「" & result.Records(I).GetId() & "」相似度"})
                    ' An empty user id means the source returned nothing, so the analysis is
                    ' skipped and only a log line is written.
                    Dim userId As String = GetItemInitIdOfItem(result.Records(I).GetId())

                    If userId.Length > 0 Then
                        result.Records(I).Rates = ParseRates(userId, result.Records(I).GetId(), result.Task, result.Task.GetRatePage())
                        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {Date.Now & " 解析爬虫" & result.Task.Line & " 爬虫分析完毕！整理出重复数据" & result.Records(I).Rates.Count & "条"})
                    Else
                        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {Date.Now & " 解析爬虫" & result.Task.Line & " 爬虫没有从目标数据源中拿到数据:「" & result.Records(I).GetId() & "」相似度分析没有进行"})
                    End If
                End If
            Catch ex As Exception
                ' Exceptions from the lookup or rate steps land here and flag the record. Tag and
                ' rewrite failures are caught by their own Try blocks and never reach this
                ' handler.
                result.Records(I).SetAcquisitionInfo(AcquisitionResult.AcquisitionErrInfo.不符合过滤条件)
                result.ErrRecords.Add(result.Records(I))
            End Try
EndFor:
        Next
    End Sub
#End Region

    ''' <summary>
    ''' Finds an &lt;id&gt; element equal to the id, optionally followed by a
    ''' &lt;code&gt;…&lt;/code&gt;&lt;pubDate&gt;…&lt;/pubDate&gt; block, and then " &lt;body&gt;".
    ''' Group 1 is that optional block, so an id match without it returns empty. Singleline lets the
    ''' greedy .* cross newlines, so the block can stretch to the last matching tags.
    ''' </summary>
    Public Function FetchFirstMatch(ByVal url As String, ByVal id As String) As String
        Dim html As String = GetHtml(url, CreateCookies(), Nothing, Nothing, True)
        Dim entry As String = Regex.Match(html, "<id>" & id & "</id>(<code>(.*)</code><pubDate>(.*)</pubDate>)? <body>", RegexOptions.Singleline).Groups(1).Value
        If entry.Length = 0 Then
            Return String.Empty
        Else
            ' Without Singleline, the code text is captured from <code> to the last </code> on the
            ' same line.
            Dim code As String = Regex.Match(entry, "<code>(.*)</code>").Groups(1).Value
            If code.Length = 0 Then
                Return String.Empty
            Else
                Return code
            End If

        End If
    End Function
    ''' <summary>
    ''' 判定信息是否存在
    ''' </summary>
    Public Function ContainsMatch(ByVal url As String, ByVal id As String) As Boolean
        ' Without Singleline, '.' does not match a newline, so the result is True only when the id
        ' element and a </body> appear on one line.
        Dim html As String = GetHtml(url, CreateCookies(), Nothing, Nothing, True)
        Dim found As String = Regex.Match(html, "<id>" & id & "</id>.*</body>").Value
        If found.Length > 0 Then
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Builds a new container on every call, holding eight cookies for shop.example. Seven have
    ''' empty values and the last carries a session id.
    ''' </summary>
    Public Function CreateCookies() As CookieContainer
        Dim cookie As System.Net.Cookie
        Dim cookies As New CookieContainer
        cookie = New System.Net.Cookie("rtime", "")
        cookie.Domain = "shop.example"
        cookies.Add(cookie)
        cookie = New System.Net.Cookie("ltime", "")
        cookie.Domain = "shop.example"
        cookies.Add(cookie)
        cookie = New System.Net.Cookie("cnzz_eid", "")
        cookie.Domain = "shop.example"
        cookies.Add(cookie)
        cookie = New System.Net.Cookie("ASPSESSIONIDQQSRCACQ", "")
        cookie.Domain = "shop.example"
        cookies.Add(cookie)
        cookie = New System.Net.Cookie("ASPSESSIONIDSQQSTDSQ", "")
        cookie.Domain = "shop.example"
        cookies.Add(cookie)
        cookie = New System.Net.Cookie("ASPSESSIONIDQQRSRCBQ", "")
        cookie.Domain = "shop.example"
        cookies.Add(cookie)
        cookie = New System.Net.Cookie("ASPSESSIONIDQSTSTAAQ", "")
        cookie.Domain = "shop.example"
        cookies.Add(cookie)
        cookie = New System.Net.Cookie("PHPSESSID", "YOUR_SESSION_ID")
        cookie.Domain = "shop.example"
        cookies.Add(cookie)
        Return cookies
    End Function
    ''' <summary>
    ''' Runs on the UI thread through BeginInvoke. Once the list passes 10000 items it is cleared
    ''' before adding, which caps its size. With auto-scroll on, setting TopIndex to the last item
    ''' keeps the newest line visible.
    ''' </summary>
    Public Sub AppendLog(ByVal msg As String)
        If GetTaskLogListBox().Items.Count > 10000 Then GetTaskLogListBox().Items.Clear()

        GetTaskLogListBox().Items.Add(msg)
        If GetLogAutoScrollCheckBox().Checked Then ' 滚屏
            GetTaskLogListBox().TopIndex = GetTaskLogListBox().Items.Count - 1
        End If
    End Sub

    ''' <summary>
    ''' The source text is the first 30 characters of the synopsis when the rule's tag-from-synopsis
    ''' setting is positive and the title is empty; otherwise it is the title.
    ''' </summary>
    Private Function PickRandomTags(ByVal record As AcquisitionResult.Record) As String
        Dim result As String
        Dim text As String
        Dim listName As String = record.GetResult().UploadRule.GetTagList()
        If record.GetResult().UploadRule.GetTagFromSynopsis() > 0 AndAlso record.GetTitle().Length = 0 Then
            text = If(record.GetSynopsis().Length > 30, record.GetSynopsis().Substring(0, 30), record.GetSynopsis())
        Else
            text = record.GetTitle()
        End If
        ' Looking up an unknown list name throws, and the caller's Try catches it. Each list word
        ' found in the text is stored trimmed, skipping duplicates and blanks. The Contains test
        ' uses the untrimmed word, so surrounding spaces must also appear in the text for a match.
        Dim words() As String = AppData.GetTagLists()(listName).ToArray()
        Dim found As New List(Of String)
        For i As Integer = 0 To UBound(words)
            If text.Contains(words(i)) Then
                If Not found.Contains(words(i).Trim()) AndAlso words(i).Trim().Length > 0 Then
                    found.Add(words(i).Trim())
                End If
            End If
        Next
        ' With more than five matches, five distinct tags are picked at random, each pick removed
        ' so it cannot repeat. With five or fewer, all matches are kept in list order. Each chosen
        ' tag is added to the result's Tags with count 1 and returned joined with no separator.
        If found.Count > 5 Then
            Dim picked As New List(Of String)
            Randomize()
            For n As Byte = 0 To 4
                ' The formula reduces to Int(Count * Rnd()), which stays in 0..Count-1 because Rnd
                ' is below 1; for example, Count 8 and Rnd 0.9 give index 7.
                Dim index As Integer = CInt(Int((found.Count - 1 - 0 + 1) * Rnd() + 0))
                picked.Add(found(index))
                found.RemoveAt(index)
            Next
            For j As Integer = 0 To picked.Count - 1
                record.GetResult().Tags.AddTag(picked(j), 1)
            Next
            result = Join(picked.ToArray(), "")
        Else
            For j As Integer = 0 To found.Count - 1
                record.GetResult().Tags.AddTag(found(j), 1)
            Next
            result = Join(found.ToArray(), "")
        End If
        Return result
    End Function

    ''' <summary>
    ''' For each key found in the text, every occurrence is replaced by an img tag with the key as
    ''' src and the value as alt. Later keys are searched in text that already holds earlier tags,
    ''' so a key contained in an earlier key is also replaced inside that src.
    ''' </summary>
    Private Sub ReplaceSpinTokens(ByVal ruleid As String, ByRef text As String)
        Dim table As Dictionary(Of String, String) = AppData.GetKeyLinkTables()(ruleid)
        For Each pair As KeyValuePair(Of String, String) In table
            If text.Contains(pair.Key) Then
                text = text.Replace(pair.Key, "<img alt=""" & pair.Value & """ src=""" & pair.Key & """ />")
            End If

        Next
    End Sub
End Module
