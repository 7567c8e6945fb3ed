' Finishes one acquisition run: it takes the collected result, cleans and enriches its records,
' optionally downloads and uploads their pictures, publishes them, writes them to a file and marks
' the task finished. The path depends on the task. Tasks with no API, shop or PID acquisition
' either go through the mobile-rule publisher or look up each item's details in one batch to
' filter records. Title-keyword (API or PID) tasks and shop-ID tasks are rewritten record by
' record. Every path logs progress to the main form and ends at MissionEnd, where the task is
' closed.
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Text
Partial Public Module Runing
    ''' <summary>
    ''' e is the AcquisitionResult passed in as an Object. The sub reads result.Records, result.Task
    ''' and result.UploadRule and mutates the records in place. Any exception is caught at the end
    ''' and reported through SendToForm, together with the last stepNo reached.
    ''' </summary>
    Private Sub FinishAcquisition(ByVal e As Object)
        ' Progress marker reported with any caught exception. The values are not in order: 19
        ' follows 8, and 11 is set by every publish stage, so a reported 11 does not identify the
        ' branch. It stays 0 if the cast of e fails.
        Dim stepNo As Integer = 0
        Dim result As AcquisitionResult
        Dim records As List(Of AcquisitionResult.Record)
        Dim detailResponses As Top.Api.Response.TaobaokeItemsDetailGetResponse()
        ' Filled only in the generic-rule branch after a non-empty batch lookup. Every later use
        ' sits behind GoTo exits that skip it when no lookup happened.
        Dim matchedRecords As List(Of AcquisitionResult.Record), rejectedRecords As List(Of AcquisitionResult.Record)
        Try
            ' CType throws if e is not an AcquisitionResult. The Catch then reports stepNo 0, and
            ' FinishMission is never called.
            result = CType(e, AcquisitionResult)
            ' records and result.Records are the same List object, so every Remove or Set on
            ' records changes result.Records, which is what the picture, publish and export steps
            ' read.
            records = result.Records
            ' An empty run jumps straight to MissionEnd. ExportRecordsToFile is skipped, but the
            ' finish message is still logged and FinishMission still runs.
            If records.Count = 0 Then GoTo MissionEnd
            '非API返回
            If result.Task.ApiAcquisition Is Nothing AndAlso result.Task.ApiShopAcquisition Is Nothing AndAlso result.Task.PidAcquisition Is Nothing Then
                ' A mobile upload rule takes this branch. The records are handed to
                ' FilterAndRewriteRecords and then go straight to pictures and publishing, with
                ' none of the batch detail lookup used by the generic branch.
                If result.UploadRule.GetUploadWap() IsNot Nothing Then '手机规则
                    '发布到手机端
                    FilterAndRewriteRecords(result)
                    ' Every log line is posted with BeginInvoke, so it runs later on the main
                    ' form's UI thread and this sub does not wait for it. Each message is the
                    ' current time, a StringTable prefix, the task's Line and a StringTable
                    ' suffix.
                    GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), System.DateTime.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305100866))
                    ' Pictures are fetched only when the task has a picture location. They go on
                    ' to FTP only when OptionEnabled and the rule's FTP flag are both set.
                    If result.Task.GetPicLocation().Length > 0 Then
                        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), System.DateTime.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305100843))
                        FetchPictures(result, True)
                        If OptionEnabled AndAlso result.UploadRule.GetUploadToFtp() Then
                            UploadPictures(result, True)
                        End If
                    End If
                    stepNo = 11
                    ' Publishing happens only when OptionEnabled is set. Otherwise the records
                    ' just reach the export at stepNo 12.
                    If OptionEnabled Then
                        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), System.DateTime.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305100848))
                        '发布到术语部落
                        If result.Task.GetCatalogName() IsNot Nothing Then
                            ' The catalog reads its records from its own Records property, so it
                            ' must receive result.Records before the binding is built.
                            result.Task.GetCatalog().Records = result.Records '给shuyuaction添加结果
                            ' The binding gets the catalog's nodes and the database info that
                            ' AppData.GetDataBaseInfos holds under the key returned by the task's
                            ' upload rules' GetDatabase.
                            Dim binding As New SourceCatalog.CatalogBinding(result.Task.GetCatalog().Nodes, AppData.GetDataBaseInfos()(result.Task.GetUploadRules().GetDatabase()), Nothing)
                            ' RunAll's Boolean only chooses the message. On success the log
                            ' includes result.ErrRecords.Count; on failure a separate message is
                            ' logged and the run carries on to export.
                            If binding.RunAll() Then
                                GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), System.DateTime.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305100819) & result.ErrRecords.Count & StringTable.GetString(305101308))
                            Else
                                GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), System.DateTime.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305101261))
                            End If
                            '发布到术语结束
                        Else
                            '直接发布到网站数据库
                            '提交成功的信息进库
                            If result.UploadRule.GetSpecialVersionNum() > 0 Then '有时间差
                                ' With a time delay, the records are published through
                                ' UploadRecordsInGroups instead of UploadRecords.
                                UploadRecordsInGroups(result)
                            Else
                                UploadRecords(result)
                            End If
                        End If
                    End If
                    '---------计划任务入库结束,开始API处理
                Else '通用规则
                    '对所有的记录进行过滤分割，把逗号分割的去掉一个商品，但是，仍然提交原始采集的记录到数据库
                    Dim ids As New List(Of String)
                    ' Cleans every record and collects the item ids to look up. The ids come only
                    ' from records with a non-empty id, so records without one can never be
                    ' matched later.
                    For i As Integer = 0 To records.Count - 1
                        For k As Integer = 0 To _unsafeChars.Count - 1
                            ' Both the pattern removal and the per-character removal run inside
                            ' the loop over _unsafeChars. With an empty _unsafeChars, neither the
                            ' title nor the synopsis is changed here.
                            records(i).SetTitle(Regex.Replace(records(i).GetTitle(), StringTable.GetString(305101272), String.Empty))
                            records(i).SetSynopsis(Regex.Replace(records(i).GetSynopsis(), StringTable.GetString(305101272), String.Empty))
                            records(i).SetTitle(records(i).GetTitle().Replace(CStr(_unsafeChars(k)), String.Empty))
                            records(i).SetSynopsis(records(i).GetSynopsis().Replace(CStr(_unsafeChars(k)), String.Empty))
                        Next
                        If records(i).GetId().Length > 0 Then
                            ids.Add(records(i).GetId())
                        End If
                    Next
                    stepNo = 1
                    GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), System.DateTime.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305101102))
                    Try
                        ' One batch call fetches the details for all collected ids. Any exception
                        ' from it logs a message and ends the run at MissionEnd without export.
                        detailResponses = GetItemDetailsBatch(ids.ToArray, result.UploadRule)
                    Catch ex As Exception
                        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), System.DateTime.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305101109))
                        GoTo MissionEnd
                    End Try
                    stepNo = 2
                    ' A batch that returns no responses also ends the run at MissionEnd without
                    ' export.
                    If detailResponses.Length = 0 Then '如果操作失败，而跳出
                        GoTo MissionEnd
                    Else
                        matchedRecords = New List(Of AcquisitionResult.Record)
                        rejectedRecords = New List(Of AcquisitionResult.Record)
                        ' Responses flagged IsError are skipped. Each detail of the other
                        ' responses is compared against the records in order.
                        For i As Integer = 0 To UBound(detailResponses)
                            If detailResponses(i).IsError Then
                                Continue For
                            Else
                                For j As Integer = 0 To detailResponses(i).TaobaokeItemDetails.Count - 1
                                    For k As Integer = 0 To records.Count - 1
                                        ' The numeric NumIid is turned into a string and compared
                                        ' with the record's id string. For example, NumIid 12345
                                        ' matches a record whose id is exactly "12345".
                                        If records(k).GetId() = detailResponses(i).TaobaokeItemDetails(j).Item.NumIid.ToString Then
                                            records(k).SetLink(detailResponses(i).TaobaokeItemDetails(j).ClickUrl)
                                            records(k).SetShopLink(detailResponses(i).TaobaokeItemDetails(j).ShopClickUrl)
                                            records(k).SetShopNick(detailResponses(i).TaobaokeItemDetails(j).Item.Nick)
                                            ' OnSale becomes True only when ApproveStatus equals
                                            ' that StringTable entry exactly.
                                            records(k).SetOnSale(detailResponses(i).TaobaokeItemDetails(j).Item.ApproveStatus = StringTable.GetString(305087351))
                                            ' Exit For leaves only the record loop. So each detail
                                            ' updates and marks at most the first record with its
                                            ' id, and a later duplicate record with the same id
                                            ' stays unmatched.
                                            matchedRecords.Add(records(k)) : Exit For
                                        End If
                                    Next
                                Next
                            End If
                        Next
                    End If
                    stepNo = 3
                    ' Processing continues when the rule has a time delay (SpecialVersionNum > 0)
                    ' whatever was matched, or when it has no delay and at least one record
                    ' matched. For example, SpecialVersionNum 0 with zero matches falls to the
                    ' Else, which only logs, and the run then goes to export.
                    If (result.UploadRule.GetSpecialVersionNum() = 0 AndAlso matchedRecords.Count > 0) OrElse result.UploadRule.GetSpecialVersionNum() > 0 Then
                        For i As Integer = 0 To records.Count - 1
                            ' A record is rejected when the task is OnlyShopping and the record
                            ' was not matched, or when both title and synopsis are empty, or when
                            ' a delay is set and the synopsis is shorter than 10 characters. For
                            ' example, a 9-character synopsis with SpecialVersionNum 1 is
                            ' rejected.
                            If (result.Task.GetOnlyShopping() AndAlso Not matchedRecords.Contains(records(i))) OrElse (records(i).GetTitle().Length = 0 AndAlso records(i).GetSynopsis().Length = 0) OrElse (result.UploadRule.GetSpecialVersionNum() > 0 AndAlso records(i).GetSynopsis().Length < 10) Then '如果时间差入库不成功，即已到达时间差，而没有关键词的。
                                stepNo = 4
                                ' Rejected records are only collected here. They are removed from
                                ' the list after the loop, so the loop's index over records stays
                                ' valid.
                                rejectedRecords.Add(records(i))
                            Else
                                stepNo = 5
                                '处理关键字
                                If records(i).GetResult().UploadRule.GetKeyLinkTable().Length > 0 Then
                                    ' The synopsis is copied to a local, handed with the rule's
                                    ' key-link table to ReplaceSpinTokens, and written back. An
                                    ' exception anywhere in this block leaves the record's
                                    ' synopsis unchanged and processing goes on.
                                    Try
                                        Dim spinRule As String = records(i).GetResult().UploadRule.GetKeyLinkTable()
                                        Dim record As AcquisitionResult.Record = records(i)
                                        Dim synopsis As String = record.GetSynopsis()
                                        ReplaceSpinTokens(spinRule, synopsis)
                                        record.SetSynopsis(synopsis)
                                    Catch
                                    End Try
                                End If
                                stepNo = 6
                                ' Tags are picked only for records that have no tag yet. A record
                                ' that already has a tag keeps it.
                                If records(i).GetResult().UploadRule.GetTagList().Length > 0 AndAlso records(i).GetTag().Length = 0 Then '只要提取过的就不再提取
                                    Try
                                        records(i).SetTag(PickRandomTags(records(i)))
                                    Catch
                                    End Try
                                End If
                                stepNo = 7
                                If records(i).GetResult().UploadRule.GetRewriteTitle() Then
                                    ' Randomize reseeds Visual Basic's Rnd generator from the
                                    ' system timer before replacements are taken for this record.
                                    Randomize()
                                    Try
                                        ' The title is split by AppData.Segment. A word found as a
                                        ' key in the keyword groups is replaced by that group's
                                        ' GetReplacement result, and other words are kept. A
                                        ' Nothing result or an exception leaves the title as it
                                        ' was.
                                        Dim words As String() = AppData.Segment(records(i).GetTitle())
                                        If words IsNot Nothing Then
                                            For c As Integer = 0 To UBound(words)
                                                If AppData.GetKeywordGroups().ContainsKey(words(c)) Then
                                                    words(c) = AppData.GetKeywordGroups()(words(c)).GetReplacement()
                                                End If
                                            Next
                                            ' The words are joined with no separator. For example,
                                            ' segments "a","b","c" with "b" replaced by "x" give
                                            ' the title "axc".
                                            records(i).SetTitle(Join(words, String.Empty))
                                        End If
                                    Catch
                                    End Try
                                End If
                                stepNo = 8
                                If records(i).GetResult().UploadRule.GetRewriteContent() Then
                                    Randomize()
                                    Try
                                        ' Same word-by-word replacement as the title step, applied
                                        ' to the synopsis when the rule's content-rewrite flag is
                                        ' set.
                                        Dim words As String() = AppData.Segment(records(i).GetSynopsis())
                                        If words IsNot Nothing Then
                                            For c As Integer = 0 To UBound(words)
                                                If AppData.GetKeywordGroups().ContainsKey(words(c)) Then
                                                    words(c) = AppData.GetKeywordGroups()(words(c)).GetReplacement()
                                                End If
                                            Next
                                            records(i).SetSynopsis(Join(words, String.Empty))
                                        End If
                                    Catch
                                    End Try
                                End If
                                stepNo = 19
                                ' A rate page count above 0 fetches reviews one item at a time.
                                ' GetItemInitIdOfItem resolves the item's user id first, and
                                ' ParseRates is given that id, the item id, the task and the page
                                ' count.
                                If result.Task.GetRatePage() > 0 Then
                                    GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), System.DateTime.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305101550) & records(i).GetId() & StringTable.GetString(305101559))
                                    ' An empty user id only logs a message, and Rates is left unset
                                    ' for that record.
                                    Dim userId As String = GetItemInitIdOfItem(records(i).GetId())
                                    If userId.Length > 0 Then
                                        records(i).Rates = ParseRates(userId, records(i).GetId(), result.Task, result.Task.GetRatePage())
                                        ' records.Count - i counts the current record and all
                                        ' records after it. For example, 10 records at i = 3 log
                                        ' 7.
                                        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), System.DateTime.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305101512) & records(i).Rates.Count & StringTable.GetString(305101527) & (records.Count - i) & StringTable.GetString(305100995))
                                    Else
                                        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), System.DateTime.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305101472) & records(i).GetId() & StringTable.GetString(305101453) & (records.Count - i) & StringTable.GetString(305100995))
                                    End If
                                End If
                            End If
                        Next
                        stepNo = 9
                        '执行删除的操作，要把不成功的记录和 已成功的分离开来，并提出，成功的，添加到数据库的记录中,不成功的，发布到不保存采集记录的文件中
                        For i As Integer = 0 To rejectedRecords.Count - 1
                            ' Removing from records also removes from result.Records, because they
                            ' are the same list. So pictures, publishing and export see only the
                            ' records that were kept.
                            records.Remove(rejectedRecords(i))
                        Next
                        stepNo = 10
                        ' The rejected count is logged only when at least one record was dropped.
                        If rejectedRecords.Count > 0 Then GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), System.DateTime.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305101458) & rejectedRecords.Count & StringTable.GetString(305101411))
                        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), System.DateTime.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305100866))
                        If result.Task.GetPicLocation().Length > 0 Then
                            GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), System.DateTime.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305100843))
                            FetchPictures(result, True)
                            If OptionEnabled AndAlso result.UploadRule.GetUploadToFtp() Then
                                UploadPictures(result, True)
                            End If
                        End If
                        ' From here, picture handling and publishing repeat the mobile-rule
                        ' branch, but run on the filtered records.
                        stepNo = 11
                        If OptionEnabled Then
                            GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), System.DateTime.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305100848))
                            '发布到术语部落
                            If result.Task.GetCatalogName() IsNot Nothing Then
                                result.Task.GetCatalog().Records = result.Records '给shuyuaction添加结果
                                Dim binding As New SourceCatalog.CatalogBinding(result.Task.GetCatalog().Nodes, AppData.GetDataBaseInfos()(result.Task.GetUploadRules().GetDatabase()), Nothing)
                                If binding.RunAll() Then
                                    GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), System.DateTime.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305100819) & result.ErrRecords.Count & StringTable.GetString(305101308))
                                Else
                                    GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), System.DateTime.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305101261))
                                End If
                                '发布到术语结束
                            Else
                                '直接发布到网站数据库
                                '提交成功的信息进库
                                If result.UploadRule.GetSpecialVersionNum() > 0 Then '有时间差
                                    UploadRecordsInGroups(result)
                                Else
                                    UploadRecords(result)
                                End If
                            End If
                        End If
                    Else
                        ' Reached when there is no delay and no record matched the batch lookup.
                        ' Nothing is fetched or published, and the run still continues to export.
                        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), System.DateTime.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305101388))
                    End If
                End If
            ElseIf result.Task.ApiAcquisition IsNot Nothing OrElse result.Task.PidAcquisition IsNot Nothing Then '按标题的关键词
                '对所有的记录进行过滤分割，把逗号分割的去掉一个商品，但是，仍然提交原始采集的记录到数据库
                For i As Integer = 0 To records.Count - 1
                    '去掉标题中的异形符
                    For k As Integer = 0 To _unsafeChars.Count - 1
                        ' In this branch only the title is cleared of each _unsafeChars entry. The
                        ' pattern removal and the synopsis cleaning used by the generic branch are
                        ' not applied.
                        records(i).SetTitle(records(i).GetTitle().Replace(CStr(_unsafeChars(k)), String.Empty))
                    Next
                    stepNo = 14
                    '处理关键字
                    If records(i).GetResult().UploadRule.GetKeyLinkTable().Length > 0 Then
                        Try
                            Dim spinRule As String = records(i).GetResult().UploadRule.GetKeyLinkTable()
                            Dim record As AcquisitionResult.Record = records(i)
                            Dim synopsis As String = record.GetSynopsis()
                            ReplaceSpinTokens(spinRule, synopsis)
                            record.SetSynopsis(synopsis)
                        Catch
                        End Try
                    End If
                    stepNo = 15
                    ' Unlike the generic branch, tags are picked again even if the record already
                    ' has one, which replaces any existing tag.
                    If records(i).GetResult().UploadRule.GetTagList().Length > 0 Then
                        Try
                            records(i).SetTag(PickRandomTags(records(i)))
                        Catch
                        End Try
                    End If
                    stepNo = 16
                    If records(i).GetResult().UploadRule.GetRewriteTitle() Then
                        Randomize()
                        Try
                            Dim words As String() = AppData.Segment(records(i).GetTitle())
                            If words IsNot Nothing Then
                                For c As Integer = 0 To UBound(words)
                                    If AppData.GetKeywordGroups().ContainsKey(words(c)) Then
                                        words(c) = AppData.GetKeywordGroups()(words(c)).GetReplacement()
                                    End If
                                Next
                                records(i).SetTitle(Join(words, String.Empty))
                            End If
                        Catch
                        End Try
                    End If
                    stepNo = 17
                    If records(i).GetResult().UploadRule.GetRewriteContent() Then
                        Randomize()
                        Try
                            Dim words As String() = AppData.Segment(records(i).GetSynopsis())
                            If words IsNot Nothing Then
                                For c As Integer = 0 To UBound(words)
                                    If AppData.GetKeywordGroups().ContainsKey(words(c)) Then
                                        words(c) = AppData.GetKeywordGroups()(words(c)).GetReplacement()
                                    End If
                                Next
                                records(i).SetSynopsis(Join(words, String.Empty))
                            End If
                        Catch
                        End Try
                    End If
                    stepNo = 18
                    ' Reviews are fetched only for records with a non-empty id. The
                    ' remaining-count example given for the generic branch holds here too.
                    If result.Task.GetRatePage() > 0 AndAlso records(i).GetId().Length > 0 Then
                        '一个个的请求页面，效率实在太慢
                        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), System.DateTime.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305101550) & records(i).GetId() & StringTable.GetString(305101559))
                        Dim userId As String = GetItemInitIdOfItem(records(i).GetId())
                        If userId.Length > 0 Then
                            records(i).Rates = ParseRates(userId, records(i).GetId(), result.Task, result.Task.GetRatePage())
                            GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), System.DateTime.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305101512) & records(i).Rates.Count & StringTable.GetString(305101527) & (records.Count - i) & StringTable.GetString(305100995))
                        Else
                            GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), System.DateTime.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305101472) & records(i).GetId() & StringTable.GetString(305101453) & (records.Count - i) & StringTable.GetString(305100995))
                        End If
                    End If
                Next
                '***************开始执行发布的任务
                If result.Task.GetPicLocation().Length > 0 Then '如果采集后要下载图片，则先下载图片
                    GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), System.DateTime.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305100843))
                    ' A picture-download exception logs a message and ends the run at MissionEnd.
                    ' The later publish and export steps are skipped.
                    Try
                        '下载图片
                        FetchPictures(result, True)
                    Catch ex As Exception
                        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), System.DateTime.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305101353))
                        GoTo MissionEnd
                    End Try
                    ' If no records are left after the picture download, the same message is
                    ' logged and the run ends without publishing or export.
                    If result.Records.Count = 0 Then
                        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), System.DateTime.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305101353))
                        GoTo MissionEnd
                    End If
                    ' FTP upload follows the picture download only when OptionEnabled and the
                    ' rule's FTP flag are both set.
                    If OptionEnabled AndAlso result.UploadRule.GetUploadToFtp() Then
                        UploadPictures(result, True)
                    End If
                End If
                stepNo = 11
                ' Publishing matches the other branches: to the catalog when the task names one,
                ' otherwise grouped upload when a delay is set, else a plain upload.
                If OptionEnabled Then
                    GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), System.DateTime.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305100848))
                    '发布到术语部落
                    If result.Task.GetCatalogName() IsNot Nothing Then
                        result.Task.GetCatalog().Records = result.Records '给shuyuaction添加结果
                        Dim binding As New SourceCatalog.CatalogBinding(result.Task.GetCatalog().Nodes, AppData.GetDataBaseInfos()(result.Task.GetUploadRules().GetDatabase()), Nothing)
                        If binding.RunAll() Then
                            GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), System.DateTime.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305100819) & result.ErrRecords.Count & StringTable.GetString(305101308))
                        Else
                            GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), System.DateTime.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305101261))
                        End If
                        '发布到术语结束
                    Else
                        '直接发布到网站数据库
                        '提交成功的信息进库
                        If result.UploadRule.GetSpecialVersionNum() > 0 Then '有时间差
                            UploadRecordsInGroups(result)
                        Else
                            UploadRecords(result)
                        End If
                    End If
                End If
            ElseIf result.Task.ApiShopAcquisition IsNot Nothing Then '通过店铺ID采集的
                '对所有的记录进行过滤分割，把逗号分割的去掉一个商品，但是，仍然提交原始采集的记录到数据库
                For i As Integer = 0 To records.Count - 1
                    For k As Integer = 0 To _unsafeChars.Count - 1
                        ' Shop records are cleaned on their shop description and shop title rather
                        ' than on title and synopsis. The pattern removal on the description runs
                        ' once per _unsafeChars entry, so an empty _unsafeChars leaves both fields
                        ' unchanged.
                        records(i).SetShopDesc(Regex.Replace(records(i).GetShopDesc(), StringTable.GetString(305101272), String.Empty))
                        records(i).SetShopTitle(records(i).GetShopTitle().Replace(CStr(_unsafeChars(k)), String.Empty))
                        records(i).SetShopDesc(records(i).GetShopDesc().Replace(CStr(_unsafeChars(k)), String.Empty))
                    Next
                    ' As in the API branch, tags are picked whenever the rule has a tag list,
                    ' whether or not the record already has a tag.
                    If records(i).GetResult().UploadRule.GetTagList().Length > 0 Then
                        Try
                            records(i).SetTag(PickRandomTags(records(i)))
                        Catch
                        End Try
                    End If
                Next
                '***************开始执行发布的任务
                If result.Task.GetPicLocation().Length > 0 Then '如果采集内容中的URL 图片
                    GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), System.DateTime.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305100843))
                    ' Picture failure and an empty record list after download end the run at
                    ' MissionEnd here too, without publishing or export.
                    Try
                        '下载图片
                        FetchPictures(result, True)
                    Catch ex As Exception
                        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), System.DateTime.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305101353))
                        GoTo MissionEnd
                    End Try
                    If result.Records.Count = 0 Then
                        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), System.DateTime.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305101353))
                        GoTo MissionEnd
                    End If
                    If OptionEnabled AndAlso result.UploadRule.GetUploadToFtp() Then
                        UploadPictures(result, True)
                    End If
                End If
                stepNo = 11
                ' Shop records have no delay split. They go either to the catalog or through
                ' UploadShopRecords.
                If OptionEnabled Then
                    GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), System.DateTime.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305100848))
                    '发布到术语部落
                    If result.Task.GetCatalogName() IsNot Nothing Then
                        result.Task.GetCatalog().Records = result.Records '给shuyuaction添加结果
                        Dim binding As New SourceCatalog.CatalogBinding(result.Task.GetCatalog().Nodes, AppData.GetDataBaseInfos()(result.Task.GetUploadRules().GetDatabase()), Nothing)
                        If binding.RunAll() Then
                            GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), System.DateTime.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305100819) & result.ErrRecords.Count & StringTable.GetString(305101308))
                        Else
                            GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), System.DateTime.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305101261))
                        End If
                        '发布到术语结束
                    Else
                        '现发布到网站再发布到术语
                        UploadShopRecords(result)
                    End If
                End If
            End If
            stepNo = 12
            ' Only runs that did not jump to MissionEnd reach the export. It writes the records
            ' left in result.Records for the task.
            result.ExportRecordsToFile(result.Task)
MissionEnd:
            ' Every path that does not throw ends here, including early exits for empty records,
            ' failed lookups and picture errors.
            stepNo = 13
            ' The finish message is posted before FinishMission updates the task, so it is logged
            ' even on early exits.
            GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), System.DateTime.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305101322))
            '更新任务.
            result.Task.FinishMission()
        Catch ex As Exception
            ' An exception anywhere skips FinishMission and the export. Only the exception message
            ' and the last stepNo are sent to the form, so the task is not marked finished.
            SendToForm(StringTable.GetString(305101337) & ex.Message & StringTable.GetString(305101804) & stepNo)
        End Try
    End Sub
End Module
