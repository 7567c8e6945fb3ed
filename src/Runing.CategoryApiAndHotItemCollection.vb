' Builds an AcquisitionResult for an acquisition task by paging through remote listings and
' logging progress to the main form with BeginInvoke. RunCategoryApiAcquisition requests JSON list
' pages, each addressed by a list number and a sub-page from 0 to 7. For every listed item it
' fetches the item page and its JSON data, filters by keyword and price, and skips ids or titles
' already collected. RunHotItemAcquisition pages through an HTML listing read as XML until the
' list is empty or the page limit is reached. Both seed their id list from the task's completed
' ids and write it back at the end, so later runs skip items already taken.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Text.RegularExpressions

Partial Public Module Runing

    ''' <summary>
    ''' Always returns Result, even after a failure, because the outer Catch is empty; records added
    ''' before the failure stay in it, but the task's completed ids are then not updated.
    ''' </summary>
    Function RunCategoryApiAcquisition(ByVal task As AcquisitionTask) As AcquisitionResult

        Dim Result As New AcquisitionResult(task)
        Try
            ' BeginInvoke queues the log line on the form's thread and does not wait, so
            ' collection keeps running while the log updates.
            Call GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {Date.Now & "|任务Line:" & task.Line & "|开始创建任务结果集_任务信息：" & task.GetCaseName()})
            Call GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), {Date.Now & "|任务Line:" & task.Line & "|开始预处理地址规则..."})
            Call GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), {Date.Now & "|任务Line:" & task.Line & "|开始采集..."})

            Dim 步骤 As Integer = 1

            With Result
                .UploadRule = task.GetUploadRules
                .CaseName = task.GetCaseName
                .Website = task.GetWebsite
            End With

            ' Tags are created only when the upload rules have a tag list, and their text is the
            ' rules' type id.
            If task.GetUploadRules.GetTagList.Length > 0 Then
                Result.Tags = New AcquisitionResult.TagSet
                Result.Tags.TagText = task.GetUploadRules.GetTypeId
            End If
            步骤 = 2
            ' Page X counts from 1 and the list number from 0, so X of 0 or 1 both start at list
            ' 0; X=3 starts at list 2, which is logged as page 3.
            Dim 起始页码 As Integer = IIf(task.GetPage.X = 0, 0, task.GetPage.X - 1)
            Dim 子页码 As Integer = 0
            Call GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), {Date.Now & "|任务Line:" & task.Line & "|开始采集，起始页码：" & (起始页码 + 1) & StringTable.GetString(305095744)})

            Dim collectedIds As New List(Of String)
            ' With no earlier ids this declares completedIds(-1), an empty array, so the copy adds
            ' nothing.
            Dim completedIds(task.GetCompleteResultIds().Count - 1) As String
            task.GetCompleteResultIds().CopyTo(completedIds)
            collectedIds.AddRange(completedIds)

            Dim 已采集标题 As New List(Of String)  '获取前的记录集
            Do While True
                Try
                    步骤 = 3
                    ' The query is the part of the task URL after its first '?', plus the list
                    ' number and sub-page, e.g. list 2 and page 5 give "&list=2&page=5"; a URL
                    ' without '?' throws here, which ends the loop.
                    Dim 列表页面 As String = GetHtml(String.Format("{0}{1}{2}{3}{4}{5}", "axnp=", task.GetUrl.Split("?"c)(1), "&list=", 起始页码, "&page=", 子页码), Nothing, Nothing, Encoding.UTF8, False)
                    步骤 = 4
                    Dim 列表数据读取器 As New ValueHolder(列表页面)
                    Dim 列表数据 As Hashtable = 列表数据读取器.ParseJsonObject()
                    ' An empty "list" array means the listing is exhausted and ends paging.
                    Dim 商品集合 As ArrayList = 列表数据("list")
                    If 商品集合.Count = 0 Then
                        Exit Do
                    End If
                    步骤 = 5
                    For i As Integer = 0 To 商品集合.Count - 1
                        ' Each item has its own Try with an empty Catch, so an item failing at any
                        ' step is dropped and the next one is tried.
                        Try
                            步骤 = 6
                            Dim 商品页面 As String = GetHtml("http://item.taobao.com/item.htm?id=" & CallByName(CType(商品集合(i), Hashtable)("item_id"), StringTable.GetString(305094781), CallType.Get, StringTable.GetString(305093644), String.Empty), Nothing, Nothing, Encoding.UTF8, False)
                            Dim 数据链接匹配 As Match = Regex.Match(商品页面, """json_url"":""([\S]+)""")
                            Dim 数据链接 As String = 数据链接匹配.Groups(1).Value
                            Dim 商品数据读取器 As New ValueHolder(GetHtml(数据链接, Nothing, Nothing, Encoding.UTF8, False))
                            Dim 商品数据 As Hashtable = 商品数据读取器.ParseJsonObject
                            步骤 = 7
                            ' Items whose JSON data is missing or empty are skipped before any
                            ' field is read.
                            If 商品数据 Is Nothing OrElse 商品数据.Count = 0 Then
                                Continue For
                            End If
                            Dim 店铺所在地 As String = CType(商品数据("store"), Hashtable)("current_location")

                            ' With a keyword set, an item is kept only if its store location
                            ' contains one of the comma-separated keywords; the GoTo jumps past
                            ' Continue For. Keywords are not trimmed, so "A, B" looks for " B"
                            ' with its space. A blank keyword setting keeps every item.
                            If task.GetKeyword.Trim.Length > 0 Then
                                For Each keyword As String In task.GetKeyword.Split(","c)
                                    If 店铺所在地.Contains(keyword) Then

                                        GoTo 关键字匹配
                                    End If
                                Next
                                Continue For
                            End If
                            步骤 = 8
