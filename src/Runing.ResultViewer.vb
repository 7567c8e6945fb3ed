' Drives the viewer for saved acquisition results. A chosen XML file is loaded into an
' AcquisitionResult, its records and then its error records are rendered as HTML into the browser,
' and ShowResultSummary fills the info panel with summary labels, a checked list and a filter
' combo. The numbering is shared: itemIndex in the HTML runs in the same order FillRecordList
' uses, so OnRecordListSelectionChanged can scroll the page by list index. The loaded result is
' kept in the info panel's Tag until OnClearResultClick disposes the panel's controls, blanks the
' page and drops it. The module also lays out the upload-rule editors and, when rules are switched
' on, looks up the category id whose name is a single space.
Partial Public Module Runing

    ''' <summary>
    ''' 填充采集条件
    ''' </summary>
    Private Sub OnUseRulesCheckedChanged(ByVal sender As Object, ByVal e As EventArgs)

        ' Runs on both checking and unchecking, so the rules group is disabled again as soon as
        ' the box is cleared.
        GetTaskManageGroup().RulesGroupBox.Enabled = GetTaskManageGroup().UseRules.Checked

        If Not GetTaskManageGroup().UseRules.Checked Then
            Exit Sub
        End If

        ' A value already in the filter box is kept, so the database is queried only while that
        ' box is empty.
        If GetTaskManageGroup().FilterValueTextBox.Text.Length > 0 Then
            Exit Sub
        End If

        ' SelectedIndex is -1 when nothing is chosen, and then there is no database to query.
        If GetTaskManageGroup().FilterComboBox.SelectedIndex < 0 Then
            MessageBox.Show("未选择栏目分类 及 选择分类字段。", "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' The combo's items must be KeyValuePair(Of String, DataBaseInfo). Any other item type
        ' makes this CType throw.
        Dim kv = CType(GetTaskManageGroup().FilterComboBox.SelectedItem, KeyValuePair(Of String, ApplicationData.DataBaseInfo))
        Dim Database = kv.Value
        ' The table name is the prefix plus "category" in MySQL's backquotes. A prefix of "shop_"
        ' gives `shop_category`.
        Dim Sql As String = "SELECT Distinct category, categoryid FROM `" & Database.TablePrefix & "category`"
        Dim ErrMessage As String = String.Empty
        ' Failure is judged only by ErrMessage. When it is non-empty the table is not touched, and
        ' the warning below is shown instead.
        Dim dt = AppUtilities.QueryTable(Database.ConnStr, Sql, ErrMessage)
        If ErrMessage.Length = 0 Then

            ' Without a matching category the box stays empty.
            Dim rows As DataRow() = dt.Select("category=' '")
            If rows.Length > 0 Then

                ' With several rows whose category is a single space, only the first row's id is
                ' used. It is kept in a module-level field, so it outlives this handler.
                _blankCategoryId = rows(0)("categoryid").ToString

                ' Tag and Text get the same id, so code that reads the Tag still has it after the
                ' user edits the text.
                GetTaskManageGroup().FilterValueTextBox.Tag = _blankCategoryId

                GetTaskManageGroup().FilterValueTextBox.Text = _blankCategoryId

            End If

        Else

            MessageBox.Show("读取栏目分类发生错误", "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)

        End If

    End Sub


    ''' <summary>
    ''' Opens a saved result and shows it. Nothing changes if the dialog is cancelled or the file
    ''' fails to load.
    ''' </summary>
    Private Sub OnOpenResultFile(ByVal sender As Object, ByVal e As System.EventArgs) Handles OpenFileButton.Click

        If GetOpenFileDialog().ShowDialog = DialogResult.OK Then

            ' The result starts empty and is filled by LoadFromXml. A False return skips all
            ' rendering, so the page and panel from an earlier result stay.
            Dim loaded As New AcquisitionResult(Nothing)
            If loaded.LoadFromXml(GetOpenFileDialog().FileName) Then

                Dim HtmlWrap As String = ""
                Dim HtmlLi As String = ""
                Dim HtmlRateTip As String = ""
                ' The placeholders sit inside double-quoted attribute values, so every value put
                ' in here goes through EncodeHtml, which turns a quote into &quot; and keeps it
                ' from ending the attribute early.
                Dim RateTip As String = "data-kf=""{%Rate%}"" data-kourl=""{%DefaultUrl%}"" data-ConfigDom=""{%ConfigDom%}""  ><br/>推广网站<br/>"
                Dim HtmlRateEnd As String = ""
                Dim HtmlLiEnd As String = ""
                ' Element 0 is the status markup for successful records and element 1 for error
                ' records.
                Dim statusHtml() As String = New String() {"", ""}
                Dim ContentString = String.Empty

                ' itemIndex runs on across both loops, so error records continue the numbering after
                ' the successful ones. With 5 records and 2 error records the indexes are 0 to 6,
                ' which matches the item order in FillRecordList.
                Dim itemIndex As Integer = 0 '循环圈数

                ' IIf evaluates both of its branches, so GetPicAddress and GetPicUrl, and also
                ' GetLink and GetShopLink, are all called for every record, whichever one ends up
                ' used. IIf returns Object, which EncodeHtml accepts.
                For index As Integer = 0 To loaded.Records.Count - 1

                    ' The first Replace uses up every {%Index%} in the template, so the later
                    ' Replace with itemIndex only reaches placeholders that statusHtml(0) itself
                    ' contains.
                    ' The picture address is preferred over the picture URL, and the shop link is
                    ' used when the item link is empty.
                    ContentString &= HtmlLi.Replace("{%Index%}", statusHtml(0)) _
                        .Replace("{%DefaultUrl%}", EncodeHtml(IIf(loaded.Records(index).GetPicAddress().Length > 0, loaded.Records(index).GetPicAddress(), loaded.Records(index).GetPicUrl()))) _
                        .Replace("{%Iids%}", EncodeHtml(loaded.Records(index).GetTitle())) _
                        .Replace("{%TimeStamp%}", EncodeHtml(loaded.Records(index).GetTag())) _
                        .Replace("{%NID%}", EncodeHtml(loaded.Records(index).GetPrice())) _
                        .Replace("{%DataType%}", EncodeHtml(loaded.Records(index).GetSynopsis())) _
                        .Replace("{%CatID%}", EncodeHtml(IIf(loaded.Records(index).GetLink().Length = 0, loaded.Records(index).GetShopLink(), loaded.Records(index).GetLink()))) _
                        .Replace("{%Mark%}", loaded.Records(index).GetAcquisitionInfo().ToString) _
                        .Replace("{%Index%}", itemIndex)

                    ' Records without Rates get no rate block and no HtmlRateEnd closing part.
                    If loaded.Records(index).Rates IsNot Nothing Then

                        ' {%length%} gets the full Rates.Count, even though the loop below writes
                        ' at most ten rates.
                        ContentString &= HtmlRateTip.Replace("{%Index%}", itemIndex).Replace("{%length%}", loaded.Records(index).Rates.Count)

                        For rateIndex As Integer = 0 To loaded.Records(index).Rates.Count - 1

                            ContentString &= RateTip.Replace("{%Rate%}", EncodeHtml(loaded.Records(index).Rates(rateIndex).Score)) _
                                .Replace("{%ConfigDom%}", EncodeHtml(loaded.Records(index).Rates(rateIndex).Nick)) _
                                .Replace("{%DefaultUrl%}", EncodeHtml(loaded.Records(index).Rates(rateIndex).Content)) _
                                .Replace("{%PromoTag%}", EncodeHtml(loaded.Records(index).Rates(rateIndex).Date)) _
                                .Replace("{%ReplaceTag%}", EncodeHtml(loaded.Records(index).Rates(rateIndex).Reply)) _
                                .Replace("{%RegexSign%}", EncodeHtml(loaded.Records(index).Rates(rateIndex).ReplyDate))

                            ' The test comes after the append, so rates 0 to 9 are written. A
                            ' record with 15 rates shows 10.
                            If rateIndex = 9 Then Exit For
                        Next
                        ' An empty but non-null Rates list still gets the opening block, with
                        ' {%length%} of 0, and this closing part.
                        ContentString &= HtmlRateEnd

                    End If

                    ContentString &= HtmlLiEnd
                    ' Incremented for every record, with or without rates, so the numbering stays
                    ' in step with the list items.
                    itemIndex += 1
                Next

                ' Error records use statusHtml(1) and have no shop link fallback.
                For index As Integer = 0 To loaded.ErrRecords.Count - 1

                    ContentString &= HtmlLi.Replace("{%Index%}", statusHtml(1)) _
                        .Replace("{%DefaultUrl%}", EncodeHtml(IIf(loaded.ErrRecords(index).GetPicAddress().Length > 0, loaded.ErrRecords(index).GetPicAddress(), loaded.ErrRecords(index).GetPicUrl()))) _
                        .Replace("{%Iids%}", EncodeHtml(loaded.ErrRecords(index).GetTitle())) _
                        .Replace("{%TimeStamp%}", EncodeHtml(loaded.ErrRecords(index).GetTag())) _
                        .Replace("{%NID%}", EncodeHtml(loaded.ErrRecords(index).GetPrice())) _
                        .Replace("{%DataType%}", EncodeHtml(loaded.ErrRecords(index).GetSynopsis())) _
                        .Replace("{%CatID%}", EncodeHtml(loaded.ErrRecords(index).GetLink())) _
                        .Replace("{%Mark%}", loaded.ErrRecords(index).GetAcquisitionInfo().ToString) _
                        .Replace("{%Index%}", itemIndex)

                    ' Same rate block as for records, except for where the loop stops.
                    If loaded.ErrRecords(index).Rates IsNot Nothing Then
                        ContentString &= HtmlRateTip.Replace("{%Index%}", itemIndex).Replace("{%length%}", loaded.ErrRecords(index).Rates.Count)
                        For rateIndex As Integer = 0 To loaded.ErrRecords(index).Rates.Count - 1
                            ContentString &= RateTip.Replace("{%Rate%}", EncodeHtml(loaded.ErrRecords(index).Rates(rateIndex).Score)) _
                                .Replace("{%ConfigDom%}", EncodeHtml(loaded.ErrRecords(index).Rates(rateIndex).Nick)) _
                                .Replace("{%DefaultUrl%}", EncodeHtml(loaded.ErrRecords(index).Rates(rateIndex).Content)) _
                                .Replace("{%PromoTag%}", EncodeHtml(loaded.ErrRecords(index).Rates(rateIndex).Date)) _
                                .Replace("{%ReplaceTag%}", EncodeHtml(loaded.ErrRecords(index).Rates(rateIndex).Reply)) _
                                .Replace("{%RegexSign%}", EncodeHtml(loaded.ErrRecords(index).Rates(rateIndex).ReplyDate))
                            ' Here the test is greater than 9 and also follows the append, so the
                            ' loop stops only after rate 10 is written. An error record can show
                            ' up to eleven rates.
                            If rateIndex > 9 Then Exit For
                        Next
                        ContentString &= HtmlRateEnd

                    End If

                    ContentString &= HtmlLiEnd
                    ' Continues from the value the record loop left. With 3 records and 2 error
                    ' records, the error items get 3 and 4.
                    itemIndex += 1

                Next

                ' The same HtmlWrap goes before and after the content. Assigning DocumentText
                ' replaces the whole page, and the page loads asynchronously, so Document may not
                ' reflect it at once.
                GetViewCollectBrowser().DocumentText = HtmlWrap & ContentString & HtmlWrap
                GetCloseButton().Enabled = True

                ' Enabled only when at least one error record was loaded.
                GetRepairButton().Enabled = loaded.ErrRecords.Count > 0

                ' Runs only after a successful load, so the panel always describes the result that
                ' is shown.
                ShowResultSummary(loaded)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Convert.ToString turns Nothing into an empty string and formats numbers and dates with the
    ''' current culture. HtmlEncode then escapes &lt;, &gt;, &amp; and quotes.
    ''' </summary>
    Private Function EncodeHtml(ByVal value As Object) As String

        Return System.Net.WebUtility.HtmlEncode(Convert.ToString(value))

    End Function

    ''' <summary>
    ''' Undoes what OnOpenResultFile and ShowResultSummary set up.
    ''' </summary>
    Private Sub OnClearResultClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CloseButton.Click

        GetCloseButton().Enabled = False

        ' Disposes the labels, the list and the filter combo, and with them the handlers attached
        ' to those controls.
        ClearControls(GetViewCollectInfoPanel())

        GetViewCollectBrowser().DocumentText = Nothing

        ' Drops the panel's reference to the loaded result.
        GetViewCollectInfoPanel().Tag = Nothing

    End Sub

    ''' <summary>
    ''' Tag is set first so the result stays attached to the panel for as long as the controls built
    ''' below exist.
    ''' </summary>
    Private Sub ShowResultSummary(ByVal result As AcquisitionResult)

        GetViewCollectInfoPanel().Tag = result

        ' Removes the controls of any earlier result before new ones are added.
        ClearControls(GetViewCollectInfoPanel())

        ' AutoSize is off, so each label keeps the panel width measured at this moment, even if
        ' the panel is resized later.
        Dim summaryLabel As New Label With {.AutoSize = False, _
                                     .Size = New Size(GetViewCollectInfoPanel().Width, 20), _
                                     .Text = "    采集网址：" & result.Website, _
                                     .Margin = New Padding(0), _
                                     .TextAlign = ContentAlignment.MiddleLeft}

        GetViewCollectInfoPanel().Controls.Add(summaryLabel)

        summaryLabel = New Label With {.AutoSize = False, _
                                     .Size = New Size(GetViewCollectInfoPanel().Width, 20), _
                                     .Text = "    采集名称：" & result.CaseName, _
                                     .Margin = New Padding(0), _
                                     .TextAlign = ContentAlignment.MiddleLeft}

        GetViewCollectInfoPanel().Controls.Add(summaryLabel)

        summaryLabel = New Label With {.AutoSize = False, _
                                     .Size = New Size(GetViewCollectInfoPanel().Width, 20), _
                                     .Text = "    采集时间：" & Format(result.AcqTime, "yyyy-MM-dd HH时mm分ss秒"), _
                                     .Margin = New Padding(0), _
                                     .TextAlign = ContentAlignment.MiddleLeft}

        GetViewCollectInfoPanel().Controls.Add(summaryLabel)

        summaryLabel = New Label With {.AutoSize = False, _
                                     .Size = New Size(GetViewCollectInfoPanel().Width, 20), _
                                     .Text = "    成功记录：" & result.Records.Count & "条", _
                                     .Margin = New Padding(0), _
                                     .TextAlign = ContentAlignment.MiddleLeft}

        GetViewCollectInfoPanel().Controls.Add(summaryLabel)

        summaryLabel = New Label With {.AutoSize = False, _
                                     .Size = New Size(GetViewCollectInfoPanel().Width, 20), _
                                     .Text = "    异常提示：" & result.ErrRecords.Count & "条", _
                                     .Margin = New Padding(0), _
                                     .TextAlign = ContentAlignment.MiddleLeft}

        GetViewCollectInfoPanel().Controls.Add(summaryLabel)

        ' The group box is a fixed 352 high and 3 narrower than the panel.
        Dim listGroup As New GroupBox With {.Size = New Size(GetViewCollectInfoPanel().Width - 3, 352), _
                                        .Margin = New Padding(0)}
        GetViewCollectInfoPanel().Controls.Add(listGroup)

        Dim recordList As New CheckedListBox With {.Dock = DockStyle.Fill}

        listGroup.Controls.Add(recordList)

        ' Filled before its SelectedIndexChanged handler is attached. Item order is records first,
        ' then error records.
        FillRecordList(result, recordList)

        AddHandler recordList.SelectedIndexChanged, AddressOf OnRecordListSelectionChanged

        Dim filterPanel As New Panel With {.Dock = DockStyle.Top, _
                                     .Height = 22}

        ' The Fill list was added before this Top panel. WinForms docks the later-added control
        ' first, so the panel takes the top 22 pixels and the list fills what is left.
        listGroup.Controls.Add(filterPanel)

        Dim filterCombo As New ComboBox With {.Width = 74, _
                                              .DropDownStyle = ComboBoxStyle.DropDownList}
        ' "全部" is always index 0. The positions of the other items depend on which are present;
        ' for example, "未上传" is index 1 when no record has 已上传.
        filterCombo.Items.Add("全部")

        For i As Integer = 0 To result.Records.Count - 1

            ' Exit For stops at the first match, so each of these items is added at most once
            ' however many records qualify.
            If result.Records(i).GetAcquisitionInfo() = AcquisitionResult.AcquisitionErrInfo.已上传 Then

                filterCombo.Items.Add("已上传")

                Exit For

            End If
        Next

        For i As Integer = 0 To result.Records.Count - 1

            If result.Records(i).GetAcquisitionInfo() = AcquisitionResult.AcquisitionErrInfo.采集完成 Then

                filterCombo.Items.Add("未上传")

                Exit For

            End If
        Next

        If result.ErrRecords.Count > 0 Then
            filterCombo.Items.Add("错误信息")
        End If

        filterPanel.Controls.Add(filterCombo)

        ' The list travels in the combo's Tag, so a handler that receives the combo as sender can
        ' find its list.
        filterCombo.Tag = recordList

        ' Set before AddHandler, so choosing the initial item does not run FilterComboSelected.
        filterCombo.SelectedIndex = 0

        AddHandler filterCombo.SelectedIndexChanged, AddressOf FilterComboSelected

    End Sub

    ''' <summary>
    ''' Disposes every descendant of parent, deepest first, and leaves parent itself alive.
    ''' </summary>
    Private Sub ClearControls(ByVal parent As Control)

        ' Disposing a control removes it from its parent's collection, so Count drops on each pass
        ' and index 0 is always the next control to handle.
        Do While parent.Controls.Count <> 0
            If parent.Controls(0).Controls.Count > 0 Then
                ClearControls(parent.Controls(0))
            End If
            parent.Controls(0).Dispose()
        Loop

    End Sub

    ''' <summary>
    ''' Records are added before error records so that a list index equals the itemIndex written
    ''' into the HTML.
    ''' </summary>
    Private Sub FillRecordList(ByVal result As AcquisitionResult, ByVal recordList As CheckedListBox)

        ' Clearing first means a repeated call replaces the items instead of adding them a second
        ' time.
        recordList.Items.Clear()

        For i As Integer = 0 To result.Records.Count - 1

            recordList.Items.Add(result.Records(i).GetTitle())

        Next

        For i As Integer = 0 To result.ErrRecords.Count - 1

            recordList.Items.Add(result.ErrRecords(i).GetTitle())

        Next

    End Sub

    ''' <summary>
    ''' DataType holds semicolon-separated key=value pairs, and the first four are read in order:
    ''' type, separator, suffix, password. Each value is the text after the first "=" up to any
    ''' further "=". For "a=1;b=2;c=3;d=4" the boxes get 1, 2, 3 and 4. Labels and boxes alternate,
    ''' so the label or box above a new one is the control added two before it.
    ''' </summary>
    Private Sub BuildUpRuleEditors(ByVal host As Control, ByVal rules As UpRules)

        ' The first label and box have fixed positions. Every later pair is placed relative to the
        ' controls added before it.
        Dim fieldLabel As New Label
        With fieldLabel
            .AutoSize = True
            .Text = "数据类型："
            .Location = New Point(6, 3)
        End With
        host.Controls.Add(fieldLabel)

        Dim dataType As String = rules.DataType  '获取数据类型

        Dim fieldBox As New TextBox
        With fieldBox
            .Width = 75
            .Location = New Point(53, 0)
            ' Throws if DataType has fewer than four pairs or a pair has no "=". The same holds
            ' for the three lines like it below.
            .Text = dataType.Split(";"c)(0).Split("="c)(1)
        End With
        host.Controls.Add(fieldBox)

        fieldLabel = New Label
        With fieldLabel
            .AutoSize = True
            .Text = "分隔符："
            ' When this runs, the last control is the previous box, so Count - 2 is the previous
            ' label. The new label goes 11 below that label's bottom.
            .Location = New Point(6, host.Controls(host.Controls.Count - 2).Bottom + 11)
        End With
        host.Controls.Add(fieldLabel)

        fieldBox = New TextBox
        With fieldBox
            .Width = 75
            ' The new label is now last, so Count - 2 is the previous box, and the new box goes 2
            ' below its bottom.
            .Location = New Point(53, host.Controls(host.Controls.Count - 2).Bottom + 2)
            .Text = dataType.Split(";"c)(1).Split("="c)(1)
        End With
        host.Controls.Add(fieldBox)

        fieldLabel = New Label
        With fieldLabel
            .AutoSize = True
            .Text = "后缀："
            .Location = New Point(6, host.Controls(host.Controls.Count - 2).Bottom + 11)
        End With
        host.Controls.Add(fieldLabel)

        fieldBox = New TextBox
        With fieldBox
            .Width = 75
            .Location = New Point(53, host.Controls(host.Controls.Count - 2).Bottom + 2)
            .Text = dataType.Split(";"c)(2).Split("="c)(1)
        End With
        host.Controls.Add(fieldBox)

        fieldLabel = New Label
        With fieldLabel
            .AutoSize = True
            .Text = "密码："
            .Location = New Point(6, host.Controls(host.Controls.Count - 2).Bottom + 11)
        End With
        host.Controls.Add(fieldLabel)

        fieldBox = New TextBox
        With fieldBox
            .Width = 75
            .Location = New Point(53, host.Controls(host.Controls.Count - 2).Bottom + 2)
            .Text = dataType.Split(";"c)(3).Split("="c)(1)
            .PasswordChar = "-"c
        End With
        host.Controls.Add(fieldBox)

        fieldLabel = New Label
        With fieldLabel
            .AutoSize = True
            .Text = "图片路径："
            .Location = New Point(6, host.Controls(host.Controls.Count - 2).Bottom + 11)
        End With
        host.Controls.Add(fieldLabel)

        fieldBox = New TextBox
        With fieldBox
            .Width = 75
            .Location = New Point(53, host.Controls(host.Controls.Count - 2).Bottom + 2)
            ' Only the text between the first and second "=" is shown. A value without "=" throws.
            .Text = rules.UploadUrl.Split("="c)(1)
        End With
        host.Controls.Add(fieldBox)

        fieldLabel = New Label
        With fieldLabel
            .AutoSize = True
            .Text = "文件名："
            .Location = New Point(6, host.Controls(host.Controls.Count - 2).Bottom + 11)
        End With
        host.Controls.Add(fieldLabel)

        fieldBox = New TextBox
        With fieldBox
            .Width = 75
            .Location = New Point(53, host.Controls(host.Controls.Count - 2).Bottom + 2)
            .Text = rules.SaveName.Split("="c)(1)
        End With
        host.Controls.Add(fieldBox)

        fieldLabel = New Label
        With fieldLabel
            .AutoSize = True
            .Text = "文件类型："
            .Location = New Point(6, host.Controls(host.Controls.Count - 2).Bottom + 11)
        End With
        host.Controls.Add(fieldLabel)

        Dim imageTypeCombo As New ComboBox
        With imageTypeCombo
            .DropDownStyle = ComboBoxStyle.DropDownList
            ' Positioned from the file-name box directly, because the last control is now the
            ' label just added.
            .Location = New Point(53, fieldBox.Bottom + 2)
            .Width = 75
        End With

        imageTypeCombo.Items.AddRange(New String() {"JPEG", "BMP"})
        ' The text after "=" is converted implicitly to an Integer. "0" selects JPEG and "1"
        ' selects BMP. Other numbers throw ArgumentOutOfRangeException, and non-numeric text
        ' throws InvalidCastException.
        imageTypeCombo.SelectedIndex = rules.ImageType.Split("="c)(1)

        host.Controls.Add(imageTypeCombo)

        ' The watermark fields below start enabled only when Watermark is set.
        Dim watermarkCheck As New CheckBox() With {.AutoSize = True, .Text = "水印", .Location = New Point(6, fieldLabel.Bottom + 11), .Checked = rules.Watermark}

        host.Controls.Add(watermarkCheck)

        ' Only the four watermark text boxes go in this list. Their labels are never disabled.
        Dim watermarkBoxes As New List(Of Control)

        fieldLabel = New Label
        With fieldLabel
            .AutoSize = True
            .Text = "文本："
            ' The first watermark row is placed from the check box instead of the two-back rule.
            ' Later rows go back to using Count - 2.
            .Location = New Point(6, watermarkCheck.Bottom + 9)
        End With
        host.Controls.Add(fieldLabel)

        fieldBox = New TextBox
        With fieldBox
            .Width = 75
            .Location = New Point(53, watermarkCheck.Bottom + 4)
            .Text = rules.WaterText
            .Enabled = watermarkCheck.Checked
        End With

        host.Controls.Add(fieldBox)

        watermarkBoxes.Add(fieldBox)

        fieldLabel = New Label
        With fieldLabel
            .AutoSize = True
            .Text = "后缀："
            .Location = New Point(6, host.Controls(host.Controls.Count - 2).Bottom + 11)
        End With
        host.Controls.Add(fieldLabel)

        fieldBox = New TextBox
        With fieldBox
            .Width = 75
            .Location = New Point(53, host.Controls(host.Controls.Count - 2).Bottom + 2)
            .Text = rules.WaterFileName
            .Enabled = watermarkCheck.Checked
        End With
        host.Controls.Add(fieldBox)

        watermarkBoxes.Add(fieldBox)

        fieldLabel = New Label
        With fieldLabel
            .AutoSize = True
            .Text = "密码："
            .Location = New Point(6, host.Controls(host.Controls.Count - 2).Bottom + 11)
        End With
        host.Controls.Add(fieldLabel)

        fieldBox = New TextBox
        With fieldBox
            .Width = 75
            .Location = New Point(53, host.Controls(host.Controls.Count - 2).Bottom + 2)
            .Text = rules.WaterPass
            .PasswordChar = "-"c
            .Enabled = watermarkCheck.Checked
        End With

        host.Controls.Add(fieldBox)

        watermarkBoxes.Add(fieldBox)

        fieldLabel = New Label
        With fieldLabel
            .AutoSize = True
            .Text = "透明度："
            .Location = New Point(6, host.Controls(host.Controls.Count - 2).Bottom + 11)
        End With
        host.Controls.Add(fieldLabel)

        fieldBox = New TextBox
        With fieldBox
            .Width = 75
            .Location = New Point(53, host.Controls(host.Controls.Count - 2).Bottom + 2)
            .Text = rules.WaterPath
            .Enabled = watermarkCheck.Checked
        End With

        host.Controls.Add(fieldBox)

        watermarkBoxes.Add(fieldBox)

        ' The list rides on the check box's Tag, so ToggleControlsEnabled can reach the boxes
        ' through the sender.
        watermarkCheck.Tag = watermarkBoxes

        AddHandler watermarkCheck.CheckedChanged, AddressOf ToggleControlsEnabled

    End Sub

    ''' <summary>
    ''' Scrolls the browser to the element whose id is the selected list index. This relies on the
    ''' list order (records, then error records) matching the itemIndex numbering used in the HTML.
    ''' </summary>
    Private Sub OnRecordListSelectionChanged(ByVal sender As Object, ByVal e As EventArgs)

        ' The sender is the list ShowResultSummary created, the only control this handler is
        ' attached to.
        Dim recordList As CheckedListBox = CType(sender, CheckedListBox)
        ' Without a loaded page, or an element of that id in it, the page stays as it is.
        Dim page As HtmlDocument = GetViewCollectBrowser().Document
        ' SelectedIndex becomes the id text. Picking the third item looks up id "2". With no
        ' selection it looks up "-1".
        Dim element As HtmlElement = If(page Is Nothing, Nothing, page.GetElementById(recordList.SelectedIndex))
        ' OffsetRectangle.Top is measured from the element's offset parent, so the scroll lands
        ' exactly on the element only when that parent is the page body.
        If element IsNot Nothing Then page.Window.ScrollTo(0, element.OffsetRectangle.Top)

    End Sub

End Module
