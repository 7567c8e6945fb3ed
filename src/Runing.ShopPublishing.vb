Imports System.IO

Partial Module Runing

    '向数据库中提交分析结果数据
    Public Sub UploadShopRecords(ByVal result As AcquisitionResult)
        ' Ties the statements written for each result record to a pre-read record ID that
        ' increments per record, and runs them all in one batch through ExecuteSqlBatch, which
        ' gives each record's statements and their undo statements together. Tag rows are written
        ' only after that batch returns True and the result's upload rule has tags. A failure
        ' anywhere in this method is reported with the stage value, which marks how far it got.
        Dim stage As Integer = 0

        Try
            Dim errMsg As String = String.Empty
            Dim dtb As DataTable
            Dim sql As String
            Dim dbInfo As ApplicationData.DataBaseInfo
            Dim addonTable As String
            Dim tablePrefix As String

            ' The task's own database takes precedence, and the upload rule's database key is used
            ' only when the task has none.
            If result.Task.TaskDatabase IsNot Nothing Then
                dbInfo = result.Task.TaskDatabase
            Else
                dbInfo = AppData.GetDataBaseInfos()(result.UploadRule.GetDatabase())
            End If

            sql = String.Concat(StringTable.GetString(305075982), dbInfo.TablePrefix, StringTable.GetString(305074413))
            dtb = AppUtilities.QueryTable(dbInfo.ConnStr, sql, errMsg)

            ' A failed query (Nothing) or an empty result shows the error box and returns before
            ' any statement is built.
            If dtb Is Nothing OrElse dtb.Rows.Count = 0 Then
                MessageBox.Show(StringTable.GetString(305074430), StringTable.GetString(305074391), MessageBoxButtons.OK, MessageBoxIcon.Hand)
                Return
            End If

            Dim recordId As Integer

            ' The first row's column seeds recordId. DBNull counts as 0, so the first record
            ' written gets ID 1.
            If IsDBNull(dtb.Rows(0)(StringTable.GetString(305074348))) Then
                recordId = 0
            Else
                recordId = CInt(dtb.Rows(0)(StringTable.GetString(305074348)))
            End If

            dtb.Dispose()

            tablePrefix = dbInfo.TablePrefix
            addonTable = result.UploadRule.GetAddonTable()

            stage = 1

            Dim publishDate, sendDate, hasImage As String
            ' CStr(0) gives "0", so all three values are written into the statements as the text
            ' "0".
            sendDate = CStr(0)
            publishDate = CStr(0)
            hasImage = CStr(0)

            Dim nextTagId%

            ' hasTags gates both the per-record tag registration and the whole tag-writing block
            ' after the batch.
            Dim hasTags As Boolean = result.UploadRule.GetTagList().Length > 0

            stage = 2

            Randomize()

            Dim saved As Boolean

            ' These three lists are parallel: index i in each belongs to the same record, and
            ' ExecuteSqlBatch reads them by that shared index.
            Dim batches As New List(Of TextPair)
            Dim batchRecords As New List(Of AcquisitionResult.Record)
            Dim batchValues As New List(Of List(Of String))

            Dim record As AcquisitionResult.Record

            Dim picture As Bitmap

            '向数据库中添加数据
            For Each record In result.Records

                ' Skipped records take no ID, because the increment comes after this check.
                If result.ErrRecords.Contains(record) Then '如果本次采集已经出现错误，则新的记录不再登记
                    Continue For
                End If

                '获得下一个ID
                recordId = recordId + 1

                stage = 3

                ' sqls holds the forward statements and undoSqls the statements that reverse them.
                ' paramValues is shared by all statements of this record, so every @v index is
                ' unique within it.
                Dim sqls As New List(Of String)
                Dim undoSqls As New List(Of String)
                Dim paramValues As New List(Of String)
                stage = 4
                ' The picture value is the FTP URL's folder part plus the small picture's file
                ' name when the rule has a thumbnail preset. Otherwise it is the FTP URL when a
                ' local picture exists, or else the original picture URL.
                sqls.Add(StringTable.GetString(305074339) & dbInfo.TablePrefix & StringTable.GetString(305074413) & StringTable.GetString(305074352) & recordId & StringTable.GetString(305074649) & result.UploadRule.GetTypeId() & StringTable.GetString(305074649) & publishDate & StringTable.GetString(305074649) & StringTable.GetString(305074607) & hasImage & StringTable.GetString(305074649) & result.UploadRule.GetChannelTypeId() & StringTable.GetString(305074649) & result.UploadRule.GetArcrank() & StringTable.GetString(305074649) & StringTable.GetString(305077669) & SqlValue(paramValues, record.GetShopTitle()) & StringTable.GetString(305074649) & StringTable.GetString(305074649) & IIf(result.UploadRule.GetSource().Trim().Length = 0, StringTable.GetString(305074614), result.UploadRule.GetSource().Trim()) & StringTable.GetString(305074649) & SqlValue(paramValues, IIf(result.UploadRule.GetThumbnailPreset().Length > 0, record.GetPicFtpUrl().Substring(0, record.GetPicFtpUrl().LastIndexOf(StringTable.GetString(305088049)) + 1) & IO.Path.GetFileName(record.GetLitPicAddress()), IIf(record.GetPicAddress().Length > 0, record.GetPicFtpUrl(), record.GetPicUrl()))) & StringTable.GetString(305074649) & sendDate & StringTable.GetString(305074649) & sendDate & StringTable.GetString(305074571) & StringTable.GetString(305074649) & SqlValue(paramValues, record.GetTag()) & StringTable.GetString(305077686))
                stage = 5
                ' Each undo statement is added right after its forward statement and names the
                ' same recordId, so the two lists stay matched.
                undoSqls.Add(StringTable.GetString(305074551) & dbInfo.TablePrefix & StringTable.GetString(305074500) & recordId & StringTable.GetString(305089244))
                sqls.Add(StringTable.GetString(305074339) & addonTable & StringTable.GetString(305077654) & recordId & StringTable.GetString(305074649) & result.UploadRule.GetTypeId() & StringTable.GetString(305074649) & SqlValue(paramValues, record.GetShopLink()) & StringTable.GetString(305074649) & SqlValue(paramValues, record.GetShopDesc()) & StringTable.GetString(305074528))
                undoSqls.Add(StringTable.GetString(305074551) & addonTable & StringTable.GetString(305074895) & recordId & StringTable.GetString(305089244))

                stage = 6

                ' The picture statement and its undo are written only when the record has a local
                ' picture path.
                If record.GetPicAddress().Length > 0 Then '如果有图片信息

                    ' The file is opened read-only but shares read and write, so a file another
                    ' writer still holds can be read. Image data validation is turned off.
                    Using picStream As New FileStream(record.GetPicAddress(), FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                        picture = Image.FromStream(picStream, False, False)
                    End Using

                    ' The title goes through nine Replace calls whose pairs come from the string
                    ' table. The picture URL is the FTP URL when the task has a picture location,
                    ' and the original URL otherwise. Width, height and file length in bytes come
                    ' from the loaded image and the file.
                    sqls.Add(StringTable.GetString(305074339) & tablePrefix & StringTable.GetString(305074908) & recordId & StringTable.GetString(305074649) & record.GetTitle().Replace(StringTable.GetString(305093644), StringTable.GetString(305088009)).Replace(StringTable.GetString(305089244), StringTable.GetString(305089236)).Replace(StringTable.GetString(305088034), StringTable.GetString(305088043)).Replace(StringTable.GetString(305089195), StringTable.GetString(305089187)).Replace(StringTable.GetString(305088092), StringTable.GetString(305089210)).Replace(StringTable.GetString(305088111), StringTable.GetString(305089200)).Replace(StringTable.GetString(305088152), StringTable.GetString(305089158)).Replace(StringTable.GetString(305088126), StringTable.GetString(305089180)).Replace(StringTable.GetString(305089170), StringTable.GetString(305089129)) & StringTable.GetString(305074649) & SqlValue(paramValues, IIf(result.Task.GetPicLocation().Length > 0, record.GetPicFtpUrl(), record.GetPicUrl())) & StringTable.GetString(305074784) & picture.Width & StringTable.GetString(305074649) & picture.Height & StringTable.GetString(305074596) & (New FileInfo(record.GetPicAddress())).Length & StringTable.GetString(305074649) & sendDate & StringTable.GetString(305074802))
                    undoSqls.Add(StringTable.GetString(305074551) & tablePrefix & StringTable.GetString(305074757) & recordId & StringTable.GetString(305089244))
                    picture.Dispose()

                End If

                stage = 7
                ' This statement and its undo are written for every record, whether or not it has
                ' a picture.
                sqls.Add(StringTable.GetString(305074339) & tablePrefix & StringTable.GetString(305074729) & recordId & StringTable.GetString(305074649) & result.UploadRule.GetTypeId() & StringTable.GetString(305074649) & result.UploadRule.GetArcrank() & StringTable.GetString(305074649) & result.UploadRule.GetChannelTypeId() & StringTable.GetString(305074649) & sendDate & StringTable.GetString(305074649) & publishDate & StringTable.GetString(305074802))
                undoSqls.Add(StringTable.GetString(305074551) & tablePrefix & StringTable.GetString(305075168) & recordId & StringTable.GetString(305089244))

                stage = 8
                ' Both joins use the separator ExecuteSqlBatch splits on. It runs the pair's Text,
                ' and its Tag only when a statement fails.
                batches.Add(New TextPair(Join(sqls.ToArray(), StringTable.GetString(305089400)), Join(undoSqls.ToArray(), StringTable.GetString(305089400))))
                batchRecords.Add(record)
                batchValues.Add(paramValues)

                ' The ID is stored before the batch runs, so ExecuteSqlBatch can give it back
                ' through GetTotalId if the record fails.
                record.SetTotalId(recordId)

                If hasTags Then

                    ' ExecuteSqlBatch reverses this registration with TakeBackCount and TakeBackId
                    ' when the record's statements fail.
                    result.Tags.AddTag(record.GetTag(), recordId)

                End If

            Next

            ' saved is False only when the connection or its opening command fails. A record that
            ' fails on its own still leaves it True and lands in result.ErrRecords.
            saved = ExecuteSqlBatch(dbInfo.ConnStr, batches, batchRecords, errMsg, batchValues)

            If saved Then

                If hasTags Then

                    sql = String.Concat(StringTable.GetString(305074982), tablePrefix, StringTable.GetString(305074950))
                    dtb = AppUtilities.QueryTable(dbInfo.ConnStr, sql, errMsg)
                    If errMsg.Length = 0 Then

                        If IsDBNull(dtb.Rows(0)(StringTable.GetString(305076178))) Then

                            ' A DBNull in the column starts new tag IDs at 0.
                            nextTagId = 0
                        Else

                            nextTagId = CInt(dtb.Rows(0)(StringTable.GetString(305076178)))
                        End If

                        dtb.Dispose()

                        stage = 9
                        Dim tagValues As New List(Of String)
                        ' tagValues is shared by this query and every tag statement below, so
                        ' their @v indexes keep counting up across all of them, and ExecuteScript
                        ' binds the same list.
                        sql = String.Concat(StringTable.GetString(305074967), tablePrefix, StringTable.GetString(305077501), SqlValue(tagValues, result.Tags.TagText), StringTable.GetString(305089244))
                        dtb = AppUtilities.QueryTable(dbInfo.ConnStr, sql, errMsg, tagValues)

                        If errMsg.Length = 0 Then
                            Dim tagSqls As New List(Of String)
                            Dim tagText As String = result.Tags.TagText
                            '遍歷所有的標籤名稱
                            For Each tagPair As KeyValuePair(Of String, AcquisitionResult.AcquisitionTag) In result.Tags.TagMap

                                ' The label is wrapped in string-table text, and any copy of that
                                ' text inside the label is doubled before it becomes the Select
                                ' filter.
                                Dim rows() As DataRow = dtb.Select(String.Concat(StringTable.GetString(305077471), tagPair.Value.Label.Replace(StringTable.GetString(305089244), StringTable.GetString(305089244) & StringTable.GetString(305089244)), StringTable.GetString(305089244)))

                                stage = 10
                                ' A tag found in the table gets an update statement and takes its
                                ' Total from a column of the matched row. An unknown tag is
                                ' inserted with nextTagId.
                                If rows.Length > 0 Then

                                    tagSqls.Add(StringTable.GetString(305077459) & tablePrefix & StringTable.GetString(305077413) & tagPair.Value.Count & StringTable.GetString(305077381) & SqlValue(tagValues, tagPair.Value.Label) & StringTable.GetString(305089244))

                                    tagPair.Value.Total = CInt(rows(0)(StringTable.GetString(305077394)))

                                Else

                                    ' One timestamp is reused for all three time values of the new
                                    ' tag row.
                                    Dim nowStamp As String = ToUnixTime(Now)
                                    stage = 11
                                    tagSqls.Add(StringTable.GetString(305074339) & tablePrefix & StringTable.GetString(305077353) & nextTagId & StringTable.GetString(305074649) & SqlValue(tagValues, tagPair.Value.Label) & StringTable.GetString(305074649) & SqlValue(tagValues, tagText) & StringTable.GetString(305074649) & tagPair.Value.Count & StringTable.GetString(305074649) & nowStamp & StringTable.GetString(305074649) & nowStamp & StringTable.GetString(305074649) & nowStamp & StringTable.GetString(305074528))

                                    tagPair.Value.Total = nextTagId

                                    ' Each new tag in this run gets its own ID. For example, with
                                    ' nextTagId at 7, two new tags get 7 and 8.
                                    nextTagId += 1

                                End If

                                stage = 12
                                ' One link row is written per item ID of the tag, each pointing at
                                ' the tag's Total.
                                For i As Integer = 0 To tagPair.Value.GetItemIds().Count - 1

                                    tagSqls.Add(StringTable.GetString(305074339) & tablePrefix & StringTable.GetString(305077284) & tagPair.Value.Total & StringTable.GetString(305074649) & SqlValue(tagValues, tagPair.Value.GetItemIds()(i)) & StringTable.GetString(305074649) & SqlValue(tagValues, tagText) & StringTable.GetString(305074649) & SqlValue(tagValues, tagPair.Value.Label) & StringTable.GetString(305074528))

                                Next

                            Next

                            dtb.Dispose()

                            ' All tag statements run as one script with the shared tagValues.
                            AppUtilities.ExecuteScript(dbInfo.ConnStr, Join(tagSqls.ToArray(), StringTable.GetString(305089400)), errMsg, tagValues)

                        Else
                            ' Either failed tag query logs the same message, and the tag rows are
                            ' then not written.
                            GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), DateTime.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305077272))

                        End If
                    Else
                        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), DateTime.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305077272))
                    End If

                End If

                ' The success log reports how many records ended in ErrRecords, including those
                ' that failed inside the batch.
                GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), DateTime.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305077753) & result.ErrRecords.Count & StringTable.GetString(305075649))
            Else
                GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), DateTime.Now & StringTable.GetString(305089584) & result.Task.Line & StringTable.GetString(305077726))
            End If

        Catch ex As Exception

            ' The stage number in the message shows which step threw.
            SendToForm(StringTable.GetString(305101337) & ex.Message & StringTable.GetString(305077617) & stage)

        End Try
    End Sub

    ''' <summary>
    ''' Keeps a value for the statements of one record and answers the parameter that stands for
    ''' it in their SQL text, in the place of the value between the text's quotes (Nothing is kept
    ''' as empty text, as joining it would give). AppUtilities.BindValues takes those quotes off and
    ''' binds the value, so quotes in it are never read as SQL.
    ''' </summary>
    Public Function SqlValue(ByVal values As List(Of String), ByVal value As String) As String
        values.Add(If(value, String.Empty))
        ' The index is the value's position, so the third value kept for a record is "@v2".
        Return "@v" & (values.Count - 1)
    End Function

    ''' <summary>
    ''' Runs the statements of each pair on one connection. records(i) is the record of the pair
    ''' at i, so callers pass the records of their pairs in the same order; values(i), when
    ''' given, are the values SqlValue kept for that pair.
    ''' </summary>
    Public Function ExecuteSqlBatch(connString As String, sqlPairs As List(Of TextPair), records As List(Of AcquisitionResult.Record), ByRef errMsg As String, Optional ByVal values As List(Of List(Of String)) = Nothing) As Boolean

        ' errMsg is assigned only here, so callers always get it back empty.
        errMsg = String.Empty

        Dim command As MySql.Data.MySqlClient.MySqlCommand
        Dim statements() As String
        Dim j As Integer
        Dim conn As MySql.Data.MySqlClient.MySqlConnection
        Dim reader As MySql.Data.MySqlClient.MySqlDataReader

        conn = New MySql.Data.MySqlClient.MySqlConnection(connString)
        reader = Nothing
        command = Nothing

        Try

            conn.Open()

            ' This string-table command runs once on the open connection before any pair, and its
            ' reader is closed at once.
            command = New MySql.Data.MySqlClient.MySqlCommand(StringTable.GetString(305077594), conn)
            reader = command.ExecuteReader
            reader.Close()
            command.Dispose()

        Catch ex As Exception

            ' If opening or that command fails, the function returns False before any record is
            ' marked.
            conn.Dispose()

            ExecuteSqlBatch = False
            Exit Function

        End Try

        ' i indexes sqlPairs, records and values alike.
        For i As Integer = 0 To sqlPairs.Count - 1

            statements = Split(sqlPairs(i).Text, StringTable.GetString(305089400))

            Try

                For j = 0 To statements.Length - 1

                    ' Empty pieces, such as one after a trailing separator, are skipped.
                    If statements(j) = String.Empty Then
                        Continue For

                    End If

                    command = New MySql.Data.MySqlClient.MySqlCommand(statements(j), conn)
                    ' The whole value list of pair i is bound to each of its statements.
                    If values IsNot Nothing Then AppUtilities.BindValues(command, values(i))
                    reader = command.ExecuteReader
                    reader.Close()
                    command.Dispose()

                    ' The mark is set after each statement, so TransRecord after the loop means
                    ' every statement of the pair ran.
                    records(i).SetAcquisitionInfo(AcquisitionResult.AcquisitionErrInfo.TransRecord)

                Next

            Catch ex As Exception

                ' The first failing statement ends the pair, and statements that already ran are
                ' reversed by the undo list below.
                records(i).SetAcquisitionInfo(AcquisitionResult.AcquisitionErrInfo.TransFailed)

                If records(i).GetResult() IsNot Nothing Then

                    ' Adding the record to ErrRecords keeps it out of later passes of
                    ' UploadShopRecords' loop and into its error count.
                    records(i).GetResult().ErrRecords.Add(records(i))

                    If records(i).GetResult().Tags IsNot Nothing Then

                        ' The tag count and ID registered for the record are given back.
                        records(i).GetResult().Tags.TakeBackCount(records(i).GetTag(), 1)

                        records(i).GetResult().Tags.TakeBackId(records(i).GetTag(), records(i).GetTotalId())

                    End If

                End If

                ' The undo statements run as plain text, with no values bound.
                statements = Split(sqlPairs(i).Tag, StringTable.GetString(305089400))

                For j = 0 To statements.Length - 1

                    If statements(j) = String.Empty Then
                        Continue For

                    End If

                    ' Each undo statement has its own Try, so one that fails does not stop the
                    ' rest.
                    Try
                        command = New MySql.Data.MySqlClient.MySqlCommand(statements(j), conn)
                        reader = command.ExecuteReader
                        reader.Close()
                        command.Dispose()

                    Catch

                    End Try

                Next

            End Try

        Next

        conn.Close()

        conn.Dispose()

        ' True is returned whenever the connection opened, even if some pairs failed.
        ExecuteSqlBatch = True

    End Function

End Module
