Imports System.Data.OleDb
Imports System.Text
Partial Public Module Runing

    Public Sub UploadRecords(ByVal e As AcquisitionResult)
        Dim stage As Integer = 0
        Try
            Dim errMsg As String = String.Empty
            Dim dbInfo As ApplicationData.DataBaseInfo
            If Not e.Task.DemoDtb Is Nothing Then
                dbInfo = e.Task.DemoDtb
            Else
                dbInfo = AppData.GetDataBaseInfos()(e.UploadRule.GetDatabase())
            End If

            Dim sql As String = String.Concat(StringTable.GetString(305075982), dbInfo.TablePrefix, StringTable.GetString(305074413))
            Dim dtb As DataTable = AppUtilities.QueryTable(dbInfo.ConnStr, sql, errMsg)
            If dtb Is Nothing OrElse dtb.Rows.Count = 0 Then
                MessageBox.Show(StringTable.GetString(305074430), StringTable.GetString(305074391), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If
            Dim arandata As Integer
            If IsDBNull(dtb.Rows(0)(StringTable.GetString(305074348))) Then
                arandata = 0
            Else
                arandata = CInt(dtb.Rows(0)(StringTable.GetString(305074348)))
            End If
            dtb.Dispose()

            Dim tablePrefix As String = dbInfo.TablePrefix
            Dim addonTable As String = e.UploadRule.GetAddonTable()

            stage = 1
            Dim adddate As String = ToUnixTime(DateTime.Now)
            Dim hasimg As String = 0
            Dim def As String = String.Empty

            Dim setdef As Boolean = e.UploadRule.GetTagField().Length > 0


            stage = 2
            Randomize()
            Dim rnd As New Random
            Dim batches As New List(Of TextPair)
            Dim batchRecords As New List(Of AcquisitionResult.Record)
            Dim batchValues As New List(Of List(Of String))
            For Each replayResult As AcquisitionResult.Record In e.Records
                If e.ErrRecords.Contains(replayResult) Then Continue For
                arandata += 1

                adddate = ToUnixTime(DateAdd(DateInterval.Day, -1, DateTime.Now))


                Dim clickRange() = e.UploadRule.GetClickRange().Split("-"c)
                Dim dayRange() = e.UploadRule.GetDayRange().Split("-"c)

                Dim daysum As String = rnd.Next(dayRange(0), dayRange(1))
                Dim dbcourseMayWord As String = daysum
                Dim dbcontent As String = String.Empty


                Dim adddate2 As String = ToUnixTime(DateTime.Parse(replayResult.GetSendDate()))

                Dim ztmp = adddate2

                stage = 3
                If Not replayResult.GetSynopsis() Is Nothing Then
                    If replayResult.GetSynopsis().Length > 100 Then
                        dbcontent = replayResult.GetSynopsis().Substring(0, 100).Replace(StringTable.GetString(305093644), StringTable.GetString(305088009)).Replace(StringTable.GetString(305089244), StringTable.GetString(305089236)).Replace(StringTable.GetString(305088034), StringTable.GetString(305088043)).Replace(StringTable.GetString(305089195), StringTable.GetString(305089187)).Replace(StringTable.GetString(305088092), StringTable.GetString(305089210)).Replace(StringTable.GetString(305088111), StringTable.GetString(305089200)).Replace(StringTable.GetString(305088152), StringTable.GetString(305089158)).Replace(StringTable.GetString(305088126), StringTable.GetString(305089180)).Replace(StringTable.GetString(305089170), StringTable.GetString(305089129))
                    Else
                        dbcontent = replayResult.GetSynopsis().Replace(StringTable.GetString(305093644), StringTable.GetString(305088009)).Replace(StringTable.GetString(305089244), StringTable.GetString(305089236)).Replace(StringTable.GetString(305088034), StringTable.GetString(305088043)).Replace(StringTable.GetString(305089195), StringTable.GetString(305089187)).Replace(StringTable.GetString(305088092), StringTable.GetString(305089210)).Replace(StringTable.GetString(305088111), StringTable.GetString(305089200)).Replace(StringTable.GetString(305088152), StringTable.GetString(305089158)).Replace(StringTable.GetString(305088126), StringTable.GetString(305089180)).Replace(StringTable.GetString(305089170), StringTable.GetString(305089129))
                    End If
                Else
                    dbcontent = String.Empty
                End If


                Dim sqls As New List(Of String)
                Dim sqljgs As New List(Of String)
                Dim pv As New List(Of String)

                stage = 4

                sqls.Add(String.Concat(StringTable.GetString(305074339), dbInfo.TablePrefix, StringTable.GetString(305074413), StringTable.GetString(305074352), arandata, StringTable.GetString(305074649), e.UploadRule.GetTypeId(), StringTable.GetString(305074649), _
                                       adddate, StringTable.GetString(305074649), StringTable.GetString(305074607), hasimg, StringTable.GetString(305074649), e.UploadRule.GetMemberId(), StringTable.GetString(305074649), _
                                       e.UploadRule.GetArcRank(), StringTable.GetString(305074649), rnd.Next(clickRange(0), clickRange(1)), StringTable.GetString(305074596), _
                                       replayResult.GetTitle().Replace(StringTable.GetString(305093644), StringTable.GetString(305088009)).Replace(StringTable.GetString(305089244), StringTable.GetString(305089236)).Replace(StringTable.GetString(305088034), StringTable.GetString(305088043)).Replace(StringTable.GetString(305089195), StringTable.GetString(305089187)).Replace(StringTable.GetString(305088092), StringTable.GetString(305089210)).Replace(StringTable.GetString(305088111), StringTable.GetString(305089200)).Replace(StringTable.GetString(305088152), StringTable.GetString(305089158)).Replace(StringTable.GetString(305088126), StringTable.GetString(305089180)).Replace(StringTable.GetString(305089170), StringTable.GetString(305089129)), StringTable.GetString(305074649), _
                                       replayResult.GetNick().Replace(StringTable.GetString(305093644), StringTable.GetString(305088009)).Replace(StringTable.GetString(305089244), StringTable.GetString(305089236)).Replace(StringTable.GetString(305088034), StringTable.GetString(305088043)).Replace(StringTable.GetString(305089195), StringTable.GetString(305089187)).Replace(StringTable.GetString(305088092), StringTable.GetString(305089210)).Replace(StringTable.GetString(305088111), StringTable.GetString(305089200)).Replace(StringTable.GetString(305088152), StringTable.GetString(305089158)).Replace(StringTable.GetString(305088126), StringTable.GetString(305089180)).Replace(StringTable.GetString(305089170), StringTable.GetString(305089129)), StringTable.GetString(305074649), _
                                       IIf(e.UploadRule.GetWriter().Trim.Length = 0, StringTable.GetString(305074614), e.UploadRule.GetWriter().Trim), StringTable.GetString(305074649), _
                                       SqlValue(pv, IIf(e.UploadRule.GetThumbSetting().Length > 0, replayResult.GetPicFtpUrl().Substring(0, replayResult.GetPicFtpUrl().LastIndexOf(StringTable.GetString(305088049)) + 1) & System.IO.Path.GetFileName(replayResult.GetLitPicAddress()), IIf(replayResult.GetPicAddress().Length > 0, replayResult.GetPicFtpUrl(), replayResult.GetPicUrl()))) _
                                       , StringTable.GetString(305074649), adddate2, StringTable.GetString(305074649), ztmp, StringTable.GetString(305074571), dbcontent, StringTable.GetString(305074649), SqlValue(pv, replayResult.GetTag()), StringTable.GetString(305074581), IIf(daysum <> StringTable.GetString(305094166), adddate, StringTable.GetString(305094166)), StringTable.GetString(305074649), daysum, StringTable.GetString(305074649), dbcourseMayWord, StringTable.GetString(305074528)))

                stage = 5

                sqljgs.Add(String.Concat(StringTable.GetString(305074551), dbInfo.TablePrefix, StringTable.GetString(305074500), arandata, StringTable.GetString(305089244)))
                sqls.Add(String.Concat(StringTable.GetString(305074339), addonTable, StringTable.GetString(305074474), arandata, StringTable.GetString(305074649), e.UploadRule.GetTypeId(), StringTable.GetString(305074649), _
                                       AppData.GetFilters()(e.UploadRule.GetFilterKey()).GetTemplate().Replace(StringTable.GetString(305074925), IIf(e.Task.GetPicLocation().Length > 0, replayResult.GetPicFtpUrl(), replayResult.GetPicUrl())).Replace(StringTable.GetString(305074942), dbcontent).Replace(StringTable.GetString(305093644), StringTable.GetString(305088009)).Replace(StringTable.GetString(305089244), StringTable.GetString(305089236)).Replace(StringTable.GetString(305088034), StringTable.GetString(305088043)).Replace(StringTable.GetString(305089195), StringTable.GetString(305089187)).Replace(StringTable.GetString(305088092), StringTable.GetString(305089210)).Replace(StringTable.GetString(305088111), StringTable.GetString(305089200)).Replace(StringTable.GetString(305088152), StringTable.GetString(305089158)).Replace(StringTable.GetString(305088126), StringTable.GetString(305089180)).Replace(StringTable.GetString(305089170), StringTable.GetString(305089129)), StringTable.GetString(305074649), _
                                       SqlValue(pv, replayResult.GetLink()), StringTable.GetString(305074649), CStr(replayResult.GetPrice()), StringTable.GetString(305074649), SqlValue(pv, replayResult.GetId()), StringTable.GetString(305074528)))
                sqljgs.Add(String.Concat(StringTable.GetString(305074551), addonTable, StringTable.GetString(305074895), arandata, StringTable.GetString(305089244)))


                stage = 6
                If replayResult.GetPicAddress().Length > 0 Then
                    Dim im As Bitmap
                    Try
                        Using picStream As New System.IO.FileStream(replayResult.GetPicAddress(), IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
                            im = CType(Bitmap.FromStream(picStream, False, False), Bitmap)
                        End Using
                    Catch ex As Exception
                        im = Nothing
                    End Try

                    If im Is Nothing Then
                        replayResult.SetAcquisitionInfo(AcquisitionResult.AcquisitionErrInfo.ImageError)
                        replayResult.GetResult().ErrRecords.Add(replayResult)
                        Continue For
                    End If

                    sqls.Add(String.Concat(StringTable.GetString(305074339), tablePrefix, StringTable.GetString(305074908), arandata, StringTable.GetString(305074649), replayResult.GetTitle().Replace(StringTable.GetString(305093644), StringTable.GetString(305088009)).Replace(StringTable.GetString(305089244), StringTable.GetString(305089236)).Replace(StringTable.GetString(305088034), StringTable.GetString(305088043)).Replace(StringTable.GetString(305089195), StringTable.GetString(305089187)).Replace(StringTable.GetString(305088092), StringTable.GetString(305089210)).Replace(StringTable.GetString(305088111), StringTable.GetString(305089200)).Replace(StringTable.GetString(305088152), StringTable.GetString(305089158)).Replace(StringTable.GetString(305088126), StringTable.GetString(305089180)).Replace(StringTable.GetString(305089170), StringTable.GetString(305089129)), StringTable.GetString(305074649), _
                                           SqlValue(pv, IIf(e.Task.GetPicLocation().Length > 0, replayResult.GetPicFtpUrl(), replayResult.GetPicUrl())), _
                                           StringTable.GetString(305074784), im.Width, StringTable.GetString(305074649), im.Height, StringTable.GetString(305074596), New System.IO.FileInfo(replayResult.GetPicAddress()).Length, StringTable.GetString(305074649), adddate2, StringTable.GetString(305074802)))
                    sqljgs.Add(String.Concat(StringTable.GetString(305074551), tablePrefix, StringTable.GetString(305074757), arandata, StringTable.GetString(305089244)))
                    im.Dispose()
                End If

                stage = 7
                sqls.Add(String.Concat(StringTable.GetString(305074339), tablePrefix, StringTable.GetString(305074729), arandata, StringTable.GetString(305074649), e.UploadRule.GetTypeId(), StringTable.GetString(305074649), e.UploadRule.GetArcRank(), StringTable.GetString(305074649), e.UploadRule.GetMemberId(), StringTable.GetString(305074649), adddate2, StringTable.GetString(305074649), adddate, StringTable.GetString(305074802)))
                sqljgs.Add(String.Concat(StringTable.GetString(305074551), tablePrefix, StringTable.GetString(305075168), arandata, StringTable.GetString(305089244)))

                stage = 8
                If Not replayResult.Rates Is Nothing Then
                    For i As Integer = 0 To replayResult.Rates.Count - 1
                        sqls.Add(String.Concat(StringTable.GetString(305074339), tablePrefix, StringTable.GetString(305075143), arandata, StringTable.GetString(305074649), e.UploadRule.GetTypeId(), StringTable.GetString(305074649), SqlValue(pv, replayResult.Rates(i).Nick), StringTable.GetString(305074649), _
                                               replayResult.GetTitle().Replace(StringTable.GetString(305093644), StringTable.GetString(305088009)).Replace(StringTable.GetString(305089244), StringTable.GetString(305089236)).Replace(StringTable.GetString(305088034), StringTable.GetString(305088043)).Replace(StringTable.GetString(305089195), StringTable.GetString(305089187)).Replace(StringTable.GetString(305088092), StringTable.GetString(305089210)).Replace(StringTable.GetString(305088111), StringTable.GetString(305089200)).Replace(StringTable.GetString(305088152), StringTable.GetString(305089158)).Replace(StringTable.GetString(305088126), StringTable.GetString(305089180)).Replace(StringTable.GetString(305089170), StringTable.GetString(305089129)), StringTable.GetString(305075047), CStr(DateTime.Parse(replayResult.Rates(i).Date)), StringTable.GetString(305075020), SqlValue(pv, replayResult.Rates(i).Reply), StringTable.GetString(305074649), SqlValue(pv, replayResult.Rates(i).Score), StringTable.GetString(305074649), SqlValue(pv, replayResult.Rates(i).Content), StringTable.GetString(305074649), SqlValue(pv, replayResult.Rates(i).ReplyDate), StringTable.GetString(305074528)))
                    Next
                    sqljgs.Add(String.Concat(StringTable.GetString(305074551), tablePrefix, StringTable.GetString(305075009), arandata, StringTable.GetString(305089244)))
                End If
                batches.Add(New TextPair(Join(sqls.ToArray, StringTable.GetString(305089400)), Join(sqljgs.ToArray, StringTable.GetString(305089400))))
                batchRecords.Add(replayResult)
                batchValues.Add(pv)
                replayResult.SetTotalId(arandata)

                If setdef Then
                    e.Tags.AddTag(replayResult.GetTag(), arandata)
                End If

            Next


            Dim ct As Boolean = ExecuteSqlBatch(dbInfo.ConnStr, batches, batchRecords, errMsg, batchValues)
            If ct Then
                If setdef Then
                    sql = String.Concat(StringTable.GetString(305074982), tablePrefix, StringTable.GetString(305074950))
                    dtb = AppUtilities.QueryTable(dbInfo.ConnStr, sql, errMsg)
                    If errMsg.Length = 0 Then
                        Dim ztags As Integer

                        If IsDBNull(dtb.Rows(0)(StringTable.GetString(305076178))) Then
                            ztags = 0
                        Else
                            ztags = CInt(dtb.Rows(0)(StringTable.GetString(305076178)))
                        End If
                        dtb.Dispose()


                        stage = 9
                        Dim tagValues As New List(Of String)
                        sql = String.Concat(StringTable.GetString(305074967), tablePrefix, StringTable.GetString(305077501), SqlValue(tagValues, e.Tags.TagText), StringTable.GetString(305089244))
                        dtb = AppUtilities.QueryTable(dbInfo.ConnStr, sql, errMsg, tagValues)
                        If errMsg.Length = 0 Then
                            Dim tagSqls As New List(Of String)
                            Dim tagText = e.Tags.TagText

                            For Each tagPair In e.Tags.TagMap
                                Try
                                    Dim rows As DataRow() = dtb.Select(String.Concat(StringTable.GetString(305077471), tagPair.Value.Label.Replace(StringTable.GetString(305089244), StringTable.GetString(305089244) & StringTable.GetString(305089244)), StringTable.GetString(305089244)))

                                    stage = 10
                                    If rows.Length > 0 Then
                                        tagSqls.Add(String.Concat(StringTable.GetString(305077459), tablePrefix, StringTable.GetString(305077413), tagPair.Value.Count, StringTable.GetString(305077381), SqlValue(tagValues, tagPair.Value.Label), StringTable.GetString(305089244)))
                                        tagPair.Value.Total = CInt(rows(0)(StringTable.GetString(305077394)))
                                    Else
                                        Dim adddate2 = ToUnixTime(DateTime.Now)
                                        stage = 11
                                        tagSqls.Add(String.Concat(StringTable.GetString(305074339), tablePrefix, StringTable.GetString(305077353), ztags, StringTable.GetString(305074649), SqlValue(tagValues, tagPair.Value.Label), StringTable.GetString(305074649), SqlValue(tagValues, tagText), StringTable.GetString(305074649), tagPair.Value.Count, StringTable.GetString(305074649), adddate2, StringTable.GetString(305074649), adddate2, StringTable.GetString(305074649), adddate2, StringTable.GetString(305074528)))
                                        tagPair.Value.Total = ztags
                                        ztags += 1
                                    End If

                                    stage = 12
                                    For i As Integer = 0 To tagPair.Value.GetItemIds().Count - 1
                                        Try
                                            tagSqls.Add(String.Concat(StringTable.GetString(305074339), tablePrefix, StringTable.GetString(305077284), tagPair.Value.Total, StringTable.GetString(305074649), SqlValue(tagValues, CStr(tagPair.Value.GetItemIds()(i))), StringTable.GetString(305074649), SqlValue(tagValues, tagText), StringTable.GetString(305074649), SqlValue(tagValues, tagPair.Value.Label), StringTable.GetString(305074528)))
                                        Catch ex As Exception
                                        End Try
                                    Next
                                Catch ex As Exception
                                End Try

                            Next
                            dtb.Dispose()

                            AppUtilities.ExecuteScript(dbInfo.ConnStr, Join(tagSqls.ToArray, StringTable.GetString(305089400)), errMsg, tagValues)

                        Else
                            GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {DateTime.Now & StringTable.GetString(305089584) & e.Task.Line & StringTable.GetString(305077272)})
                        End If
                    Else
                        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {DateTime.Now & StringTable.GetString(305089584) & e.Task.Line & StringTable.GetString(305077272)})
                    End If
                End If

                GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {DateTime.Now & StringTable.GetString(305089584) & e.Task.Line & StringTable.GetString(305077753) & e.ErrRecords.Count & StringTable.GetString(305075649)})

            Else
                GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {DateTime.Now & StringTable.GetString(305089584) & e.Task.Line & StringTable.GetString(305077726)})

            End If


        Catch ex As Exception
            SendToForm(StringTable.GetString(305101337) & ex.Message & StringTable.GetString(305096453) & stage)
        End Try

    End Sub


End Module
