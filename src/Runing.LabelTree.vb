' Builds and maintains a label tree (pendingImportDataTreeView) with a "系统标签" root and a "运营商标签"
' root, filled from a SourceCatalog kept in that tree's Tag. It also builds a database tree
' (myDatabaseTreeView) of tables and their columns, queried through the connection chosen in
' advancedUploadMyDatabaseComboBox. BuildLabelTree must run before RefreshNodeTexts,
' OnLabelNodeSelected or ResetTree, because each of them casts the Tag back to a SourceCatalog. A
' label node may hold a List(Of TreeNode) of linked nodes in its Tag: RefreshNodeTexts copies the
' label's text onto those nodes, and OnLabelNodeSelected colours them red. BuildTableSummaries
' turns a three-level tree into one summary string per table.
Partial Public Module Runing


#Region "标签绑定"
    ''' <summary>
    ''' 加载匹配表
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RefreshNodeTexts()
        ' The Tag must already hold a SourceCatalog, so BuildLabelTree has to have run first.
        ' Without it this cast yields Nothing and the lookups below fail.
        Dim catalog As SourceCatalog = DirectCast(GetTaskManageGroup().pendingImportDataTreeView.Tag, SourceCatalog)
        Dim root As TreeNode = GetTaskManageGroup().pendingImportDataTreeView.Nodes("系统标签")
        If root Is Nothing Then
            MessageBox.Show("1")
            Exit Sub
        End If
        ' Only direct children of the system root are visited. Their names were taken from
        ' PrimaryFields keys, so the indexer finds them. Children of the "列表及颜色" node are not
        ' refreshed here.
        For Each n As TreeNode In root.Nodes
            n.Text = catalog.PrimaryFields(n.Name).GetValue()
        Next
        ' This pass must come after the text update above, because it copies each label's new text
        ' onto every node listed in that label's Tag.
        For labelIndex = 0 To root.Nodes.Count - 1
            If Not root.Nodes(labelIndex).Tag Is Nothing Then
                Dim linked As List(Of TreeNode) = DirectCast(root.Nodes(labelIndex).Tag, List(Of TreeNode))
                For index = 0 To linked.Count - 1
                    linked(index).Text = root.Nodes(labelIndex).Text
                Next
            End If
        Next

        ' Operator labels take their text from ExtraFields through GetExtraValue, not GetValue.
        root = GetTaskManageGroup().pendingImportDataTreeView.Nodes("运营商标签")

        For Each n As TreeNode In root.Nodes
            n.Text = catalog.ExtraFields(n.Name).GetExtraValue()
        Next
        ' After the labels are updated, sqlStatementTreeView is refilled from catalog.Nodes.
        FillTree(catalog.Nodes, GetTaskManageGroup().sqlStatementTreeView.Nodes, False)

    End Sub

    ''' <summary>
    ''' 获取所有标签和内容
    ''' </summary>
    ''' <param name="labelTree">树</param>
    ''' <returns>内容表</returns>
    ''' <remarks></remarks>
    Public Function BuildTableSummaries(ByVal labelTree As TreeView) As Dictionary(Of String, String)
        ' Only top-level nodes whose children have children of their own add an entry. The key is
        ' the top-level node's text, so two top-level nodes with the same text make Add throw.
        Dim summaries As New Dictionary(Of String, String)
        For tableIndex = 0 To labelTree.Nodes.Count - 1
            Dim lbls = New List(Of String)
            Dim lblnames = New List(Of String)
            Dim parts() As String
            If labelTree.Nodes(tableIndex).Nodes.Count > 0 Then
                For index = 0 To labelTree.Nodes(tableIndex).Nodes.Count - 1
                    ' A second-level node counts as a label only if it has children. Only its
                    ' first child's Name goes into the bracket list.
                    If labelTree.Nodes(tableIndex).Nodes(index).Nodes.Count > 0 Then
                        lbls.Add("{" & labelTree.Nodes(tableIndex).Nodes(index).Text & "{")
                        lblnames.Add("[" & labelTree.Nodes(tableIndex).Nodes(index).Nodes(0).Name & "]")
                    End If
                Next
                If lbls.Count > 0 Then
                    ' Example: table node "T" has child "A" with first child "X", child "B" with
                    ' no children, and child "C" with first child "Y". The result is <table
                    ' width="T">{A{{换行}{C{</table>[X]{换行}[Y]. The trailing "" element adds
                    ' nothing.
                    parts = {"<table width=""", labelTree.Nodes(tableIndex).Text, """>", Join(lbls.ToArray, "{换行}"), "</table>", Join(lblnames.ToArray, "{换行}"), ""}
                    summaries.Add(labelTree.Nodes(tableIndex).Text, String.Concat(parts))
                End If
            End If
        Next

        BuildTableSummaries = summaries
    End Function

    ''' <summary>
    ''' Handles the label check box, which must be a CheckBox since sender is cast to one. The check
    ''' state enables the text box. When the box is unchecked, the method leaves the existing tree
    ''' and Tag untouched.
    ''' </summary>
    Private Sub BuildLabelTree(ByVal sender As System.Object, ByVal e As System.EventArgs)
        GetTaskManageGroup().advancedUploadLabelTextBox.Enabled = DirectCast(sender, CheckBox).Checked
        If Not DirectCast(sender, CheckBox).Checked Then
            Exit Sub
        End If
        Dim catalog As New SourceCatalog("临时标签对象")
        ' An existing catalog in the Tag is reused, so a rebuild keeps the catalog's contents.
        ' Only a missing Tag produces a fresh catalog.
        If GetTaskManageGroup().pendingImportDataTreeView.Tag Is Nothing Then
            catalog = New SourceCatalog("临时标签对象")
        Else
            catalog = DirectCast(GetTaskManageGroup().pendingImportDataTreeView.Tag, SourceCatalog)
        End If
        ' All old nodes are discarded. The new nodes are created with an empty Tag, so any link
        ' lists held by the previous label nodes do not carry over.
        GetTaskManageGroup().pendingImportDataTreeView.Nodes.Clear()
        Dim root As New TreeNode("系统标签")
        root.Name = "系统标签"
        root.ToolTipText = "系统预定义的标签，用户不能删除或修改。"
        root.ImageIndex = 0
        For Each pair In catalog.PrimaryFields
            Dim node As New TreeNode(pair.Key)
            node.ToolTipText = pair.Value.Caption
            node.Name = pair.Key
            root.Nodes.Add(node)
        Next
        ' SecondaryFields nodes go under the child named "列表及颜色". That name must be one of the
        ' PrimaryFields keys, or the lookup returns Nothing and Add fails.
        For Each pair In catalog.SecondaryFields
            Dim node As New TreeNode(pair.Key)
            node.ToolTipText = pair.Value.Caption
            node.Name = pair.Key
            root.Nodes("列表及颜色").Nodes.Add(node)
        Next
        GetTaskManageGroup().pendingImportDataTreeView.Nodes.Add(root)
        root = New TreeNode("运营商标签")
        root.Name = "运营商标签"
        root.ToolTipText = "根据原数据中某字段所取值与原数据中另一字段所取的运营商名称匹配所创建的标签。"
        root.ImageIndex = 0
        For Each pair In catalog.ExtraFields
            Dim node As New TreeNode(pair.Key)
            node.ToolTipText = pair.Value.Caption
            node.Name = pair.Key
            root.Nodes.Add(node)
        Next
        GetTaskManageGroup().pendingImportDataTreeView.Nodes.Add(root)

        GetTaskManageGroup().pendingImportDataTreeView.ExpandAll()
        ' Storing the catalog here is what the other methods rely on when they cast the Tag.
        GetTaskManageGroup().pendingImportDataTreeView.Tag = catalog
    End Sub

    ''' <summary>
    ''' 显示所选标签的信息
    ''' </summary>
    ''' <param name="sender">控件标识</param>
    ''' <param name="e">事件参数</param>
    ''' <remarks></remarks>
    Private Sub OnLabelNodeSelected(ByVal sender As Object, ByVal e As TreeViewEventArgs)
        ' A Nothing argument is accepted so the handler can be called directly without an event.
        If e Is Nothing Then Exit Sub
        With GetTaskManageGroup()
            '当选择子节点时
            If Not e.Node.Parent Is Nothing Then
                ' Children of the system root and of "列表及颜色" are read-only, while operator-label
                ' children can be edited and deleted. A child under any other parent leaves the
                ' controls as they were.
                If e.Node.Parent.Text = "系统标签" OrElse e.Node.Parent.Text = "列表及颜色" Then
                    .advancedUploadNumberRadioButton.Enabled = False
                    .advancedUploadCustomPanel.Visible = False
                    .advancedUploadDataNameTextBox.ReadOnly = True
                    .advancedUploadRemarkTextBox.ReadOnly = True
                    .advancedUploadAddButton.Text = "向右转移"
                    .advancedUploadAddButton.Enabled = False
                ElseIf e.Node.Parent.Text = "运营商标签" Then
                    .advancedUploadNumberRadioButton.Enabled = True
                    .advancedUploadCustomPanel.Visible = True
                    .advancedUploadDataNameTextBox.ReadOnly = False
                    .advancedUploadRemarkTextBox.ReadOnly = False
                    .advancedUploadAddButton.Enabled = True
                    .advancedUploadAddButton.Text = "删除"
                End If
            Else
                If e.Node.Text = "系统标签" Then
                    .advancedUploadNumberRadioButton.Enabled = False
                    .advancedUploadCustomPanel.Visible = False
                    .advancedUploadDataNameTextBox.ReadOnly = True
                    .advancedUploadRemarkTextBox.ReadOnly = True
                    .advancedUploadAddButton.Enabled = False
                ElseIf e.Node.Text = "运营商标签" Then
                    .advancedUploadNumberRadioButton.Enabled = True
                    .advancedUploadCustomPanel.Visible = True
                    .advancedUploadDataNameTextBox.ReadOnly = False
                    .advancedUploadRemarkTextBox.ReadOnly = False
                    .advancedUploadAddButton.Enabled = True
                End If
                ' Every root node, selected or not, resets the button caption. A child node sets
                ' its own caption above.
                .advancedUploadAddButton.Text = "向右转移"
            End If
            ' The Tag must already hold a SourceCatalog, which is put there by BuildLabelTree.
            Dim catalog As SourceCatalog = DirectCast(.pendingImportDataTreeView.Tag, SourceCatalog)
            ' Lookup order is Primary, then Secondary, then Extra. A name found in more than one
            ' dictionary is shown from the first match.
            If catalog.PrimaryFields.ContainsKey(e.Node.Name) Then
                Dim tab As SourceCatalog.CatalogField = catalog.PrimaryFields(e.Node.Name)
                .advancedUploadDataNameTextBox.Text = tab.Name
                If tab.Kind = SourceCatalog.ValueKind.数值 Then
                    .advancedUploadNumberRadioButton.Checked = True
                Else
                    .advancedUploadCharacterRadioButton.Checked = True
                End If
                .advancedUploadRemarkTextBox.Text = tab.Caption
            ElseIf catalog.SecondaryFields.ContainsKey(e.Node.Name) Then
                Dim tab As SourceCatalog.CatalogField = catalog.SecondaryFields(e.Node.Name)
                .advancedUploadDataNameTextBox.Text = tab.Name
                If tab.Kind = SourceCatalog.ValueKind.数值 Then
                    .advancedUploadNumberRadioButton.Checked = True
                Else
                    .advancedUploadCharacterRadioButton.Checked = True
                End If
                .advancedUploadRemarkTextBox.Text = tab.Caption
            ElseIf catalog.ExtraFields.ContainsKey(e.Node.Name) Then
                Dim tab As SourceCatalog.CatalogField = catalog.ExtraFields(e.Node.Name)
                .advancedUploadDataNameTextBox.Text = tab.Name
                If tab.Kind = SourceCatalog.ValueKind.数值 Then
                    .advancedUploadNumberRadioButton.Checked = True
                Else
                    .advancedUploadCharacterRadioButton.Checked = True
                End If

                .advancedUploadRemarkTextBox.Text = tab.Caption
                ' IsNullable chooses the source: the database option shows Hint, and the custom
                ' option shows DefaultValue.
                If tab.IsNullable Then
                    .advancedUploadDatabaseRadioButton.Checked = True
                    .advancedUploadValueTextBox().Text = tab.Hint
                Else
                    .advancedUploadCustomRadioButton.Checked = True
                    .advancedUploadValueTextBox().Text = tab.DefaultValue
                End If
                ' IsHidden drives the increment check box and IsReadOnly drives the range check
                ' box.
                .advancedUploadIncrementCheckBox.Checked = tab.IsHidden
                .advancedUploadRangeValueCheckBox.Checked = tab.IsReadOnly

                ' A NumericUpDown throws if the assigned value lies outside its Minimum..Maximum,
                ' so MinLength must fit that range.
                .advancedUploadRangeLowerNumericUpDown.Value = tab.MinLength

                ' MaxLength goes to the increment box when IsHidden is set. Otherwise it goes to
                ' the upper range box when IsReadOnly is set. When neither is set, both boxes keep
                ' their previous values.
                If tab.IsHidden Then
                    .advancedUploadIncrementNumericUpDown.Value = tab.MaxLength
                ElseIf tab.IsReadOnly Then
                    .advancedUploadRangeUpperNumericUpDown.Value = tab.MaxLength
                End If
            Else
                .advancedUploadDataNameTextBox.Text = String.Empty
                .advancedUploadRemarkTextBox.Text = String.Empty
            End If
        End With

        ' Every third-level node in the database tree is first reset to blue, so only the current
        ' label's links end up red.
        For Each tableNode As TreeNode In GetTaskManageGroup().myDatabaseTreeView.Nodes
            If tableNode.Nodes.Count > 0 Then
                For Each columnNode As TreeNode In tableNode.Nodes
                    If columnNode.Nodes.Count > 0 Then
                        For Each linkNode As TreeNode In columnNode.Nodes
                            linkNode.ForeColor = Color.Blue
                        Next
                    End If
                Next
            End If
        Next
        ' This reads as (Tag Is Nothing) = False, meaning the Tag is set.
        If e.Node.Tag Is Nothing = False Then
            '找到当前标签表中的所有与原数据中对应的项，并将其字体颜色改为红色
            Dim linked As List(Of TreeNode)
            linked = DirectCast(e.Node.Tag, List(Of TreeNode))
            For index = 0 To linked.Count - 1
                linked(index).ForeColor = Color.Red
            Next
        End If
    End Sub

    ''' <summary>
    ''' 加载数据库中的表
    ''' </summary>
    ''' <param name="sender">控件标识</param>
    ''' <param name="e">事件参数</param>
    ''' <remarks></remarks>
    Private Sub OnLoadTablesClick(ByVal sender As Object, ByVal e As EventArgs)
        ' False by default, which means new tables are merged into the existing tree.
        Dim clearAll As Boolean
        If GetTaskManageGroup().advancedUploadMyDatabaseComboBox.SelectedItem Is Nothing Then
            MessageBox.Show("没有选择链接！", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        '获取数据库表的列表
        If GetTaskManageGroup().myDatabaseTreeView.Nodes.Count > 0 Then
            Dim res As DialogResult
            res = MessageBox.Show("你是否要放弃已经保存的标签和匹配关系，来加载已选择的数据表中的匹配关系？", Application.ProductName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Exclamation)
            If res = Windows.Forms.DialogResult.Yes Then
                '继续执行
            ElseIf res = Windows.Forms.DialogResult.No Then
                clearAll = True
                ' The reset happens before the query runs, so it has already taken effect even if
                ' the query below reports an error.
                ResetTree()
            Else
                Exit Sub
            End If
        End If
        ' Combo items must be KeyValuePair(Of String, ApplicationData.DataBaseInfo), or this
        ' conversion throws.
        Dim selected = CType(GetTaskManageGroup().advancedUploadMyDatabaseComboBox.SelectedItem, KeyValuePair(Of String, ApplicationData.DataBaseInfo))
        Dim dbInfo As ApplicationData.DataBaseInfo = selected.Value
        Dim dt As System.Data.DataTable = Nothing
        Dim sql As String
        Dim err As String = String.Empty
        sql = 定义常量.ShowTablesSql
        dt = AppUtilities.QueryTable(dbInfo.ConnStr, sql, err)
        ' A non-empty err is treated as failure, whatever dt holds.
        If err.Length > 0 Then
            MessageBox.Show(err, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        If dt.Rows.Count > 0 Then
            With GetTaskManageGroup()
                If clearAll Then
                    .myDatabaseTreeView.Nodes.Clear()
                End If
                '为匹配表中的每一项建立TreeNode
                For tableIndex = 0 To dt.Rows.Count - 1
                    ' This reads as "node exists". Example: if the tree has "orders" and the query
                    ' returns "orders" and "users", only "users" is added when merging.
                    If Not clearAll AndAlso .myDatabaseTreeView.Nodes(dt.Rows(tableIndex).Item(0)) Is Nothing = False Then
                        Continue For
                    End If
                    ' The first column of each row is taken as the table name, and the same value
                    ' serves as both text and key.
                    Dim tableNode As New TreeNode(dt.Rows(tableIndex).Item(0))
                    tableNode.Name = dt.Rows(tableIndex).Item(0)
                    tableNode.ToolTipText = "列表" & ChrW(&H201C) & tableNode.Text
                    .myDatabaseTreeView.Nodes.Add(tableNode)
                Next
            End With

            dt.Dispose()
        Else
            MessageBox.Show("该列表里面没有数据！", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

    ''' <summary>
    ''' 清空标签和匹配表
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ResetTree()
        ' This relies on BuildLabelTree having stored a catalog in the Tag.
        Dim catalog As SourceCatalog = DirectCast(GetTaskManageGroup().pendingImportDataTreeView.Tag, SourceCatalog)
        '创建匹配表和标签表
        catalog.ResetToDefault()
        ' The catalog is reset before the label tree is rebuilt from it. If the label check box is
        ' unchecked, BuildLabelTree exits and the tree is not rebuilt.
        BuildLabelTree(GetTaskManageGroup().enableAdvancedUploadCheckBox, Nothing)
        ' The loop storage tree is cleared as part of the same reset.
        GetTaskManageGroup().loopStorageTreeView.Nodes.Clear()
    End Sub

    ''' <summary>
    ''' 加载所选表的列
    ''' </summary>
    ''' <param name="sender">控件标识</param>
    ''' <param name="e">事件参数</param>
    ''' <remarks></remarks>
    Private Sub OnLoadColumnsClick(ByVal sender As Object, ByVal e As EventArgs)
        With GetTaskManageGroup()
            '缺省状态
            If .myDatabaseTreeView.SelectedNode Is Nothing Then
                MessageBox.Show("没有选择节点！", "标签", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            ' Only top-level table nodes are accepted. Selecting a column or link node is refused.
            If .myDatabaseTreeView.SelectedNode.Parent Is Nothing = False Then
                MessageBox.Show("系统预定义的标签，用户不能删除或修改。", "标签", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            If GetTaskManageGroup().advancedUploadMyDatabaseComboBox.SelectedItem Is Nothing Then
                MessageBox.Show("没有选择链接！", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            Dim err As String = String.Empty
            Dim selected = CType(GetTaskManageGroup().advancedUploadMyDatabaseComboBox.SelectedItem, KeyValuePair(Of String, ApplicationData.DataBaseInfo))
            Dim dbInfo As ApplicationData.DataBaseInfo = selected.Value
            ' The selected table node's text is used unchanged as the query text. Only the column
            ' captions of the result are used, not its rows.
            Dim sql As String = "" & .myDatabaseTreeView.SelectedNode.Text & ""
            Dim dt As System.Data.DataTable = AppUtilities.QueryTable(dbInfo.ConnStr, sql, err)
            If err.Length > 0 Then
                MessageBox.Show(err, "标签", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            If dt.Columns.Count > 0 Then
                Dim tableNode As TreeNode = .myDatabaseTreeView.SelectedNode
                For index = 0 To dt.Columns.Count - 1
                    ' Column names already under the table are skipped, so repeated clicks do not
                    ' add duplicate nodes.
                    If tableNode.Nodes(dt.Columns(index).Caption) Is Nothing = False Then
                        Continue For
                    End If
                    Dim col As New TreeNode(dt.Columns(index).Caption)
                    col.Name = dt.Columns(index).Caption
                    col.ToolTipText = "" & col.Text
                    col.ImageIndex = 4
                    tableNode.Nodes.Add(col)
                Next
                tableNode.Expand()
                ' This scrolls the database tree so the expanded table appears at the top.
                .myDatabaseTreeView.TopNode = tableNode
            Else
                MessageBox.Show("", "标签", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
        End With
    End Sub

    ''' <summary>
    ''' 打开SQL测试窗口
    ''' </summary>
    ''' <param name="sender">控件标识</param>
    ''' <param name="e">事件参数</param>
    ''' <remarks></remarks>
    Private Sub OnTestSqlClick(ByVal sender As Object, ByVal e As EventArgs)
        If GetTaskManageGroup().advancedUploadMyDatabaseComboBox.SelectedItem Is Nothing Then
            MessageBox.Show("没有选择链接！", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Dim selected = CType(GetTaskManageGroup().advancedUploadMyDatabaseComboBox.SelectedItem, KeyValuePair(Of String, ApplicationData.DataBaseInfo))
        Dim dbInfo As ApplicationData.DataBaseInfo = selected.Value
        Dim frm As New TestSQL()
        ' Each tree is handed to the test form only when it has nodes. Otherwise that property is
        ' left unset.
        If GetTaskManageGroup().pendingImportDataTreeView.Nodes.Count > 0 Then
            frm.PendingDataTree = GetTaskManageGroup().pendingImportDataTreeView
        End If
        If GetTaskManageGroup().myDatabaseTreeView.Nodes.Count > 0 Then
            frm.DatabaseTree = GetTaskManageGroup().myDatabaseTreeView
        End If
        frm.DatabaseSettings = dbInfo
        ' The form is shown modeless and works on the live TreeViews rather than on copies.
        frm.Show()
    End Sub

    ''' <summary>
    ''' 选中运营商标签节点
    ''' </summary>
    ''' <param name="sender">控件标识</param>
    ''' <param name="e">事件参数</param>
    ''' <remarks></remarks>
    Private Sub OnSelectDataNodeClick(ByVal sender As Object, ByVal e As EventArgs)
        If GetTaskManageGroup().pendingImportDataTreeView.Nodes.Count > 0 Then
            ' Selecting the operator root by key goes through the same selection logic as a user
            ' click, if the tree's selection handler is wired.
            GetTaskManageGroup().pendingImportDataTreeView.SelectedNode = GetTaskManageGroup().pendingImportDataTreeView.Nodes("运营商标签")
        End If
    End Sub

#End Region


End Module
