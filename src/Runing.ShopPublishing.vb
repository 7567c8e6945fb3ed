Imports System.IO

Partial Module Runing

    '向数据库中提交分析结果数据
    Public Sub UploadShopRecords(ByVal e As AcquisitionResult)
        Dim cbse As Integer = 0

        Try
            Dim mbsb As String = String.Empty
            Dim kds As DataTable
            Dim sqlstr As String
            Dim dbInfo As ApplicationData.DataBaseInfo
            Dim rulePrefix As String
            Dim tablePrefix As String

            If e.Task.DemoDtb IsNot Nothing Then
                dbInfo = e.Task.DemoDtb
            Else
                dbInfo = AppData.GetDataBaseInfos()(e.UploadRule.GetDatabase())
            End If

            sqlstr = String.Concat(StringTable.GetString(305075982), dbInfo.TablePrefix, StringTable.GetString(305074413))
            kds = AppUtilities.QueryTable(dbInfo.ConnStr, sqlstr, mbsb)

            If kds Is Nothing OrElse kds.Rows.Count = 0 Then
                MessageBox.Show(StringTable.GetString(305074430), StringTable.GetString(305074391), MessageBoxButtons.OK, MessageBoxIcon.Hand)
                Return
            End If

            Dim index As Integer

            If IsDBNull(kds.Rows(0)(StringTable.GetString(305074348))) Then
                index = 0
            Else
                index = CInt(kds.Rows(0)(StringTable.GetString(305074348)))
            End If

            kds.Dispose()

            tablePrefix = dbInfo.TablePrefix
            rulePrefix = e.UploadRule.axu()

            cbse = 1

            Dim kz, rkz, zrkz, z As String
            rkz = CStr(0)
            zrkz = CStr(0)
            kz = CStr(0)
            z = CStr(0)

            Dim zr As String = String.Empty
            Dim dni%

            Dim hn As Boolean = e.UploadRule.axf().Length > 0

            cbse = 2

            Randomize()
            Dim rd As New Random()

            Dim xs As Boolean

            Dim kvz As New List(Of TextPair)
            Dim kvzRecords As New List(Of AcquisitionResult.Record)
            Dim kvzValues As New List(Of List(Of String))

            Dim ResultRecord As AcquisitionResult.Record

            Dim photo As Bitmap

            '向数据库中添加数据
            For Each ResultRecord In e.Records

                If e.ErrRecords.Contains(ResultRecord) Then '如果本次采集已经出现错误，则新的记录不再登记
                    Continue For
                End If

                '获得下一个ID
                index = index + 1

                cbse = 3

                Dim ciarr As New List(Of String)
                Dim liarr As New List(Of String)
                Dim pv As New List(Of String)
                cbse = 4
                ciarr.Add(StringTable.GetString(305074339) & dbInfo.TablePrefix & StringTable.GetString(305074413) & StringTable.GetString(305074352) & index & StringTable.GetString(305074649) & e.UploadRule.axp() & StringTable.GetString(305074649) & kz & StringTable.GetString(305074649) & StringTable.GetString(305074607) & z & StringTable.GetString(305074649) & e.UploadRule.axt() & StringTable.GetString(305074649) & e.UploadRule.axm() & StringTable.GetString(305074649) & StringTable.GetString(305077669) & SqlValue(pv, ResultRecord.GetShopTitle()) & StringTable.GetString(305074649) & StringTable.GetString(305074649) & IIf(e.UploadRule.axl().Trim().Length = 0, StringTable.GetString(305074614), e.UploadRule.axl().Trim()) & StringTable.GetString(305074649) & SqlValue(pv, IIf(e.UploadRule.axd().Length > 0, ResultRecord.GetPicFtpUrl().Substring(0, ResultRecord.GetPicFtpUrl().LastIndexOf(StringTable.GetString(305088049)) + 1) & IO.Path.GetFileName(ResultRecord.GetLitPicAddress()), IIf(ResultRecord.GetPicAddress().Length > 0, ResultRecord.GetPicFtpUrl(), ResultRecord.GetPicUrl()))) & StringTable.GetString(305074649) & rkz & StringTable.GetString(305074649) & zrkz & StringTable.GetString(305074571) & StringTable.GetString(305074649) & SqlValue(pv, ResultRecord.GetTag()) & StringTable.GetString(305077686))
                cbse = 5
                liarr.Add(StringTable.GetString(305074551) & dbInfo.TablePrefix & StringTable.GetString(305074500) & index & StringTable.GetString(305089244))
                ciarr.Add(StringTable.GetString(305074339) & rulePrefix & StringTable.GetString(305077654) & index & StringTable.GetString(305074649) & e.UploadRule.axp() & StringTable.GetString(305074649) & SqlValue(pv, ResultRecord.GetShopLink()) & StringTable.GetString(305074649) & SqlValue(pv, ResultRecord.GetShopDesc()) & StringTable.GetString(305074528))
                liarr.Add(StringTable.GetString(305074551) & rulePrefix & StringTable.GetString(305074895) & index & StringTable.GetString(305089244))

                cbse = 6

                If ResultRecord.GetPicAddress().Length > 0 Then '如果有图片信息

                    Using picStream As New FileStream(ResultRecord.GetPicAddress(), FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                        photo = Image.FromStream(picStream, False, False)
                    End Using

                    ciarr.Add(StringTable.GetString(305074339) & tablePrefix & StringTable.GetString(305074908) & index & StringTable.GetString(305074649) & ResultRecord.GetTitle().Replace(StringTable.GetString(305093644), StringTable.GetString(305088009)).Replace(StringTable.GetString(305089244), StringTable.GetString(305089236)).Replace(StringTable.GetString(305088034), StringTable.GetString(305088043)).Replace(StringTable.GetString(305089195), StringTable.GetString(305089187)).Replace(StringTable.GetString(305088092), StringTable.GetString(305089210)).Replace(StringTable.GetString(305088111), StringTable.GetString(305089200)).Replace(StringTable.GetString(305088152), StringTable.GetString(305089158)).Replace(StringTable.GetString(305088126), StringTable.GetString(305089180)).Replace(StringTable.GetString(305089170), StringTable.GetString(305089129)) & StringTable.GetString(305074649) & SqlValue(pv, IIf(e.Task.GetPicLocation().Length > 0, ResultRecord.GetPicFtpUrl(), ResultRecord.GetPicUrl())) & StringTable.GetString(305074784) & photo.Width & StringTable.GetString(305074649) & photo.Height & StringTable.GetString(305074596) & (New FileInfo(ResultRecord.GetPicAddress())).Length & StringTable.GetString(305074649) & rkz & StringTable.GetString(305074802))
                    liarr.Add(StringTable.GetString(305074551) & tablePrefix & StringTable.GetString(305074757) & index & StringTable.GetString(305089244))
                    photo.Dispose()

                End If

                cbse = 7
                ciarr.Add(StringTable.GetString(305074339) & tablePrefix & StringTable.GetString(305074729) & index & StringTable.GetString(305074649) & e.UploadRule.axp() & StringTable.GetString(305074649) & e.UploadRule.axm() & StringTable.GetString(305074649) & e.UploadRule.axt() & StringTable.GetString(305074649) & rkz & StringTable.GetString(305074649) & kz & StringTable.GetString(305074802))
                liarr.Add(StringTable.GetString(305074551) & tablePrefix & StringTable.GetString(305075168) & index & StringTable.GetString(305089244))

                cbse = 8
                kvz.Add(New TextPair(Join(ciarr.ToArray(), StringTable.GetString(305089400)), Join(liarr.ToArray(), StringTable.GetString(305089400))))
                kvzRecords.Add(ResultRecord)
                kvzValues.Add(pv)

                ResultRecord.SetTotalId(index)

                If hn Then

                    e.Tags.aua(ResultRecord.GetTag(), index)

                End If

            Next

            xs = ExecuteSqlBatch(dbInfo.ConnStr, kvz, kvzRecords, mbsb, kvzValues)

            If xs Then

                If hn Then

                    sqlstr = String.Concat(StringTable.GetString(305074982), tablePrefix, StringTable.GetString(305074950))
                    kds = AppUtilities.QueryTable(dbInfo.ConnStr, sqlstr, mbsb)
                    If mbsb.Length = 0 Then

                        If IsDBNull(kds.Rows(0)(StringTable.GetString(305076178))) Then

                            dni = 0
                        Else

                            dni = CInt(kds.Rows(0)(StringTable.GetString(305076178)))
                        End If

                        kds.Dispose()

                        cbse = 9
                        Dim tagValues As New List(Of String)
                        sqlstr = String.Concat(StringTable.GetString(305074967), tablePrefix, StringTable.GetString(305077501), SqlValue(tagValues, e.Tags.TagText), StringTable.GetString(305089244))
                        kds = AppUtilities.QueryTable(dbInfo.ConnStr, sqlstr, mbsb, tagValues)

                        If mbsb.Length = 0 Then
                            Dim dmlarr As New List(Of String)
                            Dim tousername As String = e.Tags.TagText
                            '遍歷所有的標籤名稱
                            For Each Tag As KeyValuePair(Of String, AcquisitionResult.AcquisitionTag) In e.Tags.TagMap

                                Dim res() As DataRow = kds.Select(String.Concat(StringTable.GetString(305077471), Tag.Value.Label.Replace(StringTable.GetString(305089244), StringTable.GetString(305089244) & StringTable.GetString(305089244)), StringTable.GetString(305089244)))

                                cbse = 10
                                If res.Length > 0 Then

                                    dmlarr.Add(StringTable.GetString(305077459) & tablePrefix & StringTable.GetString(305077413) & Tag.Value.Count & StringTable.GetString(305077381) & SqlValue(tagValues, Tag.Value.Label) & StringTable.GetString(305089244))

                                    Tag.Value.Total = CInt(res(0)(StringTable.GetString(305077394)))

                                Else

                                    Dim today As String = ToUnixTime(Now)
                                    cbse = 11
                                    dmlarr.Add(StringTable.GetString(305074339) & tablePrefix & StringTable.GetString(305077353) & dni & StringTable.GetString(305074649) & SqlValue(tagValues, Tag.Value.Label) & StringTable.GetString(305074649) & SqlValue(tagValues, tousername) & StringTable.GetString(305074649) & Tag.Value.Count & StringTable.GetString(305074649) & today & StringTable.GetString(305074649) & today & StringTable.GetString(305074649) & today & StringTable.GetString(305074528))

                                    Tag.Value.Total = dni

                                    dni += 1

                                End If

                                cbse = 12
                                For i As Integer = 0 To Tag.Value.aug().Count - 1

                                    dmlarr.Add(StringTable.GetString(305074339) & tablePrefix & StringTable.GetString(305077284) & Tag.Value.Total & StringTable.GetString(305074649) & SqlValue(tagValues, Tag.Value.aug()(i)) & StringTable.GetString(305074649) & SqlValue(tagValues, tousername) & StringTable.GetString(305074649) & SqlValue(tagValues, Tag.Value.Label) & StringTable.GetString(305074528))

                                Next

                            Next

                            kds.Dispose()

                            AppUtilities.ExecuteScript(dbInfo.ConnStr, Join(dmlarr.ToArray(), StringTable.GetString(305089400)), mbsb, tagValues)

                        Else
                            GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), DateTime.Now & StringTable.GetString(305089584) & e.Task.Line & StringTable.GetString(305077272))

                        End If
                    Else
                        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), DateTime.Now & StringTable.GetString(305089584) & e.Task.Line & StringTable.GetString(305077272))
                    End If

                End If

                GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), DateTime.Now & StringTable.GetString(305089584) & e.Task.Line & StringTable.GetString(305077753) & e.ErrRecords.Count & StringTable.GetString(305075649))
            Else
                GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), DateTime.Now & StringTable.GetString(305089584) & e.Task.Line & StringTable.GetString(305077726))
            End If

        Catch ex As Exception

            SendToForm(StringTable.GetString(305101337) & ex.Message & StringTable.GetString(305077617) & cbse)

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
        Return "@v" & (values.Count - 1)
    End Function

    ''' <summary>
    ''' Runs the statements of each pair on one connection. records(kj) is the record of the pair
    ''' at kj, so callers pass the records of their pairs in the same order; values(kj), when
    ''' given, are the values SqlValue kept for that pair.
    ''' </summary>
    Public Function ExecuteSqlBatch(connString As String, sqlPairs As List(Of TextPair), records As List(Of AcquisitionResult.Record), ByRef errMsg As String, Optional ByVal values As List(Of List(Of String)) = Nothing) As Boolean

        errMsg = String.Empty

        Dim cm As MySql.Data.MySqlClient.MySqlCommand
        Dim ep() As String
        Dim ci As Integer
        Dim conn As MySql.Data.MySqlClient.MySqlConnection
        Dim rs As MySql.Data.MySqlClient.MySqlDataReader
        Dim sToConnString As String = connString

        conn = New MySql.Data.MySqlClient.MySqlConnection(sToConnString)
        rs = Nothing
        cm = Nothing

        Try

            conn.Open()

            cm = New MySql.Data.MySqlClient.MySqlCommand(StringTable.GetString(305077594), conn)
            rs = cm.ExecuteReader
            rs.Close()
            cm.Dispose()

        Catch ex As Exception

            conn.Dispose()

            ExecuteSqlBatch = False
            Exit Function

        End Try

        For kj As Integer = 0 To sqlPairs.Count - 1

            ep = Split(sqlPairs(kj).Text, StringTable.GetString(305089400))

            Try

                For ci = 0 To ep.Length - 1

                    If ep(ci) = String.Empty Then
                        Continue For

                    End If

                    cm = New MySql.Data.MySqlClient.MySqlCommand(ep(ci), conn)
                    If values IsNot Nothing Then AppUtilities.BindValues(cm, values(kj))
                    rs = cm.ExecuteReader
                    rs.Close()
                    cm.Dispose()

                    records(kj).SetAcquisitionInfo(AcquisitionResult.AcquisitionErrInfo.TransRecord)

                Next

            Catch ex As Exception

                records(kj).SetAcquisitionInfo(AcquisitionResult.AcquisitionErrInfo.TransFailed)

                If records(kj).GetResult() IsNot Nothing Then

                    records(kj).GetResult().ErrRecords.Add(records(kj))

                    If records(kj).GetResult().Tags IsNot Nothing Then

                        records(kj).GetResult().Tags.atz(records(kj).GetTag(), 1)

                        records(kj).GetResult().Tags.aub(records(kj).GetTag(), records(kj).GetTotalId())

                    End If

                End If

                ep = Split(sqlPairs(kj).Tag, StringTable.GetString(305089400))

                For ci = 0 To ep.Length - 1

                    If ep(ci) = String.Empty Then
                        Continue For

                    End If

                    Try
                        cm = New MySql.Data.MySqlClient.MySqlCommand(ep(ci), conn)
                        rs = cm.ExecuteReader
                        rs.Close()
                        cm.Dispose()

                    Catch

                    End Try

                Next

            End Try

        Next

        conn.Close()

        conn.Dispose()

        ExecuteSqlBatch = True

    End Function

End Module
