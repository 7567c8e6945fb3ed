Imports SharpICTCLAS
Imports System.Text.RegularExpressions
Imports System.Web
Imports 淘客采集大师.Runing.ApplicationData
Imports System.Net
Imports System.Runtime.InteropServices
Partial Public Module Runing

#Region "向客户指定数据源发起采集"
    ''' <summary>
    ''' Runs each record through filtering, linking, rewriting, tagging and similarity lookup in
    ''' that order. A rejected record gets a status and is added to ErrRecords but stays in Records.
    ''' Log lines go through BeginInvoke, so they can show up after the loop has moved on. The
    ''' "remaining" figure is Count - I, so the first of 10 records logs 10.
    ''' </summary>
    Public Sub FilterAndRewriteRecords(ByVal acquireresult As AcquisitionResult)
        For I As Integer = 0 To acquireresult.Records.Count - 1
            Dim id As String = String.Empty
            Dim strexist As String = String.Empty
            Dim IsMatch As Boolean = True
            Try
                ' A record with no id is rejected only for shopping-only tasks. Otherwise it skips
                ' the existence checks and is still rewritten and tagged.
                If acquireresult.Records(I).GetId().Length = 0 AndAlso acquireresult.Task.GetOnlyShopping() Then
                    acquireresult.Records(I).SetAcquisitionInfo(AcquisitionResult.AcquisitionErrInfo.不符合过滤条件)
                    acquireresult.ErrRecords.Add(acquireresult.Records(I))
                    Continue For
                End If
                If acquireresult.Records(I).GetId().Length > 0 Then
                    id = UrlEncodeText("" & acquireresult.UploadRule.GetPid() & "" & acquireresult.Records(I).GetTitle(), String.Empty)
                    If id.Length = 0 Then
                        acquireresult.Records(I).SetAcquisitionInfo(AcquisitionResult.AcquisitionErrInfo.不符合过滤条件)
                        acquireresult.ErrRecords.Add(acquireresult.Records(I))
                        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {Date.Now & " 解析爬虫" & acquireresult.Task.Line & " 失败,详细：当前产品的ID：" & acquireresult.Records(I).GetId() & " 剩余" & acquireresult.Records.Count - I & "个解析"})
                        GoTo EndFor
                    Else
                        ' With this setting the record is kept only when the fetched page contains
                        ' its id. Otherwise the code found for its id on the page becomes its
                        ' link.
                        If acquireresult.UploadRule.GetIsTDJPid() Then
                            IsMatch = ContainsMatch(id, acquireresult.Records(I).GetId())
                            If IsMatch = False Then
                                acquireresult.Records(I).SetAcquisitionInfo(AcquisitionResult.AcquisitionErrInfo.不符合过滤条件)
                                acquireresult.ErrRecords.Add(acquireresult.Records(I))
                                GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {Date.Now & " 解析爬虫" & acquireresult.Task.Line & " 失败,详细：数据有重复，标题：" & acquireresult.Records(I).GetId() & " 剩余" & acquireresult.Records.Count - I & "个解析"})
                                GoTo EndFor
                            End If
                        Else
                            strexist = FetchFirstMatch(id, acquireresult.Records(I).GetId())
                            If strexist.Length = 0 Then
                                acquireresult.Records(I).SetAcquisitionInfo(AcquisitionResult.AcquisitionErrInfo.不符合过滤条件)
                                acquireresult.ErrRecords.Add(acquireresult.Records(I))
                                GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {Date.Now & " 解析爬虫" & acquireresult.Task.Line & " 失败,详细：当前产品的ID：" & acquireresult.Records(I).GetId() & " 剩余" & acquireresult.Records.Count - I & "个解析"})
                                GoTo EndFor
                            Else
                                acquireresult.Records(I).SetLink(strexist)
                                GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {Date.Now & " 解析爬虫" & acquireresult.Task.Line & " 成功,详细：标题:" & acquireresult.Records(I).GetId() & " 剩余" & acquireresult.Records.Count - I & "个解析"})
                            End If
                        End If
                    End If
                End If
                If acquireresult.UploadRule.GetCodes().Length > 0 Then
                    ' Any failure, such as an unknown rule id, leaves the synopsis unchanged,
                    ' because SetSynopsis runs only after every replacement has succeeded.
                    Try
                        Dim record As AcquisitionResult.Record = acquireresult.Records(I)
                        Dim synopsis As String = record.GetSynopsis()
                        ReplaceSpinTokens(acquireresult.UploadRule.GetCodes(), synopsis)
                        record.SetSynopsis(synopsis)
                    Catch ex As Exception

                    End Try


                End If
                ' The Is Nothing test comes first, so the Length check never runs on a Nothing
                ' tag. Tags are assigned only when the rule has a tag list and the record has none
                ' yet.
                If (acquireresult.UploadRule.GetTags().Length > 0 AndAlso acquireresult.Records(I).GetTag() Is Nothing) OrElse (acquireresult.UploadRule.GetTags().Length > 0 AndAlso acquireresult.Records(I).GetTag().Length = 0) Then
                    Try
                        acquireresult.Records(I).SetTag(PickRandomTags(acquireresult.Records(I)))
                    Catch ex As Exception

                    End Try


                End If
                If acquireresult.UploadRule.GetTitleKey() Then
                    Randomize()
                    Try
                        ' If Segment returns Nothing, the title is left as it was. The pieces are
                        ' joined back without a separator, so only the replaced words change.
                        Dim ss() As String = AppData.Segment(acquireresult.Records(I).GetTitle())
                        If Not ss Is Nothing Then
                            For j As Integer = 0 To UBound(ss)
                                If AppData.GetReportItems().ContainsKey(ss(j)) Then
                                    ss(j) = AppData.GetReportItems()(ss(j)).GetNewWord()
                                End If
                            Next
                            acquireresult.Records(I).SetTitle(Join(ss, String.Empty))
                        End If
                    Catch ex As Exception
                    End Try
                End If
                If acquireresult.UploadRule.GetContentKey() Then
                    Randomize()
                    Try
                        Dim ss() As String = AppData.Segment(acquireresult.Records(I).GetSynopsis())
                        If Not ss Is Nothing Then
                            For j As Integer = 0 To UBound(ss)
                                If AppData.GetReportItems().ContainsKey(ss(j)) Then
                                    ss(j) = AppData.GetReportItems()(ss(j)).GetNewWord()
                                End If
                            Next
                            acquireresult.Records(I).SetSynopsis(Join(ss, String.Empty))
                        End If
                    Catch ex As Exception
                    End Try
                End If
                ' This step runs after the title and synopsis have been rewritten. A record
                ' without an id never gets rates.
                If acquireresult.Task.GetRatePage() > 0 AndAlso acquireresult.Records(I).GetId().Length > 0 Then
                    GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {Date.Now & " 解析爬虫" & acquireresult.Task.Line & " 爬虫开始分析内容「" & acquireresult.Records(I).GetId() & "」相似度"})
                    Dim Productxml As String = GetRegexValueFromUrl(acquireresult.Records(I).GetId())

                    If Productxml.Length > 0 Then
                        acquireresult.Records(I).Rates = ParseRates(Productxml, acquireresult.Records(I).GetId(), acquireresult.Task, acquireresult.Task.GetRatePage())
                        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {Date.Now & " 解析爬虫" & acquireresult.Task.Line & " 爬虫分析完毕！整理出重复数据" & acquireresult.Records(I).Rates.Count & "条"})
                    Else
                        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {Date.Now & " 解析爬虫" & acquireresult.Task.Line & " 爬虫没有从目标数据源中拿到数据:「" & acquireresult.Records(I).GetId() & "」相似度分析没有进行"})
                    End If
                End If
            Catch ex As Exception
                ' Any other failure rejects the record, even if its link or text was already
                ' changed above.
                acquireresult.Records(I).SetAcquisitionInfo(AcquisitionResult.AcquisitionErrInfo.不符合过滤条件)
                acquireresult.ErrRecords.Add(acquireresult.Records(I))
            End Try