关键字匹配:
                            ' A non-numeric price becomes 0. In only-shopping mode such items are
                            ' skipped, and the notice is logged once per run of such items, not
                            ' once per item.
                            Dim 商品价格 As String = CallByName(CType(商品数据("store"), Hashtable)(StringTable.GetString(305096607)), StringTable.GetString(305094781), CallType.Get, StringTable.GetString(305094713), String.Empty)
                            If Not IsNumeric(商品价格) Then
                                商品价格 = 0
                                If Result.Task.GetOnlyShopping Then
                                    If Not _reducedModeNoticeShown Then
                                        Call GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), {Date.Now & "|任务Line:" & task.Line & "|已删减淘宝在线采集模式，详细设置及下载大师完整版请访问http://www.collector.example"})
                                    End If
                                    _reducedModeNoticeShown = True
                                    Continue For
                                End If
                            End If


                            ' Any item that gets this far clears the flag, so the notice can
                            ' appear again at the next non-numeric price.
                            _reducedModeNoticeShown = False
                            步骤 = 9
                            Dim 商品链接 As String = 商品数据("item_id")
                            Dim 商品标题 As String = CType(商品数据("itemInfoModel"), Hashtable)("title")
                            Dim 商品简介 As String = 商品数据(StringTable.GetString(305094678))
                            Dim 商品图片地址 As String = 商品数据(StringTable.GetString(305095136))
                            Dim 商品发布时间 As String = 商品数据(StringTable.GetString(305095153))

                            Dim 商品ID As String '捕获地址
                            步骤 = 10
                            Dim 链接页面 As String = GetHtml(商品链接, Nothing, Nothing, Nothing, True)

                            商品ID = Regex.Match(链接页面, """apiBeans"":""//([\S]+)""").Groups(1).Value


                            ' collectedIds starts with ids from earlier runs, so items already
                            ' collected are skipped across runs.
                            If collectedIds.Contains(商品ID) Then
                                Continue For
                            Else
                                商品链接 = "http://" & 商品ID
                            End If
                            Dim 图片目录 As String = ""
                            步骤 = 11
                            ' The picture folder is the configured location, plus a separator if
                            ' it lacks one, plus a folder named from the date format and the
                            ' current time, plus a trailing separator. It is created on demand for
                            ' each item.
                            If task.GetPicLocation.Length > 0 Then
                                图片目录 = task.GetPicLocation & IIf(task.GetPicLocation.Substring(task.GetPicLocation.Length - 1, 1) = IO.Path.DirectorySeparatorChar, "", IO.Path.DirectorySeparatorChar) & ConvertDateTokens(task.GetUploadRules.GetDateFolderFormat, Date.Now) & IO.Path.DirectorySeparatorChar
                                If Not Directory.Exists(图片目录) Then Directory.CreateDirectory(图片目录)
                            End If
                            步骤 = 12
                            ' The title fills both the nick and the title; the price is a numeric
                            ' string or 0 and is converted with CSng.
                            Dim 采集当前页面得到的数据 As New AcquisitionResult.Record
                            With 采集当前页面得到的数据
                                .SetNick(商品标题)
                                .SetSendDate(商品发布时间)
                                .SetLink(商品链接)
                                .SetPicAddress(图片目录)
                                .SetPicFtpUrl(task.GetUploadRules.GetMediasDir)
                                .SetPicUrl(商品图片地址)
                                .SetSynopsis(商品简介)
                                .SetTitle(商品标题)
                                .SetResult(Result)
                                .SetPrice(CSng(商品价格))
                                .SetId(商品ID)
                            End With
                            步骤 = 13

                            ' Duplicate titles within this run are dropped, and only kept records
                            ' add their id to collectedIds. An item skipped for its title is
                            ' therefore not marked collected.
                            If Not 已采集标题.Contains(采集当前页面得到的数据.GetTitle) Then
                                collectedIds.Add(商品ID)
                                Result.Records.Add(采集当前页面得到的数据)
                                已采集标题.Add(采集当前页面得到的数据.GetTitle)
                                Call GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), {Date.Now & "|任务Line:" & task.Line & "|采集单个商品完毕|商品名称：" & 采集当前页面得到的数据.GetTitle})
                            End If
                        Catch ex As Exception
                        End Try

                    Next
                    步骤 = 14
                Catch ex As Exception
                    ' A list that cannot be requested or read ends the run, as an empty one does.
                    Exit Do
                End Try
                ' The notice flag is cleared after every list page.
                _reducedModeNoticeShown = False
                ' Eight sub-pages (0 to 7) are read per list before the list number advances. Y is
                ' compared with the 0-based list, so X=1 and Y=3 read lists 0, 1 and 2 (logged as
                ' pages 1 to 3); Y=0 means no limit.
                If 子页码 = 7 Then
                    步骤 = 15
                    子页码 = 0
                    起始页码 += 1
                    If task.GetPage.Y > 0 AndAlso 起始页码 >= task.GetPage.Y Then
                        Exit Do
                    End If
                Call GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), {Date.Now & "|任务Line:" & task.Line & "|开始采集，起始页码：" & (起始页码 + 1) & StringTable.GetString(305095744)})
                Else
                    步骤 = 16
                    子页码 += 1
                End If
            Loop
            步骤 = 17
            ' The saved ids are the earlier ones plus the new ones; this runs only if nothing
            ' threw outside the per-page Try.
            task.SetCompleteResultIds(collectedIds)
            Call GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), {Date.Now & "|任务Line:" & task.Line & "|创建任务结果集完毕，共" & Result.Records.Count & "条数据"})
        Catch ex As Exception
        End Try


        Return Result

    End Function
    ''' <summary>
    ''' Recursively replaces "\U" plus four hex digits with that character. Text shorter than six
    ''' characters is returned unchanged. Text before the first "\U" is kept as it is. Example:
    ''' "ab\U0041c" gives "ab" + "A" + "c" = "abAc".
    ''' </summary>
    Function UnescapeText(ByVal text As String) As String
        Dim Result As String
        If text.Length >= 6 Then
            Result = String.Empty

            If text.Substring(0, 2) = "\U" Then
                Try
                    ' If the four characters are not hex, the conversion throws and Result stays
                    ' empty, which is handled below.
                    Result = ChrW(CInt("&H" & text.Substring(2, 4)))
                Catch ex As Exception

                End Try
                If Result.Length > 0 Then
                    If text.Length > 6 Then
                        text = text.Substring(6)
                    ElseIf text.Length = 6 Then
                        Return Result
                    Else
                        Result += text.Substring(6)
                    End If
                Else
                    ' An unparsable escape keeps its "\U" literally, so "\UZZZZ" comes back as
                    ' "\U" + "ZZZZ".
                    Result = text.Substring(0, 2)
                    text = text.Substring(2)
                End If
            Else
                ' n cannot be 0 here because that case starts with "\U"; -1 means no escape
                ' remains, and the rest is returned as it is.
                Dim n As Integer = text.IndexOf("\U")
                If n > 0 Then
                    Result = text.Substring(0, n)
                    text = text.Substring(n)
                Else
                    Result += text
                    Return Result
                End If
            End If

            If text.Length > 0 Then
                Result += UnescapeText(text)
            End If
        Else
            Result = text
        End If
        Return Result

    End Function
    ''' <summary>
    ''' Follows the same result, tag and id setup as the category run. Pages are addressed by
    ''' replacing a placeholder in the task URL with the page number.
    ''' </summary>
    Function RunHotItemAcquisition(ByVal task As AcquisitionTask) As AcquisitionResult
        Dim Result As New AcquisitionResult(task)
        Dim 步骤 As Integer
        Try
            Call GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {Date.Now & "|任务Line:" & task.Line & "|开始创建任务结果集_任务信息：" & task.GetCaseName()})
            Call GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), {Date.Now & "|任务Line:" & task.Line & "|开始预处理地址规则..."})
            Call GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), {Date.Now & "|任务Line:" & task.Line & "|开始采集..."})

            步骤 = 1

            With Result
                .UploadRule = task.GetUploadRules
                .CaseName = task.GetCaseName
                .Website = task.GetWebsite
            End With

            If task.GetUploadRules.GetTagList.Length > 0 Then
                Result.Tags = New AcquisitionResult.TagSet
                Result.Tags.TagText = task.GetUploadRules.GetTypeId
            End If
            步骤 = 2
            ' Pages count from 1 here, and X=0 also starts at page 1.
            Dim 页码 As Integer = IIf(task.GetPage.X = 0, 1, task.GetPage.X)
            Call GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), {Date.Now & "|任务Line:" & task.Line & "|开始采集，起始页码：" & 页码 & StringTable.GetString(305095744)})

            Dim collectedIds As New List(Of String)
            Dim completedIds(task.GetCompleteResultIds().Count - 1) As String
            task.GetCompleteResultIds().CopyTo(completedIds)
            collectedIds.AddRange(completedIds)

            Dim 已采集标题 As New List(Of String)  '获取前的记录集
            Do While True
                Try
                    步骤 = 3
                    Dim 页面地址 As String = task.GetUrl.Replace(StringTable.GetString(305095020), CStr(页码))
                    Dim 网页HTML As XmlDocument = AppUtilities.FetchWebPageAsXml(页面地址, Encoding.UTF8, Nothing, Nothing)
                    ' Selects the div children of any element whose class attribute is exactly
                    ' "bd"; an element with more than one class does not match.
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
                ' _isInitialized is cleared after each page, whether or not the page had results.
                _isInitialized = False
                步骤 = 15
                页码 += 1
                ' Y is exclusive here: X=1 and Y=3 fetch pages 1 and 2, then stop when the page
                ' number reaches 3. Y=0 means no limit.
                If task.GetPage.Y > 0 AndAlso 页码 >= task.GetPage.Y Then
                    Exit Do
                Else
                    Call GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), {Date.Now & "|任务Line:" & task.Line & "|开始采集，起始页码：" & 页码 & StringTable.GetString(305095744)})
                End If
            Loop
            步骤 = 17
            ' As in the category run, the earlier completed ids are written back together with any
            ' new ones.
            task.SetCompleteResultIds(collectedIds)
            Call GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), {Date.Now & "|任务Line:" & task.Line & "|创建任务结果集完毕，共" & Result.Records.Count & "条数据"})
        Catch ex As Exception
        End Try
        Return Result
    End Function
End Module
