' Event handlers for an options user control: they keep paired controls consistent, swap images
' and grey placeholder hints, and build derived values such as a collection link and a browser
' preview. Much of the state lives in the controls themselves. labelEditButton.Visible records the
' label-control toggle. Tag on the list boxes marks a selection change made in code, and Tag on
' the credit picture boxes stores a chosen image index. Static locals hold the last good preview
' source and a tree re-entrancy flag. Clamping pairs (page range, price range, credit range) only
' assign when their rule is broken, so the second event they raise finds nothing left to change.
Imports System.Text.RegularExpressions

Partial Public NotInheritable Class OptionsPanel
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents helpTitleTextBox As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Its Visible property doubles as the on/off state that ToggleLabelControl flips and the hover
    ''' and leave handlers read.
    ''' </summary>
    Friend WithEvents labelEditButton As System.Windows.Forms.Button
    Friend WithEvents labelControlPictureBox As System.Windows.Forms.PictureBox
    ''' <summary>
    ''' Decides which of two placeholder strings the app-key box shows and whether the app-secret
    ''' box is visible at all.
    ''' </summary>
    Friend WithEvents ConversionToolUseApiCheckBox As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' The four level combo boxes supply, in order, the keys into the nested TaobaoBrandCatalog
    ''' lookup in BuildCollectionLink.
    ''' </summary>
    Friend WithEvents LevelOneComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents LevelTwoComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents LevelThreeComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents LevelFourComboBox As System.Windows.Forms.ComboBox
    ''' <summary>
    ''' One picker is shared by all credit picture boxes. Its Tag holds the box being edited, and
    ''' its Items hold the swatch images that ShowImagePicker adds once.
    ''' </summary>
    Friend WithEvents ImagePickerComboBox As System.Windows.Forms.ComboBox
    ''' <summary>
    ''' When checked, CheckTreeNodeRecursively takes its first branch for every node change.
    ''' </summary>
    Friend WithEvents FreeSelectCheckBox As System.Windows.Forms.CheckBox

#Region "设置窗体处理"
    ''' <summary> 获取选定指定一级控件 </summary>
    Public Sub ShowHelpForControl(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' HelpEntryIndexes maps a sender control to an index into _helpEntries, and clicks from controls
        ' not in the map are ignored. Each entry must contain the separator, because IndexOf
        ' returning -1 would make the first Substring call fail.
        If Me.HelpEntryIndexes.ContainsKey(sender) Then
            Dim 数据 As String = Me._helpEntries(Me.HelpEntryIndexes(sender))
            ' For an entry whose separator starts at index 5, the title is characters 0 to 4 and
            ' the description starts at index 6, so the separator is treated as a single
            ' character.
            Dim 分隔符号 As Integer = 数据.IndexOf(StringTable.GetString(305075597))   '查找字符的位置
            Me.helpTitleTextBox.Text = 数据.Substring(0, 分隔符号)
            Me.helpDescriptionLabel.Text = 数据.Substring(分隔符号 + 1)
        End If
    End Sub

    Private Sub ToggleLabelControl(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' labelEditButton's visibility is the only record of this state. The hover and leave handlers
        ' read it to pick the matching image.
        Dim 改变值 As Boolean = Me.labelEditButton.Visible
        ' A visible button means the control was on. This branch turns it off and shows the blue
        ' resting image, and the Else branch turns it on with the red one.
        If 改变值 Then
            Me.labelEditButton.Visible = False
            Me.labelControlPictureBox.Image = ResourceStrings.半透明标签情况蓝
            ' RemoveAll clears every tooltip held by toolTip1, not only the one on
            ' labelControlPictureBox.
            Me.toolTip1.RemoveAll()
            Me.toolTip1.SetToolTip(Me.labelControlPictureBox, "禁用标签控制，禁用后将标签将恢复默认颜色。")
            ' Refresh redraws taskManagementGroupBox at once instead of waiting for the next
            ' paint.
            Me.taskManagementGroupBox.Refresh()
        Else
            Me.labelEditButton.Visible = True
            Me.labelControlPictureBox.Image = ResourceStrings.半透明标签情况红
            Me.toolTip1.RemoveAll()
            Me.toolTip1.SetToolTip(Me.labelControlPictureBox, "启用标签控制将使用隐藏标签的处理方式。")
            Me.taskManagementGroupBox.Refresh()
        End If
    End Sub

    ''' <summary> 鼠标移入移出控制 </summary>
    Private Sub ShowHoveredToggleIcon(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The hover image keeps the colour of the current resting image (red while the button is
        ' visible, blue while hidden), so only the shading changes under the pointer.
        Dim 改变值 As Boolean = Me.labelEditButton.Visible
        If 改变值 Then
            Me.labelControlPictureBox.Image = ResourceStrings.半透明标签红上
        Else
            Me.labelControlPictureBox.Image = ResourceStrings.半透明标签蓝上
        End If
    End Sub

    ''' <summary> 鼠标离开 </summary>
    Private Sub ShowRestingToggleIcon(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The resting images match those set in ToggleLabelControl, so leaving shows the state
        ' from the last toggle.
        Dim 改变值 As Boolean = Me.labelEditButton.Visible
        If 改变值 Then
            Me.labelControlPictureBox.Image = ResourceStrings.半透明标签情况红
        Else
            Me.labelControlPictureBox.Image = ResourceStrings.半透明标签情况蓝
        End If
    End Sub
#End Region

#Region "相关处理事件"
    ''' <summary> 保存修改后的分词词典 </summary>
    Private Sub SaveSegmentationWords(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Every character of the text becomes its own entry in _unsafeChars, in text order, with
        ' duplicates kept.
        Dim 分词语 As String = Me.specialCharacterFilterTextBox.Text
        淘客采集大师.Runing._unsafeChars.Clear()
        淘客采集大师.Runing._unsafeChars.AddRange(分词语.ToCharArray)
        ' The in-memory list is already replaced before this write. If the write throws, for
        ' example because the config folder does not exist, the list stays changed but the file
        ' does not. WriteAllText overwrites any existing file.
        System.IO.File.WriteAllText(Application.StartupPath & "\config\辅助词库.ini", 分词语)
        MessageBox.Show("辅助分词字库已更新，已经处理的数据需要重处理才能正确进行分词。")
    End Sub
#End Region

    Private Sub ToggleAppSecretBox(ByVal sender As Object, ByVal e As EventArgs)
        If ConversionToolUseApiCheckBox.Checked Then
            ' A span of 1 frees the second column for ConversionToolAppSecretTextBox, and a span of 2 fills
            ' the row when that box is hidden.
            ConversionToolKeyTableLayoutPanel.SetColumnSpan(ConversionToolAppKeyTextBox, 1)
            ' The text is replaced only when it is blank or still shows the other mode's
            ' placeholder, so a key the user typed survives switching modes.
            If ConversionToolAppKeyTextBox.Text.Trim.Length = 0 OrElse ConversionToolAppKeyTextBox.Text = StringTable.GetString(305082224) Then
                ConversionToolAppKeyTextBox.Text = StringTable.GetString(305082280)
                ConversionToolAppKeyTextBox.ForeColor = Color.DarkGray
            End If
            ConversionToolAppSecretTextBox.Visible = True
        Else
            ConversionToolKeyTableLayoutPanel.SetColumnSpan(ConversionToolAppKeyTextBox, 2)
            ' The mirror of the check above: a blank box or the API-mode placeholder is swapped
            ' for the non-API placeholder, and any real key is kept.
            If ConversionToolAppKeyTextBox.Text.Trim.Length = 0 OrElse ConversionToolAppKeyTextBox.Text = StringTable.GetString(305082280) Then
                ConversionToolAppKeyTextBox.Text = StringTable.GetString(305082224)
                ConversionToolAppKeyTextBox.ForeColor = Color.DarkGray
            End If
            ConversionToolAppSecretTextBox.Visible = False
        End If
    End Sub

    Private Sub ClearAppKeyHintOnEnter(ByVal sender As Object, ByVal e As EventArgs)
        ' Either placeholder counts as a hint, so focusing the box clears whichever one the
        ' current mode left there.
        If ConversionToolAppKeyTextBox.Text.Trim = StringTable.GetString(305082280) OrElse ConversionToolAppKeyTextBox.Text.Trim = StringTable.GetString(305082224) Then
            ConversionToolAppKeyTextBox.Text = String.Empty
            ' The colour goes back to WindowText so the user's own input is not drawn in the grey
            ' used for hints.
            ConversionToolAppKeyTextBox.ForeColor = SystemColors.WindowText
        End If
    End Sub

    Private Sub RestoreAppKeyHintOnLeave(ByVal sender As Object, ByVal e As EventArgs)
        ' Trim makes whitespace-only text count as empty, so a box holding only spaces gets the
        ' hint back.
        If ConversionToolAppKeyTextBox.Text.Trim.Length = 0 Then
            ' This picks the same placeholder that ToggleAppSecretBox uses for the current mode.
            ConversionToolAppKeyTextBox.Text = CStr(IIf(ConversionToolUseApiCheckBox.Checked, StringTable.GetString(305082280), StringTable.GetString(305082224)))
            ConversionToolAppKeyTextBox.ForeColor = Color.DarkGray
        End If
    End Sub

    Private Sub ClearAppSecretHintOnEnter(ByVal sender As Object, ByVal e As EventArgs)
        ' The secret box has a single placeholder, since it is only visible in API mode.
        If ConversionToolAppSecretTextBox.Text.Trim = StringTable.GetString(305098973) Then
            ConversionToolAppSecretTextBox.Text = String.Empty
            ConversionToolAppSecretTextBox.ForeColor = SystemColors.WindowText
        End If
    End Sub

    Private Sub RestoreAppSecretHintOnLeave(ByVal sender As Object, ByVal e As EventArgs)
        ' Leaving the secret box blank or whitespace-only restores its grey placeholder.
        If ConversionToolAppSecretTextBox.Text.Trim.Length = 0 Then
            ConversionToolAppSecretTextBox.Text = StringTable.GetString(305098973)
            ConversionToolAppSecretTextBox.ForeColor = Color.DarkGray
        End If
    End Sub

    Private Sub ClearInputHintOnEnter(ByVal sender As Object, ByVal e As EventArgs)
        ' The same enter and leave pattern as the key boxes, with one fixed placeholder for the
        ' input box.
        If ConversionToolInputTextBox.Text.Trim = StringTable.GetString(305082150) Then
            ConversionToolInputTextBox.Text = String.Empty
            ConversionToolInputTextBox.ForeColor = SystemColors.WindowText
        End If
    End Sub

    Private Sub RestoreInputHintOnLeave(ByVal sender As Object, ByVal e As EventArgs)
        If ConversionToolInputTextBox.Text.Trim.Length = 0 Then
            ConversionToolInputTextBox.Text = StringTable.GetString(305082150)
            ConversionToolInputTextBox.ForeColor = Color.DarkGray
        End If
    End Sub

    Private Sub ShowSuccessfulConversions(ByVal sender As Object, ByVal e As EventArgs)
        ' This handler and ShowFailedConversions form a pair. Each sets the drop-down caption and
        ' checks its own menu item while unchecking the other, so exactly one stays checked.
        ConversionOptionsDropDownButton.Text = StringTable.GetString(305103779)
        SuccessfulConversionMenuItem.Checked = True
        FailedConversionMenuItem.Checked = False
    End Sub

    Private Sub ShowFailedConversions(ByVal sender As Object, ByVal e As EventArgs)
        ConversionOptionsDropDownButton.Text = StringTable.GetString(305118091)
        SuccessfulConversionMenuItem.Checked = False
        FailedConversionMenuItem.Checked = True
    End Sub

    Private Sub ShowRawData(ByVal sender As Object, ByVal e As EventArgs)
        ' The same exclusive pair pattern as the conversion menu, for the raw-data and item-id
        ' display modes.
        displayDropDownButton.Text = StringTable.GetString(305106146)
        showRawDataMenuItem.Checked = True
        showItemIdMenuItem.Checked = False
    End Sub

    Private Sub ShowItemIds(ByVal sender As Object, ByVal e As EventArgs)
        displayDropDownButton.Text = StringTable.GetString(305118102)
        showRawDataMenuItem.Checked = False
        showItemIdMenuItem.Checked = True
    End Sub

    Private Sub SyncListSelectionLeft(ByVal sender As Object, ByVal e As EventArgs)
        ' A non-Nothing Tag means this selection was just set by SyncListSelectionRight. The Tag
        ' is cleared and nothing is echoed back, which stops the two handlers from driving each
        ' other.
        If ConversionToolSourceListBox.Tag IsNot Nothing Then
            ConversionToolSourceListBox.Tag = Nothing
        ElseIf ConversionToolResultListBox.Items.Count - 1 >= ConversionToolSourceListBox.SelectedIndex Then
            ' The Tag is set before SelectedIndex changes, so the Right handler raised by that
            ' change sees the mark and returns.
            ConversionToolResultListBox.Tag = 0
            ConversionToolResultListBox.SelectedIndex = ConversionToolSourceListBox.SelectedIndex
        End If
    End Sub

    Private Sub SyncListSelectionRight(ByVal sender As Object, ByVal e As EventArgs)
        ' The mirror of SyncListSelectionLeft: a marked change from the other side is consumed
        ' here rather than copied back.
        If ConversionToolResultListBox.Tag IsNot Nothing Then
            ConversionToolResultListBox.Tag = Nothing
        ElseIf ConversionToolSourceListBox.Items.Count - 1 >= ConversionToolResultListBox.SelectedIndex Then
            ConversionToolSourceListBox.Tag = 0
            ConversionToolSourceListBox.SelectedIndex = ConversionToolResultListBox.SelectedIndex
        End If
    End Sub

    Private Sub CopySelectedItem(ByVal sender As Object, ByVal e As EventArgs)
        If ConversionToolResultListBox.SelectedItem IsNot Nothing Then
            ' Only the selected result item's text is copied.
            My.Computer.Clipboard.SetText(ConversionToolResultListBox.SelectedItem.ToString)
        End If
    End Sub

    Private Sub CopyAllItems(ByVal sender As Object, ByVal e As EventArgs)
        If ConversionToolResultListBox.Items.Count > 0 Then
            ' The array is sized to the item count, so CopyTo fills it exactly starting at
            ' position 0.
            Dim items(ConversionToolResultListBox.Items.Count - 1) As String
            ConversionToolResultListBox.Items.CopyTo(items, 0)
            ' Join places the separator only between items, so three items produce two separators
            ' and none trail.
            My.Computer.Clipboard.SetText(Join(items, StringTable.GetString(305088171)))
        End If
    End Sub

    Private Sub OpenSelectedItem(ByVal sender As Object, ByVal e As EventArgs)
        If ConversionToolResultListBox.SelectedItem IsNot Nothing Then
            Try
                ' The item text is handed to the shell, which opens it with whatever the system
                ' associates with it. Any failure is turned into a warning box.
                Process.Start(ConversionToolResultListBox.SelectedItem.ToString)
            Catch ex As Exception
                MessageBox.Show(StringTable.GetString(305118051), StringTable.GetString(305118024), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        Else
            ' With nothing selected, a different message is shown under the same caption as the
            ' failure case.
            MessageBox.Show(StringTable.GetString(305118041), StringTable.GetString(305118024), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

    Private Sub BuildCollectionLink(ByVal sender As Object, ByVal e As EventArgs)
        If CollectionSiteComboBox.Text = StringTable.GetString(305102183) AndAlso keywordTextBox.Text.Trim.Length > 0 Then
            ' A link is built only when all four category levels are chosen, the search type
            ' matches, and the filter is not blank. Otherwise collectionLinkTextBox keeps its previous text.
            If LevelOneComboBox.SelectedItem IsNot Nothing AndAlso LevelTwoComboBox.SelectedItem IsNot Nothing AndAlso LevelThreeComboBox.SelectedItem IsNot Nothing AndAlso LevelFourComboBox.SelectedItem IsNot Nothing Then
                Dim prefix As String = StringTable.GetString(305124462)
                ' Each level is indexed by the text of the chosen item, so the four selections
                ' must name existing keys at every level of the catalog.
                Dim link As String = 淘客采集大师.Runing.TaobaoBrandCatalog(LevelOneComboBox.SelectedItem.ToString)(LevelTwoComboBox.SelectedItem.ToString)(LevelThreeComboBox.SelectedItem.ToString)(LevelFourComboBox.SelectedItem.ToString)
                ' Every match of the pattern is removed from the catalog value before the value is
                ' sliced.
                link = Regex.Replace(link, StringTable.GetString(305124407), String.Empty)
                ' IndexOf plus 1 drops everything up to and including the first marker character.
                ' If the marker is absent, IndexOf gives -1 and Substring(0) keeps the whole
                ' value. The prefix, the remainder, the trimmed keyword and a suffix are then
                ' joined.
                link = prefix & link.Substring(link.IndexOf(StringTable.GetString(305096330)) + 1) & StringTable.GetString(305097777) & keywordTextBox.Text.Trim & StringTable.GetString(305124355)
                ' The whole assembled link, prefix included, goes through UrlEncodeText before it
                ' is shown.
                link = 淘客采集大师.Runing.UrlEncodeText(link, 25)
                collectionLinkTextBox.Text = link
            End If
        End If
    End Sub

    Private Sub RefreshPreviewHtml(ByVal sender As Object, ByVal e As EventArgs)
        ' A Static local keeps its value between calls. It holds the last source that contained
        ' both markers and starts from a string-table value.
        Static _cachedSource As String = StringTable.GetString(305117988)
        ' If either marker is missing, the edit is discarded and the text box reverts to the last
        ' good source, while the browser keeps its previous page.
        If _contentTextBox.Text.IndexOf(StringTable.GetString(305074925)) < 0 OrElse _contentTextBox.Text.IndexOf(StringTable.GetString(305074942)) < 0 Then
            _contentTextBox.Text = _cachedSource
        Else
            _cachedSource = _contentTextBox.Text
            ' The case-insensitive match decides which of two base-path forms, both built on
            ' Application.StartupPath, replaces the first marker.
            Dim usesLocalPath As Boolean = Regex.IsMatch(_cachedSource, StringTable.GetString(305070742), RegexOptions.IgnoreCase)
            ' Replace substitutes every occurrence of both markers, but only in the text sent to
            ' the browser, so the text box keeps its markers for the next refresh.
            _contentWebBrowser.DocumentText = _contentTextBox.Text.Replace(StringTable.GetString(305074925), CStr(IIf(usesLocalPath, Application.StartupPath & StringTable.GetString(305117979), StringTable.GetString(305112299) & Application.StartupPath & StringTable.GetString(305112314)))).Replace(StringTable.GetString(305074942), StringTable.GetString(305112262))
        End If
    End Sub

    Private Sub OnScheduledCollectionCheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Only Enabled is tied to the scheduled box. A DailyRepeatCheckBox that is already checked
        ' stays checked while disabled, and UpdatePickerEnabled still reads it.
        DailyRepeatCheckBox.Enabled = scheduledCollectionCheckBox.Checked
    End Sub

    Private Sub UpdatePickerEnabled(ByVal sender As Object, ByVal e As EventArgs)
        ' specifiedTimePicker and scheduledCollectionNumericUpDown are always in opposite enabled states.
        specifiedTimePicker.Enabled = DailyRepeatCheckBox.Checked OrElse scheduledCollectionCheckBox.Checked
        scheduledCollectionNumericUpDown.Enabled = Not (DailyRepeatCheckBox.Checked OrElse scheduledCollectionCheckBox.Checked)
    End Sub

    Private Sub UpdateRangeLimits(ByVal sender As Object, ByVal e As EventArgs)
        ' If neither radio button is checked, the limits stay as they were.
        If minuteRadioButton.Checked Then
            ' 1440 minutes is one day, which matches the 24-hour ceiling below. Lowering Maximum
            ' pulls a larger Value down with it, so 100 minutes becomes 24 after switching to
            ' hours.
            scheduledCollectionNumericUpDown.Maximum = 1440
            scheduledCollectionNumericUpDown.Minimum = 1
        ElseIf hourRadioButton.Checked Then
            scheduledCollectionNumericUpDown.Maximum = 24
            scheduledCollectionNumericUpDown.Minimum = 1
        End If
    End Sub

    Private Sub EnableOnRightClick(ByVal sender As Object, ByVal e As MouseEventArgs)
        If e.Button = MouseButtons.Right Then
            ' Only a right click updates the item's state. It is enabled when any time entry is
            ' selected.
            clearMenuItem.Enabled = specifiedTimesListBox.SelectedIndex >= 0
        End If
    End Sub

    Private Sub RemoveSelectedItems(ByVal sender As Object, ByVal e As EventArgs)
        If specifiedTimesListBox.SelectedItems.Count > 0 Then
            ' Each Remove drops the first selected item, which shrinks SelectedItems. Three
            ' selected entries take three passes, and the loop stops when none remain.
            Do While specifiedTimesListBox.SelectedItems.Count <> 0
                specifiedTimesListBox.Items.Remove(specifiedTimesListBox.SelectedItem)
            Loop
        End If
    End Sub

    Private Sub PickImageSaveFolder(ByVal sender As Object, ByVal e As EventArgs)
        ' Both folder pickers share one dialog, so it reopens on whichever path was chosen last.
        If fileSaveFolderBrowserDialog.ShowDialog = DialogResult.OK Then
            imageSaveTextBox.Text = fileSaveFolderBrowserDialog.SelectedPath
        End If
    End Sub

    Private Sub PickDataSaveFolder(ByVal sender As Object, ByVal e As EventArgs)
        If fileSaveFolderBrowserDialog.ShowDialog = DialogResult.OK Then
            dataSaveTextBox.Text = fileSaveFolderBrowserDialog.SelectedPath
        End If
    End Sub

    Public Sub RaiseEndPageToStartPage(ByVal sender As Object, ByVal e As EventArgs)
        ' The start page must not exceed the end page. For example, raising the start page to 5
        ' while the end page is 3 lifts the end page to 5. The second ValueChanged finds no violation, so the pair
        ' does not loop.
        If startPageNumericUpDown.Value > endPageNumericUpDown.Value Then
            endPageNumericUpDown.Value = startPageNumericUpDown.Value
        End If
    End Sub

    Public Sub LowerStartPageToEndPage(ByVal sender As Object, ByVal e As EventArgs)
        ' Lowering the end page below the start page pulls the start page down to match. For
        ' example, with the end page at 2 and the start page at 4, the start page becomes 2.
        If endPageNumericUpDown.Value < startPageNumericUpDown.Value Then
            startPageNumericUpDown.Value = endPageNumericUpDown.Value
        End If
    End Sub

    Private Sub TogglePageRangeInputs(ByVal sender As Object, ByVal e As EventArgs)
        ' Both page inputs follow the radio button together, so a range can only be edited as a
        ' pair.
        startPageNumericUpDown.Enabled = pageRangeRadioButton.Checked
        endPageNumericUpDown.Enabled = pageRangeRadioButton.Checked
    End Sub

    Private Sub RaiseUpperPriceToLowerPrice(ByVal sender As Object, ByVal e As EventArgs)
        ' The lower price must not exceed the upper price. For example, a lower price of 10 and an
        ' upper price of 6 lifts the upper price to 10.
        If PriceUpperLimitNumericUpDown.Value < priceLowerLimitNumericUpDown.Value Then
            PriceUpperLimitNumericUpDown.Value = priceLowerLimitNumericUpDown.Value
        End If
    End Sub

    Private Sub LowerLowerPriceToUpperPrice(ByVal sender As Object, ByVal e As EventArgs)
        ' Here the lower bound follows the upper instead. For example, an upper price of 6 and a
        ' lower price of 10 brings the lower price down to 6.
        If PriceUpperLimitNumericUpDown.Value < priceLowerLimitNumericUpDown.Value Then
            priceLowerLimitNumericUpDown.Value = PriceUpperLimitNumericUpDown.Value
        End If
    End Sub

    Private Sub TogglePriceRangeInputs(ByVal sender As Object, ByVal e As EventArgs)
        ' Both price bounds are enabled or disabled together with the range checkbox. Their values
        ' are kept while disabled.
        PriceUpperLimitNumericUpDown.Enabled = priceRangeCheckBox.Checked
        priceLowerLimitNumericUpDown.Enabled = priceRangeCheckBox.Checked
    End Sub

    Private Sub ToggleKeywordTextBox(ByVal sender As Object, ByVal e As EventArgs)
        keywordTextBox.Enabled = keywordCheckBox.Checked
    End Sub

    Private Sub ToggleSaveFolderInputs(ByVal sender As Object, ByVal e As EventArgs)
        ' One checkbox governs both the image and data save-folder boxes.
        imageSaveTextBox.Enabled = downloadImagesCheckBox.Checked
        dataSaveTextBox.Enabled = downloadImagesCheckBox.Checked
    End Sub

    Private Sub ToggleReviewCollectionPanel(ByVal sender As Object, ByVal e As EventArgs)
        ' Disabling the panel disables every control inside it as well.
        reviewCollectionPanel.Enabled = reviewCollectionCheckBox.Checked
    End Sub

    Private Sub ToggleReviewPageCount(ByVal sender As Object, ByVal e As EventArgs)
        ' The page count is editable only when the specified-pages option is chosen.
        reviewCollectionPageCountNumericUpDown.Enabled = reviewCollectionSpecifiedPagesRadioButton.Checked
    End Sub

    Private Sub DrawComboImage(ByVal sender As Object, ByVal e As DrawItemEventArgs)
        ' Items are the swatch images added in ShowImagePicker. Each is drawn at its own size at
        ' the top-left of its item bounds, with no background or focus drawing.
        e.Graphics.DrawImage(CType(CType(sender, ComboBox).Items(e.Index), Image), e.Bounds.Location)
    End Sub

    Private Sub HideDropdownOnSelect(ByVal sender As Object, ByVal e As EventArgs)
        ' This hides whichever combo box raised the event. The dismiss handler below does the
        ' same, so the picker disappears whether or not a choice was made.
        CType(sender, ComboBox).Hide()
    End Sub

    Private Sub HideDropdownOnDismiss(ByVal sender As Object, ByVal e As EventArgs)
        CType(sender, ComboBox).Hide()
    End Sub

    Private Sub ApplyPickedCreditLevel(ByVal sender As Object, ByVal e As EventArgs)
        ' ShowImagePicker stored the clicked picture box in the picker's Tag, and this is how the
        ' choice finds its target.
        Dim target As PictureBox = CType(ImagePickerComboBox.Tag, PictureBox)
        ' The index is stored before the bounds are compared below, so the comparison already
        ' includes the new pick.
        target.Tag = ImagePickerComboBox.SelectedIndex
        ' The box that was not just edited is moved to match the edited one, so the upper box's
        ' index never stays below the lower box's. For example, with lower = 4 and upper = 2,
        ' picking 7 for the lower box sets the upper to 7, while picking 1 for the upper sets the lower to 1.
        If taobaoSiteGroupBox.Visible Then
            Dim lowerIndex As Integer = CInt(taobaoSiteCreditLowerPictureBox.Tag)
            Dim upperIndex As Integer = CInt(taobaoSiteCreditUpperPictureBox.Tag)
            If target Is taobaoSiteCreditLowerPictureBox Then
                If upperIndex < lowerIndex Then
                    taobaoSiteCreditUpperPictureBox.Tag = taobaoSiteCreditLowerPictureBox.Tag
                End If
            Else
                If upperIndex < lowerIndex Then
                    taobaoSiteCreditLowerPictureBox.Tag = taobaoSiteCreditUpperPictureBox.Tag
                End If
            End If
            ' Both images are reloaded from the final indexes, since the box that was not clicked
            ' may also have moved.
            taobaoSiteCreditLowerPictureBox.Image = CType(ImagePickerComboBox.Items(CInt(taobaoSiteCreditLowerPictureBox.Tag)), Image)
            taobaoSiteCreditUpperPictureBox.Image = CType(ImagePickerComboBox.Items(CInt(taobaoSiteCreditUpperPictureBox.Tag)), Image)
        ElseIf taobaoShopCollectionGroupBox.Visible Then
            Dim lowerIndex As Integer = CInt(taobaoShopCreditLowerPictureBox.Tag)
            Dim upperIndex As Integer = CInt(taobaoShopCreditUpperPictureBox.Tag)
            If target Is taobaoShopCreditLowerPictureBox Then
                If upperIndex < lowerIndex Then
                    taobaoShopCreditUpperPictureBox.Tag = taobaoShopCreditLowerPictureBox.Tag
                End If
            Else
                If upperIndex < lowerIndex Then
                    taobaoShopCreditLowerPictureBox.Tag = taobaoShopCreditUpperPictureBox.Tag
                End If
            End If
            taobaoShopCreditLowerPictureBox.Image = CType(ImagePickerComboBox.Items(CInt(taobaoShopCreditLowerPictureBox.Tag)), Image)
            taobaoShopCreditUpperPictureBox.Image = CType(ImagePickerComboBox.Items(CInt(taobaoShopCreditUpperPictureBox.Tag)), Image)
        End If
        ' The picker is hidden even when neither group is visible, in which case only the target's
        ' Tag has changed.
        ImagePickerComboBox.Hide()
    End Sub

    Private Sub ShowImagePicker(ByVal sender As Object, ByVal e As EventArgs)
        ' The picker opens only when the visible group has its credit-range checkbox ticked.
        If (taobaoSiteGroupBox.Visible AndAlso creditRangeCheckBox.Checked) OrElse (taobaoShopCollectionGroupBox.Visible AndAlso shopCreditRangeCheckBox.Checked) Then
            ' The list is filled once. Choose is 1-based, so index 0 maps to Swatch01 and index 19
            ' to Swatch20, which gives twenty entries.
            If ImagePickerComboBox.Items.Count = 0 Then
                For index As Integer = 0 To 19
                    ImagePickerComboBox.Items.Add(Choose(index + 1, ResourceStrings.Swatch01, ResourceStrings.Swatch02, ResourceStrings.Swatch03, ResourceStrings.Swatch04, ResourceStrings.Swatch05, ResourceStrings.Swatch06, ResourceStrings.Swatch07, ResourceStrings.Swatch08, ResourceStrings.Swatch09, ResourceStrings.Swatch10, ResourceStrings.Swatch11, ResourceStrings.Swatch12, ResourceStrings.Swatch13, ResourceStrings.Swatch14, ResourceStrings.Swatch15, ResourceStrings.Swatch16, ResourceStrings.Swatch17, ResourceStrings.Swatch18, ResourceStrings.Swatch19, ResourceStrings.Swatch20))
                Next
            End If
            ' The picker is reparented to the clicked box's grandparent. Its position is the box
            ' offset plus the taobaoSiteCreditTableLayoutPanel offset, moved 3 pixels up and left so that it
            ' covers the box.
            ImagePickerComboBox.Parent = CType(sender, Control).Parent.Parent
            ' BringToFront keeps the picker above its new siblings so it is not hidden behind the
            ' picture box it covers.
            ImagePickerComboBox.BringToFront()
            ' The Tag records the picture box being edited for ApplyPickedCreditLevel.
            ImagePickerComboBox.Tag = sender
            Dim pickerLocation As New Point(CType(sender, PictureBox).Left + taobaoSiteCreditTableLayoutPanel.Left, CType(sender, PictureBox).Top + taobaoSiteCreditTableLayoutPanel.Top)
            pickerLocation.Offset(-3, -3)
            ImagePickerComboBox.Location = pickerLocation
            ' The picker opens on the index already stored in the box's Tag, so the current level
            ' starts out selected.
            ImagePickerComboBox.SelectedIndex = CInt(CType(sender, PictureBox).Tag)
            ImagePickerComboBox.Show()
        End If
    End Sub

    Private Sub ShowCollectionModeGroup(ByVal sender As Object, ByVal e As EventArgs)
        ' Switching radio buttons raises the event for both the one losing the check and the one
        ' gaining it. Returning for the unchecked sender makes the rest run once per switch.
        If Not CType(sender, RadioButton).Checked Then Exit Sub
        taobaoSiteGroupBox.Visible = taobaoSiteRadioButton.Checked
        taobaoOffSiteGroupBox.Visible = taobaoOffSiteRadioButton.Checked
        taobaoShopCollectionGroupBox.Visible = taobaoShopRadioButton.Checked
        ' Review collection can be switched on only outside shop mode. The branch below also
        ' clears its checkbox there.
        reviewCollectionCheckBox.Enabled = Not taobaoShopRadioButton.Checked
        ' When taobaoShopRadioButton is checked, both dependent checkboxes are forced off and
        ' disabled.
        If taobaoShopRadioButton.Checked Then
            reviewCollectionCheckBox.Checked = False
            deduplicateShuffleCheckBox.Checked = False
            deduplicateShuffleCheckBox.Enabled = False
        Else
            deduplicateShuffleCheckBox.Enabled = True
        End If
        UpdateDependentControlsEnabled(Nothing, Nothing)
    End Sub

    Private Sub CheckTreeNodeRecursively(ByVal sender As Object, ByVal e As TreeViewEventArgs)
        ' Checked changes made in code raise the tree's check event again. While this Static flag
        ' is set, those nested calls return at once, so each user click is handled a single time.
        Static _suppressTreeEvents As Boolean
        If _suppressTreeEvents Then Exit Sub
        ' When AppUtilities.UserName converts to 0 or FreeSelectCheckBox is checked, every change
        ' makes the same SetCheckedRecursive call over the whole tree, with False, that checking
        ' the special node makes below.
        If CInt(AppUtilities.UserName) = 0 OrElse FreeSelectCheckBox.Checked Then
            _suppressTreeEvents = True
            Me.SetCheckedRecursive(taobaoSiteCategoryTreeView.Nodes, False, e.Node)
            _suppressTreeEvents = False
        ElseIf e.Node.Name = StringTable.GetString(305102144) AndAlso e.Node.Checked Then
            _suppressTreeEvents = True
            Me.SetCheckedRecursive(taobaoSiteCategoryTreeView.Nodes, False, e.Node)
            _suppressTreeEvents = False
        ElseIf e.Node.Name <> StringTable.GetString(305102144) AndAlso e.Node.Checked Then
            ' Nodes(key) searches top-level nodes by Name and gives Nothing when none matches.
            ' Checking any other node therefore unchecks the special node only if it exists.
            If taobaoSiteCategoryTreeView.Nodes(StringTable.GetString(305102144)) IsNot Nothing Then
                _suppressTreeEvents = True
                taobaoSiteCategoryTreeView.Nodes(StringTable.GetString(305102144)).Checked = False
                _suppressTreeEvents = False
            End If
            ' Checking a node passes True down to all of its children through SetCheckedRecursive.
            If e.Node.Nodes.Count > 0 Then
                _suppressTreeEvents = True
                Me.SetCheckedRecursive(e.Node.Nodes, True, e.Node)
                _suppressTreeEvents = False
            End If
            If e.Node.Parent IsNot Nothing Then
                ' The parent is checked only when every child, this one included, is checked. For
                ' example, with two of three children checked, checking the third checks the
                ' parent. The change is suppressed, so it goes no higher than the parent.
                For index As Integer = 0 To e.Node.Parent.Nodes.Count - 1
                    If Not e.Node.Parent.Nodes(index).Checked Then Exit Sub
                Next
                _suppressTreeEvents = True
                e.Node.Parent.Checked = True
                _suppressTreeEvents = False
            End If
        ElseIf e.Node.Name <> StringTable.GetString(305102144) AndAlso Not e.Node.Checked Then
            ' Unchecking a node unchecks its direct parent only, because the suppression flag
            ' stops the change from reaching the grandparent, and then clears all of its children.
            If e.Node.Parent IsNot Nothing Then
                _suppressTreeEvents = True
                e.Node.Parent.Checked = False
                _suppressTreeEvents = False
            End If
            If e.Node.Nodes.Count > 0 Then
                _suppressTreeEvents = True
                Me.SetCheckedRecursive(e.Node.Nodes, False, e.Node)
                _suppressTreeEvents = False
            End If
        End If
    End Sub
End Class
