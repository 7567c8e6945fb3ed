Imports System.Text
Imports System.Web
Imports System.IO

Partial Module Runing
    ''' <summary>
    ''' Publishes the records in two passes. The first takes the priced records in groups of the
    ''' upload rule's view span: the first record of a group becomes an article and the others are
    ''' written into its text. The second pass publishes each unpriced record as an article of its own.
    ''' </summary>
    Sub UploadRecordsInGroups(ByVal result As AcquisitionResult)
        ' The target database: the task's own database when one is set, otherwise the one the
        ' upload rule names.
        Dim dbInfo As ApplicationData.DataBaseInfo
        Dim errMsg As String = String.Empty
        Dim dtb As DataTable
        Dim sql As String
        Dim addonTable As String
        Dim extraTable As String
        Dim tablePrefix As String
        Dim hasImage As String
        ' The article id counter. It starts from the value read from the main table and is raised
        ' by one before each new article. Every row written for that article, and its undo
        ' statements, reuse this value.
        Dim recordId As Integer
        Dim publishDate As String
        Dim hasTags As Boolean
        ' A progress marker. The outer Catch appends it to the error message, so a failure can be
        ' traced to the step that raised it.
        Dim stage As Integer = 0
        Dim rnd As Random
        Dim saved As Boolean
        ' False while the first pass walks result.Records for priced records. True during the
        ' second pass, which publishes unpriced records one article each.
        Dim unpricedPass As Boolean
        ' Position inside the current group of priced records. Zero means the next accepted priced
        ' record starts a new article. Any higher value means that record is merged into the group
        ' leader's text.
        Dim groupPosition As Integer
        ' Index in batches of the group leader's statement pair. Member markup is written into
        ' this entry rather than added as a new entry.
        Dim groupPairIndex As Integer
        Dim sendDate As String
        ' One TextPair per article: Text holds that article's insert statements and Tag holds its
        ' undo statements. The list is kept index-aligned with batchRecords and batchValues, and
        ' all three are handed to ExecuteSqlBatch together.
        Dim batches As List(Of TextPair)
        Dim batchRecords As New List(Of AcquisitionResult.Record)
        ' For each article, the list handed to every SqlValue call while its statements were
        ' built. It sits at the same index as the article's pair in batches.
        Dim batchValues As New List(Of List(Of String))
        Dim paramValues As List(Of String)
        Dim record As AcquisitionResult.Record
        Dim clickRange() As String
        Dim dayRange() As String
        Dim dayCount As String
        Dim synopsis As String
        Dim title As String
        Dim sqls As List(Of String)
        Dim undoSqls As List(Of String)
        Dim picSize As Size
        Dim pictureError As Exception
        Dim rateIndex As Integer
        Dim groupTitle As String
        Dim groupPicSize As Size
        Dim groupPictureError As Exception
        Dim groupItemHtml As String
        Dim nextTagId As Integer
        Dim tagSqls As List(Of String)
        Dim tagText As String
        Dim tagPair As KeyValuePair(Of String, AcquisitionResult.AcquisitionTag)
        Dim rows() As DataRow
        Dim nowStamp As String
        Dim idIndex As Integer
        Try
            If result.Task.TaskDatabase IsNot Nothing Then
                dbInfo = result.Task.TaskDatabase
            Else
                ' The lookup uses the rule's database key as an index into
                ' AppData.GetDataBaseInfos(). A missing key throws, and the outer Catch reports it
                ' at stage 0.
                dbInfo = AppData.GetDataBaseInfos()(result.UploadRule.GetDatabase())
            End If
            sql = StringTable.GetString(305075982) & dbInfo.TablePrefix & StringTable.GetString(305074413)
            ' The first row of this query gives the last id already used. If the query fails or
            ' returns no rows, a message box is shown and the Sub returns before anything is
            ' written.
            dtb = AppUtilities.QueryTable(dbInfo.ConnStr, sql, errMsg)
            If dtb Is Nothing OrElse dtb.Rows.Count = 0 Then
                MessageBox.Show(StringTable.GetString(305074430), StringTable.GetString(305074391), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            Else
                ' A DBNull value starts the counter at 0, so the first article gets id 1.
                If IsDBNull(dtb.Rows(0).Item(StringTable.GetString(305074348))) Then
                    recordId = 0
                Else
                    recordId = dtb.Rows(0).Item(StringTable.GetString(305074348))
                End If
                dtb.Dispose()
            End If
            tablePrefix = dbInfo.TablePrefix
            addonTable = result.UploadRule.GetAddonTable()
            extraTable = result.UploadRule.GetSecondAddonTable()
            stage = 1
            ' Only a starting value. It is replaced with yesterday's time for every article in the
            ' loop.
            publishDate = ToUnixTime(Date.Now)
            ' Assigned the Integer 0 and held as the string "0", so every article row gets the
            ' same value in this column.
            hasImage = 0
            ' Tags are collected and later written only when the rule defines at least one tag.
            ' This flag gates both the per-record AddTag call and the whole tag phase after
            ' saving.
            hasTags = result.UploadRule.GetTagList().Length > 0
            stage = 2
            Randomize()
            ' Supplies the random click and day counts for every article in both passes.
            rnd = New Random
            batches = New List(Of TextPair)
            ' The body runs exactly twice: once with unpricedPass False, then once with it True,
            ' and then the loop exits. groupPosition is not reset between passes, but the second
            ' pass never reads it.
            Do
                For Each record In result.Records
                    ' The new-article branch. In the second pass it is taken for every record; in
                    ' the first pass, only when the group is at position 0. A record skipped by
                    ' the filters below also skips the group counter, so it takes no place in a
                    ' group.
                    If unpricedPass OrElse groupPosition = 0 Then
                        If result.ErrRecords.Contains(record) Then Continue For
                        If Not unpricedPass AndAlso record.GetPrice() = 0 Then Continue For
                        If unpricedPass AndAlso record.GetPrice() > 0 Then Continue For
                        ' The id is raised before any statement is built. A record later dropped
                        ' for a bad picture keeps its raised id, so saved ids can have gaps.
                        recordId += 1
                        publishDate = ToUnixTime(DateAdd(DateInterval.Day, -1, Date.Now))
                        ' Both rule ranges are "min-max" text. A range without "-" makes the index
                        ' 1 lookup throw, which ends the whole upload through the outer Catch.
                        clickRange = result.UploadRule.GetClickCountRange().Split("-"c)
                        dayRange = result.UploadRule.GetFavoriteCountRange().Split("-"c)
                        ' The strings are converted implicitly to Integer. Random.Next excludes
                        ' the upper bound, so "3-8" yields a value from 3 to 7.
                        dayCount = rnd.Next(dayRange(0), dayRange(1))
                        synopsis = String.Empty
                        ' The record's send date goes through Date.Parse. Text it cannot parse
                        ' throws and aborts all remaining records, not just this one.
                        sendDate = ToUnixTime(Date.Parse(record.GetSendDate()))
                        stage = 3
                        title = String.Empty
                        If Not record.GetSynopsis() Is Nothing Then
                            ' The cut to 100 characters happens before the replacement chain, so
                            ' the stored synopsis can end up longer or shorter than 100. Title,
                            ' nick and body use the same nine-step chain, so a change to one
                            ' should be made to all of them.
                            If record.GetSynopsis().Length > 100 Then
                                synopsis = record.GetSynopsis().Substring(0, 100).Replace(StringTable.GetString(305093644), StringTable.GetString(305088009)).Replace(StringTable.GetString(305089244), StringTable.GetString(305089236)).Replace(StringTable.GetString(305088034), StringTable.GetString(305088043)).Replace(StringTable.GetString(305089195), StringTable.GetString(305089187)).Replace(StringTable.GetString(305088092), StringTable.GetString(305089210)).Replace(StringTable.GetString(305088111), StringTable.GetString(305089200)).Replace(StringTable.GetString(305088152), StringTable.GetString(305089158)).Replace(StringTable.GetString(305088126), StringTable.GetString(305089180)).Replace(StringTable.GetString(305089170), StringTable.GetString(305089129))
                            Else
                                synopsis = record.GetSynopsis().Replace(StringTable.GetString(305093644), StringTable.GetString(305088009)).Replace(StringTable.GetString(305089244), StringTable.GetString(305089236)).Replace(StringTable.GetString(305088034), StringTable.GetString(305088043)).Replace(StringTable.GetString(305089195), StringTable.GetString(305089187)).Replace(StringTable.GetString(305088092), StringTable.GetString(305089210)).Replace(StringTable.GetString(305088111), StringTable.GetString(305089200)).Replace(StringTable.GetString(305088152), StringTable.GetString(305089158)).Replace(StringTable.GetString(305088126), StringTable.GetString(305089180)).Replace(StringTable.GetString(305089170), StringTable.GetString(305089129))
                            End If
                        Else
                            synopsis = String.Empty
                        End If
                        If Not record.GetTitle() Is Nothing Then
                            title = record.GetTitle().Replace(StringTable.GetString(305093644), StringTable.GetString(305088009)).Replace(StringTable.GetString(305089244), StringTable.GetString(305089236)).Replace(StringTable.GetString(305088034), StringTable.GetString(305088043)).Replace(StringTable.GetString(305089195), StringTable.GetString(305089187)).Replace(StringTable.GetString(305088092), StringTable.GetString(305089210)).Replace(StringTable.GetString(305088111), StringTable.GetString(305089200)).Replace(StringTable.GetString(305088152), StringTable.GetString(305089158)).Replace(StringTable.GetString(305088126), StringTable.GetString(305089180)).Replace(StringTable.GetString(305089170), StringTable.GetString(305089129))
                        End If
                        ' An empty title falls back to the cleaned synopsis. Either is then cut to
                        ' 30 characters; for example, a 45-character title keeps its first 30.
                        If title.Length = 0 Then title = synopsis
                        If title.Length > 30 Then title = title.Substring(0, 30)
                        ' Fresh lists for each article, so statements, undo statements and
                        ' parameter values never mix between articles.
                        sqls = New List(Of String)
                        undoSqls = New List(Of String)
                        paramValues = New List(Of String)
                        stage = 4
                        ' The main article row. In the second pass the type and channel ids come
                        ' from the rule's second set. When the rule has a thumbnail preset, the
                        ' picture value is the FTP URL up to and including its last separator,
                        ' followed by the local thumbnail's file name. Otherwise it is the FTP URL
                        ' when a local picture exists, or the source URL. A blank rule source is
                        ' replaced by a fixed string.
                        sqls.Add(StringTable.GetString(305074339) & dbInfo.TablePrefix & StringTable.GetString(305074413) & StringTable.GetString(305077542) & recordId & StringTable.GetString(305074649) &
                            IIf(unpricedPass, result.UploadRule.GetSecondTypeId(), result.UploadRule.GetTypeId()) & StringTable.GetString(305074649) & publishDate & StringTable.GetString(305074649) & StringTable.GetString(305074607) & hasImage & StringTable.GetString(305074649) &
                            IIf(unpricedPass, result.UploadRule.GetSecondChannelTypeId(), result.UploadRule.GetChannelTypeId()) & StringTable.GetString(305074649) & result.UploadRule.GetArcrank() & StringTable.GetString(305074649) &
                            rnd.Next(clickRange(0), clickRange(1)) & StringTable.GetString(305074596) & title & StringTable.GetString(305074649) &
                            record.GetNick().Replace(StringTable.GetString(305093644), StringTable.GetString(305088009)).Replace(StringTable.GetString(305089244), StringTable.GetString(305089236)).Replace(StringTable.GetString(305088034), StringTable.GetString(305088043)).Replace(StringTable.GetString(305089195), StringTable.GetString(305089187)).Replace(StringTable.GetString(305088092), StringTable.GetString(305089210)).Replace(StringTable.GetString(305088111), StringTable.GetString(305089200)).Replace(StringTable.GetString(305088152), StringTable.GetString(305089158)).Replace(StringTable.GetString(305088126), StringTable.GetString(305089180)).Replace(StringTable.GetString(305089170), StringTable.GetString(305089129)) & StringTable.GetString(305074649) &
                            IIf(result.UploadRule.GetSource().Trim().Length = 0, StringTable.GetString(305074614), result.UploadRule.GetSource().Trim()) & StringTable.GetString(305074649) &
                            SqlValue(paramValues, IIf(result.UploadRule.GetThumbnailPreset().Length > 0, record.GetPicFtpUrl().Substring(0, record.GetPicFtpUrl().LastIndexOf(StringTable.GetString(305088049)) + 1) & Path.GetFileName(record.GetLitPicAddress()), IIf(record.GetPicAddress().Length > 0, record.GetPicFtpUrl(), record.GetPicUrl()))) & StringTable.GetString(305074649) &
                            sendDate & StringTable.GetString(305074649) & sendDate & StringTable.GetString(305074571) & synopsis & StringTable.GetString(305074649) & SqlValue(paramValues, record.GetTag()) & StringTable.GetString(305074581) &
                            IIf(dayCount <> StringTable.GetString(305094166), publishDate, StringTable.GetString(305094166)) & StringTable.GetString(305074649) & dayCount & StringTable.GetString(305074649) & dayCount & StringTable.GetString(305074528))
                        stage = 5
                        ' Each insert is paired with an undo statement keyed by the same recordId.
                        ' These undo statements are carried in the Tag of the batch pair.
                        undoSqls.Add(StringTable.GetString(305074551) & dbInfo.TablePrefix & StringTable.GetString(305074500) & recordId & StringTable.GetString(305089244))
                        ' Only unpriced articles get an addon body row. The body is the rule's
                        ' content template with its picture and synopsis markers filled in; priced
                        ' articles get an extraTable row instead.
                        If unpricedPass Then
                            sqls.Add(StringTable.GetString(305074339) & addonTable & StringTable.GetString(305074474) & recordId & StringTable.GetString(305074649) &
                                IIf(unpricedPass, result.UploadRule.GetSecondTypeId(), result.UploadRule.GetTypeId()) & StringTable.GetString(305074649) &
                                AppData.GetContentTemplates()(result.UploadRule.GetBodyTemplate()).GetContent().Replace(StringTable.GetString(305074925), CStr(IIf(result.Task.GetPicLocation().Length > 0, record.GetPicFtpUrl(), record.GetPicUrl()))).Replace(StringTable.GetString(305074942), record.GetSynopsis()).Replace(StringTable.GetString(305093644), StringTable.GetString(305088009)).Replace(StringTable.GetString(305089244), StringTable.GetString(305089236)).Replace(StringTable.GetString(305088034), StringTable.GetString(305088043)).Replace(StringTable.GetString(305089195), StringTable.GetString(305089187)).Replace(StringTable.GetString(305088092), StringTable.GetString(305089210)).Replace(StringTable.GetString(305088111), StringTable.GetString(305089200)).Replace(StringTable.GetString(305088152), StringTable.GetString(305089158)).Replace(StringTable.GetString(305088126), StringTable.GetString(305089180)).Replace(StringTable.GetString(305089170), StringTable.GetString(305089129)) & StringTable.GetString(305074649) &
                                SqlValue(paramValues, record.GetLink()) & StringTable.GetString(305074649) & record.GetPrice() & StringTable.GetString(305074649) & SqlValue(paramValues, record.GetId()) & StringTable.GetString(305074528))
                            undoSqls.Add(StringTable.GetString(305074551) & addonTable & StringTable.GetString(305074895) & recordId & StringTable.GetString(305089244))
                        End If
                        stage = 6
                        ' The picture's size comes from decoding the local file.
                        ' FileShare.ReadWrite allows reading while another process still has the
                        ' file open. Any read or decode error is turned into Size.Empty.
                        If record.GetPicAddress().Length > 0 Then
                            Try
                                Using picStream As New FileStream(record.GetPicAddress(), FileMode.Open, FileAccess.Read, FileShare.ReadWrite), picture As Image = Bitmap.FromStream(picStream, False, False)
                                    picSize = picture.Size
                                End Using
                            Catch pictureError
                                picSize = Size.Empty
                            End Try
                            ' An unreadable picture marks the record and adds it to the error
                            ' list. The record is dropped before its statements reach batches, so
                            ' nothing for it is saved, but the raised recordId is not rolled back.
                            If picSize.IsEmpty Then
                                record.SetAcquisitionInfo(AcquisitionResult.AcquisitionErrInfo.图片别不完整)
                                record.GetResult().ErrRecords.Add(record)
                                Continue For
                            End If
                            ' The picture row stores the decoded width and height and the local
                            ' file's length in bytes.
                            sqls.Add(StringTable.GetString(305074339) & tablePrefix & StringTable.GetString(305074908) & recordId & StringTable.GetString(305074649) & title & StringTable.GetString(305074649) &
                                SqlValue(paramValues, IIf(result.Task.GetPicLocation().Length > 0, record.GetPicFtpUrl(), record.GetPicUrl())) & StringTable.GetString(305074596) & picSize.Width & StringTable.GetString(305074649) & picSize.Height & StringTable.GetString(305074596) &
                                New FileInfo(record.GetPicAddress()).Length & StringTable.GetString(305074649) & sendDate & StringTable.GetString(305074802))
                            undoSqls.Add(StringTable.GetString(305074551) & tablePrefix & StringTable.GetString(305074757) & recordId & StringTable.GetString(305089244))
                        End If
                        stage = 7
                        ' Every accepted article, priced or not, gets this row.
                        sqls.Add(StringTable.GetString(305074339) & tablePrefix & StringTable.GetString(305074729) & recordId & StringTable.GetString(305074649) &
                            IIf(unpricedPass, result.UploadRule.GetSecondTypeId(), result.UploadRule.GetTypeId()) & StringTable.GetString(305074649) & result.UploadRule.GetArcrank() & StringTable.GetString(305074649) &
                            IIf(unpricedPass, result.UploadRule.GetSecondChannelTypeId(), result.UploadRule.GetChannelTypeId()) & StringTable.GetString(305074649) & sendDate & StringTable.GetString(305074649) & publishDate & StringTable.GetString(305074802))
                        undoSqls.Add(StringTable.GetString(305074551) & tablePrefix & StringTable.GetString(305075168) & recordId & StringTable.GetString(305089244))
                        ' Priced articles only. This extraTable row embeds the leader's own item
                        ' markup: picture, title, synopsis with braces turned into parentheses,
                        ' link, price, the size when a picture location is set, and id. Group
                        ' members are merged into this same text later.
                        If Not unpricedPass Then
                            sqls.Add(StringTable.GetString(305074339) & extraTable & StringTable.GetString(305077874) & recordId & StringTable.GetString(305074649) &
                                IIf(unpricedPass, result.UploadRule.GetSecondTypeId(), result.UploadRule.GetTypeId()) & StringTable.GetString(305077773) & StringTable.GetString(305077791) & recordId & StringTable.GetString(305078199) &
                                IIf(result.Task.GetPicLocation().Length > 0, record.GetPicFtpUrl(), record.GetPicUrl()) & StringTable.GetString(305078168) & title & StringTable.GetString(305078119) &
                                synopsis.Replace("{"c, "("c).Replace("}"c, ")"c) & StringTable.GetString(305078134) & record.GetLink() & StringTable.GetString(305078084) & record.GetPrice() & StringTable.GetString(305089236) &
                                IIf(result.Task.GetPicLocation().Length > 0, StringTable.GetString(305078063) & picSize.Width & StringTable.GetString(305078079) & picSize.Height & StringTable.GetString(305089236), String.Empty) &
                                StringTable.GetString(305078028) & record.GetId() & StringTable.GetString(305078043) & IIf(result.Task.GetPicLocation().Length > 0, record.GetPicFtpUrl(), record.GetPicUrl()) & StringTable.GetString(305078033) &
                                StringTable.GetString(305076472) & synopsis.Replace("{"c, "("c).Replace("}"c, ")"c) & StringTable.GetString(305074528))
                            undoSqls.Add(StringTable.GetString(305074551) & extraTable & StringTable.GetString(305074895) & recordId & StringTable.GetString(305089244))
                        End If
                        stage = 8
                        ' One row per rate, each with its date parsed by Date.Parse. A single undo
                        ' statement keyed by recordId covers all of them.
                        If Not record.Rates Is Nothing Then
                            For rateIndex = 0 To record.Rates.Count - 1
                                sqls.Add(StringTable.GetString(305074339) & tablePrefix & StringTable.GetString(305075143) & recordId & StringTable.GetString(305074649) &
                                    IIf(unpricedPass, result.UploadRule.GetSecondTypeId(), result.UploadRule.GetTypeId()) & StringTable.GetString(305074649) & SqlValue(paramValues, record.Rates(rateIndex).Nick) & StringTable.GetString(305074649) & title & StringTable.GetString(305076424) & StringTable.GetString(305076445) &
                                    Date.Parse(record.Rates(rateIndex).Date) & StringTable.GetString(305075020) & SqlValue(paramValues, record.Rates(rateIndex).Reply) & StringTable.GetString(305074649) & SqlValue(paramValues, record.Rates(rateIndex).Score) & StringTable.GetString(305074649) &
                                    SqlValue(paramValues, record.Rates(rateIndex).Content) & StringTable.GetString(305074649) & SqlValue(paramValues, record.Rates(rateIndex).ReplyDate) & StringTable.GetString(305074528))
                            Next
                            undoSqls.Add(StringTable.GetString(305074551) & tablePrefix & StringTable.GetString(305075009) & recordId & StringTable.GetString(305089244))
                        End If
                        ' The article's statements and its undo statements are each joined into
                        ' one text. The record and parameter list are added at the same index.
                        batches.Add(New TextPair(Join(sqls.ToArray(), StringTable.GetString(305089400)), Join(undoSqls.ToArray(), StringTable.GetString(305089400))))
                        batchRecords.Add(record)
                        batchValues.Add(paramValues)
                        ' Remembers the pair that following group members must extend. It is also
                        ' set in the second pass, where nothing reads it.
                        groupPairIndex = batches.Count - 1
                        record.SetTotalId(recordId)
                        ' Links the record's tag text to the new article id for the tag phase
                        ' after saving.
                        If hasTags Then result.Tags.AddTag(record.GetTag(), recordId)
                    ElseIf Not unpricedPass AndAlso groupPosition > 0 AndAlso record.GetPrice() > 0 Then
                        groupTitle = record.GetTitle().Replace(StringTable.GetString(305093644), StringTable.GetString(305088009)).Replace(StringTable.GetString(305089244), StringTable.GetString(305089236)).Replace(StringTable.GetString(305088034), StringTable.GetString(305088043)).Replace(StringTable.GetString(305089195), StringTable.GetString(305089187)).Replace(StringTable.GetString(305088092), StringTable.GetString(305089210)).Replace(StringTable.GetString(305088111), StringTable.GetString(305089200)).Replace(StringTable.GetString(305088152), StringTable.GetString(305089158)).Replace(StringTable.GetString(305088126), StringTable.GetString(305089180)).Replace(StringTable.GetString(305089170), StringTable.GetString(305089129))
                        stage = 6
                        ' The same picture check as for leaders. A failing member goes to the
                        ' error list without advancing groupPosition, so the next priced record
                        ' fills its slot.
                        If record.GetPicAddress().Length > 0 Then
                            Try
                                Using picStream As New FileStream(record.GetPicAddress(), FileMode.Open, FileAccess.Read, FileShare.ReadWrite), picture As Image = Bitmap.FromStream(picStream, False, False)
                                    groupPicSize = picture.Size
                                End Using
                            Catch groupPictureError
                                groupPicSize = Size.Empty
                            End Try
                            If groupPicSize.IsEmpty Then
                                record.SetAcquisitionInfo(AcquisitionResult.AcquisitionErrInfo.图片别不完整)
                                record.GetResult().ErrRecords.Add(record)
                                Continue For
                            End If
                        End If
                        ' Built in the same layout as the leader's item markup, but from this
                        ' member's title, synopsis, link, price, size and id.
                        groupItemHtml = StringTable.GetString(305076390) & IIf(result.Task.GetPicLocation().Length > 0, record.GetPicFtpUrl(), record.GetPicUrl()) & StringTable.GetString(305078168) & groupTitle & StringTable.GetString(305078119) &
                            record.GetSynopsis().Replace("{"c, "("c).Replace("}"c, ")"c) & StringTable.GetString(305078134) & record.GetLink() & StringTable.GetString(305078084) & record.GetPrice() & StringTable.GetString(305089236) &
                            IIf(result.Task.GetPicLocation().Length > 0, StringTable.GetString(305078063) & groupPicSize.Width & StringTable.GetString(305078079) & groupPicSize.Height & StringTable.GetString(305089236), String.Empty) &
                            StringTable.GetString(305078028) & record.GetId() & StringTable.GetString(305078043) & IIf(result.Task.GetPicLocation().Length > 0, record.GetPicFtpUrl(), record.GetPicUrl()) & StringTable.GetString(305078033)
                        ' Every occurrence of the marker string in the leader's statement text is
                        ' replaced with this member's markup. The undo text is carried over
                        ' unchanged, because merging adds no rows.
                        batches(groupPairIndex) = New TextPair(batches(groupPairIndex).Text.Replace(StringTable.GetString(305076365), groupItemHtml), batches(groupPairIndex).Tag)
                    End If
                    ' Counts accepted priced records in both branches and wraps after span minus
                    ' one. With a span of 3, the positions run 0, 1, 2, 0: record one leads,
                    ' records two and three merge into it, and record four leads again. A span of
                    ' 1 or less makes every priced record a leader.
                    If Not unpricedPass AndAlso record.GetPrice() > 0 Then
                        groupPosition += 1
                        If groupPosition > result.UploadRule.GetSpecialVersionNum() - 1 Then
                            groupPosition = 0
                        End If
                    End If
                Next
                ' After the priced pass, switch to the unpriced pass; after the unpriced pass,
                ' leave the loop.
                If Not unpricedPass Then
                    unpricedPass = True
                Else
                    Exit Do
                End If
            Loop
            ' All articles from both passes are written in one ExecuteSqlBatch call, together with
            ' their undo texts, records and parameter lists. Its Boolean result decides whether
            ' the tag phase and success log follow.
            saved = ExecuteSqlBatch(dbInfo.ConnStr, batches, batchRecords, errMsg, batchValues)
            If saved Then
                If hasTags Then
                    ' Reads the next free tag id. DBNull starts it at 0, and each newly created
                    ' tag below takes it and raises it by one.
                    sql = StringTable.GetString(305074982) & tablePrefix & StringTable.GetString(305074950)
                    dtb = AppUtilities.QueryTable(dbInfo.ConnStr, sql, errMsg)
                    ' An empty errMsg after the query is treated as success. Otherwise the tag
                    ' phase is skipped and only a log line is written.
                    If errMsg.Length = 0 Then
                        If IsDBNull(dtb.Rows(0).Item(StringTable.GetString(305076178))) Then
                            nextTagId = 0
                        Else
                            nextTagId = dtb.Rows(0).Item(StringTable.GetString(305076178))
                        End If
                        dtb.Dispose()
                        stage = 9
                        Dim tagValues As New List(Of String)
                        ' Fetches the existing tag rows for the collected tag text. The text is
                        ' passed through SqlValue into tagValues, the one list shared by every tag
                        ' statement.
                        sql = StringTable.GetString(305074967) & tablePrefix & StringTable.GetString(305077501) & SqlValue(tagValues, result.Tags.TagText) & StringTable.GetString(305089244)
                        dtb = AppUtilities.QueryTable(dbInfo.ConnStr, sql, errMsg, tagValues)
                        If errMsg.Length = 0 Then
                            tagSqls = New List(Of String)
                            tagText = result.Tags.TagText
                            For Each tagPair In result.Tags.TagMap
                                ' Finds the existing row for this label in the fetched table. The
                                ' label is escaped by doubling the same delimiter that wraps it in
                                ' the filter, so a label containing it does not break the
                                ' expression.
                                rows = dtb.Select(StringTable.GetString(305077471) & tagPair.Value.Label.Replace(StringTable.GetString(305089244), StringTable.GetString(305089244) & StringTable.GetString(305089244)) & StringTable.GetString(305089244))
                                stage = 10
                                ' A known tag gets an update adding this batch's count, and its
                                ' Total is set to the existing row's id. A new tag gets an insert
                                ' with nextTagId and three identical timestamps. Total then holds
                                ' the tag id either way.
                                If rows.Length > 0 Then
                                    tagSqls.Add(StringTable.GetString(305077459) & tablePrefix & StringTable.GetString(305077413) & tagPair.Value.Count & StringTable.GetString(305077381) & SqlValue(tagValues, tagPair.Value.Label) & StringTable.GetString(305089244))
                                    tagPair.Value.Total = CInt(rows(0).Item(StringTable.GetString(305077394)))
                                Else
                                    nowStamp = ToUnixTime(Now)
                                    stage = 11
                                    tagSqls.Add(StringTable.GetString(305074339) & tablePrefix & StringTable.GetString(305077353) & nextTagId & StringTable.GetString(305074649) & SqlValue(tagValues, tagPair.Value.Label) & StringTable.GetString(305074649) & SqlValue(tagValues, tagText) & StringTable.GetString(305074649) & tagPair.Value.Count & StringTable.GetString(305074649) & nowStamp & StringTable.GetString(305074649) & nowStamp & StringTable.GetString(305074649) & nowStamp & StringTable.GetString(305074528))
                                    tagPair.Value.Total = nextTagId
                                    nextTagId += 1
                                End If
                                stage = 12
                                ' One link row per article id collected for the tag, each pointing
                                ' at the tag id just stored in Total.
                                For idIndex = 0 To tagPair.Value.GetItemIds().Count - 1
                                    tagSqls.Add(StringTable.GetString(305074339) & tablePrefix & StringTable.GetString(305077284) & tagPair.Value.Total & StringTable.GetString(305074649) & SqlValue(tagValues, tagPair.Value.GetItemIds()(idIndex)) & StringTable.GetString(305074649) & SqlValue(tagValues, tagText) & StringTable.GetString(305074649) & SqlValue(tagValues, tagPair.Value.Label) & StringTable.GetString(305074528))
                                Next
                            Next
                            dtb.Dispose()
                            ' All tag updates, inserts and links run as one script with the shared
                            ' tagValues list. Its outcome only shows through errMsg.
                            AppUtilities.ExecuteScript(dbInfo.ConnStr, Join(tagSqls.ToArray(), StringTable.GetString(305089400)), errMsg, tagValues)
                        Else
                            ' The log line is queued onto the main form's thread through
                            ' BeginInvoke rather than written directly.
                            GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {Date.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305077272)})
                        End If
                    Else
                        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {Date.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305077272)})
                    End If
                End If
                ' The summary line includes how many records ended in the error list, including
                ' those dropped for bad pictures.
                GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {Date.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305077753) & result.ErrRecords.Count & StringTable.GetString(305075649)})
            Else
                ' Logged when ExecuteSqlBatch reports failure; no tag work is attempted in that
                ' case.
                GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {Date.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305077726)})
            End If
        Catch ex As Exception
            ' Any exception from any step ends the whole upload. The message sent to the form
            ' carries the last stage value, showing how far processing got.
            SendToForm(StringTable.GetString(305101337) & ex.Message & StringTable.GetString(305076383) & stage)
        End Try
    End Sub

End Module
