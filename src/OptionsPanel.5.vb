Partial Public NotInheritable Class OptionsPanel
    Inherits UserControl

    ''' <summary>
    ''' True only while HandleModeRadioChanged is unchecking one mode toggle on behalf of the other.
    ''' It is always reset right after that single assignment.
    ''' </summary>
    Private _isUpdatingMode As Boolean

    Private Sub UpdateDependentControlsEnabled(ByVal sender As System.Object, ByVal e As System.EventArgs)
        galleryArticleCountNumericUpDown.Enabled = enableSpecialUploadCheckBox.Checked
        galleryArticleCountLabel.Enabled = enableSpecialUploadCheckBox.Checked
        galleryColumnGroupBox.Enabled = enableSpecialUploadCheckBox.Checked
        articleColumnGroupBox.Enabled = IIf(enableSpecialUploadCheckBox.Checked = True And onlyGuideProductsCheckBox.Checked = False And taobaoOffSiteRadioButton.Checked = True, True, False)
        ' offSiteCollectShopCheckBox is enabled only while enableSpecialUploadCheckBox is off.
        offSiteCollectShopCheckBox.Enabled = Not enableSpecialUploadCheckBox.Checked
    End Sub

    Private Sub HandleFirstOptionToggled(ByVal sender As System.Object, ByVal e As System.EventArgs)
        articleColumnGroupBox.Enabled = IIf(enableSpecialUploadCheckBox.Checked = True And onlyGuideProductsCheckBox.Checked = False, True, False)
        If onlyGuideProductsCheckBox.Checked = True Then
            articlesOnlyCheckBox.Checked = False
            offSiteCollectShopCheckBox.Enabled = True
        End If
    End Sub

    Private Sub HandleSecondOptionToggled(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' articlesOnlyCheckBox and onlyGuideProductsCheckBox exclude each other, and checking
        ' articlesOnlyCheckBox also clears and locks offSiteCollectShopCheckBox.
        If articlesOnlyCheckBox.Checked = True Then
            onlyGuideProductsCheckBox.Checked = False
            offSiteCollectShopCheckBox.Enabled = False
            offSiteCollectShopCheckBox.Checked = False
        Else
            offSiteCollectShopCheckBox.Enabled = True
        End If
    End Sub

    Private Sub ShowFirstPanel(ByVal sender As System.Object, ByVal e As System.EventArgs)
        TaobaoSiteApiCollectionPanel.Visible = True
        TaobaoSitePidCollectionPanel.Visible = False
    End Sub

    Private Sub ShowSecondPanel(ByVal sender As System.Object, ByVal e As System.EventArgs)
        TaobaoSiteApiCollectionPanel.Visible = False
        TaobaoSitePidCollectionPanel.Visible = True
    End Sub

    Private Sub OpenLinkOnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Try
            ' If the shell cannot open the address, it is copied to the clipboard and a warning is
            ' shown, so the user can paste it manually.
            Process.Start(StringTable.GetString(305112229))
        Catch ex As Exception
            My.Computer.Clipboard.SetText(StringTable.GetString(305112229))
            MessageBox.Show(StringTable.GetString(305112194), StringTable.GetString(305112565), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Private Sub HandleModeRadioChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Reentry guard: assigning Checked on the other toggle below can raise this handler again.
        ' While the flag is set, that call returns at once, so the else branches do not undo the
        ' visibility just chosen.
        If _isUpdatingMode Then Exit Sub
        ' Checked is tested as well as sender because unchecking also raises this event. An
        ' unchecked sender lands in the final else branch, which hides the extra controls and
        ' shows the default text box or numeric input.
        If sender Is GetCheckBox3() AndAlso GetCheckBox3().Checked Then
            _isUpdatingMode = True
            GetCollectWordsToggle().Checked = False
            _isUpdatingMode = False
            GetInsertItemControl().Visible = True
            GetNumericUpDown2().Visible = True
            If GetRadioButton4().Checked Then
                GetFifthTextBox().Visible = False
                GetNumericUpDown3().Visible = True
            Else
                GetFifthTextBox().Visible = True
                GetNumericUpDown3().Visible = False
            End If
            GetDeleteTreeItemButton().Enabled = False
        Else
            If sender Is GetCollectWordsToggle() AndAlso GetCollectWordsToggle().Checked Then
                _isUpdatingMode = True
                GetCheckBox3().Checked = False
                _isUpdatingMode = False
                GetDeleteTreeItemButton().Enabled = True
                GetInsertItemControl().Visible = False
                GetNumericUpDown2().Visible = False
            Else
                GetNumericUpDown3().Visible = False : GetInsertItemControl().Visible = False : GetNumericUpDown2().Visible = False
                If GetRadioButton4().Checked AndAlso GetRadioButton2().Checked Then
                    GetFifthTextBox().Visible = False
                    GetNumericUpDown3().Visible = True
                Else
                    GetFifthTextBox().Visible = True
                    GetNumericUpDown3().Visible = False
                End If
                GetDeleteTreeItemButton().Enabled = False
            End If
        End If

    End Sub

    Private Sub UpdateModeVisibility(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If GetRadioButton2().Checked Then
            If GetRadioButton4().Checked Then
                GetLabel6().Text = StringTable.GetString(305116825)
            Else
                GetLabel6().Text = StringTable.GetString(305112518)
            End If
        ElseIf GetRadioButton1().Checked Then
            ' RadioButton1 clears both mode toggles.
            GetCheckBox3().Checked = False
            GetCollectWordsToggle().Checked = False
            GetLabel6().Text = StringTable.GetString(305112537)
        End If
        If GetRadioButton4().Checked Then
            If GetRadioButton2().Checked Then
                GetFifthTextBox().Visible = False
                GetNumericUpDown3().Visible = True
                ' CheckBox3 is usable only when RadioButton4 and RadioButton2 are both checked.
                GetCheckBox3().Enabled = True
            Else
                GetFifthTextBox().Visible = True
                GetNumericUpDown3().Visible = False
                GetCheckBox3().Enabled = False
            End If
            GetPanel2().Enabled = True
        Else
            If GetRadioButton2().Checked Then
                GetFifthTextBox().Visible = True
                GetNumericUpDown3().Visible = False
            Else
                GetFifthTextBox().Visible = True
                GetNumericUpDown3().Visible = False
            End If
            ' Without RadioButton4 the mode toggles are cleared and their panel disabled.
            GetPanel2().Enabled = False
            GetCheckBox3().Checked = False
            GetCollectWordsToggle().Checked = False
        End If
    End Sub

    Private Sub ToggleFirstPanelVisibility(ByVal sender As System.Object, ByVal e As System.EventArgs)
        GetPanel4().Visible = Not GetPanel4().Visible
        ' Image 12 marks the section as open and 13 as closed.
        If GetPanel4().Visible Then
            GetLabel10().ImageIndex = 12
        Else
            GetLabel10().ImageIndex = 13
        End If
    End Sub

    Private Sub ToggleSecondPanelVisibility(ByVal sender As System.Object, ByVal e As System.EventArgs)
        GetCollapsiblePanel().Visible = Not GetCollapsiblePanel().Visible
        If GetCollapsiblePanel().Visible Then
            GetLabelOne().ImageIndex = 12
        Else
            GetLabelOne().ImageIndex = 13
        End If
    End Sub

    Private Sub ToggleThirdPanelVisibility(ByVal sender As System.Object, ByVal e As System.EventArgs)
        GetPanel3().Visible = Not GetPanel3().Visible
        If GetPanel3().Visible Then
            GetLabel8().ImageIndex = 13
        Else
            GetLabel8().ImageIndex = 12
        End If
    End Sub

    Private Sub ApplyDefaultSettings(ByVal sender As System.Object, ByVal e As System.EventArgs)
        GetToolStripMenuItem2().Checked = True
        GetToolStripMenuItem3().Checked = False
        MenuItemSecond().Checked = True
        GetAlternateMenuItem().Checked = False
        ' Default settings force the first sub-option and lock both sub-options.
        MenuItemSecond().Enabled = False
        GetAlternateMenuItem().Enabled = False
        GetSettingsDropDown().ToolTipText = StringTable.GetString(305112494)
    End Sub

    Private Sub SelectCustomSettings(ByVal sender As System.Object, ByVal e As System.EventArgs)
        GetToolStripMenuItem2().Checked = False
        GetToolStripMenuItem3().Checked = True
        MenuItemSecond().Enabled = True
        GetAlternateMenuItem().Enabled = True
        ' The tooltip names whichever sub-option is currently checked.
        GetSettingsDropDown().ToolTipText = StringTable.GetString(305112479) & IIf(MenuItemSecond().Checked, StringTable.GetString(305112444), StringTable.GetString(305112393))
    End Sub

    Private Sub SelectOptionOneTooltip(ByVal sender As System.Object, ByVal e As System.EventArgs)
        MenuItemSecond().Checked = True
        GetAlternateMenuItem().Checked = False
        ' The tooltip combines the top-level choice (default or custom) with this sub-option.
        GetSettingsDropDown().ToolTipText = StringTable.GetString(305112406) & IIf(GetToolStripMenuItem2().Checked, StringTable.GetString(305112383), StringTable.GetString(305112368)) & StringTable.GetString(305088171) & StringTable.GetString(305112444)
    End Sub

    Private Sub SelectOptionTwoTooltip(ByVal sender As System.Object, ByVal e As System.EventArgs)
        MenuItemSecond().Checked = False
        GetAlternateMenuItem().Checked = True
        GetSettingsDropDown().ToolTipText = StringTable.GetString(305112406) & IIf(GetToolStripMenuItem2().Checked, StringTable.GetString(305112383), StringTable.GetString(305112368)) & StringTable.GetString(305088171) & StringTable.GetString(305112393)
    End Sub

    Private Sub ValidateTreeNodeDrag(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs)
        If e.Data.GetDataPresent(GetType(TreeNode)) = False Then
            Exit Sub
        End If
        Dim tnNode As TreeNode = CType(e.Data.GetData(GetType(TreeNode)), TreeNode)
        ' Effect stays None for nodes from another tree, so only moves within the same tree are
        ' accepted.
        If tnNode.TreeView Is sender Then e.Effect = DragDropEffects.Move
    End Sub

    Private Sub BeginTreeNodeDrag(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemDragEventArgs)
        ' The node with this name can never be dragged.
        If CType(e.Item, TreeNode).Name = StringTable.GetString(305089332) Then
            Exit Sub
        End If
        ' Selecting first keeps SelectedNode equal to the node being moved.
        GetSourceTreeView().SelectedNode = CType(e.Item, TreeNode)
        GetSourceTreeView().DoDragDrop(e.Item, DragDropEffects.Move)
    End Sub

    Private Sub DrawHotTreeNode(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawTreeNodeEventArgs)
        Dim nodeFont As Font = e.Node.NodeFont
        ' NodeFont is Nothing unless set per node, so the tree's font is used instead.
        If nodeFont Is Nothing Then
            nodeFont = e.Node.TreeView.Font
        End If
        ' State is a flag set, so this test and the Hot test below need an exact match. A node
        ' that is hot and also selected or focused falls to default drawing. Only a plain hover
        ' draws red text at the node's location.
        If e.State = TreeNodeStates.Default Then
            e.DrawDefault = True
        ElseIf e.State = TreeNodeStates.Hot Then
            e.Graphics.DrawString(e.Node.Text, nodeFont, New SolidBrush(Color.Red), e.Bounds.Location)
        Else
            e.DrawDefault = True
        End If
        Return
    End Sub

    Private Sub SelectTextSpanAtMouse(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim charindex As Integer = GetFifthTextBox().GetCharIndexFromPosition(e.Location)
        ' Finds the first closing marker at or after the clicked character, then the last opening
        ' marker up to and including it. For example, a click at 5 with the marker 3 further on
        ' gives nextIndex 8. An opening marker at 2 then selects from 2 with length 7, which
        ' includes the character at nextIndex.
        Dim nextIndex As Integer = GetFifthTextBox().Text.Substring(charindex).IndexOf(StringTable.GetString(305089509)), lastIndex As Integer
        nextIndex += charindex
        lastIndex = GetFifthTextBox().Text.Substring(0, nextIndex + 1).LastIndexOf(StringTable.GetString(305089517))
        If lastIndex < 0 OrElse nextIndex < 0 Then Exit Sub
        ' The click has to fall between the opening and closing marker; otherwise the selection is
        ' left unchanged.
        If charindex < lastIndex OrElse nextIndex < charindex Then Exit Sub
        GetFifthTextBox().SelectionStart = lastIndex
        GetFifthTextBox().SelectionLength = nextIndex - lastIndex + 1
    End Sub

    Private Sub ShowSelectedNodeText(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)
        GetSixthTextBox().Text = e.Node.Text
    End Sub

    Private Sub ShowNodeContextMenu(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs)

        If e.Button = MouseButtons.Right Then

            ' TreeView does not move the selection on right-click, so the node is selected here.
            ' The same node is stored in Tag for the menu item handlers.
            CType(sender, TreeView).SelectedNode = e.Node
            GetNodeContextMenu().Tag = e.Node
            GetDeleteNodeMenuItem().Tag = e.Node

            If sender Is GetTreeView1() Then
            ElseIf sender Is GetGroupTreeView() Then
                ' Only root nodes of the group tree can open their collected page.
                GetGoToCollectedPageMenuItem().Enabled = e.Node.Parent Is Nothing

            End If

        End If

    End Sub

    ''' <summary>
    ''' Clearing Tag on close means the next opening has no node unless a right-click sets one
    ''' again. Delete is then disabled by the last line of ConfigureContextMenuOpening.
    ''' </summary>
    Private Sub ResetContextMenuState(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripDropDownClosedEventArgs)
        GetGoToCollectedPageMenuItem().Enabled = False
        GetNodeContextMenu().Tag = Nothing
    End Sub

    Private Sub ConfigureContextMenuOpening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs)

        If GetNodeContextMenu().SourceControl Is GetTreeView1() Then
            GetMoveUpMenuItem().Visible = True
            GetSecondMenuItem().Visible = True
            If Not GetNodeContextMenu().Tag Is Nothing Then
                ' The named node with no children has nothing to act on.
                If CType(GetNodeContextMenu().Tag, TreeNode).Name = StringTable.GetString(305089381) AndAlso CType(GetNodeContextMenu().Tag, TreeNode).Nodes.Count = 0 Then
                    GetSecondMenuItem().Enabled = False : GetSecondMenuItem().Tag = Nothing
                Else
                    ' Enabled for the named node itself or for a direct child of a parent whose
                    ' Text equals that value. The node is passed on through the item's Tag only
                    ' when enabled.
                    GetSecondMenuItem().Enabled = (CType(GetNodeContextMenu().Tag, TreeNode).Name = StringTable.GetString(305089381)) OrElse CType(GetNodeContextMenu().Tag, TreeNode).Parent IsNot Nothing AndAlso CType(GetNodeContextMenu().Tag, TreeNode).Parent.Text = StringTable.GetString(305089381)
                    If GetSecondMenuItem().Enabled Then
                        GetSecondMenuItem().Tag = GetNodeContextMenu().Tag

                    End If
                End If
            Else
                GetSecondMenuItem().Enabled = False : GetSecondMenuItem().Tag = Nothing

            End If

            GetFirstSeparator().Visible = True : GetDeleteNodeMenuItem().Visible = True
            GetSortUpMenuItem().Visible = False : GetSortDownMenuItem().Visible = False
            GetGoToCollectedPageMenuItem().Visible = False

        ElseIf GetNodeContextMenu().SourceControl Is GetGroupTreeView() Then
            GetMoveUpMenuItem().Visible = False
            GetSecondMenuItem().Visible = False : GetSecondMenuItem().Tag = Nothing
            GetFirstSeparator().Visible = False : GetDeleteNodeMenuItem().Visible = True
            GetSortUpMenuItem().Visible = True : GetSortDownMenuItem().Visible = True
            GetGoToCollectedPageMenuItem().Visible = True
        End If
        GetDeleteNodeMenuItem().Enabled = Not (GetNodeContextMenu().Tag Is Nothing)
    End Sub

    ''' <summary>
    ''' The four buttons act as one exclusive group: the sender's peers are unchecked, then the
    ''' sender itself is checked. The sender must be a ToolStripButton for the final cast.
    ''' </summary>
    Private Sub HandleToolStripButtonChecked(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If sender Is GetToolStripButtonOne() Then
            GetToolStripButtonTwo().Checked = False
            GetToolStripButtonThree().Checked = False
            GetToolStripButtonFour().Checked = False
            GetToolOptionsPanel().Enabled = True
            GetLabelFour().Text = StringTable.GetString(305115421)
            GetPanelTwo().Enabled = False
        ElseIf sender Is GetToolStripButtonTwo() Then
            GetToolStripButtonOne().Checked = False
            GetToolStripButtonThree().Checked = False
            GetToolStripButtonFour().Checked = False
            GetToolOptionsPanel().Enabled = True
            GetLabelFour().Text = StringTable.GetString(305115421)
            GetPanelTwo().Enabled = True
        ElseIf sender Is GetToolStripButtonThree() Then
            GetToolStripButtonOne().Checked = False
            GetToolStripButtonTwo().Checked = False
            GetToolStripButtonFour().Checked = False
            GetToolOptionsPanel().Enabled = True
            GetLabelFour().Text = StringTable.GetString(305115421)
            GetPanelTwo().Enabled = True
        ElseIf sender Is GetToolStripButtonFour() Then
            GetToolStripButtonOne().Checked = False
            GetToolStripButtonTwo().Checked = False
            GetToolStripButtonThree().Checked = False
            GetToolOptionsPanel().Enabled = False
            GetLabelFour().Text = StringTable.GetString(305112321)
            GetPanelTwo().Enabled = True
        End If
        CType(sender, ToolStripButton).Checked = True
    End Sub

    Private Sub UpdateNodePathLabel(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)
        ' Roots and the named node show nothing, and direct children of the named node show their
        ' own name. Deeper nodes show parent name, separator and own name, so at most two levels
        ' appear.
        If e.Node.Parent Is Nothing OrElse e.Node.Name = StringTable.GetString(305087306) Then
            GetNodePathLabel().Text = String.Empty
        Else
            If e.Node.Parent.Name = StringTable.GetString(305087306) Then
                GetNodePathLabel().Text = e.Node.Name
            Else

                GetNodePathLabel().Text = e.Node.Parent.Name & StringTable.GetString(305094370) & e.Node.Name
            End If
        End If
    End Sub
End Class
