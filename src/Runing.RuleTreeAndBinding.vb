' Manages rule data across several linked tree views: it deletes rule entries and their links,
' binds the rule catalog to a chosen database and runs it, and reorders the catalog by drag and
' drop. The SourceCatalog being edited lives in pendingImportDataTreeView.Tag, the CatalogBinding
' in sqlStatementTreeView.Tag, and each loopStorageTreeView node carries its CatalogNode in Tag.
' Deletions change the catalog first and then rebuild loopStorageTreeView and sqlStatementTreeView
' from catalog.Nodes through FillTree. A drop works the other way: it reorders
' loopStorageTreeView, rebuilds catalog.Nodes from that tree, and then refreshes
' sqlStatementTreeView.
Partial Public Module Runing

#Region "规则操作"
    ''' <summary>
    ''' 删除所选节点的规则数据
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub DeleteTreeSelection(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The node comes from the context menu's Tag, which holds the node the menu was opened on;
        ' with none there is nothing to delete.
        Dim node As TreeNode = GetTaskManageGroup.advancedUploadEditContextMenuStrip.Tag
        If node Is Nothing Then Return
        ' pendingImportDataTreeView.Tag holds the catalog being edited.
        Dim catalog As SourceCatalog = GetTaskManageGroup.pendingImportDataTreeView.Tag
        ' pendingImportDataTreeView holds rule fields grouped under root nodes, while
        ' myDatabaseTreeView holds link nodes whose names start with the rule kind before the
        ' first ".".
        If node.TreeView Is GetTaskManageGroup.pendingImportDataTreeView Then
            '根节点则删除其下所有的规则数据
            If node.Parent Is Nothing Then
                ' Cancel returns before anything changes, and the other views are not rebuilt.
                If MessageBox.Show(StringTable.GetString(305084956) & node.Name & StringTable.GetString(305085415), "提示", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.Cancel Then
                    Return
                Else
                    ' A root with any other name changes nothing here, but the two views below are
                    ' still rebuilt.
                    Select Case node.Name
                        Case "采集内容"
                            ' Each primary field is looked up by name among the root's children,
                            ' and its tags are built with the "cjnr" prefix.
                            For Each pair As KeyValuePair(Of String, SourceCatalog.CatalogField) In catalog.PrimaryFields
                                Dim fieldName As String = "cjnr"
                                Dim nd As TreeNode = node.Nodes(pair.Value.Name)
                                ClearEntryNodes(catalog, fieldName, pair.Value, nd)
                            Next
                            For Each pair As KeyValuePair(Of String, SourceCatalog.CatalogField) In catalog.SecondaryFields
                                Dim fieldName As String = "tjjih"
                                ' Secondary fields are not direct children of the root: they sit
                                ' under the replacement-word group, which is itself a child of the
                                ' content root.
                                Dim nd As TreeNode = node.Nodes("标题内容替换词组").Nodes(pair.Value.Name)
                                ClearEntryNodes(catalog, fieldName, pair.Value, nd)
                            Next
                        Case "过滤关键字"
                            For Each pair As KeyValuePair(Of String, SourceCatalog.CatalogField) In catalog.ExtraFields
                                Dim fieldName As String = "fjzfbz"
                                Dim nd As TreeNode = node.Nodes(pair.Value.Name)
                                ClearEntryNodes(catalog, fieldName, pair.Value, nd)
                            Next
                    End Select
                End If
            ElseIf node.Nodes.Count = 0 Then
                ' For a leaf, the parent group's name chooses both the field map and the tag
                ' prefix.
                Dim pname As String = node.Parent.Name
                Dim entry As SourceCatalog.CatalogField = Nothing
                Dim fieldName As String = String.Empty
                Select Case pname
                    Case "采集内容"
                        entry = catalog.PrimaryFields(node.Name)
                        fieldName = "cjnr"
                    Case "过滤关键字"
                        entry = catalog.ExtraFields(node.Name)
                        fieldName = "fjzfbz"
                    Case "标题内容替换词组"
                        entry = catalog.SecondaryFields(node.Name)
                        fieldName = "tjjih"
                End Select
                ' A leaf under any other parent leaves entry as Nothing, so the method returns
                ' without asking and without rebuilding the views.
                If entry Is Nothing Then Return
                If MessageBox.Show(StringTable.GetString(305085325) & node.Name & "]规则数据", "提示", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.Cancel Then Return
                ClearEntryNodes(catalog, fieldName, entry, node)
            Else
                ' An inner node that is not a root is handled only when it is the replacement-word
                ' group, and this branch clears its entries without asking for confirmation.
                Select Case node.Name
                    Case "标题内容替换词组"
                        ' The node is the group itself, so its entries are its own children.
                        For Each pair As KeyValuePair(Of String, SourceCatalog.CatalogField) In catalog.SecondaryFields
                            Dim fieldName As String = "tjjih"
                            Dim nd As TreeNode = node.Nodes(pair.Value.Name)
                            ClearEntryNodes(catalog, fieldName, pair.Value, nd)
                        Next
                End Select
            End If
        Else
            If node.TreeView Is GetTaskManageGroup.myDatabaseTreeView Then
                If node.Parent Is Nothing Then
                    If MessageBox.Show(StringTable.GetString(305085309) & node.Name & StringTable.GetString(305085258), "提示", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.Cancel Then
                        Return
                    Else
                        ' Only grandchildren are removed inside this loop, never the children
                        ' being indexed, so counting up by index stays valid.
                        Dim i As Integer = 0
                        For i = 0 To node.Nodes.Count - 1
                            ' Each child's full path is the path whose link is removed, and its
                            ' first child is taken as the link node.
                            Dim fullPath As String = node.Nodes(i).FullPath
                            Dim child As TreeNode = Nothing
                            If node.Nodes(i).Nodes.Count > 0 Then
                                child = node.Nodes(i).Nodes(0)
                            End If
                            If child Is Nothing Then Continue For
                            ' The kind is the link node's name up to the first "."; for example, a
                            ' name beginning "采集内容." gives "采集内容", which RemoveNodeEntry uses to
                            ' choose the field map.
                            Dim kind As String = child.Name.Split(".")(0)
                            RemoveNodeEntry(kind, child, fullPath)
                            child.Remove()
                        Next
                    End If
                ElseIf node.Nodes.Count = 0 Then
                    ' For a leaf, the path is the parent's full path: with "\" as separator,
                    ' "A\B\leaf" gives "A\B".
                    Dim path As String = node.FullPath.Substring(0, node.FullPath.LastIndexOf(node.TreeView.PathSeparator))
                    If MessageBox.Show("是否删除节点['" & node.Name & "']的路径['" & path & "']下的所有规则数据", "提示", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.Cancel Then Return
                    Dim kind As String = node.Name.Split(".")(0)
                    RemoveNodeEntry(kind, node, path)
                    node.Remove()
                Else
                    ' For an inner node, the node's own path is used, and only its first child is
                    ' treated as the link.
                    Dim path As String = node.FullPath
                    Dim nd As TreeNode = Nothing
                    If node.Nodes.Count > 0 Then
                        nd = node.Nodes(0)
                    End If
                    If nd Is Nothing Then Return
                    If MessageBox.Show("是否删除节点['" & nd.Name & "']的路径['" & path & "']下的所有规则数据", "提示", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.Cancel Then Return
                    Dim kind As String = nd.Name.Split(".")(0)
                    RemoveNodeEntry(kind, nd, path)
                    nd.Remove()
                End If
            End If
        End If

        ' Both views are rebuilt from the changed catalog.Nodes and differ only in FillTree's last
        ' argument.
        GetTaskManageGroup.loopStorageTreeView.Nodes.Clear()
        FillTree(catalog.Nodes, GetTaskManageGroup.loopStorageTreeView.Nodes, False)
        GetTaskManageGroup.loopStorageTreeView.ExpandAll()

        GetTaskManageGroup.sqlStatementTreeView.Nodes.Clear()
        FillTree(catalog.Nodes, GetTaskManageGroup.sqlStatementTreeView.Nodes, True)
        GetTaskManageGroup.sqlStatementTreeView.ExpandAll()
    End Sub

    ''' <summary>
    ''' Removes every trace of one rule field: the tags it placed on other catalog nodes, those
    ''' nodes once they hold no tags, its own catalog node, and the tree nodes linked to it.
    ''' </summary>
    Private Sub ClearEntryNodes(ByVal catalog As SourceCatalog, ByVal fieldName As String, ByVal entry As SourceCatalog.CatalogField, ByVal nd As TreeNode)
        ' Each option's Key names a catalog node that carries a tag for this field.
        For i As Integer = 0 To entry.Options.Count - 1
            Dim target As SourceCatalog.CatalogNode = FindEntry(catalog.Nodes, entry.Options(i).Key)
            If target IsNot Nothing Then
restartScan:
                For n As Integer = 0 To target.CloseTags.Count - 1
                    ' The tag is the field prefix and field name wrapped on both sides by the same
                    ' string-table text; for example, prefix "cjnr" and field "Title" give that
                    ' text, then "cjnrTitle", then the text again.
                    If target.CloseTags(n) = StringTable.GetString(305089244) & fieldName & entry.Name & StringTable.GetString(305089244) Then
                        ' OpenTags and CloseTags are parallel lists, so the open tag at the same
                        ' index is removed too.
                        target.CloseTags.RemoveAt(n)
                        target.OpenTags.RemoveAt(n)
                        ' Once a target has no close tags left, it is dropped from the catalog:
                        ' from the root map if it has no parent, otherwise from its parent's
                        ' Children. Its loopStorageTreeView node is removed as well.
                        If target.CloseTags.Count = 0 Then
                            Dim catalogNode As TreeNode = FindTreeNode(GetTaskManageGroup.loopStorageTreeView.Nodes, target.Name)
                            If catalogNode IsNot Nothing Then catalogNode.Remove()
                            If target.Parent Is Nothing Then
                                catalog.Nodes.Remove(target.Name)
                            Else
                                target.Parent.Children.Remove(target.Name)
                            End If
                        End If
                        ' Removing an item shifts later indices and the For bound was fixed on
                        ' entry, so the scan starts again from 0 and ends only after a full pass
                        ' finds no match.
                        GoTo restartScan
                    End If
                Next
            End If
        Next
        ' The options have all been handled by this point, so the field keeps none.
        entry.Options.Clear()

        ' The field's own catalog node has the field's name and is removed from its parent's
        ' Children or from the root map.
        Dim own As SourceCatalog.CatalogNode = FindEntry(catalog.Nodes, entry.Name)
        If own IsNot Nothing Then
            If own.Parent Is Nothing Then
                catalog.Nodes.Remove(own.Name)
            Else
                own.Parent.Children.Remove(own.Name)
            End If
        End If
        ' nd.Tag holds the nodes in other views that link to this field; each is taken out of its
        ' tree, and the list is dropped.
        If nd.Tag IsNot Nothing Then
            Dim linked As List(Of TreeNode) = CType(nd.Tag, List(Of TreeNode))
            For i As Integer = 0 To linked.Count - 1
                linked(i).Remove()
            Next
            linked.Clear()
            nd.Tag = Nothing
        End If
        ' Image 1 marks the field node as holding no rule data.
        nd.ImageIndex = 1
    End Sub

    ''' <summary>
    ''' Removes one link, identified by kind and path, from both sides: the rule field's list of
    ''' linked nodes and options, and the catalog node's matching tag pair.
    ''' </summary>
    Private Sub RemoveNodeEntry(ByVal kind As String, ByVal nd As TreeNode, ByVal path As String)
        Dim catalog As SourceCatalog = GetTaskManageGroup.pendingImportDataTreeView.Tag
        Dim entry As SourceCatalog.CatalogField = Nothing
        Dim ruleNode As TreeNode = Nothing
        Select Case kind
            Case "采集内容"
                ' The field name is the link node's name with the kind and the string-table text
                ' removed; for example, kind "采集内容" followed by that text and "Title" gives
                ' "Title".
                entry = catalog.PrimaryFields(nd.Name.Replace(kind & StringTable.GetString(305094370), String.Empty))
                ruleNode = GetTaskManageGroup.pendingImportDataTreeView.Nodes(kind).Nodes(nd.Name.Replace(kind & StringTable.GetString(305094370), String.Empty))
            Case "过滤关键字"
                entry = catalog.ExtraFields(nd.Name.Replace(kind & StringTable.GetString(305094370), String.Empty))
                ruleNode = GetTaskManageGroup.pendingImportDataTreeView.Nodes(kind).Nodes(nd.Name.Replace(kind & StringTable.GetString(305094370), String.Empty))
            Case "标题内容替换词组"
                entry = catalog.SecondaryFields(nd.Name.Replace(kind & StringTable.GetString(305094370), String.Empty))
                ' The replacement-word group is no root: it sits under the content group.
                ruleNode = GetTaskManageGroup.pendingImportDataTreeView.Nodes("采集内容").Nodes(kind).Nodes(nd.Name.Replace(kind & StringTable.GetString(305094370), String.Empty))
        End Select
        If entry Is Nothing Then Return
        ' The rule node's Tag is the same list that ClearEntryNodes empties, so taking nd out
        ' keeps the two sides in step.
        If ruleNode IsNot Nothing Then
            If ruleNode.Tag IsNot Nothing Then
                Dim linked As List(Of TreeNode) = CType(ruleNode.Tag, List(Of TreeNode))
                linked.Remove(nd)
            End If
        End If
        ' The part of the path before the first "." names the catalog node that holds the tag.
        Dim head As String = path.Split(".")(0)
        Dim target As SourceCatalog.CatalogNode = FindEntry(catalog.Nodes, head)
        If target IsNot Nothing Then
            For n As Integer = 0 To target.OpenTags.Count - 1
                ' Only the first matching tag pair is removed, because Exit For stops the scan,
                ' and the parallel CloseTags entry goes at the same index.
                If target.OpenTags(n) = StringTable.GetString(305089533) & path.Substring(path.IndexOf(StringTable.GetString(305094370)) + 1) & StringTable.GetString(305089533) Then
                    target.OpenTags.RemoveAt(n)
                    target.CloseTags.RemoveAt(n)
                    Exit For
                End If
            Next
            ' A catalog node left with no open tags is dropped from its parent or from the root
            ' map.
            If target.OpenTags.Count = 0 Then
                If target.Parent IsNot Nothing Then
                    target.Parent.Children.Remove(target.Name)
                Else
                    catalog.Nodes.Remove(target.Name)
                End If
            End If
        End If

restartScan:
        For i As Integer = 0 To entry.Options.Count - 1
            ' An option matches when its Key and Text, joined by the string-table text, equal the
            ' path. Every match is removed, and the scan restarts after each removal because the
            ' indices shift.
            If entry.Options(i).Key & StringTable.GetString(305094370) & entry.Options(i).Text = path Then
                entry.Options.RemoveAt(i)
                GoTo restartScan
            End If
        Next
    End Sub
#End Region

#Region "数据库信息窗体"
    Private Sub BindSelectedDatabase(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Without a selection, the method shows a warning and leaves the binding as it is.
        If GetTaskManageGroup.advancedUploadMyDatabaseComboBox.SelectedItem Is Nothing Then
            MessageBox.Show("请先选择数据库信息再进行操作", StringTable.GetString(305079547), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        ' The combo box items are pairs of a name and its DataBaseInfo, so the selected item is
        ' unwrapped to its value.
        Dim dbInfo As ApplicationData.DataBaseInfo = CType(GetTaskManageGroup.advancedUploadMyDatabaseComboBox.SelectedItem, KeyValuePair(Of String, ApplicationData.DataBaseInfo)).Value
        Dim catalog As SourceCatalog = GetTaskManageGroup.pendingImportDataTreeView.Tag
        Dim binding As SourceCatalog.CatalogBinding = GetTaskManageGroup.sqlStatementTreeView.Tag
        ' The binding is created once and kept in sqlStatementTreeView.Tag. Later calls reuse it with the
        ' database selected now.
        If binding Is Nothing Then
            binding = New SourceCatalog.CatalogBinding(catalog.Nodes, dbInfo, GetTaskManageGroup.sqlStatementTreeView.Nodes)
            GetTaskManageGroup.sqlStatementTreeView.Tag = binding
        Else
            binding.Database = dbInfo
        End If
        ' Each call switches between two states according to IsBuilt, and each branch undoes the
        ' other's button look and handler wiring.
        If binding.IsBuilt() Then
            binding.Reset()
            GetTaskManageGroup.advancedUploadStartDebugButton.Image = ResourceStrings.StopImage
            GetTaskManageGroup.advancedUploadStartDebugButton.Text = StringTable.GetString(305079547)
            GetTaskManageGroup.advancedUploadStartDebugButton.ToolTipText = GetTaskManageGroup.advancedUploadStartDebugButton.Text
            ' This subscribes the record combo box to OnRecordSelected; the other branch
            ' unsubscribes it with RemoveHandler.
            AddHandler GetTaskManageGroup.recordComboBox.SelectedIndexChanged, AddressOf OnRecordSelected

            catalog.AddIndexHandler(New SourceCatalog.IndexChangedHandler(AddressOf SelectPage))
            catalog.AddIndexHandler(New SourceCatalog.IndexHandler(AddressOf IgnoreIndexChange))
            binding.RemoveStoppedHandler(New SourceCatalog.CatalogBinding.ChangedHandler(AddressOf ReleaseAllEntries))
            binding.RemoveCompletedHandler(New SourceCatalog.CatalogBinding.CompletedHandler(AddressOf ShowNotice))
        Else
            ' When Begin returns False, the button, the handlers and the binding state stay as
            ' they were.
            If binding.Begin() Then
                GetTaskManageGroup.advancedUploadStartDebugButton.Image = ResourceStrings.ConnectImage
                GetTaskManageGroup.advancedUploadStartDebugButton.Text = "测试连接数据库"
                GetTaskManageGroup.advancedUploadStartDebugButton.ToolTipText = GetTaskManageGroup.advancedUploadStartDebugButton.Text
                RemoveHandler GetTaskManageGroup.recordComboBox.SelectedIndexChanged, AddressOf OnRecordSelected

                catalog.RemoveIndexHandler(New SourceCatalog.IndexChangedHandler(AddressOf SelectPage))
                catalog.RemoveIndexHandler(New SourceCatalog.IndexHandler(AddressOf IgnoreIndexChange))
                binding.AddStoppedHandler(New SourceCatalog.CatalogBinding.ChangedHandler(AddressOf ReleaseAllEntries))
                binding.AddCompletedHandler(New SourceCatalog.CatalogBinding.CompletedHandler(AddressOf ShowNotice))
            End If
        End If
    End Sub

    Private Sub OnF8KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ' F8 steps the binding only while the step-execute menu item is checked; the split button
        ' is passed as the sender.
        If GetTaskManageGroup.stepExecuteMenuItem.Checked = True AndAlso e.KeyCode = Keys.F8 Then
            RunBinding(GetTaskManageGroup.advancedUploadDebugSplitButton, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' 测试连接当前所选的数据库，并显示数据
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub RunBinding(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim binding As SourceCatalog.CatalogBinding = GetTaskManageGroup.sqlStatementTreeView.Tag
        ' With no binding yet, BindSelectedDatabase creates one and also switches its state. If no
        ' database is selected, the Tag stays Nothing and nothing runs.
        If binding Is Nothing Then
            BindSelectedDatabase(Nothing, Nothing)
            binding = GetTaskManageGroup.sqlStatementTreeView.Tag
            If binding Is Nothing Then Return
        End If
        ' There are three modes: a table preview in the grid, stepping with the shown data, or
        ' running everything when data is not shown.
        If GetTaskManageGroup.ShowDataCheckBox.Checked Then
            If GetTaskManageGroup.PreviewTableCheckBox.Checked Then
                If binding.IsBuilt() Then
                    Dim tableName As String = String.Empty
                    Dim dt As DataTable = Nothing
                    ' LoadTable fills the table name and the DataTable through ByRef arguments; an
                    ' empty name selects the label without a table name.
                    binding.LoadTable(tableName, dt)
                    If tableName.Length > 0 Then
                        GetTaskManageGroup.tableNameLabel.Text = StringTable.GetString(305079517) & tableName
                    Else
                        GetTaskManageGroup.tableNameLabel.Text = StringTable.GetString(305079456)
                    End If
                    GetTaskManageGroup.advancedUploadDebugResultGridView.DataSource = dt
                Else
                    BindSelectedDatabase(Nothing, Nothing)
                End If
            Else
                ' BindSelectedDatabase stores its binding in sqlStatementTreeView.Tag, so the local
                ' variable still refers to the same binding.
                If Not binding.IsBuilt() Then BindSelectedDatabase(Nothing, Nothing)
                Dim tableName As String = String.Empty
                ' RunSteps returning True uses the label without a table name; otherwise the label
                ' shows the name that RunSteps returned.
                If binding.RunSteps(tableName) Then
                    GetTaskManageGroup.tableNameLabel.Text = StringTable.GetString(305079456)
                Else
                    GetTaskManageGroup.tableNameLabel.Text = StringTable.GetString(305079517) & tableName
                End If
            End If
        Else
            ' RunAll returning False labels the result as the aggregate of all database tables.
            If binding.RunAll() Then
                GetTaskManageGroup.tableNameLabel.Text = StringTable.GetString(305079456)
            Else
                GetTaskManageGroup.tableNameLabel.Text = "表名称：聚合所有数据库表"
            End If
        End If
    End Sub
    ''' <summary>
    ''' Registered as the binding's stopped handler in BindSelectedDatabase. While data is shown, it
    ''' switches the binding again and asks the user to clear the checkbox before running a batch.
    ''' </summary>
    Private Sub ReleaseAllEntries()
        If GetTaskManageGroup.ShowDataCheckBox.Checked Then
            BindSelectedDatabase(Nothing, Nothing)
            MessageBox.Show("请关闭数据窗体里面的复选框然后再进行批量处理。")
        End If
        Dim catalog As SourceCatalog = GetTaskManageGroup.pendingImportDataTreeView.Tag
        ' Every extra field has its value reset once the binding stops.
        For Each pair As KeyValuePair(Of String, SourceCatalog.CatalogField) In catalog.ExtraFields
            pair.Value.ResetValue()
        Next
    End Sub
    ''' <summary>
    ''' Registered as the binding's completed handler, so it runs when the batch finishes.
    ''' </summary>
    Private Sub ShowNotice()
        MessageBox.Show("批量处理完成。")
    End Sub
#Region "数据库｛启动停止绑定分页绑定连接或断开｝"
    Private Sub SelectPage(ByVal pageIndex As Integer)
        ' The page index starts at 1 and the combo box index at 0, so page 3 selects item 2.
        GetTaskManageGroup.recordComboBox.SelectedIndex = pageIndex - 1
    End Sub
    ''' <summary>
    ''' Does nothing; it is registered and removed together with SelectPage under a different
    ''' delegate type.
    ''' </summary>
    Private Sub IgnoreIndexChange(ByVal pageIndex As Integer)
    End Sub
#End Region
#End Region

#Region "规则目录树拖放处理"
    Private Sub HandleCatalogTreeDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        Dim dragged As TreeNode = e.Data.GetData(GetType(TreeNode))
        Dim pos As Point = GetTaskManageGroup.loopStorageTreeView.PointToClient(New Point(e.X, e.Y))
        Dim target As TreeNode = GetTaskManageGroup.loopStorageTreeView.GetNodeAt(pos)
        ' A drop onto the node named AllDenodes is refused.
        If target IsNot Nothing AndAlso target.Name = "AllDenodes" Then Return
        ' So are drops onto the dragged node or into its subtree, where the clone would be removed
        ' together with the original.
        Dim up As TreeNode = target
        ' The walk climbs from the drop target to the root; reaching the dragged node means the
        ' target is that node or one of its descendants.
        Do While up IsNot Nothing AndAlso up IsNot dragged
            up = up.Parent
        Loop
        If up IsNot Nothing Then Return
        ' This is the collection that holds the dragged node, so the node can be removed from it
        ' after the clone is placed.
        Dim sourceNodes As TreeNodeCollection
        If dragged.Parent Is Nothing Then
            sourceNodes = GetTaskManageGroup.loopStorageTreeView.Nodes
        Else
            sourceNodes = dragged.Parent.Nodes
        End If
        ' A drop on empty space moves the node itself, not a clone, to the end of the root level.
        If target Is Nothing Then
            sourceNodes.Remove(dragged)
            GetTaskManageGroup.loopStorageTreeView.Nodes.Add(dragged)
        Else
            Dim rect As Rectangle = target.Bounds
            ' These are the drop zones: the top 30% inserts before the target, the bottom 30% sets
            ' zone to 1, and the rest sets zone to 2. For example, bounds at top 40 with height 20 give
            ' 40–45 as the top zone, 54–59 as the bottom zone and 46–53 as the middle.
            Dim topZone As New Rectangle(rect.Location, New Size(rect.Width, rect.Height * 0.3))
            Dim bottomZone As New Rectangle(New Point(rect.Left, rect.Bottom - (rect.Height * 0.3)), New Size(rect.Width, rect.Height * 0.3))
            Dim point As Point = GetTaskManageGroup.loopStorageTreeView.PointToClient(New Point(e.X, e.Y))
            ' 0 means the top zone, 1 the bottom zone and 2 the middle; the middle and the bottom
            ' are treated the same below.
            Dim zone As Byte
            If topZone.Contains(point.X, point.Y) Then
                zone = 0
            Else
                If bottomZone.Contains(point.X, point.Y) Then
                    zone = 1
                Else
                    zone = 2
                End If
            End If
            Dim siblings As TreeNodeCollection
            If target.Parent Is Nothing Then
                siblings = GetTaskManageGroup.loopStorageTreeView.Nodes
            Else
                siblings = target.Parent.Nodes
            End If

            ' A target with no Url takes the drop as a container: a drop in the middle or the
            ' lower part adds the node as its child. Otherwise the node goes in as a sibling after
            ' the target. The target's Tag must hold a CatalogNode.
            If CType(target.Tag, SourceCatalog.CatalogNode).Url Is Nothing Then
                ' Clone copies the name before the original is renamed with the string-table
                ' suffix, so the clone keeps the original name while the original, which is
                ' removed next, does not.
                Dim clone As TreeNode = dragged.Clone()
                Dim movedName As String = dragged.Name & StringTable.GetString(305079408)
                dragged.Name = movedName
                If zone = 0 Then
                    ' Inserting at the target's index places the clone just before the target; the
                    ' original is then removed by reference, so index shifts do not matter.
                    siblings.Insert(target.Index, clone)
                Else
                    target.Nodes.Add(clone)
                End If
                sourceNodes.Remove(dragged)
            Else
                Dim clone As TreeNode = dragged.Clone()
                Dim movedName As String = dragged.Name & StringTable.GetString(305079408)
                dragged.Name = movedName
                If zone = 0 Then
                    siblings.Insert(target.Index, clone)
                Else
                    ' Placing the clone after the target means inserting at the next sibling's
                    ' index, or appending when the target is last.
                    If target.NextNode Is Nothing Then
                        siblings.Add(clone)
                    Else
                        siblings.Insert(target.NextNode.Index, clone)
                    End If
                End If
                sourceNodes.Remove(dragged)
            End If
        End If

        GetTaskManageGroup.loopStorageTreeView.ExpandAll()
        Dim catalog As SourceCatalog = GetTaskManageGroup.pendingImportDataTreeView.Tag
        ' The catalog map is rebuilt from the new tree order. Every loopStorageTreeView node must carry
        ' its CatalogNode in Tag, and sibling names must be unique, or Dictionary.Add throws.
        ' SetParents then relinks the parents.
        catalog.Nodes = BuildEntryMap(GetTaskManageGroup.loopStorageTreeView.Nodes)
        catalog.SetParents(catalog.Nodes, Nothing)

        GetTaskManageGroup.sqlStatementTreeView.Nodes.Clear()
        FillTree(catalog.Nodes, GetTaskManageGroup.sqlStatementTreeView.Nodes, True)
        GetTaskManageGroup.sqlStatementTreeView.ExpandAll()
    End Sub
    ''' <summary>
    ''' Builds the catalog map recursively from the tree, keyed by node name, with each node's Tag
    ''' as the value and each Children map replaced by the map built from its child nodes.
    ''' </summary>
    Private Function BuildEntryMap(ByVal nodes As TreeNodeCollection) As Dictionary(Of String, SourceCatalog.CatalogNode)
        Dim entries As New Dictionary(Of String, SourceCatalog.CatalogNode)
        For i As Integer = 0 To nodes.Count - 1
            entries.Add(nodes(i).Name, nodes(i).Tag)
            ' Children always follows the child nodes, so an entry whose last child was dragged
            ' out is left with an empty map.
            entries(nodes(i).Name).Children = BuildEntryMap(nodes(i).Nodes)
        Next
        Return entries
    End Function
    Private Sub StartNodeDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs)
        Dim node As TreeNode = e.Item
        Dim canDrag As Integer
        ' The three group nodes cannot be dragged; canDrag is an Integer tested as a Boolean, so 0
        ' blocks the drag.
        If node.Name = "采集内容" OrElse node.Name = "过滤关键字" OrElse node.Name = "标题内容替换词组" Then
            canDrag = 0
        Else
            canDrag = 1
        End If
        If canDrag Then
            ' The path is the parent's name, the string-table text and the node's name, the same
            ' form that RemoveNodeEntry strips back to a field name. Every draggable node here has
            ' a parent.
            Dim path As String = node.Parent.Name & StringTable.GetString(305094370) & node.Name
            ' The payload is a two-item array holding the node and its path, and it is offered as
            ' a copy.
            Dim payload As Object() = New Object(1) {}
            payload(0) = node
            payload(1) = path
            GetTaskManageGroup.pendingImportDataTreeView.DoDragDrop(payload, DragDropEffects.Copy)
        End If
    End Sub

#End Region

End Module
