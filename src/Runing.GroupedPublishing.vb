Imports System.Text
Imports System.Web
Imports System.IO

Partial Module Runing
    Sub UploadRecordsInGroups(ByVal e As AcquisitionResult)
        Dim db As ApplicationData.DataBaseInfo
        Dim errInfo As String = String.Empty
        Dim tempDtb As DataTable
        Dim sql As String
        Dim addonPrefix As String
        Dim extraPrefix As String
        Dim p_rule_id As String
        Dim users As String
        Dim templet_id As String
        Dim record_id As Integer
        Dim dtce As String
        Dim battenSets As Boolean
        Dim sa As Integer = 0
        Dim r As Random
        Dim b As Boolean
        Dim hasGone As Boolean
        Dim sintsha As Integer
        Dim indexIndex As Integer
        Dim timerTicks As String
        Dim timerTicksNew As String
        Dim catalogType As List(Of TextPair)
        Dim catalogRecords As New List(Of AcquisitionResult.Record)
        Dim catalogValues As New List(Of List(Of String))
        Dim pv As List(Of String)
        Dim item As AcquisitionResult.Record
        Dim values() As String
        Dim tdBanner() As String
        Dim banner As String
        Dim minPrice As String
        Dim picDisplace As String
        Dim imgAttachMents As List(Of String)
        Dim sheetData As List(Of String)
        Dim picSize As Size
        Dim eo As Exception
        Dim n As Integer
        Dim selectedBanner As String
        Dim imgSize As Size
        Dim eError As Exception
        Dim rateItem As String
        Dim recordPlus As Integer
        Dim tempSql As List(Of String)
        Dim tagsSql As String
        Dim Rate As KeyValuePair(Of String, AcquisitionResult.AcquisitionTag)
        Dim tempRows() As DataRow
        Dim cache As String
        Dim recordIndex As Integer
        Try
            If e.Task.DemoDtb IsNot Nothing Then
                db = e.Task.DemoDtb
            Else
                db = AppData.GetDataBaseInfos()(e.UploadRule.GetDatabase())
            End If
            sql = StringTable.GetString(305075982) & db.TablePrefix & StringTable.GetString(305074413)
            tempDtb = AppUtilities.QueryTable(db.ConnStr, sql, errInfo)
            If tempDtb Is Nothing OrElse tempDtb.Rows.Count = 0 Then
                MessageBox.Show(StringTable.GetString(305074430), StringTable.GetString(305074391), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            Else
                If IsDBNull(tempDtb.Rows(0).Item(StringTable.GetString(305074348))) Then
                    record_id = 0
                Else
                    record_id = tempDtb.Rows(0).Item(StringTable.GetString(305074348))
                End If
                tempDtb.Dispose()
            End If
            p_rule_id = db.TablePrefix
            addonPrefix = e.UploadRule.GetAddonTable()
            extraPrefix = e.UploadRule.GetExtraTable()
            sa = 1
            dtce = ToUnixTime(Date.Now)
            templet_id = 0
            battenSets = e.UploadRule.GetTagSetting().Length > 0
            sa = 2
            Randomize()
            r = New Random
            catalogType = New List(Of TextPair)
            Do
                For Each item In e.Records
                    If hasGone OrElse sintsha = 0 Then
                        If e.ErrRecords.Contains(item) Then Continue For
                        If Not hasGone AndAlso item.GetPrice() = 0 Then Continue For
                        If hasGone AndAlso item.GetPrice() > 0 Then Continue For
                        record_id += 1
                        dtce = ToUnixTime(DateAdd(DateInterval.Day, -1, Date.Now))
                        values = e.UploadRule.GetPubSpan().Split("-"c)
                        tdBanner = e.UploadRule.GetViewCount().Split("-"c)
                        banner = r.Next(tdBanner(0), tdBanner(1))
                        users = banner
                        minPrice = String.Empty
                        timerTicks = ToUnixTime(Date.Parse(item.GetSendDate()))
                        timerTicksNew = timerTicks
                        sa = 3
                        picDisplace = String.Empty
                        If Not item.GetSynopsis() Is Nothing Then
                            If item.GetSynopsis().Length > 100 Then
                                minPrice = item.GetSynopsis().Substring(0, 100).Replace(StringTable.GetString(305093644), StringTable.GetString(305088009)).Replace(StringTable.GetString(305089244), StringTable.GetString(305089236)).Replace(StringTable.GetString(305088034), StringTable.GetString(305088043)).Replace(StringTable.GetString(305089195), StringTable.GetString(305089187)).Replace(StringTable.GetString(305088092), StringTable.GetString(305089210)).Replace(StringTable.GetString(305088111), StringTable.GetString(305089200)).Replace(StringTable.GetString(305088152), StringTable.GetString(305089158)).Replace(StringTable.GetString(305088126), StringTable.GetString(305089180)).Replace(StringTable.GetString(305089170), StringTable.GetString(305089129))
                            Else
                                minPrice = item.GetSynopsis().Replace(StringTable.GetString(305093644), StringTable.GetString(305088009)).Replace(StringTable.GetString(305089244), StringTable.GetString(305089236)).Replace(StringTable.GetString(305088034), StringTable.GetString(305088043)).Replace(StringTable.GetString(305089195), StringTable.GetString(305089187)).Replace(StringTable.GetString(305088092), StringTable.GetString(305089210)).Replace(StringTable.GetString(305088111), StringTable.GetString(305089200)).Replace(StringTable.GetString(305088152), StringTable.GetString(305089158)).Replace(StringTable.GetString(305088126), StringTable.GetString(305089180)).Replace(StringTable.GetString(305089170), StringTable.GetString(305089129))
                            End If
                        Else
                            minPrice = String.Empty
                        End If
                        If Not item.GetTitle() Is Nothing Then
                            picDisplace = item.GetTitle().Replace(StringTable.GetString(305093644), StringTable.GetString(305088009)).Replace(StringTable.GetString(305089244), StringTable.GetString(305089236)).Replace(StringTable.GetString(305088034), StringTable.GetString(305088043)).Replace(StringTable.GetString(305089195), StringTable.GetString(305089187)).Replace(StringTable.GetString(305088092), StringTable.GetString(305089210)).Replace(StringTable.GetString(305088111), StringTable.GetString(305089200)).Replace(StringTable.GetString(305088152), StringTable.GetString(305089158)).Replace(StringTable.GetString(305088126), StringTable.GetString(305089180)).Replace(StringTable.GetString(305089170), StringTable.GetString(305089129))
                        End If
                        If picDisplace.Length = 0 Then picDisplace = minPrice
                        If picDisplace.Length > 30 Then picDisplace = picDisplace.Substring(0, 30)
                        imgAttachMents = New List(Of String)
                        sheetData = New List(Of String)
                        pv = New List(Of String)
                        sa = 4
                        imgAttachMents.Add(StringTable.GetString(305074339) & db.TablePrefix & StringTable.GetString(305074413) & StringTable.GetString(305077542) & record_id & StringTable.GetString(305074649) &
                            IIf(hasGone, e.UploadRule.GetSecondTypeId(), e.UploadRule.GetTypeId()) & StringTable.GetString(305074649) & dtce & StringTable.GetString(305074649) & StringTable.GetString(305074607) & templet_id & StringTable.GetString(305074649) &
                            IIf(hasGone, e.UploadRule.GetSecondChannelId(), e.UploadRule.GetChannelId()) & StringTable.GetString(305074649) & e.UploadRule.GetWriter() & StringTable.GetString(305074649) &
                            r.Next(values(0), values(1)) & StringTable.GetString(305074596) & picDisplace & StringTable.GetString(305074649) &
                            item.GetNick().Replace(StringTable.GetString(305093644), StringTable.GetString(305088009)).Replace(StringTable.GetString(305089244), StringTable.GetString(305089236)).Replace(StringTable.GetString(305088034), StringTable.GetString(305088043)).Replace(StringTable.GetString(305089195), StringTable.GetString(305089187)).Replace(StringTable.GetString(305088092), StringTable.GetString(305089210)).Replace(StringTable.GetString(305088111), StringTable.GetString(305089200)).Replace(StringTable.GetString(305088152), StringTable.GetString(305089158)).Replace(StringTable.GetString(305088126), StringTable.GetString(305089180)).Replace(StringTable.GetString(305089170), StringTable.GetString(305089129)) & StringTable.GetString(305074649) &
                            IIf(e.UploadRule.GetFlag().Trim().Length = 0, StringTable.GetString(305074614), e.UploadRule.GetFlag().Trim()) & StringTable.GetString(305074649) &
                            SqlValue(pv, IIf(e.UploadRule.GetPicPathRule().Length > 0, item.GetPicFtpUrl().Substring(0, item.GetPicFtpUrl().LastIndexOf(StringTable.GetString(305088049)) + 1) & Path.GetFileName(item.GetLitPicAddress()), IIf(item.GetPicAddress().Length > 0, item.GetPicFtpUrl(), item.GetPicUrl()))) & StringTable.GetString(305074649) &
                            timerTicks & StringTable.GetString(305074649) & timerTicksNew & StringTable.GetString(305074571) & minPrice & StringTable.GetString(305074649) & SqlValue(pv, item.GetTag()) & StringTable.GetString(305074581) &
                            IIf(banner <> StringTable.GetString(305094166), dtce, StringTable.GetString(305094166)) & StringTable.GetString(305074649) & banner & StringTable.GetString(305074649) & users & StringTable.GetString(305074528))
                        sa = 5
                        sheetData.Add(StringTable.GetString(305074551) & db.TablePrefix & StringTable.GetString(305074500) & record_id & StringTable.GetString(305089244))
                        If hasGone Then
                            imgAttachMents.Add(StringTable.GetString(305074339) & addonPrefix & StringTable.GetString(305074474) & record_id & StringTable.GetString(305074649) &
                                IIf(hasGone, e.UploadRule.GetSecondTypeId(), e.UploadRule.GetTypeId()) & StringTable.GetString(305074649) &
                                AppData.GetFilters()(e.UploadRule.GetFilterKey()).GetTemplate().Replace(StringTable.GetString(305074925), CStr(IIf(e.Task.GetPicLocation().Length > 0, item.GetPicFtpUrl(), item.GetPicUrl()))).Replace(StringTable.GetString(305074942), item.GetSynopsis()).Replace(StringTable.GetString(305093644), StringTable.GetString(305088009)).Replace(StringTable.GetString(305089244), StringTable.GetString(305089236)).Replace(StringTable.GetString(305088034), StringTable.GetString(305088043)).Replace(StringTable.GetString(305089195), StringTable.GetString(305089187)).Replace(StringTable.GetString(305088092), StringTable.GetString(305089210)).Replace(StringTable.GetString(305088111), StringTable.GetString(305089200)).Replace(StringTable.GetString(305088152), StringTable.GetString(305089158)).Replace(StringTable.GetString(305088126), StringTable.GetString(305089180)).Replace(StringTable.GetString(305089170), StringTable.GetString(305089129)) & StringTable.GetString(305074649) &
                                SqlValue(pv, item.GetLink()) & StringTable.GetString(305074649) & item.GetPrice() & StringTable.GetString(305074649) & SqlValue(pv, item.GetId()) & StringTable.GetString(305074528))
                            sheetData.Add(StringTable.GetString(305074551) & addonPrefix & StringTable.GetString(305074895) & record_id & StringTable.GetString(305089244))
                        End If
                        sa = 6
                        If item.GetPicAddress().Length > 0 Then
                            Try
                                Using picStream As New FileStream(item.GetPicAddress(), FileMode.Open, FileAccess.Read, FileShare.ReadWrite), picture As Image = Bitmap.FromStream(picStream, False, False)
                                    picSize = picture.Size
                                End Using
                            Catch eo
                                picSize = Size.Empty
                            End Try
                            If picSize.IsEmpty Then
                                item.SetAcquisitionInfo(AcquisitionResult.AcquisitionErrInfo.图片别不完整)
                                item.GetResult().ErrRecords.Add(item)
                                Continue For
                            End If
                            imgAttachMents.Add(StringTable.GetString(305074339) & p_rule_id & StringTable.GetString(305074908) & record_id & StringTable.GetString(305074649) & picDisplace & StringTable.GetString(305074649) &
                                SqlValue(pv, IIf(e.Task.GetPicLocation().Length > 0, item.GetPicFtpUrl(), item.GetPicUrl())) & StringTable.GetString(305074596) & picSize.Width & StringTable.GetString(305074649) & picSize.Height & StringTable.GetString(305074596) &
                                New FileInfo(item.GetPicAddress()).Length & StringTable.GetString(305074649) & timerTicks & StringTable.GetString(305074802))
                            sheetData.Add(StringTable.GetString(305074551) & p_rule_id & StringTable.GetString(305074757) & record_id & StringTable.GetString(305089244))
                        End If
                        sa = 7
                        imgAttachMents.Add(StringTable.GetString(305074339) & p_rule_id & StringTable.GetString(305074729) & record_id & StringTable.GetString(305074649) &
                            IIf(hasGone, e.UploadRule.GetSecondTypeId(), e.UploadRule.GetTypeId()) & StringTable.GetString(305074649) & e.UploadRule.GetWriter() & StringTable.GetString(305074649) &
                            IIf(hasGone, e.UploadRule.GetSecondChannelId(), e.UploadRule.GetChannelId()) & StringTable.GetString(305074649) & timerTicks & StringTable.GetString(305074649) & dtce & StringTable.GetString(305074802))
                        sheetData.Add(StringTable.GetString(305074551) & p_rule_id & StringTable.GetString(305075168) & record_id & StringTable.GetString(305089244))
                        If Not hasGone Then
                            imgAttachMents.Add(StringTable.GetString(305074339) & extraPrefix & StringTable.GetString(305077874) & record_id & StringTable.GetString(305074649) &
                                IIf(hasGone, e.UploadRule.GetSecondTypeId(), e.UploadRule.GetTypeId()) & StringTable.GetString(305077773) & StringTable.GetString(305077791) & record_id & StringTable.GetString(305078199) &
                                IIf(e.Task.GetPicLocation().Length > 0, item.GetPicFtpUrl(), item.GetPicUrl()) & StringTable.GetString(305078168) & picDisplace & StringTable.GetString(305078119) &
                                minPrice.Replace("{"c, "("c).Replace("}"c, ")"c) & StringTable.GetString(305078134) & item.GetLink() & StringTable.GetString(305078084) & item.GetPrice() & StringTable.GetString(305089236) &
                                IIf(e.Task.GetPicLocation().Length > 0, StringTable.GetString(305078063) & picSize.Width & StringTable.GetString(305078079) & picSize.Height & StringTable.GetString(305089236), String.Empty) &
                                StringTable.GetString(305078028) & item.GetId() & StringTable.GetString(305078043) & IIf(e.Task.GetPicLocation().Length > 0, item.GetPicFtpUrl(), item.GetPicUrl()) & StringTable.GetString(305078033) &
                                StringTable.GetString(305076472) & minPrice.Replace("{"c, "("c).Replace("}"c, ")"c) & StringTable.GetString(305074528))
                            sheetData.Add(StringTable.GetString(305074551) & extraPrefix & StringTable.GetString(305074895) & record_id & StringTable.GetString(305089244))
                        End If
                        sa = 8
                        If Not item.Rates Is Nothing Then
                            For n = 0 To item.Rates.Count - 1
                                imgAttachMents.Add(StringTable.GetString(305074339) & p_rule_id & StringTable.GetString(305075143) & record_id & StringTable.GetString(305074649) &
                                    IIf(hasGone, e.UploadRule.GetSecondTypeId(), e.UploadRule.GetTypeId()) & StringTable.GetString(305074649) & SqlValue(pv, item.Rates(n).Nick) & StringTable.GetString(305074649) & picDisplace & StringTable.GetString(305076424) & StringTable.GetString(305076445) &
                                    Date.Parse(item.Rates(n).Date) & StringTable.GetString(305075020) & SqlValue(pv, item.Rates(n).Reply) & StringTable.GetString(305074649) & SqlValue(pv, item.Rates(n).Score) & StringTable.GetString(305074649) &
                                    SqlValue(pv, item.Rates(n).Content) & StringTable.GetString(305074649) & SqlValue(pv, item.Rates(n).ReplyDate) & StringTable.GetString(305074528))
                            Next
                            sheetData.Add(StringTable.GetString(305074551) & p_rule_id & StringTable.GetString(305075009) & record_id & StringTable.GetString(305089244))
                        End If
                        catalogType.Add(New TextPair(Join(imgAttachMents.ToArray(), StringTable.GetString(305089400)), Join(sheetData.ToArray(), StringTable.GetString(305089400))))
                        catalogRecords.Add(item)
                        catalogValues.Add(pv)
                        indexIndex = catalogType.Count - 1
                        item.SetTotalId(record_id)
                        If battenSets Then e.Tags.AddTag(item.GetTag(), record_id)
                    ElseIf Not hasGone AndAlso sintsha > 0 AndAlso item.GetPrice() > 0 Then
                        selectedBanner = item.GetTitle().Replace(StringTable.GetString(305093644), StringTable.GetString(305088009)).Replace(StringTable.GetString(305089244), StringTable.GetString(305089236)).Replace(StringTable.GetString(305088034), StringTable.GetString(305088043)).Replace(StringTable.GetString(305089195), StringTable.GetString(305089187)).Replace(StringTable.GetString(305088092), StringTable.GetString(305089210)).Replace(StringTable.GetString(305088111), StringTable.GetString(305089200)).Replace(StringTable.GetString(305088152), StringTable.GetString(305089158)).Replace(StringTable.GetString(305088126), StringTable.GetString(305089180)).Replace(StringTable.GetString(305089170), StringTable.GetString(305089129))
                        sa = 6
                        If item.GetPicAddress().Length > 0 Then
                            Try
                                Using picStream As New FileStream(item.GetPicAddress(), FileMode.Open, FileAccess.Read, FileShare.ReadWrite), picture As Image = Bitmap.FromStream(picStream, False, False)
                                    imgSize = picture.Size
                                End Using
                            Catch eError
                                imgSize = Size.Empty
                            End Try
                            If imgSize.IsEmpty Then
                                item.SetAcquisitionInfo(AcquisitionResult.AcquisitionErrInfo.图片别不完整)
                                item.GetResult().ErrRecords.Add(item)
                                Continue For
                            End If
                        End If
                        rateItem = StringTable.GetString(305076390) & IIf(e.Task.GetPicLocation().Length > 0, item.GetPicFtpUrl(), item.GetPicUrl()) & StringTable.GetString(305078168) & selectedBanner & StringTable.GetString(305078119) &
                            item.GetSynopsis().Replace("{"c, "("c).Replace("}"c, ")"c) & StringTable.GetString(305078134) & item.GetLink() & StringTable.GetString(305078084) & item.GetPrice() & StringTable.GetString(305089236) &
                            IIf(e.Task.GetPicLocation().Length > 0, StringTable.GetString(305078063) & imgSize.Width & StringTable.GetString(305078079) & imgSize.Height & StringTable.GetString(305089236), String.Empty) &
                            StringTable.GetString(305078028) & item.GetId() & StringTable.GetString(305078043) & IIf(e.Task.GetPicLocation().Length > 0, item.GetPicFtpUrl(), item.GetPicUrl()) & StringTable.GetString(305078033)
                        catalogType(indexIndex) = New TextPair(catalogType(indexIndex).Text.Replace(StringTable.GetString(305076365), rateItem), catalogType(indexIndex).Tag)
                    End If
                    If Not hasGone AndAlso item.GetPrice() > 0 Then
                        sintsha += 1
                        If sintsha > e.UploadRule.GetViewSpan() - 1 Then
                            sintsha = 0
                        End If
                    End If
                Next
                If Not hasGone Then
                    hasGone = True
                Else
                    Exit Do
                End If
            Loop
            b = ExecuteSqlBatch(db.ConnStr, catalogType, catalogRecords, errInfo, catalogValues)
            If b Then
                If battenSets Then
                    sql = StringTable.GetString(305074982) & p_rule_id & StringTable.GetString(305074950)
                    tempDtb = AppUtilities.QueryTable(db.ConnStr, sql, errInfo)
                    If errInfo.Length = 0 Then
                        If IsDBNull(tempDtb.Rows(0).Item(StringTable.GetString(305076178))) Then
                            recordPlus = 0
                        Else
                            recordPlus = tempDtb.Rows(0).Item(StringTable.GetString(305076178))
                        End If
                        tempDtb.Dispose()
                        sa = 9
                        Dim tagValues As New List(Of String)
                        sql = StringTable.GetString(305074967) & p_rule_id & StringTable.GetString(305077501) & SqlValue(tagValues, e.Tags.TagText) & StringTable.GetString(305089244)
                        tempDtb = AppUtilities.QueryTable(db.ConnStr, sql, errInfo, tagValues)
                        If errInfo.Length = 0 Then
                            tempSql = New List(Of String)
                            tagsSql = e.Tags.TagText
                            For Each Rate In e.Tags.TagMap
                                tempRows = tempDtb.Select(StringTable.GetString(305077471) & Rate.Value.Label.Replace(StringTable.GetString(305089244), StringTable.GetString(305089244) & StringTable.GetString(305089244)) & StringTable.GetString(305089244))
                                sa = 10
                                If tempRows.Length > 0 Then
                                    tempSql.Add(StringTable.GetString(305077459) & p_rule_id & StringTable.GetString(305077413) & Rate.Value.Count & StringTable.GetString(305077381) & SqlValue(tagValues, Rate.Value.Label) & StringTable.GetString(305089244))
                                    Rate.Value.Total = CInt(tempRows(0).Item(StringTable.GetString(305077394)))
                                Else
                                    cache = ToUnixTime(Now)
                                    sa = 11
                                    tempSql.Add(StringTable.GetString(305074339) & p_rule_id & StringTable.GetString(305077353) & recordPlus & StringTable.GetString(305074649) & SqlValue(tagValues, Rate.Value.Label) & StringTable.GetString(305074649) & SqlValue(tagValues, tagsSql) & StringTable.GetString(305074649) & Rate.Value.Count & StringTable.GetString(305074649) & cache & StringTable.GetString(305074649) & cache & StringTable.GetString(305074649) & cache & StringTable.GetString(305074528))
                                    Rate.Value.Total = recordPlus
                                    recordPlus += 1
                                End If
                                sa = 12
                                For recordIndex = 0 To Rate.Value.GetIds().Count - 1
                                    tempSql.Add(StringTable.GetString(305074339) & p_rule_id & StringTable.GetString(305077284) & Rate.Value.Total & StringTable.GetString(305074649) & SqlValue(tagValues, Rate.Value.GetIds()(recordIndex)) & StringTable.GetString(305074649) & SqlValue(tagValues, tagsSql) & StringTable.GetString(305074649) & SqlValue(tagValues, Rate.Value.Label) & StringTable.GetString(305074528))
                                Next
                            Next
                            tempDtb.Dispose()
                            AppUtilities.ExecuteScript(db.ConnStr, Join(tempSql.ToArray(), StringTable.GetString(305089400)), errInfo, tagValues)
                        Else
                            GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {Date.Now & StringTable.GetString(305089584) & e.Task.Line & StringTable.GetString(305077272)})
                        End If
                    Else
                        GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {Date.Now & StringTable.GetString(305089584) & e.Task.Line & StringTable.GetString(305077272)})
                    End If
                End If
                GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {Date.Now & StringTable.GetString(305089584) & e.Task.Line & StringTable.GetString(305077753) & e.ErrRecords.Count & StringTable.GetString(305075649)})
            Else
                GetMainForm().BeginInvoke(New UiCallback(AddressOf AppendLog), New Object() {Date.Now & StringTable.GetString(305089584) & e.Task.Line & StringTable.GetString(305077726)})
            End If
        Catch ex As Exception
            SendToForm(StringTable.GetString(305101337) & ex.Message & StringTable.GetString(305076383) & sa)
        End Try
    End Sub

End Module
