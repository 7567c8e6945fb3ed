' Scrapes a paged JSON listing for one acquisition task and fetches a detail JSON document for
' each listed item. Qualifying entries become records on an AcquisitionResult, and progress is
' posted to the main form's log through BeginInvoke. RunCategoryJsAcquisition walks pages with a
' counter scaled by four and drops duplicates by record ID and by title. When the run finishes, it
' writes the collected IDs back to the task. The module-level flag _tagPriceNoticeShown is set and
' cleared inside the loop so that the non-numeric-price notice is not repeated. DecodeEntityList
' is a separate helper that turns ';'-separated fragments carrying numeric codes into characters.
Imports System.IO
Imports MySql.Data.MySqlClient
Imports System.Security.Cryptography

Partial Public Module Runing

    ''' <summary>
    ''' Returns the result even when the outer Try fails, because the result is assigned to the
    ''' function name first. In that case SendToForm reports the message together with the last
    ''' checkpoint reached, and the records collected so far are kept.
    ''' </summary>
    Public Function RunCategoryJsAcquisition(ByVal 任务 As AcquisitionTask) As AcquisitionResult
        ' Checkpoint number (1, 2, 3, 10, 14) that goes into the error message, so a failure can
        ' be placed in the flow.
        Dim 步骤 As Integer = 0
        ' Holds the raw price text from a tag. Later it is coerced to Double for the range check
        ' and to Single for the record.
        Dim 价格 As String

        ' Assigning to the function name here gives every exit path, including the catch, a
        ' populated result to return.
        RunCategoryJsAcquisition = New AcquisitionResult(任务)
        With RunCategoryJsAcquisition
            .UploadRule = 任务.GetUploadRules()
            .CaseName = 任务.GetCaseName
            .Website = 任务.GetWebsite
        End With

        Try

            ' BeginInvoke queues AppendLog on the form's thread and does not wait for it, so log
            ' lines may appear slightly after the work they describe.
            GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), Date.Now & StringTable.GetString(305089584) & 任务.Line & StringTable.GetString(305101816) & 任务.GetCaseName)
            GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), Date.Now & StringTable.GetString(305089584) & 任务.Line & StringTable.GetString(305101777))

            ' Page counter. A start page of 1 or less gives 1; otherwise the start page is
            ' multiplied by four, so start page 3 gives 12. Each request advances the counter by
            ' one, so one user page spans four counter steps.
            Dim 页码 As Integer = IIf(任务.GetPage.X <= 1, 1, 任务.GetPage.X * 4)
            ' True when the keyword is Nothing or non-empty. Only an empty keyword string switches
            ' to the URL built from the string-table prefix.
            Dim 使用任务网址 As Boolean = 任务.GetKeyword Is Nothing OrElse 任务.GetKeyword.Length > 0

            步骤 = 1
            ' Used only when 使用任务网址 is False.
            Dim 临时共享部分POST前部分 As String = StringTable.GetString(305096395)
            步骤 = 2

            GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), Date.Now & StringTable.GetString(305089584) & 任务.Line & StringTable.GetString(305101598))

            ' A tag set is attached only when the upload rules define tags, and its text is the
            ' rules' type id.
            If 任务.GetUploadRules.GetTagList.Length > 0 Then
                RunCategoryJsAcquisition.Tags = New AcquisitionResult.TagSet
                RunCategoryJsAcquisition.Tags.TagText = 任务.GetUploadRules.GetTypeId
            End If

            Dim 已采集ID As New List(Of String)
            ' Sized Count-1, so a task with no completed IDs gives an empty array. The IDs seed
            ' 已采集ID, which is written back at the end.
            Dim 已完成ID(任务.GetCompleteResultIds.Count - 1) As String
            任务.GetCompleteResultIds.CopyTo(已完成ID)
            已采集ID.AddRange(已完成ID)

            ' Title de-duplication covers only this run; it is not seeded from the task.
            Dim 已采集标题 As New List(Of String)

            步骤 = 3
            ' Leaves only through the Exit While statements or an exception caught by the outer
            ' Try.
            While True

                Dim 临时返回字符串 As String
                If 使用任务网址 Then
                    临时返回字符串 = GetHtml(任务.GetUrl & 页码, Nothing, Nothing, Nothing, True)
                Else
                    ' Keeps the part of the task URL after the first occurrence of a string-table
                    ' marker and appends the page counter. If the marker is absent, IndexOf gives
                    ' -1, so the whole URL is kept.
                    Dim 临时网址 As String = 临时共享部分POST前部分 & 任务.GetUrl.Substring(任务.GetUrl.IndexOf(StringTable.GetString(305096330)) + 1) & 页码
                    ' In only-shopping mode the URL gains the price bounds, upper (Y) first and
                    ' then lower (X), or a fixed suffix when no range is set.
                    If 任务.GetOnlyShopping Then
                        If 任务.GetPriceRange <> System.Drawing.PointF.Empty Then
                            临时网址 &= StringTable.GetString(305096322) & 任务.GetPriceRange.Y & StringTable.GetString(305096337) & 任务.GetPriceRange.X
                        Else
                            临时网址 &= StringTable.GetString(305096288)
                        End If
                    End If

                    临时返回字符串 = GetHtml(临时网址, Nothing, Nothing, Nothing, True)
                End If

                ' Rebuilt on every page. A separator is added only if the configured location
                ' lacks a trailing one, then a date folder formatted from the current time. An
                ' empty location leaves the directory empty.
                Dim 图片目录 As String = String.Empty
                If 任务.GetPicLocation.Length > 0 Then
                    图片目录 = 任务.GetPicLocation() & IIf(任务.GetPicLocation.Substring(任务.GetPicLocation.Length - 1, 1) = System.IO.Path.DirectorySeparatorChar, String.Empty, System.IO.Path.DirectorySeparatorChar) & ConvertDateTokens(任务.GetUploadRules.GetDateFolderFormat, Date.Now) & System.IO.Path.DirectorySeparatorChar
                    If Not Directory.Exists(图片目录) Then Directory.CreateDirectory(图片目录)
                End If

                ' The page list sits under the same string-table key twice: it is a field of the
                ' object stored under that key.
                Dim 读取转换模块 As New ValueHolder(临时返回字符串)
                Dim 返回内容 As Hashtable
                返回内容 = 读取转换模块.ParseJsonObject()
                Dim 采集列表 As ArrayList
                采集列表 = CType(CType(返回内容(StringTable.GetString(305096258)), Hashtable)(StringTable.GetString(305096258)), ArrayList)

                If 采集列表 Is Nothing Then
                    页码 += 1
                    ' With an end page set, stop once the counter passes end page × 4. Without
                    ' one, a page with no list is past the last page and ends the run.
                    If 任务.GetPage.Y = 0 OrElse 页码 > 任务.GetPage.Y * 4 Then
                        Exit While
                    End If
                Else

                    ' Logs only at counter 1 or multiples of four, which is the first request of
                    ' each user page. For example, counter 12 logs page Ceiling(12/4)=3, while
                    ' counter 13 logs nothing.
                    If 页码 = 1 OrElse 页码 Mod 4 = 0 Then
                        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), Date.Now & StringTable.GetString(305089584) & 任务.Line & StringTable.GetString(305095797) & Decimal.Ceiling(New Decimal(页码 / 4)) & StringTable.GetString(305095744))
                    End If

                    ' Each listed item has its own Try, so a failing item is skipped silently and
                    ' the page continues.
                    For 采集列表Index As Integer = 0 To 采集列表.Count - 1
                        Try

                            ' These four fields are converted to Long and kept as decimal strings.
                            ' A value that cannot convert throws, and the item is skipped.
                            Dim 开始ID As String = CType(CType(采集列表(采集列表Index), Hashtable)(StringTable.GetString(305096279)), Long)
                            Dim 结束ID As String = CType(CType(采集列表(采集列表Index), Hashtable)(StringTable.GetString(305096226)), Long)
                            Dim 采集网址 As String = CType(CType(采集列表(采集列表Index), Hashtable)(StringTable.GetString(305096248)), Long)
                            Dim 记录ID As String = CType(CType(采集列表(采集列表Index), Hashtable)(StringTable.GetString(305096206)), Long)
                            ' Previously collected IDs are skipped here only in only-shopping
                            ' mode; otherwise the title check further down is what prevents
                            ' duplicates.
                            If 已采集ID.Contains(记录ID) AndAlso 任务.GetOnlyShopping Then Continue For

                            ' The detail URL is built from the three listed numbers in the order
                            ' 结束ID, 采集网址, 开始ID.
                            Dim 临时WEB网址 As String = StringTable.GetString(305096193) & 结束ID & StringTable.GetString(305096647) & 采集网址 & StringTable.GetString(305096667) & 开始ID & StringTable.GetString(305096623)

                            Dim 返回的信息 As String = GetHtml(临时WEB网址, Nothing, Nothing, Nothing, True)

                            Dim 读取转换模块信息 As New ValueHolder(返回的信息)
                            Dim 保存数据信息 As Hashtable = 读取转换模块信息.ParseJsonObject()
                            ' Detail entries are read from a different second-level key than the
                            ' page list.
                            Dim 保存的数据 As ArrayList = CType(CType(保存数据信息(StringTable.GetString(305096258)), Hashtable)(StringTable.GetString(305096635)), ArrayList)

                            ' A detail document without that list contributes nothing for this
                            ' item.
                            If 保存的数据 Is Nothing Then Continue For

                            For 保存的数据Index As Integer = 0 To 保存的数据.Count - 1

                                Try

                                    ' Entries lacking the tag field are skipped in every mode. An
                                    ' empty tag list is skipped only in only-shopping mode;
                                    ' otherwise it falls to the information-only branch.
                                    Dim 临时标签 As ArrayList = CType(CType(保存的数据(保存的数据Index), Hashtable)(StringTable.GetString(305096590)), ArrayList)
                                    If 临时标签 Is Nothing Then Continue For
                                    If 临时标签.Count = 0 AndAlso 任务.GetOnlyShopping Then Continue For

                                    ' Uses a non-short-circuit And, so both conditions are
                                    ' evaluated. Per-tag records are produced only for a non-empty
                                    ' tag list outside only-information mode; otherwise the Else
                                    ' branch applies.
                                    If 临时标签.Count > 0 And Not 任务.GetOnlyInformation() Then
                                        For 临时标签Index As Integer = 0 To 临时标签.Count - 1
                                            Try

                                                ' Only tags whose ID equals this item's record ID
                                                ' produce records.
                                                If CType(临时标签(临时标签Index), Hashtable)(StringTable.GetString(305096206)).ToString = 记录ID Then

                                                    价格 = CType(临时标签(临时标签Index), Hashtable)(StringTable.GetString(305096607))
                                                    ' A non-numeric price becomes 0. In only-shopping
                                                    ' mode such a tag is then skipped instead of being
                                                    ' recorded at price 0.
                                                    If Not IsNumeric(价格) Then
                                                        价格 = 0
                                                        If RunCategoryJsAcquisition.Task.GetOnlyShopping Then
                                                            ' Logs the notice only once while non-numeric prices
                                                            ' keep arriving. The flag is cleared when a tag
                                                            ' passes this check and after every detail entry, so
                                                            ' the notice appears at most once per entry.
                                                            If Not _tagPriceNoticeShown Then
                                                                GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), Date.Now & StringTable.GetString(305089584) & 任务.Line & StringTable.GetString(305096005))
                                                            End If
                                                            _tagPriceNoticeShown = True
                                                            Continue For
                                                        End If
                                                    End If

                                                    步骤 = 10
                                                    _tagPriceNoticeShown = False

                                                    ' The range is inclusive, with X as the minimum and
                                                    ' Y as the maximum. For a range of (10, 50), a price
                                                    ' of 9.5 is skipped and 50 is kept. A price forced
                                                    ' to 0 is dropped whenever the minimum is above 0.
                                                    If 任务.GetPriceRange <> System.Drawing.PointF.Empty Then
                                                        If CType(价格, Double) < 任务.GetPriceRange.X OrElse CType(价格, Double) > 任务.GetPriceRange.Y Then
                                                            Continue For
                                                        End If
                                                    End If

                                                    Dim 临时结果 As New AcquisitionResult.Record
                                                    With 临时结果
                                                        ' Nick, send date and synopsis come from the detail
                                                        ' entry, while link, picture URL, title and price
                                                        ' come from the matching tag.
                                                        .SetNick(CType(CType(保存的数据(保存的数据Index), Hashtable)(StringTable.GetString(305096595)), String))
                                                        .SetSendDate(CType(CType(保存的数据(保存的数据Index), Hashtable)(StringTable.GetString(305096552)), String))
                                                        ' A non-empty send date is read as Unix time; a
                                                        ' missing or empty one becomes today's short date.
                                                        If .GetSendDate IsNot Nothing AndAlso .GetSendDate.Length > 0 Then
                                                            .SetSendDate(FromUnixTime(.GetSendDate).ToString)
                                                        Else
                                                            .SetSendDate(Now.ToShortDateString)
                                                        End If
                                                        .SetLink(CType(CType(临时标签(临时标签Index), Hashtable)(StringTable.GetString(305096567)), String))
                                                        ' The link is stored first and then replaced by its
                                                        ' unescaped form.
                                                        .SetLink(UnescapeText(临时结果.GetLink()))
                                                        .SetPicAddress(图片目录)
                                                        .SetPicFtpUrl(任务.GetUploadRules.GetMediasDir)
                                                        .SetPicUrl(CType(CType(临时标签(临时标签Index), Hashtable)(StringTable.GetString(305096525)), String))
                                                        .SetSynopsis(CType(CType(保存的数据(保存的数据Index), Hashtable)(StringTable.GetString(305096512)), String))
                                                        .SetTitle(CType(CType(临时标签(临时标签Index), Hashtable)(StringTable.GetString(305096494)), String))
                                                        .SetResult(RunCategoryJsAcquisition)
                                                        .SetPrice(CType(价格, Single))
                                                        ' The entry's array is joined with a string-table
                                                        ' separator. If the field is absent, the call throws
                                                        ' and the catch drops this tag.
                                                        Dim 图片 As ArrayList = CType(CType(保存的数据(保存的数据Index), Hashtable)(StringTable.GetString(305096482)), ArrayList)
                                                        .SetTag(Join(图片.ToArray, StringTable.GetString(305089496)))
                                                    End With

                                                    ' A title already collected in this run is not added
                                                    ' again. A new title is added together with its
                                                    ' record ID, which later feeds back into the task.
                                                    If Not 已采集标题.Contains(临时结果.GetTitle) Then
                                                        RunCategoryJsAcquisition.Records.Add(临时结果)
                                                        已采集ID.Add(记录ID)
                                                        已采集标题.Add(临时结果.GetTitle)
                                                        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), Date.Now & StringTable.GetString(305089584) & 任务.Line & StringTable.GetString(305095984) & 临时结果.GetTitle)
                                                    End If
                                                End If
                                            Catch ex As Exception

                                            End Try
                                        Next
                                    Else
                                        ' Information-only records are made only outside
                                        ' only-shopping mode. They have no link or price, and the
                                        ' title is copied from the synopsis.
                                        If Not 任务.GetOnlyShopping Then
                                            Dim 临时结果 As New AcquisitionResult.Record
                                            With 临时结果
                                                .SetNick(CType(CType(保存的数据(保存的数据Index), Hashtable)(StringTable.GetString(305096595)), String))
                                                .SetSendDate(CType(CType(保存的数据(保存的数据Index), Hashtable)(StringTable.GetString(305096552)), String))
                                                If .GetSendDate IsNot Nothing AndAlso .GetSendDate.Length > 0 Then
                                                    .SetSendDate(FromUnixTime(.GetSendDate).ToString)
                                                Else
                                                    .SetSendDate(Now.ToShortDateString)
                                                End If
                                                .SetPicAddress(图片目录)
                                                .SetPicFtpUrl(任务.GetUploadRules.GetMediasDir)
                                                ' The picture URL comes from the entry's own field,
                                                ' not from a tag.
                                                .SetPicUrl(CType(CType(保存的数据(保存的数据Index), Hashtable)(StringTable.GetString(305096500)), String))
                                                .SetSynopsis(CType(CType(保存的数据(保存的数据Index), Hashtable)(StringTable.GetString(305096512)), String))
                                                .SetTitle(.GetSynopsis())
                                                .SetResult(RunCategoryJsAcquisition)
                                                Dim 图片 As ArrayList = CType(CType(保存的数据(保存的数据Index), Hashtable)(StringTable.GetString(305096482)), ArrayList)
                                                .SetTag(Join(图片.ToArray, StringTable.GetString(305089496)))
                                            End With

                                            ' An empty title, such as one from a missing synopsis,
                                            ' is rejected along with duplicates.
                                            If 临时结果.GetTitle.Length > 0 AndAlso Not 已采集标题.Contains(临时结果.GetTitle) Then
                                                RunCategoryJsAcquisition.Records.Add(临时结果)
                                                已采集ID.Add(记录ID)
                                                已采集标题.Add(临时结果.GetTitle)
                                                GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), Date.Now & StringTable.GetString(305089584) & 任务.Line & StringTable.GetString(305095984) & 临时结果.GetTitle)
                                            End If
                                        End If
                                    End If
                                Catch ex As Exception

                                End Try
                                ' Clearing the flag after each detail entry lets the next entry
                                ' show the price notice again.
                                _tagPriceNoticeShown = False
                            Next
                        Catch ex As Exception

                        End Try
                    Next

                    页码 += 1
                    ' And binds tighter than OrElse. With an end page of 2, the run stops once the
                    ' counter reaches 8, so starting from 1 it makes seven requests. With no end
                    ' page, it stops after counter 400.
                    If 任务.GetPage.Y > 0 AndAlso 页码 >= 任务.GetPage.Y * 4 OrElse 任务.GetPage.Y = 0 AndAlso 页码 > 400 Then Exit While
                End If

                Continue While
            End While


            ' Writes back the seeded IDs together with the IDs added in this run, so later
            ' only-shopping runs of the task skip all of them.
            RunCategoryJsAcquisition.Task.SetCompleteResultIds(已采集ID)

            GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), Date.Now & StringTable.GetString(305089584) & 任务.Line & StringTable.GetString(305095961) & RunCategoryJsAcquisition.Records.Count & StringTable.GetString(305096442))
            步骤 = 14
        Catch ex As Exception
            ' Only exceptions that escape the per-item, per-entry and per-tag catches reach this
            ' point, which ends the run.
            SendToForm(StringTable.GetString(305101337) & ex.Message & StringTable.GetString(305096453) & 步骤)
        End Try
    End Function

    ''' <summary>
    ''' Splits on ';' and rebuilds the text, so the separators themselves are dropped: "x;y" gives
    ''' "xy". Pieces without the string-table marker are appended unchanged.
    ''' </summary>
    Public Function DecodeEntityList(ByVal 文本 As String) As String
        Dim 片段 As String()

        片段 = 文本.Split(";"c)
        DecodeEntityList = String.Empty

        Try

            For 片段Index As Integer = 0 To UBound(片段)
                If 片段(片段Index).Contains(StringTable.GetString(305096466)) Then
                    Dim 片段拆分 As String()
                    片段拆分 = 片段(片段Index).Split("&"c)
                    ' Text before the first '&' of the piece is kept only when the first piece of
                    ' the whole input is non-empty.
                    If 片段(0).Length > 0 Then DecodeEntityList &= 片段拆分(0)
                    片段(片段Index) = 片段(片段Index).Substring(片段(片段Index).IndexOf(StringTable.GetString(305094889)) + 1)
                    ' ChrW accepts codes from -32768 to 65535. A value outside that range throws,
                    ' and the catch then returns an empty string.
                    If IsNumeric(片段(片段Index)) Then DecodeEntityList &= ChrW(CType(片段(片段Index), Integer))
                Else
                    DecodeEntityList &= 片段(片段Index)
                End If
            Next
        Catch ex As Exception
            ' Any exception discards the partial output instead of returning it.
            Return String.Empty
        End Try

        Return DecodeEntityList
    End Function

End Module
