Imports System.Data.OleDb
Imports System.Text
Partial Public Module Runing

    Public Sub UploadRecords(ByVal result As AcquisitionResult)
        ' The stage number only goes up as the method moves through its steps, from 0 to 12. The
        ' outer Catch reports it, so a failure message shows which step was reached, for example 3
        ' while the synopsis was being prepared.
        Dim stage As Integer = 0
        Try
            Dim errMsg As String = String.Empty
            Dim dbInfo As ApplicationData.DataBaseInfo
            ' The task's own database wins. Otherwise the upload rule's key picks an entry from
            ' the application's database list. An unknown key throws before anything is read and
            ' is reported with stage 0.
            If Not result.Task.TaskDatabase Is Nothing Then
                dbInfo = result.Task.TaskDatabase
            Else
                dbInfo = AppData.GetDataBaseInfos()(result.UploadRule.GetDatabase())
            End If

            Dim sql As String = String.Concat(StringTable.GetString(305075982), dbInfo.TablePrefix, StringTable.GetString(305074413))
            ' This first query supplies the number that record ids continue from. If it fails or
            ' returns no rows, an error box is shown and the method returns before any statement
            ' is built or run.
            Dim dtb As DataTable = AppUtilities.QueryTable(dbInfo.ConnStr, sql, errMsg)
            If dtb Is Nothing OrElse dtb.Rows.Count = 0 Then
                MessageBox.Show(StringTable.GetString(305074430), StringTable.GetString(305074391), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If
            Dim recordId As Integer
            ' A DBNull in the first row counts as 0. Each record adds one before using the value,
            ' so a starting value of 41 gives the first kept record 42, the next 43, and so on.
            If IsDBNull(dtb.Rows(0)(StringTable.GetString(305074348))) Then
                recordId = 0
            Else
                recordId = CInt(dtb.Rows(0)(StringTable.GetString(305074348)))
            End If
            ' The table is disposed here, but the variable is reused for the tag queries after the
            ' save.
            dtb.Dispose()

            Dim tablePrefix As String = dbInfo.TablePrefix
            Dim addonTable As String = result.UploadRule.GetAddonTable()

            stage = 1
            ' This value is only a starting point. Inside the loop it is replaced for every record
            ' with the time one day before now.
            Dim publishDate As String = ToUnixTime(DateTime.Now)
            Dim hasImage As String = 0

            ' The same flag controls two things: whether each record's tag is registered during
            ' the loop, and whether the tag tables are updated after a successful save.
            Dim hasTags As Boolean = result.UploadRule.GetTagList().Length > 0


            stage = 2
            ' Randomize seeds the VB Rnd function. The System.Random below is a separate generator
            ' and is the one that produces the click and day counts.
            Randomize()
            Dim rnd As New Random
            ' These three lists are parallel: entry k in each belongs to the same record.
            ' ExecuteSqlBatch receives them together, so they must only ever be appended to
            ' together, as at the end of the loop.
            Dim batches As New List(Of TextPair)
            Dim batchRecords As New List(Of AcquisitionResult.Record)
            Dim batchValues As New List(Of List(Of String))
            For Each record As AcquisitionResult.Record In result.Records
                ' Records already in ErrRecords are skipped before the id is incremented, so they
                ' use up no id.
                If result.ErrRecords.Contains(record) Then Continue For
                ' The id is taken before the picture check. A record later dropped for a bad image
                ' still uses up its number: if record 42 fails, the next kept record gets 43.
                recordId += 1

                publishDate = ToUnixTime(DateAdd(DateInterval.Day, -1, DateTime.Now))


                ' Both ranges are read as "low-high" text. A value without "-" gives a one-element
                ' array, and indexing element 1 throws into the outer Catch. Random.Next excludes
                ' its upper bound, so "10-20" yields 10 to 19.
                Dim clickRange() = result.UploadRule.GetClickCountRange().Split("-"c)
                Dim dayRange() = result.UploadRule.GetFavoriteCountRange().Split("-"c)

                ' dayCount is kept as a string because the main insert compares it with a
                ' string-table value to choose what goes in the date column.
                Dim dayCount As String = rnd.Next(dayRange(0), dayRange(1))
                Dim synopsis As String = String.Empty


                ' If the send date cannot be parsed, the exception leaves the whole loop. No batch
                ' is executed, even for records already prepared.
                Dim sendDate As String = ToUnixTime(DateTime.Parse(record.GetSendDate()))


                stage = 3
                ' The synopsis is cut to its first 100 characters before the character
                ' replacements run. A replacement that lengthens text can therefore push the
                ' result past 100. Title, nick and template content all go through the same
                ' nine-step replacement chain.
                If Not record.GetSynopsis() Is Nothing Then
                    If record.GetSynopsis().Length > 100 Then
                        synopsis = record.GetSynopsis().Substring(0, 100).Replace(StringTable.GetString(305093644), StringTable.GetString(305088009)).Replace(StringTable.GetString(305089244), StringTable.GetString(305089236)).Replace(StringTable.GetString(305088034), StringTable.GetString(305088043)).Replace(StringTable.GetString(305089195), StringTable.GetString(305089187)).Replace(StringTable.GetString(305088092), StringTable.GetString(305089210)).Replace(StringTable.GetString(305088111), StringTable.GetString(305089200)).Replace(StringTable.GetString(305088152), StringTable.GetString(305089158)).Replace(StringTable.GetString(305088126), StringTable.GetString(305089180)).Replace(StringTable.GetString(305089170), StringTable.GetString(305089129))
                    Else
                        synopsis = record.GetSynopsis().Replace(StringTable.GetString(305093644), StringTable.GetString(305088009)).Replace(StringTable.GetString(305089244), StringTable.GetString(305089236)).Replace(StringTable.GetString(305088034), StringTable.GetString(305088043)).Replace(StringTable.GetString(305089195), StringTable.GetString(305089187)).Replace(StringTable.GetString(305088092), StringTable.GetString(305089210)).Replace(StringTable.GetString(305088111), StringTable.GetString(305089200)).Replace(StringTable.GetString(305088152), StringTable.GetString(305089158)).Replace(StringTable.GetString(305088126), StringTable.GetString(305089180)).Replace(StringTable.GetString(305089170), StringTable.GetString(305089129))
                    End If
                Else
                    synopsis = String.Empty
                End If


                ' sqls holds this record's statements and undoSqls their inverse statements. Every
                ' SqlValue call also receives paramValues, and that list travels with the record's
                ' statements into ExecuteSqlBatch.
                Dim sqls As New List(Of String)
                Dim undoSqls As New List(Of String)
                Dim paramValues As New List(Of String)

                stage = 4

                ' The main row is built here. The picture column has three cases. When a thumbnail
                ' preset exists, it uses the FTP URL up to its last separator plus the thumbnail's
                ' file name. Otherwise it uses the FTP URL when the record has a local picture,
                ' and the remote URL when it has none. A blank arcrank falls back to a fixed
                ' string-table value. The date column gets publishDate unless dayCount equals a
                ' fixed string-table value.
                sqls.Add(String.Concat(StringTable.GetString(305074339), dbInfo.TablePrefix, StringTable.GetString(305074413), StringTable.GetString(305074352), recordId, StringTable.GetString(305074649), result.UploadRule.GetTypeId(), StringTable.GetString(305074649), _
                                       publishDate, StringTable.GetString(305074649), StringTable.GetString(305074607), hasImage, StringTable.GetString(305074649), result.UploadRule.GetChannelTypeId(), StringTable.GetString(305074649), _
                                       result.UploadRule.GetArcrank(), StringTable.GetString(305074649), rnd.Next(clickRange(0), clickRange(1)), StringTable.GetString(305074596), _
                                       record.GetTitle().Replace(StringTable.GetString(305093644), StringTable.GetString(305088009)).Replace(StringTable.GetString(305089244), StringTable.GetString(305089236)).Replace(StringTable.GetString(305088034), StringTable.GetString(305088043)).Replace(StringTable.GetString(305089195), StringTable.GetString(305089187)).Replace(StringTable.GetString(305088092), StringTable.GetString(305089210)).Replace(StringTable.GetString(305088111), StringTable.GetString(305089200)).Replace(StringTable.GetString(305088152), StringTable.GetString(305089158)).Replace(StringTable.GetString(305088126), StringTable.GetString(305089180)).Replace(StringTable.GetString(305089170), StringTable.GetString(305089129)), StringTable.GetString(305074649), _
                                       record.GetNick().Replace(StringTable.GetString(305093644), StringTable.GetString(305088009)).Replace(StringTable.GetString(305089244), StringTable.GetString(305089236)).Replace(StringTable.GetString(305088034), StringTable.GetString(305088043)).Replace(StringTable.GetString(305089195), StringTable.GetString(305089187)).Replace(StringTable.GetString(305088092), StringTable.GetString(305089210)).Replace(StringTable.GetString(305088111), StringTable.GetString(305089200)).Replace(StringTable.GetString(305088152), StringTable.GetString(305089158)).Replace(StringTable.GetString(305088126), StringTable.GetString(305089180)).Replace(StringTable.GetString(305089170), StringTable.GetString(305089129)), StringTable.GetString(305074649), _
                                       IIf(result.UploadRule.GetArcrank().Trim.Length = 0, StringTable.GetString(305074614), result.UploadRule.GetArcrank().Trim), StringTable.GetString(305074649), _
                                       SqlValue(paramValues, IIf(result.UploadRule.GetThumbnailPreset().Length > 0, record.GetPicFtpUrl().Substring(0, record.GetPicFtpUrl().LastIndexOf(StringTable.GetString(305088049)) + 1) & System.IO.Path.GetFileName(record.GetLitPicAddress()), IIf(record.GetPicAddress().Length > 0, record.GetPicFtpUrl(), record.GetPicUrl()))) _
                                       , StringTable.GetString(305074649), sendDate, StringTable.GetString(305074649), sendDate, StringTable.GetString(305074571), synopsis, StringTable.GetString(305074649), SqlValue(paramValues, record.GetTag()), StringTable.GetString(305074581), IIf(dayCount <> StringTable.GetString(305094166), publishDate, StringTable.GetString(305094166)), StringTable.GetString(305074649), dayCount, StringTable.GetString(305074649), dayCount, StringTable.GetString(305074528)))

                stage = 5

                ' Each insert is paired with an undo statement keyed by the same recordId. Both
                ' are appended in the same order, so the two joined scripts stay parallel.
                undoSqls.Add(String.Concat(StringTable.GetString(305074551), dbInfo.TablePrefix, StringTable.GetString(305074500), recordId, StringTable.GetString(305089244)))
                ' The body comes from the rule's content template, with two placeholders filled by
                ' the picture URL and the synopsis. The replacement chain then runs over the whole
                ' body, so the already-replaced synopsis passes through it a second time. Here the
                ' picture URL depends on the task's picture location, not on the record's local
                ' picture.
                sqls.Add(String.Concat(StringTable.GetString(305074339), addonTable, StringTable.GetString(305074474), recordId, StringTable.GetString(305074649), result.UploadRule.GetTypeId(), StringTable.GetString(305074649), _
                                       AppData.GetContentTemplates()(result.UploadRule.GetBodyTemplate()).GetContent().Replace(StringTable.GetString(305074925), IIf(result.Task.GetPicLocation().Length > 0, record.GetPicFtpUrl(), record.GetPicUrl())).Replace(StringTable.GetString(305074942), synopsis).Replace(StringTable.GetString(305093644), StringTable.GetString(305088009)).Replace(StringTable.GetString(305089244), StringTable.GetString(305089236)).Replace(StringTable.GetString(305088034), StringTable.GetString(305088043)).Replace(StringTable.GetString(305089195), StringTable.GetString(305089187)).Replace(StringTable.GetString(305088092), StringTable.GetString(305089210)).Replace(StringTable.GetString(305088111), StringTable.GetString(305089200)).Replace(StringTable.GetString(305088152), StringTable.GetString(305089158)).Replace(StringTable.GetString(305088126), StringTable.GetString(305089180)).Replace(StringTable.GetString(305089170), StringTable.GetString(305089129)), StringTable.GetString(305074649), _
                                       SqlValue(paramValues, record.GetLink()), StringTable.GetString(305074649), CStr(record.GetPrice()), StringTable.GetString(305074649), SqlValue(paramValues, record.GetId()), StringTable.GetString(305074528)))
                undoSqls.Add(String.Concat(StringTable.GetString(305074551), addonTable, StringTable.GetString(305074895), recordId, StringTable.GetString(305089244)))


                stage = 6
                ' Only a record with a local picture file gets an image row. FileShare.ReadWrite
                ' lets the file be read even while another process still has it open for writing.
                If record.GetPicAddress().Length > 0 Then
                    Dim picture As Bitmap
                    Try
                        Using picStream As New System.IO.FileStream(record.GetPicAddress(), IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
                            picture = CType(Bitmap.FromStream(picStream, False, False), Bitmap)
                        End Using
                    Catch ex As Exception
                        picture = Nothing
                    End Try

                    ' A picture that cannot be decoded rejects the record. Continue For comes
                    ' before batches.Add, so none of the statements already built for this record
                    ' are executed.
                    If picture Is Nothing Then
                        record.SetAcquisitionInfo(AcquisitionResult.AcquisitionErrInfo.ImageError)
                        record.GetResult().ErrRecords.Add(record)
                        Continue For
                    End If

                    ' Width and height come from the decoded bitmap, and the size is the file's
                    ' length in bytes on disk.
                    sqls.Add(String.Concat(StringTable.GetString(305074339), tablePrefix, StringTable.GetString(305074908), recordId, StringTable.GetString(305074649), record.GetTitle().Replace(StringTable.GetString(305093644), StringTable.GetString(305088009)).Replace(StringTable.GetString(305089244), StringTable.GetString(305089236)).Replace(StringTable.GetString(305088034), StringTable.GetString(305088043)).Replace(StringTable.GetString(305089195), StringTable.GetString(305089187)).Replace(StringTable.GetString(305088092), StringTable.GetString(305089210)).Replace(StringTable.GetString(305088111), StringTable.GetString(305089200)).Replace(StringTable.GetString(305088152), StringTable.GetString(305089158)).Replace(StringTable.GetString(305088126), StringTable.GetString(305089180)).Replace(StringTable.GetString(305089170), StringTable.GetString(305089129)), StringTable.GetString(305074649), _
                                           SqlValue(paramValues, IIf(result.Task.GetPicLocation().Length > 0, record.GetPicFtpUrl(), record.GetPicUrl())), _
                                           StringTable.GetString(305074784), picture.Width, StringTable.GetString(305074649), picture.Height, StringTable.GetString(305074596), New System.IO.FileInfo(record.GetPicAddress()).Length, StringTable.GetString(305074649), sendDate, StringTable.GetString(305074802)))
                    undoSqls.Add(String.Concat(StringTable.GetString(305074551), tablePrefix, StringTable.GetString(305074757), recordId, StringTable.GetString(305089244)))
                    ' The bitmap is released only after its dimensions have been copied into the
                    ' statement text.
                    picture.Dispose()
                End If

                stage = 7
                ' This row is added for every kept record, with or without a picture.
                sqls.Add(String.Concat(StringTable.GetString(305074339), tablePrefix, StringTable.GetString(305074729), recordId, StringTable.GetString(305074649), result.UploadRule.GetTypeId(), StringTable.GetString(305074649), result.UploadRule.GetArcrank(), StringTable.GetString(305074649), result.UploadRule.GetChannelTypeId(), StringTable.GetString(305074649), sendDate, StringTable.GetString(305074649), publishDate, StringTable.GetString(305074802)))
                undoSqls.Add(String.Concat(StringTable.GetString(305074551), tablePrefix, StringTable.GetString(305075168), recordId, StringTable.GetString(305089244)))

                stage = 8
                ' Each rate gets its own insert, but a single undo statement keyed by recordId
                ' covers all of them. The rate date is parsed and then re-formatted with CStr,
                ' which uses the current culture.
                If Not record.Rates Is Nothing Then
                    For i As Integer = 0 To record.Rates.Count - 1
                        sqls.Add(String.Concat(StringTable.GetString(305074339), tablePrefix, StringTable.GetString(305075143), recordId, StringTable.GetString(305074649), result.UploadRule.GetTypeId(), StringTable.GetString(305074649), SqlValue(paramValues, record.Rates(i).Nick), StringTable.GetString(305074649), _
                                               record.GetTitle().Replace(StringTable.GetString(305093644), StringTable.GetString(305088009)).Replace(StringTable.GetString(305089244), StringTable.GetString(305089236)).Replace(StringTable.GetString(305088034), StringTable.GetString(305088043)).Replace(StringTable.GetString(305089195), StringTable.GetString(305089187)).Replace(StringTable.GetString(305088092), StringTable.GetString(305089210)).Replace(StringTable.GetString(305088111), StringTable.GetString(305089200)).Replace(StringTable.GetString(305088152), StringTable.GetString(305089158)).Replace(StringTable.GetString(305088126), StringTable.GetString(305089180)).Replace(StringTable.GetString(305089170), StringTable.GetString(305089129)), StringTable.GetString(305075047), CStr(DateTime.Parse(record.Rates(i).Date)), StringTable.GetString(305075020), SqlValue(paramValues, record.Rates(i).Reply), StringTable.GetString(305074649), SqlValue(paramValues, record.Rates(i).Score), StringTable.GetString(305074649), SqlValue(paramValues, record.Rates(i).Content), StringTable.GetString(305074649), SqlValue(paramValues, record.Rates(i).ReplyDate), StringTable.GetString(305074528)))
                    Next
                    undoSqls.Add(String.Concat(StringTable.GetString(305074551), tablePrefix, StringTable.GetString(305075009), recordId, StringTable.GetString(305089244)))
                End If
                ' The statements are joined with a string-table separator into one script per
                ' record. The forward and undo scripts are kept together as one pair.
                batches.Add(New TextPair(Join(sqls.ToArray, StringTable.GetString(305089400)), Join(undoSqls.ToArray, StringTable.GetString(305089400))))
                batchRecords.Add(record)
                batchValues.Add(paramValues)
                ' The record keeps its final id. With tags enabled, its tag text is registered in
                ' result.Tags under that same id, and those ids later become the tag link rows.
                record.SetTotalId(recordId)

                If hasTags Then
                    result.Tags.AddTag(record.GetTag(), recordId)
                End If

            Next


            ' All prepared records are written in one call after the loop. Tag tables are only
            ' touched if this call reports success.
            Dim saved As Boolean = ExecuteSqlBatch(dbInfo.ConnStr, batches, batchRecords, errMsg, batchValues)
            If saved Then
                If hasTags Then
                    sql = String.Concat(StringTable.GetString(305074982), tablePrefix, StringTable.GetString(305074950))
                    dtb = AppUtilities.QueryTable(dbInfo.ConnStr, sql, errMsg)
                    If errMsg.Length = 0 Then
                        Dim nextTagId As Integer

                        ' As with the record id, a DBNull here means tag ids start at 0. The query
                        ' is read through errMsg only, so a result with no rows throws into the
                        ' outer Catch.
                        If IsDBNull(dtb.Rows(0)(StringTable.GetString(305076178))) Then
                            nextTagId = 0
                        Else
                            nextTagId = CInt(dtb.Rows(0)(StringTable.GetString(305076178)))
                        End If
                        dtb.Dispose()


                        stage = 9
                        Dim tagValues As New List(Of String)
                        ' Existing tags are fetched by the combined tag text. tagValues starts
                        ' collecting values here and keeps growing with every later SqlValue call,
                        ' so the one list is finally passed to ExecuteScript.
                        sql = String.Concat(StringTable.GetString(305074967), tablePrefix, StringTable.GetString(305077501), SqlValue(tagValues, result.Tags.TagText), StringTable.GetString(305089244))
                        dtb = AppUtilities.QueryTable(dbInfo.ConnStr, sql, errMsg, tagValues)
                        If errMsg.Length = 0 Then
                            Dim tagSqls As New List(Of String)
                            Dim tagText = result.Tags.TagText

                            For Each tagPair In result.Tags.TagMap
                                Try
                                    ' The label has a string-table character doubled before it
                                    ' goes into the DataTable.Select filter. The inner Try means a
                                    ' tag that fails at any point is skipped silently, while the
                                    ' remaining tags still get their statements.
                                    Dim rows As DataRow() = dtb.Select(String.Concat(StringTable.GetString(305077471), tagPair.Value.Label.Replace(StringTable.GetString(305089244), StringTable.GetString(305089244) & StringTable.GetString(305089244)), StringTable.GetString(305089244)))

                                    stage = 10
                                    ' A tag that already exists gets its count updated, and its
                                    ' Total takes the id stored in the returned row. Total is what
                                    ' the link rows below use as the tag id.
                                    If rows.Length > 0 Then
                                        tagSqls.Add(String.Concat(StringTable.GetString(305077459), tablePrefix, StringTable.GetString(305077413), tagPair.Value.Count, StringTable.GetString(305077381), SqlValue(tagValues, tagPair.Value.Label), StringTable.GetString(305089244)))
                                        tagPair.Value.Total = CInt(rows(0)(StringTable.GetString(305077394)))
                                    Else
                                        Dim nowStamp = ToUnixTime(DateTime.Now)
                                        stage = 11
                                        ' A new tag takes nextTagId, which then increases.
                                        ' Starting from 7, three new tags in this run get 7, 8 and
                                        ' 9.
                                        tagSqls.Add(String.Concat(StringTable.GetString(305074339), tablePrefix, StringTable.GetString(305077353), nextTagId, StringTable.GetString(305074649), SqlValue(tagValues, tagPair.Value.Label), StringTable.GetString(305074649), SqlValue(tagValues, tagText), StringTable.GetString(305074649), tagPair.Value.Count, StringTable.GetString(305074649), nowStamp, StringTable.GetString(305074649), nowStamp, StringTable.GetString(305074649), nowStamp, StringTable.GetString(305074528)))
                                        tagPair.Value.Total = nextTagId
                                        nextTagId += 1
                                    End If

                                    stage = 12
                                    ' One link row is added per item id registered for the tag. A
                                    ' failure on one item skips only that row.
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

                            ' All tag statements run as one joined script. Its outcome is not
                            ' checked, and the success log below is written either way.
                            AppUtilities.ExecuteScript(dbInfo.ConnStr, Join(tagSqls.ToArray, StringTable.GetString(305089400)), errMsg, tagValues)

                        Else
                            ' This log line is written when the existing-tag query fails. The same
                            ' message is used when the next-id query fails.
                            GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {DateTime.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305077272)})
                        End If
                    Else
                        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {DateTime.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305077272)})
                    End If
                End If

                ' The reported error count includes records rejected before this method ran as
                ' well as those rejected here for bad images.
                GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {DateTime.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305077753) & result.ErrRecords.Count & StringTable.GetString(305075649)})

            Else
                ' This log line is written when the batch save reports failure. In that case no
                ' tag statements are built.
                GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {DateTime.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305077726)})

            End If


        Catch ex As Exception
            ' Any exception not caught inside the loop ends the method here. The message shows the
            ' exception text together with the last stage reached.
            SendToForm(StringTable.GetString(305101337) & ex.Message & StringTable.GetString(305096453) & stage)
        End Try

    End Sub


End Module
