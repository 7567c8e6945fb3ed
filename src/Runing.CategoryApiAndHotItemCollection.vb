Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Text.RegularExpressions

Partial Public Module Runing

    ''' <summary>
    ''' Pages through list results, loads each item's detail data, filters by keyword and price, and
    ''' collects new records. Every exception is swallowed, so the caller always gets a result
    ''' holding whatever was gathered before a failure.
    ''' </summary>
    Function RunCategoryApiAcquisition(ByVal e As AcquisitionTask) As AcquisitionResult

        Dim Result As New AcquisitionResult(e)
        Try
            ' BeginInvoke queues the log line on the form's thread and returns at once, so logging
            ' never blocks collection. Queued lines keep their posting order.
            Call GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {Date.Now & "|任务Line:" & e.Line & "|开始创建任务结果集_任务信息：" & e.GetCaseName()})
            Call GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), {Date.Now & "|任务Line:" & e.Line & "|开始预处理地址规则..."})
            Call GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), {Date.Now & "|任务Line:" & e.Line & "|开始采集..."})

            Dim 步骤 As Integer = 1

            With Result
                .UploadRule = e.GetUploadRules
                .CaseName = e.GetCaseName
                .Website = e.GetWebsite
            End With

            ' Tags is created only when axf is non-empty; otherwise it keeps what the constructor
            ' gave it.
            If e.GetUploadRules.axf.Length > 0 Then
                Result.Tags = New AcquisitionResult.TagSet
                Result.Tags.TagText = e.GetUploadRules.axp
            End If
            步骤 = 2
            ' Zero-based list index. X of 0 or 1 gives 0 and X=5 gives 4; the log adds 1 back.
            Dim 起始页码 As Integer = IIf(e.GetPage.X = 0, 0, e.GetPage.X - 1)
            Dim 已误计算页数 As Integer = 0
            Call GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), {Date.Now & "|任务Line:" & e.Line & "|开始采集，起始页码：" & (起始页码 + 1) & StringTable.GetString(305095744)})

            Dim List As New List(Of String)
            ' With no earlier ids this declares Arr(-1), an empty array, so the copy adds nothing.
            Dim Arr(e.GetCompleteResultIds().Count - 1) As String
            e.GetCompleteResultIds().CopyTo(Arr)
            List.AddRange(Arr)

            Dim 获取前记录结合 As New List(Of String)  '获取前的记录集
            Do While True
                Try
                    步骤 = 3
                    ' Only the query part after "?" of the task URL is used. "list" is the page
                    ' index and "page" is a sub-page counter from 0 to 7.
                    Dim 采集页面Source As String = GetHtml(String.Format("{0}{1}{2}{3}{4}{5}", "axnp=", e.GetUrl.Split("?"c)(1), "&list=", 起始页码, "&page=", 已误计算页数), Nothing, Nothing, Encoding.UTF8, False)
                    步骤 = 4
                    Dim 采集页面SourceSax As New ValueHolder(采集页面Source)
                    Dim 采集页面SourceData As Hashtable = 采集页面SourceSax.ParseJsonObject()
                    Dim 商品集合 As ArrayList = 采集页面SourceData("list")
                    ' An empty list ends the whole run, even before page Y is reached.
                    If 商品集合.Count = 0 Then
                        Exit Do
                    End If
                    步骤 = 5
                    For i As Integer = 0 To 商品集合.Count - 1
                        Try
                            步骤 = 6
                            Dim 采集页面Source2 As String = GetHtml("http://item.taobao.com/item.htm?id=" & CallByName(CType(商品集合(i), Hashtable)("item_id"), StringTable.GetString(305094781), CallType.Get, StringTable.GetString(305093644), String.Empty), Nothing, Nothing, Encoding.UTF8, False)
                            ' With no match the group value is an empty string; the check below
                            ' skips items whose detail data comes back empty.
                            Dim 采集页面Source2Reg As Match = Regex.Match(采集页面Source2, """json_url"":""([\S]+)""")
                            Dim 采集页面Source2Url As String = 采集页面Source2Reg.Groups(1).Value
                            Dim 采集页面Source2Sax As New ValueHolder(GetHtml(采集页面Source2Url, Nothing, Nothing, Encoding.UTF8, False))
                            Dim 采集页面Source2Data As Hashtable = 采集页面Source2Sax.ParseJsonObject
                            步骤 = 7
                            If 采集页面Source2Data Is Nothing OrElse 采集页面Source2Data.Count = 0 Then
                                Continue For
                            End If
                            Dim 采集页面Source2Data_result_from_shop As String = CType(采集页面Source2Data("store"), Hashtable)("current_location")

                            If e.GetKeyword.Trim.Length > 0 Then
                                ' Entries are not trimmed. An empty entry, as from a trailing
                                ' comma, matches every item, because Contains("") is true.
                                For Each str As String In e.GetKeyword.Split(","c)
                                    If 采集页面Source2Data_result_from_shop.Contains(str) Then

                                        GoTo Class过虑
                                    End If
                                Next
                                Continue For
                            End If
                            步骤 = 8
Class过虑:
                            Dim 已删减商品价格 As String = CallByName(CType(采集页面Source2Data("store"), Hashtable)(StringTable.GetString(305096607)), StringTable.GetString(305094781), CallType.Get, StringTable.GetString(305094713), String.Empty)
                            ' A non-numeric price becomes 0. In shopping-only mode the item is
                            ' skipped and the notice is logged once until the flag is reset.
                            If Not IsNumeric(已删减商品价格) Then
                                已删减商品价格 = 0
                                If Result.Task.GetOnlyShopping Then
                                    If Not _reducedModeNoticeShown Then
                                        Call GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), {Date.Now & "|任务Line:" & e.Line & "|已删减淘宝在线采集模式，详细设置及下载大师完整版请访问http://www.collector.example"})
                                    End If
                                    _reducedModeNoticeShown = True
                                    Continue For
                                End If
                            End If


                            _reducedModeNoticeShown = False
                            步骤 = 9
                            Dim 已删减商品Pager As String = 采集页面Source2Data("item_id")
                            Dim 已删减商品title As String = CType(采集页面Source2Data("itemInfoModel"), Hashtable)("title")
                            Dim 已删减商品EMS费用 As String = 采集页面Source2Data(StringTable.GetString(305094678))
                            Dim 已删减商品priceRange As String = 采集页面Source2Data(StringTable.GetString(305095136))
                            Dim 已删减商品起名称 As String = 采集页面Source2Data(StringTable.GetString(305095153))

                            Dim 已删减商品List As String '捕获地址
                            步骤 = 10
                            Dim 已删减商品Price As String = GetHtml(已删减商品Pager, Nothing, Nothing, Nothing, True)

                            已删减商品List = Regex.Match(已删减商品Price, """apiBeans"":""//([\S]+)""").Groups(1).Value


                            ' List starts with ids from earlier runs, so items already collected
                            ' are skipped across runs.
                            If List.Contains(已删减商品List) Then
                                Continue For
                            Else
                                已删减商品Pager = "http://" & 已删减商品List
                            End If
                            Dim 已删减商品Path As String = ""
                            步骤 = 11
                            ' Adds a separator only if the location lacks one, e.g. "D:\pics"
                            ' becomes "D:\pics\<date folder>\".
                            If e.GetPicLocation.Length > 0 Then
                                已删减商品Path = e.GetPicLocation & IIf(e.GetPicLocation.Substring(e.GetPicLocation.Length - 1, 1) = IO.Path.DirectorySeparatorChar, "", IO.Path.DirectorySeparatorChar) & ConvertDateTokens(e.GetUploadRules.axo, Date.Now) & IO.Path.DirectorySeparatorChar
                                If Not Directory.Exists(已删减商品Path) Then Directory.CreateDirectory(已删减商品Path)
                            End If
                            步骤 = 12
                            Dim 采集当前页面得到的数据 As New AcquisitionResult.Record
                            With 采集当前页面得到的数据
                                .SetNick(已删减商品title)
                                .SetSendDate(已删减商品起名称)
                                .SetLink(已删减商品Pager)
                                .SetPicAddress(已删减商品Path)
                                .SetPicFtpUrl(e.GetUploadRules.axn)
                                .SetPicUrl(已删减商品priceRange)
                                .SetSynopsis(已删减商品EMS费用)
                                .SetTitle(已删减商品title)
                                .SetResult(Result)
                                .SetPrice(CSng(已删减商品价格))
                                .SetId(已删减商品List)
                            End With
                            步骤 = 13

                            ' A second de-duplication, by title, within this run only. A
                            ' same-title item is dropped and its id is not remembered.
                            If Not 获取前记录结合.Contains(采集当前页面得到的数据.GetTitle) Then
                                List.Add(已删减商品List)
                                Result.Records.Add(采集当前页面得到的数据)
                                获取前记录结合.Add(采集当前页面得到的数据.GetTitle)
                                Call GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), {Date.Now & "|任务Line:" & e.Line & "|采集单个商品完毕|商品名称：" & 采集当前页面得到的数据.GetTitle})
                            End If
                        Catch ex As Exception
                        End Try

                    Next
                    步骤 = 14
                Catch ex As Exception
                    ' A list that cannot be requested or read ends the run, as an empty one does.
                    Exit Do
                End Try
                _reducedModeNoticeShown = False
                ' Eight sub-page requests (0 to 7) are made for each list index before it
                ' advances.
                If 已误计算页数 = 7 Then
                    步骤 = 15
                    已误计算页数 = 0
                    起始页码 += 1
                    ' Y is compared with the zero-based index. For example, X=2 and Y=5 fetch
                    ' indices 1 to 4, shown as pages 2 to 5. A Y of 0 means no page limit.
                    If e.GetPage.Y > 0 AndAlso 起始页码 >= e.GetPage.Y Then
                        Exit Do
                    End If
                Call GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), {Date.Now & "|任务Line:" & e.Line & "|开始采集，起始页码：" & (起始页码 + 1) & StringTable.GetString(305095744)})
                Else
                    步骤 = 16
                    已误计算页数 += 1
                End If
            Loop
            步骤 = 17
            ' Hands back the old and new ids together, so the next run skips all of them.
            e.SetAcqTimes(List)
            Call GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), {Date.Now & "|任务Line:" & e.Line & "|创建任务结果集完毕，共" & Result.Records.Count & "条数据"})
        Catch ex As Exception
        End Try


        Return Result

    End Function
    ''' <summary>
    ''' Replaces each "\U" followed by four hex digits with that character; "\U0041" becomes "A".
    ''' Only uppercase U is recognised. Text shorter than 6 characters, including a short tail such
    ''' as "\U41", is returned unchanged.
    ''' </summary>
    Function UnescapeText(ByVal e As String) As String
        Dim Result As String
        If e.Length >= 6 Then
            Result = String.Empty

            If e.Substring(0, 2) = "\U" Then
                Try
                    Result = ChrW(CInt("&H" & e.Substring(2, 4)))
                Catch ex As Exception

                End Try
                If Result.Length > 0 Then
                    If e.Length > 6 Then
                        e = e.Substring(6)
                    ElseIf e.Length = 6 Then
                        Return Result
                    Else
                        Result += e.Substring(6)
                    End If
                Else
                    ' If the hex digits fail to parse, the "\U" is kept as literal text and
                    ' scanning resumes after it.
                    Result = e.Substring(0, 2)
                    e = e.Substring(2)
                End If
            Else
                Dim n As Integer = e.IndexOf("\U")
                ' n is never 0 here, because a leading "\U" is handled above. A value of -1 means
                ' no escape remains.
                If n > 0 Then
                    Result = e.Substring(0, n)
                    e = e.Substring(n)
                Else
                    Result += e
                    Return Result
                End If
            End If

            If e.Length > 0 Then
                Result += UnescapeText(e)
            End If
        Else
            Result = e
        End If
        Return Result

    End Function
    Function RunXmlAcquisition(ByVal e As AcquisitionTask) As AcquisitionResult
        Dim Result As New AcquisitionResult(e)
        Dim 步骤 As Integer
        Try
            Call GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {Date.Now & "|任务Line:" & e.Line & "|开始创建任务结果集_任务信息：" & e.GetCaseName()})
            Call GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), {Date.Now & "|任务Line:" & e.Line & "|开始预处理地址规则..."})
            Call GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), {Date.Now & "|任务Line:" & e.Line & "|开始采集..."})

            步骤 = 1

            With Result
                .UploadRule = e.GetUploadRules
                .CaseName = e.GetCaseName
                .Website = e.GetWebsite
            End With

            If e.GetUploadRules.axf.Length > 0 Then
                Result.Tags = New AcquisitionResult.TagSet
                Result.Tags.TagText = e.GetUploadRules.axp
            End If
            步骤 = 2
            ' Unlike the other mode, this page number is one-based; X of 0 is treated as 1.
            Dim 页码 As Integer = IIf(e.GetPage.X = 0, 1, e.GetPage.X)
            Call GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), {Date.Now & "|任务Line:" & e.Line & "|开始采集，起始页码：" & 页码 & StringTable.GetString(305095744)})

            Dim List As New List(Of String)
            Dim Arr(e.GetCompleteResultIds().Count - 1) As String
            e.GetCompleteResultIds().CopyTo(Arr)
            List.AddRange(Arr)

            Dim 获取前记录结合 As New List(Of String)  '获取前的记录集
            Do While True
                Try
                    步骤 = 3
                    ' The placeholder token in the task URL is replaced with the page number.
                    Dim 采集页面 As String = e.GetUrl.Replace(StringTable.GetString(305095020), CStr(页码))
                    Dim 网页HTML As XmlDocument = AppUtilities.FetchWebPageAsXml(采集页面, Encoding.UTF8, Nothing, Nothing)
                    Dim 结果列表 As XmlNodeList = 网页HTML.SelectNodes("//*[@class=""bd""]/div")
                    ' A page with no result list ends the run, even before page Y is reached.
                    If 结果列表.Count = 0 Then Exit Do
                    步骤 = 4
                    步骤 = 5
                    步骤 = 14
                Catch ex As Exception
                    ' A page that cannot be fetched or read ends the run.
                    Exit Do
                End Try
                _isInitialized = False
                步骤 = 15
                页码 += 1
                ' Here Y is exclusive. X=2 and Y=5 fetch pages 2, 3 and 4.
                If e.GetPage.Y > 0 AndAlso 页码 >= e.GetPage.Y Then
                    Exit Do
                Else
                    Call GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), {Date.Now & "|任务Line:" & e.Line & "|开始采集，起始页码：" & 页码 & StringTable.GetString(305095744)})
                End If
            Loop
            步骤 = 17
            e.SetAcqTimes(List)
            Call GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), {Date.Now & "|任务Line:" & e.Line & "|创建任务结果集完毕，共" & Result.Records.Count & "条数据"})
        Catch ex As Exception
        End Try
        Return Result
    End Function
End Module
