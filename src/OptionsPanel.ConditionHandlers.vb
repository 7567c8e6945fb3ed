' Handles the options panel's interface logic. It keeps a checkable tree's exclusive-node, parent
' and child states consistent, keeps lower/upper spinner pairs in order, and enables inputs when
' their checkboxes are ticked. It also reads checked tree nodes back as separator-joined strings.
' Setting control values raises further events: the tree handler uses the shared
' _suppressCheckEvents flag to ignore its own edits, while each range handler's condition turns
' false after one adjustment. The reset methods restore checkbox panels and credit picture boxes,
' whose Tag holds the image index used for ImagePickerComboBox lookups, and the point and FTP
' handlers keep dependent controls and a preview label in step with input.
Partial Public NotInheritable Class OptionsPanel
    Inherits UserControl

    ''' <summary>
    ''' Set around every programmatic Checked change in HandleTreeAfterCheck. While it is True the
    ''' handler returns at once, so its own edits to other nodes do not start another round of
    ''' cascading.
    ''' </summary>
    Private _suppressCheckEvents As Boolean

    ''' <summary>
    ''' Walks the collection depth-first and assigns isChecked to every node at every level except
    ''' excludedNode. The excluded node keeps its state, but its descendants are still visited and
    ''' changed. Example: excluding a parent P with children A and B, with isChecked True, leaves P
    ''' as it is and checks A and B.
    ''' </summary>
    Public Sub SetCheckedRecursive(ByVal nodes As System.Windows.Forms.TreeNodeCollection, ByVal isChecked As Boolean, ByVal excludedNode As System.Windows.Forms.TreeNode)
        Dim index As Integer = 0
        While index <= nodes.Count - 1
            If nodes(index) IsNot excludedNode Then
                nodes(index).Checked = isChecked
            End If
            If nodes(index).Nodes.Count > 0 Then
                Me.SetCheckedRecursive(nodes(index).Nodes, isChecked, excludedNode)
            End If
            index += 1
        End While
    End Sub

    ''' <summary>
    ''' Reacts to a check change with one level of cascading. The node named by
    ''' StringTable.GetString(305094166) is exclusive: checking it unchecks the other top-level
    ''' nodes, and checking any other node unchecks it. Checking a normal node also checks its
    ''' direct children and, if all its siblings are now checked, its parent. Unchecking a normal
    ''' node unchecks its parent and its direct children. Unchecking the exclusive node changes
    ''' nothing else.
    ''' </summary>
    Private Sub HandleTreeAfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)
        ' Returns when the event came from this handler's own assignment, so cascades stop after
        ' one step: a parent checked here does not go on to update its own parent.
        If _suppressCheckEvents Then
            Exit Sub
        End If
        If e.Node.Name = StringTable.GetString(305094166) AndAlso e.Node.Checked = True Then '更新选中项
            ' Only the root collection is scanned, so children of the other top-level nodes keep
            ' their state.
            For Each node As TreeNode In Me.taobaoSiteRegionTreeView.Nodes
                If node.Name <> StringTable.GetString(305094166) Then
                    _suppressCheckEvents = True
                    node.Checked = False
                    _suppressCheckEvents = False
                End If
            Next
        ElseIf e.Node.Name <> StringTable.GetString(305094166) AndAlso e.Node.Checked = True Then
            _suppressCheckEvents = True
            ' Looked up by key among the top-level nodes, so the exclusive node must sit at the
            ' root for this lookup to find it.
            Me.taobaoSiteRegionTreeView.Nodes(StringTable.GetString(305094166)).Checked = False
            _suppressCheckEvents = False

            ' Only direct children are checked. Grandchildren are not reached, because the
            ' children's own AfterCheck runs are suppressed.
            If e.Node.Nodes.Count > 0 Then
                For Each node As TreeNode In e.Node.Nodes
                    _suppressCheckEvents = True
                    node.Checked = True
                    _suppressCheckEvents = False
                Next
            End If
            ' Roll-up check: any unchecked sibling ends the handler. Example: with siblings A and
            ' B already checked and C just checked, the loop finds all three checked and the
            ' parent is checked.
            If Not e.Node.Parent Is Nothing Then
                For index As Integer = 0 To e.Node.Parent.Nodes.Count - 1
                    If Not e.Node.Parent.Nodes(index).Checked Then
                        Exit Sub
                    End If
                Next
                _suppressCheckEvents = True
                e.Node.Parent.Checked = True
                _suppressCheckEvents = False
            End If

        ElseIf e.Node.Name <> StringTable.GetString(305094166) AndAlso Not e.Node.Checked Then
            ' A parent does not stay checked once the user unchecks one of its children. Only the
            ' immediate parent is cleared, not higher ancestors.
            If Not e.Node.Parent Is Nothing Then
                _suppressCheckEvents = True
                e.Node.Parent.Checked = False
                _suppressCheckEvents = False
            End If
            If e.Node.Nodes.Count > 0 Then
                For Each node As TreeNode In e.Node.Nodes
                    _suppressCheckEvents = True
                    node.Checked = False
                    _suppressCheckEvents = False
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lower spinner of a range pair: when the range is active and the new lower value exceeds the
    ''' upper, the upper is raised to match. Example: lower 5 with upper 3 sets upper to 5. That
    ''' assignment fires the upper handler, whose test upper &lt; lower is now false, so the pair
    ''' settles after one step.
    ''' </summary>
    Private Sub OnTaobaoSiteCommissionLowerChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me.commissionRateCheckBox.Checked AndAlso Me.taobaoSiteCommissionUpperNumericUpDown.Value < Me.taobaoSiteCommissionLowerNumericUpDown.Value Then
            Me.taobaoSiteCommissionUpperNumericUpDown.Value = Me.taobaoSiteCommissionLowerNumericUpDown.Value
        End If
    End Sub

    ''' <summary>
    ''' Mirror of the lower handler: an upper value below the lower pulls the lower down, e.g. upper
    ''' 2 with lower 4 sets lower to 2. While the range checkbox is unchecked, either spinner may be
    ''' left out of order.
    ''' </summary>
    Private Sub OnTaobaoSiteCommissionUpperChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me.commissionRateCheckBox.Checked AndAlso Me.taobaoSiteCommissionUpperNumericUpDown.Value < Me.taobaoSiteCommissionLowerNumericUpDown.Value Then
            Me.taobaoSiteCommissionLowerNumericUpDown.Value = Me.taobaoSiteCommissionUpperNumericUpDown.Value
        End If
    End Sub

    ''' <summary>
    ''' The promotion, price and deal pairs follow the commission pattern, each gated by its own
    ''' checkbox.
    ''' </summary>
    Private Sub OnTaobaoSitePromotionLowerChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me.thirtyDayPromotionCheckBox.Checked AndAlso Me.taobaoSitePromotionUpperNumericUpDown.Value < Me.taobaoSitePromotionLowerNumericUpDown.Value Then
            Me.taobaoSitePromotionUpperNumericUpDown.Value = Me.taobaoSitePromotionLowerNumericUpDown.Value
        End If
    End Sub

    Private Sub OnTaobaoSitePromotionUpperChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me.thirtyDayPromotionCheckBox.Checked AndAlso Me.taobaoSitePromotionUpperNumericUpDown.Value < Me.taobaoSitePromotionLowerNumericUpDown.Value Then
            Me.taobaoSitePromotionLowerNumericUpDown.Value = Me.taobaoSitePromotionUpperNumericUpDown.Value
        End If
    End Sub

    Private Sub OnTaobaoSitePriceLowerChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me.taobaoSitePriceRangeCheckBox.Checked AndAlso Me.taobaoSitePriceUpperNumericUpDown.Value < Me.taobaoSitePriceLowerNumericUpDown.Value Then
            Me.taobaoSitePriceUpperNumericUpDown.Value = Me.taobaoSitePriceLowerNumericUpDown.Value
        End If
    End Sub

    Private Sub OnTaobaoSitePriceUpperChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me.taobaoSitePriceRangeCheckBox.Checked AndAlso Me.taobaoSitePriceUpperNumericUpDown.Value < Me.taobaoSitePriceLowerNumericUpDown.Value Then
            Me.taobaoSitePriceLowerNumericUpDown.Value = Me.taobaoSitePriceUpperNumericUpDown.Value
        End If
    End Sub

    Private Sub OnTaobaoSiteDealLowerChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me.totalDealCheckBox.Checked AndAlso Me.taobaoSiteDealUpperNumericUpDown.Value < Me.taobaoSiteDealLowerNumericUpDown.Value Then
            Me.taobaoSiteDealUpperNumericUpDown.Value = Me.taobaoSiteDealLowerNumericUpDown.Value
        End If
    End Sub

    Private Sub OnTaobaoSiteDealUpperChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me.totalDealCheckBox.Checked AndAlso Me.taobaoSiteDealUpperNumericUpDown.Value < Me.taobaoSiteDealLowerNumericUpDown.Value Then
            Me.taobaoSiteDealLowerNumericUpDown.Value = Me.taobaoSiteDealUpperNumericUpDown.Value
        End If
    End Sub

    ''' <summary>
    ''' Tags 0 and 19 are indices into ImagePickerComboBox.Items, so a non-empty list needs at least
    ''' 20 items. When the list is empty, the tags are still reset but the images stay unchanged.
    ''' </summary>
    Private Sub ResetTaobaoSiteCreditPictures(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The reset happens only in the unchecked state; checking the box leaves the chosen
        ' pictures in place.
        If Not Me.creditRangeCheckBox.Checked Then
            Me.taobaoSiteCreditLowerPictureBox.Tag = 0
            Me.taobaoSiteCreditUpperPictureBox.Tag = 19
            If Me.ImagePickerComboBox.Items.Count > 0 Then
                Me.taobaoSiteCreditLowerPictureBox.Image = CType(Me.ImagePickerComboBox.Items(CType(Me.taobaoSiteCreditLowerPictureBox.Tag, Integer)), Image)
                Me.taobaoSiteCreditUpperPictureBox.Image = CType(Me.ImagePickerComboBox.Items(CType(Me.taobaoSiteCreditUpperPictureBox.Tag, Integer)), Image)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each dependent input's Enabled state follows its checkbox directly. The range handlers test
    ''' the same checkboxes, so pairs that are disabled are also not reordered.
    ''' </summary>
    Private Sub OnCollectPageCountCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.taobaoSitePageCountNumericUpDown.Enabled = Me.collectPageCountCheckBox.Checked
    End Sub

    Private Sub OnCommissionRateCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.taobaoSiteCommissionLowerNumericUpDown.Enabled = Me.commissionRateCheckBox.Checked
        Me.taobaoSiteCommissionUpperNumericUpDown.Enabled = Me.commissionRateCheckBox.Checked
    End Sub

    Private Sub OnThirtyDayPromotionCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.taobaoSitePromotionLowerNumericUpDown.Enabled = Me.thirtyDayPromotionCheckBox.Checked
        Me.taobaoSitePromotionUpperNumericUpDown.Enabled = Me.thirtyDayPromotionCheckBox.Checked
    End Sub

    Private Sub OnTaobaoSitePriceRangeCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.taobaoSitePriceLowerNumericUpDown.Enabled = Me.taobaoSitePriceRangeCheckBox.Checked
        Me.taobaoSitePriceUpperNumericUpDown.Enabled = Me.taobaoSitePriceRangeCheckBox.Checked
    End Sub

    Private Sub OnTotalDealCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.taobaoSiteDealLowerNumericUpDown.Enabled = Me.totalDealCheckBox.Checked
        Me.taobaoSiteDealUpperNumericUpDown.Enabled = Me.totalDealCheckBox.Checked
    End Sub

    ''' <summary>
    ''' Gathers checked nodes as two parallel strings: names are returned and texts go out through
    ''' checkedTexts, both joined with StringTable.GetString(305089496). A checked node contributes
    ''' only itself, not its descendants, and an unchecked node with children contributes whatever
    ''' its subtree yields. Example: an unchecked P with checked child X and unchecked child Y
    ''' yields X's name and X's text.
    ''' </summary>
    Public Function CollectCheckedNames(ByVal nodes As System.Windows.Forms.TreeNodeCollection, ByRef checkedTexts As String) As String
        Dim names As List(Of String) = New List(Of String)
        Dim texts As List(Of String) = New List(Of String)
        Dim index As Integer = 0
        While index <= nodes.Count - 1
            ' Empty branch: nodes with either of these two names are neither added nor searched,
            ' so their whole subtree is skipped.
            If nodes(index).Name = StringTable.GetString(305102144) OrElse nodes(index).Name = StringTable.GetString(305078761) Then
            ElseIf nodes(index).Checked Then
                names.Add(nodes(index).Name)
                texts.Add(nodes(index).Text)
            ElseIf nodes(index).Nodes.Count > 0 Then
                Dim childNames As List(Of String) = New List(Of String)
                Dim childTexts As List(Of String) = New List(Of String)

                Dim childTextList As String = String.Empty
                ' The subtree's results come back as joined strings and are split on commas, so
                ' names and texts from below are added element by element in matching order.
                Dim childNameList As String = Me.CollectCheckedNames(nodes(index).Nodes, childTextList)
                If Not childNameList Is Nothing Then
                    childNames.AddRange(childNameList.Split(","c))
                    childTexts.AddRange(childTextList.Split(","c))
                End If
                If Not childNames Is Nothing AndAlso childNames.Count > 0 Then
                    names.AddRange(childNames.ToArray())
                    texts.AddRange(childTexts.ToArray())
                End If
            End If
            index += 1
        End While
        ' Names and texts are added in the same steps, so the n-th name matches the n-th text.
        checkedTexts = Join(texts.ToArray(), StringTable.GetString(305089496))
        Return Join(names.ToArray(), StringTable.GetString(305089496))
    End Function

    ''' <summary>
    ''' Single-list form of CollectCheckedNames: returns either the Name or the Text of each checked
    ''' node, skips the exclusive node used by HandleTreeAfterCheck, and searches under unchecked
    ''' parents. Recursive calls pass False, so values from below the top level are Texts even when
    ''' useNames is True.
    ''' </summary>
    Public Function GetCheckedNodeValues(ByVal nodes As System.Windows.Forms.TreeNodeCollection, ByVal useNames As Boolean) As String
        Dim values As List(Of String) = New List(Of String)
        Dim index As Integer = 0
        While index <= nodes.Count - 1
            If nodes(index).Name = StringTable.GetString(305094166) Then
            ElseIf nodes(index).Checked Then
                ' IIf evaluates both Name and Text before choosing, and its Object result is
                ' converted to String on Add.
                values.Add(IIf(useNames, nodes(index).Name, nodes(index).Text))
            ElseIf nodes(index).Nodes.Count > 0 Then
                Dim childValues As List(Of String) = New List(Of String)
                Dim childValueList As String = Me.GetCheckedNodeValues(nodes(index).Nodes, False)
                If Not childValueList Is Nothing Then
                    childValues.AddRange(childValueList.Split(","c))
                End If
                If childValues.Count > 0 Then
                    values.AddRange(childValues.ToArray())
                End If
            End If
            index += 1
        End While
        Return Join(values.ToArray(), StringTable.GetString(305089496))
    End Function

    ''' <summary>
    ''' Unchecks only CheckBoxes that are direct children of Panel2; boxes nested in other
    ''' containers there are not reached. The credit pictures get tags 0 and 19, the same values
    ''' ResetTaobaoSiteCreditPictures uses. Their images come from ResourceStrings rather than
    ''' ImagePickerComboBox, so this also runs when the picker is empty.
    ''' </summary>
    Public Sub ResetTaobaoSiteOptions()
        For Each item As Control In Me.taobaoSiteSplitContainer.Panel2.Controls
            If TypeOf item Is CheckBox Then
                CType(item, CheckBox).Checked = False
            End If
        Next
        Me.taobaoSiteCreditLowerPictureBox.Tag = 0
        Me.taobaoSiteCreditUpperPictureBox.Tag = 19

        Me.taobaoSiteCreditLowerPictureBox.Image = CType(ResourceStrings.dx(), Image)
        Me.taobaoSiteCreditUpperPictureBox.Image = CType(ResourceStrings.dw(), Image)
    End Sub

    Private Sub TogglePidPanels(ByVal sender As Object, ByVal e As System.EventArgs)
        ' After this runs, exactly one of the two panels is visible.
        If Me.taoDianJinUserPidCheckBox.Checked Then
            Me.pidInputPanel.Visible = True
            Me.pidHelpPanel.Visible = False
        Else
            Me.pidInputPanel.Visible = False
            Me.pidHelpPanel.Visible = True
        End If
    End Sub

    Private Sub TogglePointInputs(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me.UsePointCheckBox.Checked Then
            Me.PointXUpDown.Enabled = True
            Me.PointYUpDown.Enabled = True
            Me.FetchPointsButton.Enabled = True
            Me.PointListComboBox.Enabled = True
        Else
            Me.PointXUpDown.Enabled = False
            Me.PointYUpDown.Enabled = False
            Me.FetchPointsButton.Enabled = False
            Me.PointListComboBox.Enabled = False
            ' Clearing the items and the Tag together keeps the combo list and the List(Of Point)
            ' in Tag in step. LoadPointIntoFields checks Tag for Nothing before indexing.
            Me.PointListComboBox.Items.Clear()
            Me.PointListComboBox.Tag = Nothing
        End If
    End Sub

    ''' <summary>
    ''' PointListComboBox.Tag holds a List(Of Point) parallel to the combo items, so the selected
    ''' index picks the matching point. This requires a selected index that lies within that list.
    ''' </summary>
    Private Sub LoadPointIntoFields(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not Me.PointListComboBox.Tag Is Nothing Then
            Dim points As List(Of Point) = CType(Me.PointListComboBox.Tag, List(Of Point))
            Dim selectedPoint As Point = points(Me.PointListComboBox.SelectedIndex)
            ' The point's integer coordinates widen to Decimal, and each must lie within its
            ' spinner's Minimum and Maximum for NumericUpDown to accept it.
            Me.PointXUpDown.Value = selectedPoint.X
            Me.PointYUpDown.Value = selectedPoint.Y
        End If
    End Sub

    ''' <summary>
    ''' The shop commission, product count and cumulative promotion pairs use the same lower/upper
    ''' pattern as the site handlers, gated by the shop checkboxes.
    ''' </summary>
    Private Sub OnShopCommissionLowerChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me.shopCommissionRateCheckBox.Checked AndAlso Me.shopCommissionUpperNumericUpDown.Value < Me.shopCommissionLowerNumericUpDown.Value Then
            Me.shopCommissionUpperNumericUpDown.Value = Me.shopCommissionLowerNumericUpDown.Value
        End If
    End Sub

    Private Sub OnShopCommissionUpperChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me.shopCommissionRateCheckBox.Checked AndAlso Me.shopCommissionUpperNumericUpDown.Value < Me.shopCommissionLowerNumericUpDown.Value Then
            Me.shopCommissionLowerNumericUpDown.Value = Me.shopCommissionUpperNumericUpDown.Value
        End If
    End Sub

    Private Sub OnShopProductCountLowerChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me.shopProductCountCheckBox.Checked AndAlso Me.shopProductCountUpperNumericUpDown.Value < Me.shopProductCountLowerNumericUpDown.Value Then
            Me.shopProductCountUpperNumericUpDown.Value = Me.shopProductCountLowerNumericUpDown.Value
        End If
    End Sub

    Private Sub OnShopProductCountUpperChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me.shopProductCountCheckBox.Checked AndAlso Me.shopProductCountUpperNumericUpDown.Value < Me.shopProductCountLowerNumericUpDown.Value Then
            Me.shopProductCountLowerNumericUpDown.Value = Me.shopProductCountUpperNumericUpDown.Value
        End If
    End Sub

    Private Sub OnShopCumulativePromotionLowerChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me.shopCumulativePromotionCheckBox.Checked AndAlso Me.shopCumulativePromotionUpperNumericUpDown.Value < Me.shopCumulativePromotionLowerNumericUpDown.Value Then
            Me.shopCumulativePromotionUpperNumericUpDown.Value = Me.shopCumulativePromotionLowerNumericUpDown.Value
        End If
    End Sub

    Private Sub OnShopCumulativePromotionUpperChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me.shopCumulativePromotionCheckBox.Checked AndAlso Me.shopCumulativePromotionUpperNumericUpDown.Value < Me.shopCumulativePromotionLowerNumericUpDown.Value Then
            Me.shopCumulativePromotionLowerNumericUpDown.Value = Me.shopCumulativePromotionUpperNumericUpDown.Value
        End If
    End Sub

    ''' <summary>
    ''' Shop counterpart of ResetTaobaoSiteCreditPictures, with the same 0 and 19 tags and the same
    ''' picker lookup.
    ''' </summary>
    Private Sub ResetTaobaoShopCreditPictures(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not Me.shopCreditRangeCheckBox.Checked Then
            Me.taobaoShopCreditLowerPictureBox.Tag = 0
            Me.taobaoShopCreditUpperPictureBox.Tag = 19
            If Me.ImagePickerComboBox.Items.Count > 0 Then
                Me.taobaoShopCreditLowerPictureBox.Image = CType(Me.ImagePickerComboBox.Items(CType(Me.taobaoShopCreditLowerPictureBox.Tag, Integer)), Image)
                Me.taobaoShopCreditUpperPictureBox.Image = CType(Me.ImagePickerComboBox.Items(CType(Me.taobaoShopCreditUpperPictureBox.Tag, Integer)), Image)
            End If
        End If
    End Sub

    Private Sub OnShopPageCountCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.shopPageCountNumericUpDown.Enabled = Me.shopPageCountCheckBox.Checked
    End Sub

    Private Sub OnShopCommissionRateCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.shopCommissionLowerNumericUpDown.Enabled = Me.shopCommissionRateCheckBox.Checked
        Me.shopCommissionUpperNumericUpDown.Enabled = Me.shopCommissionRateCheckBox.Checked
    End Sub

    Private Sub OnShopProductCountCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.shopProductCountLowerNumericUpDown.Enabled = Me.shopProductCountCheckBox.Checked
        Me.shopProductCountUpperNumericUpDown.Enabled = Me.shopProductCountCheckBox.Checked
    End Sub

    Private Sub OnShopCumulativePromotionCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.shopCumulativePromotionLowerNumericUpDown.Enabled = Me.shopCumulativePromotionCheckBox.Checked
        Me.shopCumulativePromotionUpperNumericUpDown.Enabled = Me.shopCumulativePromotionCheckBox.Checked
    End Sub

    ''' <summary>
    ''' Shop counterpart of ResetTaobaoSiteOptions, with the same direct-children-only uncheck and
    ''' the same default tags and resource images.
    ''' </summary>
    Public Sub ResetTaobaoShopOptions()
        For Each item As Control In Me.taobaoShopSplitContainer.Panel2.Controls
            If TypeOf item Is CheckBox Then
                CType(item, CheckBox).Checked = False
            End If
        Next
        Me.taobaoShopCreditLowerPictureBox.Tag = 0
        Me.taobaoShopCreditUpperPictureBox.Tag = 19

        Me.taobaoShopCreditLowerPictureBox.Image = CType(ResourceStrings.dx(), Image)
        Me.taobaoShopCreditUpperPictureBox.Image = CType(ResourceStrings.dw(), Image)
    End Sub

    ''' <summary>
    ''' Each of these handlers enables the two spinners it names whenever its checkbox is checked.
    ''' </summary>
    Private Sub OnAddInternalLinkCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.priceLowerLimitNumericUpDown.Enabled = Me.AddInternalLinkCheckBox.Checked
        Me.ClickCountUpperNumericUpDown.Enabled = Me.AddInternalLinkCheckBox.Checked
    End Sub

    Private Sub OnAddTagCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.endPageNumericUpDown.Enabled = Me.AddTagCheckBox.Checked
        Me.ClickCountLowerNumericUpDown.Enabled = Me.AddTagCheckBox.Checked
    End Sub

    Private Sub OnThumbnailCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.startPageNumericUpDown.Enabled = Me.ThumbnailCheckBox.Checked
        Me.watermarkOpacityNumericUpDown.Enabled = Me.ThumbnailCheckBox.Checked
    End Sub

    Private Sub OnImageWatermarkCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' FavoriteCountUpperNumericUpDown is also set by OnResizeImageCheckedChanged, so its
        ' Enabled state follows whichever of the two boxes changed last.
        Me.FavoriteCountUpperNumericUpDown.Enabled = Me.ImageWatermarkCheckBox.Checked
        Me.FtpPortNumericUpDown.Enabled = Me.ImageWatermarkCheckBox.Checked
    End Sub

    Private Sub OnResizeImageCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.favoriteCountLowerNumericUpDown.Enabled = Me.ResizeImageCheckBox.Checked
        Me.FavoriteCountUpperNumericUpDown.Enabled = Me.ResizeImageCheckBox.Checked
    End Sub

    Private Sub OnContentTemplateNameChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Any non-empty name enables saving, including one made only of spaces, since the length
        ' is taken without trimming.
        Me.ContentSaveButton.Enabled = Me._contentTemplateNameTextBox.Text.Length > 0
    End Sub

    ''' <summary>
    ''' The sender decides which side moves. With the upper click count at 10, raising the lower
    ''' to 12 pushes the upper to 12. Lowering the upper to 8 with the lower at 10 pulls the lower to 8.
    ''' </summary>
    Private Sub ClampClickCountRange(ByVal sender As Object, ByVal e As System.EventArgs)
        If Object.Equals(sender, Me.ClickCountLowerNumericUpDown) AndAlso Me.ClickCountLowerNumericUpDown.Value > Me.ClickCountUpperNumericUpDown.Value Then
            Me.ClickCountUpperNumericUpDown.Value = Me.ClickCountLowerNumericUpDown.Value
        ElseIf Object.Equals(sender, Me.ClickCountUpperNumericUpDown) AndAlso Me.ClickCountUpperNumericUpDown.Value < Me.ClickCountLowerNumericUpDown.Value Then
            Me.ClickCountLowerNumericUpDown.Value = Me.ClickCountUpperNumericUpDown.Value
        End If
    End Sub

    ''' <summary>
    ''' Uses the same sender-based rule as ClampClickCountRange. Unlike the checkbox-gated pairs, it
    ''' applies whether or not any checkbox is ticked. Example: the lower spinner moving to 7 over
    ''' an upper of 5 sets the upper to 7.
    ''' </summary>
    Private Sub ClampFavoriteCountRange(ByVal sender As Object, ByVal e As System.EventArgs)
        If Object.Equals(sender, Me.favoriteCountLowerNumericUpDown) AndAlso Me.favoriteCountLowerNumericUpDown.Value > Me.FavoriteCountUpperNumericUpDown.Value Then
            Me.FavoriteCountUpperNumericUpDown.Value = Me.favoriteCountLowerNumericUpDown.Value
        ElseIf Object.Equals(sender, Me.FavoriteCountUpperNumericUpDown) AndAlso Me.FavoriteCountUpperNumericUpDown.Value < Me.favoriteCountLowerNumericUpDown.Value Then
            Me.favoriteCountLowerNumericUpDown.Value = Me.FavoriteCountUpperNumericUpDown.Value
        End If
    End Sub

    Private Sub UpdateButtonEnabledFromTextBoxes(ByVal sender As Object, ByVal e As System.EventArgs)
        ' All three boxes must hold non-blank text after trimming, matching the trimmed values
        ' that ReplaceTextInTarget uses. This keeps the button off whenever the search text would
        ' be empty, which String.Replace rejects.
        Me.replaceCharactersButton.Enabled = Me.tagReplaceFromTextBox.Text.Trim.Length > 0 AndAlso Me.tagReplaceWithTextBox.Text.Trim().Length > 0 AndAlso Me._tagLabelSettingsTextBox.Text.Trim().Length > 0
    End Sub

    Private Sub ReplaceTextInTarget(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Replaces every case-sensitive occurrence of the trimmed search text with the trimmed
        ' replacement. Example: "a-b-a" with search "a" and replacement "c" becomes "c-b-c".
        Me._tagLabelSettingsTextBox.Text = Me._tagLabelSettingsTextBox.Text.Replace(Me.tagReplaceFromTextBox.Text.Trim(), Me.tagReplaceWithTextBox.Text.Trim())
    End Sub

    ''' <summary>
    ''' A right-click resets whichever NumericUpDown raised the event to zero. The sender must be a
    ''' NumericUpDown, and zero must lie within its Minimum and Maximum for the assignment to
    ''' succeed.
    ''' </summary>
    Private Sub ResetSpinOnRightClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Right Then
            CType(sender, NumericUpDown).Value = 0
        End If
    End Sub

    ''' <summary>
    ''' Builds a preview of the FTP location from the server, port and folder, but only once the
    ''' trimmed server text is longer than six characters; otherwise the label is left as it was.
    ''' </summary>
    Private Sub ShowFtpDirectory(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Trimmed length over six guarantees the untrimmed text has at least six characters for
        ' the Substring(0, 6) that builds the prefix.
        If Me.FtpServerTextBox.Text.Trim().Length > 6 Then
            Dim suffixTag As String = String.Empty
            If Not Me.ftpServerFolderTextBox.Tag Is Nothing Then
                suffixTag = Me.ftpServerFolderTextBox.Tag.ToString()
            End If
            ' The prefix is added only when the first six characters are not already that prefix.
            ' A non-blank suffix gets the separator only if it does not already start with it. A
            ' blank suffix is replaced by the ftpServerFolderTextBox Tag text, or by nothing when Tag is
            ' Nothing.
            Me.ftpDirectoryLabel.Text = StringTable.GetString(305107178) & IIf(Me.FtpServerTextBox.Text.Substring(0, 6) <> StringTable.GetString(305075334), StringTable.GetString(305075334), String.Empty) & Me.FtpServerTextBox.Text & StringTable.GetString(305075353) & Me.FtpPortNumericUpDown.Value & IIf(Me.ftpServerFolderTextBox.Text.Trim.Length > 0, IIf(Me.ftpServerFolderTextBox.Text.Length > 0 AndAlso Me.ftpServerFolderTextBox.Text.Substring(0, 1) = StringTable.GetString(305088049), String.Empty, StringTable.GetString(305088049)) & Me.ftpServerFolderTextBox.Text, suffixTag)
        End If
    End Sub

End Class
