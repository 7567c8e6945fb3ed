' Keeps the options panel's controls consistent with each other as the user changes them. It
' covers the upload check boxes, the advanced-upload value modes, the debug split-button menu, the
' SQL statement buttons, and the tree views with their drag, draw and context-menu handlers. Most
' handlers are stateless: they read the current Checked or Visible state of related controls and
' derive Enabled, Visible, Text or ImageIndex values from it. There is shared state in two places.
' _isUpdatingMode suppresses re-entry while one value-mode check box clears the other. The
' context-menu handlers pass the clicked TreeNode between each other through Tag properties.
Partial Public NotInheritable Class OptionsPanel
    Inherits UserControl

    ''' <summary>
    ''' True only while OnValueModeCheckedChanged is unchecking one mode toggle on behalf of the other.
    ''' It is always reset right after that single assignment.
    ''' </summary>
    Private _isUpdatingMode As Boolean

    Private Sub UpdateDependentControlsEnabled(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The gallery controls follow enableSpecialUploadCheckBox directly, so clearing it
        ' disables all three at once.
        galleryArticleCountNumericUpDown.Enabled = enableSpecialUploadCheckBox.Checked
        galleryArticleCountLabel.Enabled = enableSpecialUploadCheckBox.Checked
        galleryColumnGroupBox.Enabled = enableSpecialUploadCheckBox.Checked
        ' The article columns need all three conditions together: special upload on, guide-only
        ' off, and the off-site radio button selected. Any other combination disables the group.
        articleColumnGroupBox.Enabled = IIf(enableSpecialUploadCheckBox.Checked = True And onlyGuideProductsCheckBox.Checked = False And taobaoOffSiteRadioButton.Checked = True, True, False)
        ' offSiteCollectShopCheckBox is enabled only while enableSpecialUploadCheckBox is off.
        offSiteCollectShopCheckBox.Enabled = Not enableSpecialUploadCheckBox.Checked
    End Sub

    Private Sub OnOnlyGuideProductsCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Recomputes the article group from the two check boxes only, each time guide-only
        ' changes.
        articleColumnGroupBox.Enabled = IIf(enableSpecialUploadCheckBox.Checked = True And onlyGuideProductsCheckBox.Checked = False, True, False)
        If onlyGuideProductsCheckBox.Checked = True Then
            ' Guide-only and articles-only exclude each other. Checking this box clears the other
            ' one, and that change raises its CheckedChanged event.
            articlesOnlyCheckBox.Checked = False
            ' Undoes the lock that OnArticlesOnlyCheckedChanged places on
            ' offSiteCollectShopCheckBox.
            offSiteCollectShopCheckBox.Enabled = True
        End If
    End Sub

    Private Sub OnArticlesOnlyCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' articlesOnlyCheckBox and onlyGuideProductsCheckBox exclude each other, and checking
        ' articlesOnlyCheckBox also clears and locks offSiteCollectShopCheckBox.
        If articlesOnlyCheckBox.Checked = True Then
            onlyGuideProductsCheckBox.Checked = False
            offSiteCollectShopCheckBox.Enabled = False
            ' It is unchecked as well as disabled, so a stale checked value cannot remain hidden
            ' behind a disabled box.
            offSiteCollectShopCheckBox.Checked = False
        Else
            ' Unchecking articles-only only re-enables the box. It does not restore its previous
            ' Checked value.
            offSiteCollectShopCheckBox.Enabled = True
        End If
    End Sub

    Private Sub ShowApiCollectionPanel(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The API and PID collection panels are shown one at a time. Each handler sets both
        ' Visible flags, so the result does not depend on which panel was shown before.
        TaobaoSiteApiCollectionPanel.Visible = True
        TaobaoSitePidCollectionPanel.Visible = False
    End Sub

    Private Sub ShowPidCollectionPanel(ByVal sender As System.Object, ByVal e As System.EventArgs)
        TaobaoSiteApiCollectionPanel.Visible = False
        TaobaoSitePidCollectionPanel.Visible = True
    End Sub

    Private Sub OpenLinkOnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Try
            ' Any exception from launching the string from StringTable falls through to the Catch
            ' block.
            Process.Start(StringTable.GetString(305112229))
        Catch ex As Exception
            ' When launching fails, the same string is put on the clipboard and a warning box is
            ' shown, so the user can still use it by hand.
            My.Computer.Clipboard.SetText(StringTable.GetString(305112229))
            MessageBox.Show(StringTable.GetString(305112194), StringTable.GetString(305112565), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Private Sub OnValueModeCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Assigning Checked on the other mode box raises its CheckedChanged event. This guard
        ' makes that nested call return at once.
        If _isUpdatingMode Then Exit Sub
        ' This branch runs only when the increment box itself has just become checked. Unchecks of
        ' either box reach the final Else.
        If sender Is advancedUploadIncrementCheckBox AndAlso advancedUploadIncrementCheckBox.Checked Then
            ' The flag is set only around the single assignment that clears the range box and is
            ' reset right after it, so later user clicks are handled normally.
            _isUpdatingMode = True
            advancedUploadRangeValueCheckBox.Checked = False
            _isUpdatingMode = False
            advancedUploadInsertButton.Visible = True
            advancedUploadIncrementNumericUpDown.Visible = True
            ' In increment mode the numeric lower bound replaces the free-text value whenever
            ' number is selected.
            If advancedUploadNumberRadioButton.Checked Then
                advancedUploadValueTextBox().Visible = False
                advancedUploadRangeLowerNumericUpDown.Visible = True
            Else
                advancedUploadValueTextBox().Visible = True
                advancedUploadRangeLowerNumericUpDown.Visible = False
            End If
            advancedUploadDeleteNodeButton.Enabled = False
        Else
            If sender Is advancedUploadRangeValueCheckBox AndAlso advancedUploadRangeValueCheckBox.Checked Then
                _isUpdatingMode = True
                advancedUploadIncrementCheckBox.Checked = False
                _isUpdatingMode = False
                ' Range mode is the only state in which the delete-node button is enabled. Every
                ' other branch here disables it.
                advancedUploadDeleteNodeButton.Enabled = True
                advancedUploadInsertButton.Visible = False
                advancedUploadIncrementNumericUpDown.Visible = False
            Else
                ' This is the state with neither mode active: everything is hidden first, and the
                ' lines below may show the lower bound again.
                advancedUploadRangeLowerNumericUpDown.Visible = False : advancedUploadInsertButton.Visible = False : advancedUploadIncrementNumericUpDown.Visible = False
                ' Unlike the increment branch, this needs both the number and the custom radio
                ' buttons before the numeric box replaces the text box.
                If advancedUploadNumberRadioButton.Checked AndAlso advancedUploadCustomRadioButton.Checked Then
                    advancedUploadValueTextBox().Visible = False
                    advancedUploadRangeLowerNumericUpDown.Visible = True
                Else
                    advancedUploadValueTextBox().Visible = True
                    advancedUploadRangeLowerNumericUpDown.Visible = False
                End If
                advancedUploadDeleteNodeButton.Enabled = False
            End If
        End If

    End Sub

    Private Sub UpdateModeVisibility(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The label text depends on the source radio buttons. Custom splits on number or
        ' non-number, and database has its own text.
        If advancedUploadCustomRadioButton.Checked Then
            If advancedUploadNumberRadioButton.Checked Then
                advancedUploadValueIdLabel.Text = StringTable.GetString(305116825)
            Else
                advancedUploadValueIdLabel.Text = StringTable.GetString(305112518)
            End If
        ElseIf advancedUploadDatabaseRadioButton.Checked Then
            ' advancedUploadDatabaseRadioButton clears both mode toggles.
            advancedUploadIncrementCheckBox.Checked = False
            advancedUploadRangeValueCheckBox.Checked = False
            advancedUploadValueIdLabel.Text = StringTable.GetString(305112537)
        End If
        ' The second half sets which value editor is visible, independent of the label logic
        ' above.
        If advancedUploadNumberRadioButton.Checked Then
            If advancedUploadCustomRadioButton.Checked Then
                advancedUploadValueTextBox().Visible = False
                ' Number plus custom is the only combination that shows the numeric editor and
                ' enables the increment check box.
                advancedUploadRangeLowerNumericUpDown.Visible = True
                ' advancedUploadIncrementCheckBox is usable only when advancedUploadNumberRadioButton and
                ' advancedUploadCustomRadioButton are both checked.
                advancedUploadIncrementCheckBox.Enabled = True
            Else
                advancedUploadValueTextBox().Visible = True
                advancedUploadRangeLowerNumericUpDown.Visible = False
                advancedUploadIncrementCheckBox.Enabled = False
            End If
            advancedUploadNumberTypePanel.Enabled = True
        Else
            ' Both branches show the text box, so without number the text editor is used whatever
            ' the source.
            If advancedUploadCustomRadioButton.Checked Then
                advancedUploadValueTextBox().Visible = True
                advancedUploadRangeLowerNumericUpDown.Visible = False
            Else
                advancedUploadValueTextBox().Visible = True
                advancedUploadRangeLowerNumericUpDown.Visible = False
            End If
            ' Without advancedUploadNumberRadioButton the mode toggles are cleared and their panel disabled.
            advancedUploadNumberTypePanel.Enabled = False
            ' Both toggles are cleared as well as disabled, so no mode stays checked inside the
            ' disabled panel.
            advancedUploadIncrementCheckBox.Checked = False
            advancedUploadRangeValueCheckBox.Checked = False
        End If
    End Sub

    Private Sub ToggleExecutionResultPanel(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Each click flips visibility. The label image index then tracks the new state, 12 when
        ' shown and 13 when hidden.
        executionResultPanel.Visible = Not executionResultPanel.Visible
        If executionResultPanel.Visible Then
            executionResultLabel.ImageIndex = 12
        Else
            executionResultLabel.ImageIndex = 13
        End If
    End Sub

    Private Sub ToggleFileInfoPanel(ByVal sender As System.Object, ByVal e As System.EventArgs)
        fileInfoPanel.Visible = Not fileInfoPanel.Visible
        If fileInfoPanel.Visible Then
            fileInfoLabel.ImageIndex = 12
        Else
            fileInfoLabel.ImageIndex = 13
        End If
    End Sub

    Private Sub ToggleSqlStatementTree(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' This toggle assigns the indices the other way round from the two handlers above: 13 when
        ' shown and 12 when hidden.
        sqlStatementTreeView.Visible = Not sqlStatementTreeView.Visible
        If sqlStatementTreeView.Visible Then
            sqlStatementLabel.ImageIndex = 13
        Else
            sqlStatementLabel.ImageIndex = 12
        End If
    End Sub

    Private Sub ApplyDefaultSettings(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Step execution with one stored record is the default. The store items are disabled
        ' because they apply only to continuous execution.
        stepExecuteMenuItem.Checked = True
        continuousExecuteMenuItem.Checked = False
        storeOneRecordMenuItem.Checked = True
        storeAllRecordsMenuItem.Checked = False
        storeOneRecordMenuItem.Enabled = False
        storeAllRecordsMenuItem.Enabled = False
        advancedUploadDebugSplitButton.ToolTipText = StringTable.GetString(305112494)
    End Sub

    Private Sub SelectCustomSettings(ByVal sender As System.Object, ByVal e As System.EventArgs)
        stepExecuteMenuItem.Checked = False
        continuousExecuteMenuItem.Checked = True
        ' Continuous mode enables both store items, and the tooltip describes whichever one is
        ' currently checked.
        storeOneRecordMenuItem.Enabled = True
        storeAllRecordsMenuItem.Enabled = True
        advancedUploadDebugSplitButton.ToolTipText = StringTable.GetString(305112479) & IIf(storeOneRecordMenuItem.Checked, StringTable.GetString(305112444), StringTable.GetString(305112393))
    End Sub

    Private Sub SelectStoreOneRecord(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' One-record and all-records are kept mutually exclusive by setting both flags.
        storeOneRecordMenuItem.Checked = True
        storeAllRecordsMenuItem.Checked = False
        ' The tooltip is built from four pieces: a prefix, the step or continuous text taken from
        ' stepExecuteMenuItem, a separator, and the store-mode text.
        advancedUploadDebugSplitButton.ToolTipText = StringTable.GetString(305112406) & IIf(stepExecuteMenuItem.Checked, StringTable.GetString(305112383), StringTable.GetString(305112368)) & StringTable.GetString(305088171) & StringTable.GetString(305112444)
    End Sub

    Private Sub SelectStoreAllRecords(ByVal sender As System.Object, ByVal e As System.EventArgs)
        storeOneRecordMenuItem.Checked = False
        storeAllRecordsMenuItem.Checked = True
        advancedUploadDebugSplitButton.ToolTipText = StringTable.GetString(305112406) & IIf(stepExecuteMenuItem.Checked, StringTable.GetString(305112383), StringTable.GetString(305112368)) & StringTable.GetString(305088171) & StringTable.GetString(305112393)
    End Sub

    Private Sub ValidateTreeNodeDrag(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs)
        ' Drags that do not carry a TreeNode return early and leave Effect untouched.
        If e.Data.GetDataPresent(GetType(TreeNode)) = False Then
            Exit Sub
        End If
        Dim movingNode As TreeNode = CType(e.Data.GetData(GetType(TreeNode)), TreeNode)
        ' Move is allowed only when the node comes from the same tree that raised the event, so
        ' nodes cannot be dropped into another tree.
        If movingNode.TreeView Is sender Then e.Effect = DragDropEffects.Move
    End Sub

    Private Sub BeginTreeNodeDrag(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemDragEventArgs)
        ' A node with this particular Name cannot be dragged.
        If CType(e.Item, TreeNode).Name = StringTable.GetString(305089332) Then
            Exit Sub
        End If
        ' The node is selected before DoDragDrop, which blocks until the drag ends, so it stays
        ' highlighted during the drag.
        loopStorageTreeView.SelectedNode = CType(e.Item, TreeNode)
        loopStorageTreeView.DoDragDrop(e.Item, DragDropEffects.Move)
    End Sub

    Private Sub DrawHotTreeNode(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawTreeNodeEventArgs)
        Dim nodeFont As Font = e.Node.NodeFont
        ' NodeFont is Nothing unless set on the node, in which case the tree's own font is used.
        If nodeFont Is Nothing Then
            nodeFont = e.Node.TreeView.Font
        End If
        If e.State = TreeNodeStates.Default Then
            e.DrawDefault = True
        ElseIf e.State = TreeNodeStates.Hot Then
            ' Only a hot node is drawn by hand: its text in red at the top-left of its bounds.
            ' DrawDefault stays False, so nothing else is drawn for that state.
            e.Graphics.DrawString(e.Node.Text, nodeFont, New SolidBrush(Color.Red), e.Bounds.Location)
        Else
            e.DrawDefault = True
        End If
        Return
    End Sub

    Private Sub SelectTextSpanAtMouse(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim charindex As Integer = advancedUploadValueTextBox().GetCharIndexFromPosition(e.Location)
        ' This searches forward from the clicked character for the closing marker and makes the
        ' index absolute. Example: with the click at 7 and the marker at relative index 3,
        ' nextIndex becomes 10.
        Dim nextIndex As Integer = advancedUploadValueTextBox().Text.Substring(charindex).IndexOf(StringTable.GetString(305089509)), lastIndex As Integer
        nextIndex += charindex
        ' This searches backward for the opening marker within text up to and including nextIndex.
        lastIndex = advancedUploadValueTextBox().Text.Substring(0, nextIndex + 1).LastIndexOf(StringTable.GetString(305089517))
        If lastIndex < 0 OrElse nextIndex < 0 Then Exit Sub
        ' If no closing marker is found, IndexOf returns -1, so nextIndex becomes charindex - 1
        ' and this check exits. It also exits when the nearest opening marker lies after the
        ' click.
        If charindex < lastIndex OrElse nextIndex < charindex Then Exit Sub
        advancedUploadValueTextBox().SelectionStart = lastIndex
        ' This selects lastIndex through nextIndex inclusive. With 4 and 10, the selection starts
        ' at 4 with length 7.
        advancedUploadValueTextBox().SelectionLength = nextIndex - lastIndex + 1
    End Sub

    Private Sub ShowSelectedNodeText(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)
        selectedNodeTextBox.Text = e.Node.Text
    End Sub

    Private Sub ShowNodeContextMenu(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs)

        If e.Button = MouseButtons.Right Then

            ' Right-click selects the node, then stores it in both Tags.
            ' ConfigureContextMenuOpening and the remove handler read the node from there.
            CType(sender, TreeView).SelectedNode = e.Node
            advancedUploadEditContextMenuStrip.Tag = e.Node
            RemoveStorageSettingsMenuItem.Tag = e.Node

            If sender Is pendingImportDataTreeView Then
            ElseIf sender Is myDatabaseTreeView Then
                ' In the database tree, Get Field is enabled only for root nodes.
                ' ResetContextMenuState turns it off again when the menu closes.
                GetFieldMenuItem.Enabled = e.Node.Parent Is Nothing

            End If

        End If

    End Sub

    Private Sub ResetContextMenuState(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripDropDownClosedEventArgs)
        ' Clearing the Tag means a later opening that was not preceded by a node right-click
        ' disables RemoveStorageSettingsMenuItem.
        GetFieldMenuItem.Enabled = False
        advancedUploadEditContextMenuStrip.Tag = Nothing
    End Sub

    Private Sub ConfigureContextMenuOpening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs)

        ' The menu layout is chosen by the control that opened it. A source matching neither tree
        ' leaves the item visibility as it was.
        If advancedUploadEditContextMenuStrip.SourceControl Is pendingImportDataTreeView Then
            addCustomDataMenuItem.Visible = True
            removeCustomDataMenuItem.Visible = True
            If Not advancedUploadEditContextMenuStrip.Tag Is Nothing Then
                ' A node with this name and no children has nothing to remove.
                If CType(advancedUploadEditContextMenuStrip.Tag, TreeNode).Name = StringTable.GetString(305089381) AndAlso CType(advancedUploadEditContextMenuStrip.Tag, TreeNode).Nodes.Count = 0 Then
                    removeCustomDataMenuItem.Enabled = False : removeCustomDataMenuItem.Tag = Nothing
                Else
                    ' AndAlso binds tighter than OrElse, so the item is enabled when the node has
                    ' the name, or when its parent's Text equals it. The first case here means the
                    ' named node has children.
                    removeCustomDataMenuItem.Enabled = (CType(advancedUploadEditContextMenuStrip.Tag, TreeNode).Name = StringTable.GetString(305089381)) OrElse CType(advancedUploadEditContextMenuStrip.Tag, TreeNode).Parent IsNot Nothing AndAlso CType(advancedUploadEditContextMenuStrip.Tag, TreeNode).Parent.Text = StringTable.GetString(305089381)
                    If removeCustomDataMenuItem.Enabled Then
                        ' The remove item keeps its own reference to the node, so it survives the
                        ' Tag reset when the menu closes.
                        removeCustomDataMenuItem.Tag = advancedUploadEditContextMenuStrip.Tag

                    End If
                End If
            Else
                removeCustomDataMenuItem.Enabled = False : removeCustomDataMenuItem.Tag = Nothing

            End If

            toolStripSeparator2.Visible = True : RemoveStorageSettingsMenuItem.Visible = True
            ToolStripSeparator3.Visible = False : GetTableMenuItem.Visible = False
            GetFieldMenuItem.Visible = False

        ElseIf advancedUploadEditContextMenuStrip.SourceControl Is myDatabaseTreeView Then
            addCustomDataMenuItem.Visible = False
            removeCustomDataMenuItem.Visible = False : removeCustomDataMenuItem.Tag = Nothing
            toolStripSeparator2.Visible = False : RemoveStorageSettingsMenuItem.Visible = True
            ToolStripSeparator3.Visible = True : GetTableMenuItem.Visible = True
            GetFieldMenuItem.Visible = True
        End If
        ' Removing storage settings is offered only when a node was right-clicked, whichever tree
        ' it came from.
        RemoveStorageSettingsMenuItem.Enabled = Not (advancedUploadEditContextMenuStrip.Tag Is Nothing)
    End Sub

    Private Sub HandleToolStripButtonChecked(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The four buttons act as a radio group: the other three are unchecked, and the panels and
        ' label are set for the chosen statement type.
        If sender Is insertToolStripButton Then
            updateToolStripButton.Checked = False
            deleteToolStripButton.Checked = False
            customStatementToolStripButton.Checked = False
            insertSqlPanel.Enabled = True
            insertSqlLabel.Text = StringTable.GetString(305115421)
            ' Insert is the only choice that disables the input panel. Custom is the only one that
            ' disables insertSqlPanel and uses a different label.
            insertSqlInputPanel.Enabled = False
        ElseIf sender Is updateToolStripButton Then
            insertToolStripButton.Checked = False
            deleteToolStripButton.Checked = False
            customStatementToolStripButton.Checked = False
            insertSqlPanel.Enabled = True
            insertSqlLabel.Text = StringTable.GetString(305115421)
            insertSqlInputPanel.Enabled = True
        ElseIf sender Is deleteToolStripButton Then
            insertToolStripButton.Checked = False
            updateToolStripButton.Checked = False
            customStatementToolStripButton.Checked = False
            insertSqlPanel.Enabled = True
            insertSqlLabel.Text = StringTable.GetString(305115421)
            insertSqlInputPanel.Enabled = True
        ElseIf sender Is customStatementToolStripButton Then
            insertToolStripButton.Checked = False
            updateToolStripButton.Checked = False
            deleteToolStripButton.Checked = False
            insertSqlPanel.Enabled = False
            insertSqlLabel.Text = StringTable.GetString(305112321)
            insertSqlInputPanel.Enabled = True
        End If
        ' The sender is always left checked, so clicking the active button cannot clear the group.
        ' The sender must be a ToolStripButton, or this cast throws.
        CType(sender, ToolStripButton).Checked = True
    End Sub

    Private Sub UpdateNodePathLabel(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)
        ' Roots, and nodes with this name, show no path.
        If e.Node.Parent Is Nothing OrElse e.Node.Name = StringTable.GetString(305087306) Then
            selectedNodePathLabel.Text = String.Empty
        Else
            If e.Node.Parent.Name = StringTable.GetString(305087306) Then
                ' Direct children of the named node show their own Name alone.
                selectedNodePathLabel.Text = e.Node.Name
            Else

                ' Deeper nodes show only their parent's Name, a separator and their own Name.
                ' Higher ancestors are not included.
                selectedNodePathLabel.Text = e.Node.Parent.Name & StringTable.GetString(305094370) & e.Node.Name
            End If
        End If
    End Sub
End Class