EndFor:
        Next
    End Sub
#End Region

    Public Function FetchFirstMatch(ByVal url As String, ByVal acqid As String) As String
        Dim strhtml As String = GetHtml(url, CreateCookies(), Nothing, Nothing, True)
        ' Group 1 is optional, so a bare "<id>…</id> <body>" match yields an empty string. The
        ' space before <body> is required. Singleline lets the greedy groups run across lines.
        Dim sExists As String = Regex.Match(strhtml, "<id>" & acqid & "</id>(<code>(.*)</code><pubDate>(.*)</pubDate>)? <body>", RegexOptions.Singleline).Groups(1).Value
        If sExists.Length = 0 Then
            Return String.Empty
        Else
            ' This match has no Singleline, so the code is taken only when it sits on one line.
            ' For example, "<code>abc</code><pubDate>x</pubDate>" gives "abc".
            Dim used_codes As String = Regex.Match(sExists, "<code>(.*)</code>").Groups(1).Value
            If used_codes.Length = 0 Then
                Return String.Empty
            Else
                Return used_codes
            End If

        End If
    End Function
    ''' <summary>
    ''' 判定信息是否存在
    ''' </summary>
    Public Function ContainsMatch(ByVal url As String, ByVal acqid As String) As Boolean
        Dim strhtml As String = GetHtml(url, CreateCookies(), Nothing, Nothing, True)
        ' Without Singleline, the id and "</body>" must be on the same line to count as present.
        Dim sExists As String = Regex.Match(strhtml, "<id>" & acqid & "</id>.*</body>").Value
        If sExists.Length > 0 Then
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' A new container is built for every request, so cookies never carry over between calls.
    ''' </summary>
    Public Function CreateCookies() As CookieContainer
        Dim myCookie As System.Net.Cookie
        Dim c As New CookieContainer
        myCookie = New System.Net.Cookie("rtime", "")
        myCookie.Domain = "shop.example"
        c.Add(myCookie)
        myCookie = New System.Net.Cookie("ltime", "")
        myCookie.Domain = "shop.example"
        c.Add(myCookie)
        myCookie = New System.Net.Cookie("cnzz_eid", "")
        myCookie.Domain = "shop.example"
        c.Add(myCookie)
        myCookie = New System.Net.Cookie("ASPSESSIONIDQQSRCACQ", "")
        myCookie.Domain = "shop.example"
        c.Add(myCookie)
        myCookie = New System.Net.Cookie("ASPSESSIONIDSQQSTDSQ", "")
        myCookie.Domain = "shop.example"
        c.Add(myCookie)
        myCookie = New System.Net.Cookie("ASPSESSIONIDQQRSRCBQ", "")
        myCookie.Domain = "shop.example"
        c.Add(myCookie)
        myCookie = New System.Net.Cookie("ASPSESSIONIDQSTSTAAQ", "")
        myCookie.Domain = "shop.example"
        c.Add(myCookie)
        myCookie = New System.Net.Cookie("PHPSESSID", "YOUR_SESSION_ID")
        myCookie.Domain = "shop.example"
        c.Add(myCookie)
        Return c
    End Function
    Public Sub AppendLog(ByVal msg As String)
        ' Once the list holds more than 10000 entries, it is emptied completely before the new
        ' message is added.
        If GetTaskLogListBox().Items.Count > 10000 Then GetTaskLogListBox().Items.Clear()

        GetTaskLogListBox().Items.Add(msg.ToString)
        If GetLogAutoScrollCheckBox().Checked Then ' 滚屏
            GetTaskLogListBox().TopIndex = GetTaskLogListBox().Items.Count - 1
        End If
    End Sub

    Private Function PickRandomTags(ByVal record As AcquisitionResult.Record) As String
        Dim result As String
        Dim text As String
        Dim listName As String = record.GetResult().UploadRule.GetTags()
        ' Words are searched in the title, or in the first 30 characters of the synopsis when the
        ' title is empty and the rule allows it.
        If record.GetResult().UploadRule.GetTagFromSynopsis() > 0 AndAlso record.GetTitle().Length = 0 Then
            text = If(record.GetSynopsis().Length > 30, record.GetSynopsis().Substring(0, 30), record.GetSynopsis())
        Else
            text = record.GetTitle()
        End If
        ' If listName is not a key, this throws, and the caller leaves the tag unset.
        Dim words() As String = AppData.GetListSettings()(listName).ToArray()
        Dim found As New List(Of String)
        For i As Integer = 0 To UBound(words)
            If text.Contains(words(i)) Then
                ' Words are matched untrimmed but stored trimmed. Blank words and duplicates after
                ' trimming are dropped.
                If Not found.Contains(words(i).Trim()) AndAlso words(i).Trim().Length > 0 Then
                    found.Add(words(i).Trim())
                End If
            End If
        Next
        If found.Count > 5 Then
            Dim picked As New List(Of String)
            Randomize()
            For n As Byte = 0 To 4
                ' Rnd() is in [0, 1), so with 8 found words the index is 0 to 7. Removing each
                ' pick means the five tags are distinct.
                Dim index As Integer = CInt(Int((found.Count - 1 - 0 + 1) * Rnd() + 0))
                picked.Add(found(index))
                found.RemoveAt(index)
            Next
            For j As Integer = 0 To picked.Count - 1
                record.GetResult().Tags.AddTag(picked(j), 1)
            Next
            ' Tags are joined without a separator. Each chosen tag is also counted once in the
            ' result's tag totals.
            result = Join(picked.ToArray(), "")
        Else
            For j As Integer = 0 To found.Count - 1
                record.GetResult().Tags.AddTag(found(j), 1)
            Next
            result = Join(found.ToArray(), "")
        End If
        Return result
    End Function

    Private Sub ReplaceSpinTokens(ByVal ruleid As String, ByRef code As String)
        Dim dic As Dictionary(Of String, String) = AppData.GetConfigTables()(ruleid)
        For Each kvpt As KeyValuePair(Of String, String) In dic
            If code.Contains(kvpt.Key) Then
                ' Each replacement works on the text left by the previous ones, so the key order
                ' of the table matters.
                code = code.Replace(kvpt.Key, "<img alt=""" & kvpt.Value & """ src=""" & kvpt.Key & """ />")
            End If

        Next
    End Sub
End Module
