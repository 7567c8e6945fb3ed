' Edits the SourceCatalog kept in the Tag of pendingImportDataTreeView: tag entries are saved from
' the options panel, row and column rules are added, tags are deleted, and the catalog is saved to
' or loaded from a project file. LoadProject is what places a catalog in that Tag, and
' SaveLabelClick, AddRowRuleClick, AddColumnRuleClick and DeleteNodeClick read it without a null
' check. After catalog.Nodes changes, the handlers rebuild loopStorageTreeView and
' sqlStatementTreeView through FillTree, with the flag False for the first and True for the
' second. Text matched by a pattern from StringTable becomes links to fields in PrimaryFields,
' SecondaryFields or ExtraFields, chosen by the part of each match before its first dot.
Imports System.Text.RegularExpressions
Imports System.Web
Partial Public Module Runing

#Region "用字符匹配标签分隔符"
    ''' <summary>
    ''' Saves one tag from the panel into catalog.ExtraFields. It reuses the entry with the same
    ''' trimmed name, or builds a new one whose kind is 数值 when advancedUploadNumberRadioButton is
    ''' checked and 字符 otherwise.
    ''' </summary>
    Private Sub SaveLabelClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim current As OptionsPanel = GetTaskManageGroup()
        If current.advancedUploadDataNameTextBox.TextLength = 0 Then
            MessageBox.Show("标签名不能为空...", "提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
            current.advancedUploadDataNameTextBox.Focus()
            Return
        End If
        Dim catalog As SourceCatalog = GetTaskManageGroup().pendingImportDataTreeView.Tag
        Dim entry As SourceCatalog.CatalogField
        ' The key is the trimmed text, so " abc " and "abc" refer to the same entry.
        If catalog.ExtraFields.ContainsKey(current.advancedUploadDataNameTextBox.Text.Trim()) Then
            entry = catalog.ExtraFields(current.advancedUploadDataNameTextBox.Text.Trim())
        Else
            ' A new entry is not put into ExtraFields until the end of the method, after every
            ' check has passed, so a refused save leaves no new entry behind.
            entry = New SourceCatalog.CatalogField(current.advancedUploadDataNameTextBox.Text.Trim(), IIf(current.advancedUploadNumberRadioButton.Checked, SourceCatalog.ValueKind.数值, SourceCatalog.ValueKind.字符), catalog, True)
        End If
        ' The text box is checked before anything is assigned, so a refused save leaves an
        ' existing entry as it was. advancedUploadDatabaseRadioButton selects match mode, where the match text may not
        ' be empty; an empty delimiter is kept only once the user answers Yes.
        If current.advancedUploadDatabaseRadioButton.Checked AndAlso current.advancedUploadValueTextBox().Text.Trim().Length = 0 Then
            MessageBox.Show("没有填写用于匹配的文本...", "提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
            current.advancedUploadValueTextBox().Focus()
            Return
        ElseIf Not current.advancedUploadDatabaseRadioButton.Checked AndAlso entry.Kind <> SourceCatalog.ValueKind.数值 AndAlso current.advancedUploadValueTextBox().Text.Trim().Length = 0 Then
            If MessageBox.Show("分隔符没有填写，是否继续？", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Error) = DialogResult.No Then
                current.advancedUploadValueTextBox().Focus()
                Return
            End If
        End If
        ' These flags are copied straight from the check boxes; IsNullable is the flag that
        ' records match mode.
        entry.Caption = current.advancedUploadRemarkTextBox.Text.Trim()
        entry.IsNullable = current.advancedUploadDatabaseRadioButton.Checked
        entry.IsHidden = current.advancedUploadIncrementCheckBox.Checked
        entry.IsReadOnly = current.advancedUploadRangeValueCheckBox.Checked

        ' IsHidden wins over IsReadOnly: with both boxes checked, only the first branch runs, and
        ' MaxLength comes from advancedUploadIncrementNumericUpDown. With neither box checked,
        ' MaxLength and DefaultValue keep whatever the entry already held.
        If entry.IsHidden Then
            ' Convert.ToInt32 rounds a Decimal half to even, so a control value of 2.5 gives 2 and
            ' 3.5 gives 4.
            entry.MaxLength = Convert.ToInt32(current.advancedUploadIncrementNumericUpDown.Value)
            entry.DefaultValue = current.advancedUploadRangeLowerNumericUpDown.Value
        ElseIf entry.IsReadOnly Then
            entry.MaxLength = Convert.ToInt32(current.advancedUploadRangeUpperNumericUpDown.Value)
            entry.DefaultValue = current.advancedUploadRangeLowerNumericUpDown.Value
        End If
        ' advancedUploadDatabaseRadioButton selects match mode, where Hint holds the match text. Otherwise the entry is
        ' a delimiter rule.
        If entry.IsNullable Then
            entry.Hint = current.advancedUploadValueTextBox().Text.Trim()
            ' Each match is split in two: the text before the first "." picks the collection and
            ' the text after the first ":" is the key. For a match "过滤.a:b", fieldSet is "过滤" and
            ' the link goes to SecondaryFields("b").
            Dim matches As MatchCollection = System.Text.RegularExpressions.Regex.Matches(entry.Hint, StringTable.GetString(305084910))
            For Each item As Match In matches
                If item.Length > 0 Then
                    Dim fieldSet As String = item.Value.Split(New Char() {"."c})(0)
                    Dim colonIndex As Integer = item.Value.IndexOf(":")
                    ' A match with no colon, or with a colon at position 0, is skipped. A match
                    ' with no dot keeps its whole text as fieldSet and so matches no Case.
                    If colonIndex > 0 Then
                        Dim fieldName As String = item.Value.Substring(colonIndex + 1)
                        Select Case fieldSet
                            Case "配置"
                                ' fieldName must already exist in the chosen collection, or the
                                ' lookup fails partway through the loop, after earlier links have
                                ' been added.
                                entry.AddLink(item.Value, catalog.PrimaryFields(fieldName))
                            Case "过滤"
                                entry.AddLink(item.Value, catalog.SecondaryFields(fieldName))
                            Case "标签"
                                entry.AddLink(item.Value, catalog.ExtraFields(fieldName))
                        End Select
                    End If
                End If
            Next
        Else
            ' Numeric tags take advancedUploadRangeLowerNumericUpDown as MinLength and ignore the text box.
            If entry.Kind = SourceCatalog.ValueKind.数值 Then
                entry.MinLength = Convert.ToInt32(current.advancedUploadRangeLowerNumericUpDown.Value)
            Else
                ' This replaces any DefaultValue set from advancedUploadRangeLowerNumericUpDown
                ' above, so for a non-numeric delimiter tag the delimiter text is what remains.
                entry.DefaultValue = current.advancedUploadValueTextBox().Text.Trim()
                ' An empty delimiter, which is kept only after the user answered Yes, skips link
                ' parsing.
                If entry.DefaultValue.Length > 0 Then
                    Dim matches As MatchCollection = System.Text.RegularExpressions.Regex.Matches(entry.DefaultValue, StringTable.GetString(305084910))
                    For Each item As Match In matches
                        If item.Length > 0 Then
                            Dim fieldSet As String = item.Value.Split(New Char() {"."c})(0)
                            Dim colonIndex As Integer = item.Value.IndexOf(":")
                            If colonIndex > 0 Then
                                Dim fieldName As String = item.Value.Substring(colonIndex + 1)
                                Select Case fieldSet
                                    Case "配置"
                                        entry.AddLink(item.Value, catalog.PrimaryFields(fieldName))
                                    Case "过滤"
                                        entry.AddLink(item.Value, catalog.SecondaryFields(fieldName))
                                    Case "标签"
                                        entry.AddLink(item.Value, catalog.ExtraFields(fieldName))
                                End Select
                            End If
                        End If
                    Next
                End If
            End If
        End If
        ' Only a new name gets a node under "运营商标签"; an existing entry keeps its node and its old
        ' tooltip.
        If Not catalog.ExtraFields.ContainsKey(entry.Name) Then
            ' This check fails only for entries created above, because a reused entry was found
            ' under the same name.
            catalog.ExtraFields.Add(entry.Name, entry)
            '更新目录树
            Dim node As New System.Windows.Forms.TreeNode(entry.Name)
            node.Name = entry.Name
            node.ToolTipText = entry.Caption
            ' pendingImportDataTreeView must already hold a root node named "运营商标签", or this
            ' lookup fails after the entry has been added to the catalog.
            current.pendingImportDataTreeView.Nodes("运营商标签").Nodes.Add(node)
            current.pendingImportDataTreeView.ExpandAll()
        End If
        current = Nothing

        ' loopStorageTreeView is passed in without being cleared first, so its handling of nodes
        ' it already holds is decided inside FillTree.
        FillTree(catalog.Nodes, GetTaskManageGroup().loopStorageTreeView.Nodes, False)
        GetTaskManageGroup().sqlStatementTreeView.Nodes.Clear()
        ' sqlStatementTreeView is cleared first, so it is rebuilt entirely from catalog.Nodes.
        FillTree(catalog.Nodes, GetTaskManageGroup().sqlStatementTreeView.Nodes, True)
        GetTaskManageGroup().sqlStatementTreeView.ExpandAll()
    End Sub
    ''' <summary>
    ''' Shows only match-mode tags (IsNullable). A node already present under the key is relabelled;
    ''' a missing one is added. sqlStatementTreeView must hold a "可用标签" root, and catalog.Nodes must hold
    ''' an entry under the tag's Name, or the lookups fail.
    ''' </summary>
    Private Sub RebuildLabelTrees(ByVal catalog As SourceCatalog)
        If catalog Is Nothing Then
            Exit Sub
        End If
        ' Entries that are not in match mode are passed over, so delimiter and numeric tags get no
        ' node here.
        If catalog.ExtraFields.Count > 0 Then
            For Each s As KeyValuePair(Of String, SourceCatalog.CatalogField) In catalog.ExtraFields
                If s.Value.IsNullable Then
                    ' The string indexer of TreeNodeCollection looks up a node by Name and returns
                    ' Nothing when none matches, so this test picks between relabelling and
                    ' adding.
                    If Not GetTaskManageGroup().loopStorageTreeView.Nodes(s.Key) Is Nothing Then
                        Dim node As System.Windows.Forms.TreeNode = GetTaskManageGroup().loopStorageTreeView.Nodes(s.Key)
                        ' The label is "标签：", then the key, then "[", then Hint. A key "a" with
                        ' Hint "x" gives "标签：a[x".
                        node.Text = "标签：" & s.Key & "[" & s.Value.Hint
                        node.ToolTipText = "标签：" & s.Key & "[" & s.Value.Hint
                    Else
                        Dim node As New System.Windows.Forms.TreeNode("标签：" & s.Key & "[" & s.Value.Hint)
                        node.Name = s.Key
                        node.Tag = catalog.Nodes(s.Value.Name)
                        node.ToolTipText = "标签：" & s.Key & "[" & s.Value.Hint
                        GetTaskManageGroup().loopStorageTreeView.Nodes.Add(node)
                    End If

                    ' Under "可用标签" the node is keyed by tag name but shows only the Hint text.
                    If Not GetTaskManageGroup().sqlStatementTreeView.Nodes("可用标签").Nodes(s.Key) Is Nothing Then
                        Dim node As System.Windows.Forms.TreeNode = GetTaskManageGroup().sqlStatementTreeView.Nodes("可用标签").Nodes(s.Key)
                        node.Text = s.Value.Hint
                        node.ToolTipText = s.Value.Hint
                    Else
                        Dim node As New System.Windows.Forms.TreeNode(s.Value.Hint)
                        node.Name = s.Key
                        node.ToolTipText = s.Value.Hint
                        GetTaskManageGroup().sqlStatementTreeView.Nodes("可用标签").Nodes.Add(node)
                        GetTaskManageGroup().sqlStatementTreeView.ExpandAll()
                    End If

                End If
            Next
        End If
    End Sub
#End Region

#Region "添加匹配配置"
    ''' <summary>
    ''' Adds a top-level 提取行 rule named "记录：N" with one 标签 child called "名称", then rebuilds both
    ''' dependent trees.
    ''' </summary>
    Private Sub AddRowRuleClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim catalog As SourceCatalog = GetTaskManageGroup().pendingImportDataTreeView.Tag
        ' NextFreeIndex starts from 1. With "记录：1" and "记录：2" already among the top-level keys,
        ' the new rule is "记录：3".
        Dim ruleName As String = "记录：" & NextFreeIndex("记录：", catalog.Nodes, 1)
        Dim rule As New SourceCatalog.CatalogNode(catalog, ruleName)
        rule.Kind = SourceCatalog.CatalogNode.EntryKind.提取行
        Dim nameRule As New SourceCatalog.CatalogNode(catalog, "名称")
        nameRule.Kind = SourceCatalog.CatalogNode.EntryKind.标签
        rule.Children.Add("名称", nameRule)
        ' The name comes from NextFreeIndex, whose last step checks the top-level dictionary, so
        ' the key is not already present at that level.
        catalog.Nodes.Add(ruleName, rule)

        FillTree(catalog.Nodes, GetTaskManageGroup().loopStorageTreeView.Nodes, False)
        GetTaskManageGroup().sqlStatementTreeView.Nodes.Clear()
        FillTree(catalog.Nodes, GetTaskManageGroup().sqlStatementTreeView.Nodes, True)
        GetTaskManageGroup().sqlStatementTreeView.ExpandAll()
    End Sub
#End Region

#Region "添加提取配置"
    Private Sub AddColumnRuleClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim catalog As SourceCatalog = GetTaskManageGroup().pendingImportDataTreeView.Tag
        ' Same steps as AddRowRuleClick, but for a column rule (提取列) named "抓取：N".
        Dim ruleName As String = "抓取：" & NextFreeIndex("抓取：", catalog.Nodes, 1)
        Dim rule As New SourceCatalog.CatalogNode(catalog, ruleName)
        rule.Kind = SourceCatalog.CatalogNode.EntryKind.提取列
        Dim nameRule As New SourceCatalog.CatalogNode(catalog, "名称")
        nameRule.Kind = SourceCatalog.CatalogNode.EntryKind.标签
        rule.Children.Add("名称", nameRule)
        ' As with the row rule, the name is free among the top-level keys, which is the dictionary
        ' this Add writes to.
        catalog.Nodes.Add(ruleName, rule)

        FillTree(catalog.Nodes, GetTaskManageGroup().loopStorageTreeView.Nodes, False)
        GetTaskManageGroup().sqlStatementTreeView.Nodes.Clear()
        FillTree(catalog.Nodes, GetTaskManageGroup().sqlStatementTreeView.Nodes, True)
        GetTaskManageGroup().sqlStatementTreeView.ExpandAll()
    End Sub
#End Region

#Region "统计某项开头的树节点"
    ''' <summary>
    ''' Walks the tree depth first, passing index through every Children dictionary, then raises it
    ''' while prefix &amp; index is a key at this level. The final While only checks the dictionary
    ''' passed at this level. For example, if a child holds "记录：2" and the top holds "记录：1", the
    ''' child pass leaves 1, the top pass raises it to 2, and 2 is then also a child key.
    ''' </summary>
    Private Function NextFreeIndex(ByVal prefix As String, ByVal entries As Dictionary(Of String, SourceCatalog.CatalogNode), ByVal index As Integer) As Integer
        Dim pair As KeyValuePair(Of String, SourceCatalog.CatalogNode)
        For Each pair In entries
            If pair.Value.Children.Count > 0 Then
                index = NextFreeIndex(prefix, pair.Value.Children, index)
            End If
        Next
        ' Because index only grows as it is passed along, the result is never below any value
        ' reached in a child level.
        While entries.ContainsKey(prefix & index)
            index = index + 1
        End While
        Return index
    End Function
#End Region

#Region "保存任务"
    ''' <summary>
    ''' Checks the scheme name, the domain selection and the catalog, in that order, stopping at the
    ''' first that fails. It then copies the name, description and domain into the catalog and calls
    ''' Save.
    ''' </summary>
    Private Sub SaveProjectClick(ByVal sender As Object, ByVal e As EventArgs)
        If GetTaskManageGroup().advancedUploadSchemeNameTextBox.Text.Trim().Length = 0 Then
            MessageBox.Show("任务名不能为空...", "错误", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            GetTaskManageGroup().advancedUploadSchemeNameTextBox.Focus()
            Exit Sub
        End If
        If GetTaskManageGroup().advancedUploadMyDatabaseComboBox.SelectedItem Is Nothing Then
            MessageBox.Show("所属域名没有选择...", "错误", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Dim catalog As SourceCatalog = GetTaskManageGroup().pendingImportDataTreeView.Tag

        If IsNothing(catalog) Then
            MessageBox.Show("你没有创建或选择模板，不能保存任务...", "错误", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        catalog.TemplateName = GetTaskManageGroup().advancedUploadSchemeNameTextBox.Text.Trim()
        ' The description is stored untrimmed, unlike the scheme name.
        catalog.Description = GetTaskManageGroup().advancedUploadRuleDescriptionTextBox.Text
        ' The combo box Text is stored here, not its SelectedItem; OnDomainChanged writes the same
        ' value as the selection changes.
        catalog.DatabaseName = GetTaskManageGroup().advancedUploadMyDatabaseComboBox.Text
        catalog.Save()
        MessageBox.Show("任务保存成功...", "错误", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub
#End Region

#Region "导入任务"
    Private Sub OpenProjectClick(ByVal sender As Object, ByVal e As EventArgs)
        ' The shared dialog is switched to the project filter only for this call and is reset to
        ' the task filter afterwards, whether or not a file was chosen.
        GetTaskManageGroup().openFileDialog.Filter = "采集项目|*.xm"
        If GetTaskManageGroup().openFileDialog.ShowDialog() = DialogResult.OK Then
            LoadProject(GetTaskManageGroup().openFileDialog.FileName)
        End If
        GetTaskManageGroup().openFileDialog.Filter = "任务文件|*.rw"
    End Sub
    ''' <summary>
    ''' Reads a project into a fresh SourceCatalog. On success it restores the domain and name, puts
    ''' the catalog in the Tag, and rebuilds the label, source and dependent trees. On failure it
    ''' shows a message and leaves the current catalog in place.
    ''' </summary>
    Private Sub LoadProject(ByVal fileName As String)
        Dim catalog As New SourceCatalog
        If catalog.LoadFromFile(fileName) Then
            Dim domain As String = catalog.DatabaseName
            ' The domain is selected only when AppData knows it; otherwise the combo box keeps its
            ' earlier selection.
            If AppData.GetDataBaseInfos().ContainsKey(domain) Then
                ' KeyValuePair is a value type compared field by field, so this new pair selects
                ' the existing item with the same key and value.
                GetTaskManageGroup().advancedUploadMyDatabaseComboBox.SelectedItem = New KeyValuePair(Of String, ApplicationData.DataBaseInfo)(domain, AppData.GetDataBaseInfos()(domain))
            End If
            GetTaskManageGroup().advancedUploadSchemeNameTextBox.Text = catalog.TemplateName
            ' The Tag is set before the tree-building calls below, so each of them runs with the
            ' loaded catalog in place.
            GetTaskManageGroup().pendingImportDataTreeView.Tag = catalog
            ' BuildLabelTree is called as an event handler, with enableAdvancedUploadCheckBox as
            ' sender and no event arguments.
            BuildLabelTree(GetTaskManageGroup().enableAdvancedUploadCheckBox, Nothing)
            RebuildSourceTrees(catalog)
            FillTree(catalog.Nodes, GetTaskManageGroup().loopStorageTreeView.Nodes, False)
            GetTaskManageGroup().sqlStatementTreeView.Nodes.Clear()
            FillTree(catalog.Nodes, GetTaskManageGroup().sqlStatementTreeView.Nodes, True)
            GetTaskManageGroup().loopStorageTreeView.ExpandAll()
            GetTaskManageGroup().sqlStatementTreeView.ExpandAll()
        Else
            MessageBox.Show("导项目文件失败....", "提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

#End Region

#Region "删除标签和配置标签"
    ''' <summary>
    ''' Deletes the node stored in removeCustomDataMenuItem.Tag. When that node's Name is "标签",
    ''' every tag under it is removed; otherwise only that one tag is removed. Both dependent trees
    ''' are rebuilt afterwards.
    ''' </summary>
    Private Sub DeleteNodeClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim catalog As SourceCatalog = GetTaskManageGroup().pendingImportDataTreeView.Tag
        Dim selectedNode As TreeNode = GetTaskManageGroup().removeCustomDataMenuItem.Tag
        If selectedNode.TreeView Is GetTaskManageGroup().pendingImportDataTreeView Then
            If selectedNode.Name = "标签" Then
                If MessageBox.Show("确定要删除全部配置标签吗？", "提示", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) = DialogResult.OK Then
                    ' Item(0) is taken on every pass because child.Remove() shifts the remaining
                    ' nodes down, and the loop ends when the collection is empty.
                    While selectedNode.Nodes.Count <> 0
                        Dim child As TreeNode = selectedNode.Nodes.Item(0)
                        ' The tag leaves the catalog before its tree nodes are removed, so the
                        ' rebuild below no longer sees it.
                        catalog.RemoveTag(child.Name)
                        If Not child.Tag Is Nothing Then
                            ' When set, the Tag of a tag node is read as a List(Of TreeNode)
                            ' holding nodes in other trees that refer to it, and each of these is
                            ' detached.
                            Dim nodes As List(Of TreeNode) = child.Tag
                            For n As Integer = 0 To nodes.Count - 1
                                nodes.Item(n).Remove()
                            Next n
                        End If
                        child.Remove()
                    End While
                    ' Both trees are cleared and rebuilt only when the user confirms; on Cancel
                    ' nothing is changed.
                    GetTaskManageGroup().loopStorageTreeView.Nodes.Clear()
                    FillTree(catalog.Nodes, GetTaskManageGroup().loopStorageTreeView.Nodes, False)
                    GetTaskManageGroup().loopStorageTreeView.ExpandAll()
                    GetTaskManageGroup().sqlStatementTreeView.Nodes.Clear()
                    FillTree(catalog.Nodes, GetTaskManageGroup().sqlStatementTreeView.Nodes, True)
                    GetTaskManageGroup().sqlStatementTreeView.ExpandAll()
                End If
            Else
                If MessageBox.Show("确定要删除标签：" & selectedNode.Name & " 吗？", "提示", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) = DialogResult.OK Then
                    catalog.RemoveTag(selectedNode.Name)
                    If Not selectedNode.Tag Is Nothing Then
                        Dim nodes As List(Of TreeNode) = selectedNode.Tag
                        For n As Integer = 0 To nodes.Count - 1
                            nodes.Item(n).Remove()
                        Next n
                    End If
                    selectedNode.Remove()
                    ' After the removal, both dependent trees are cleared and rebuilt from
                    ' catalog.Nodes.
                    GetTaskManageGroup().loopStorageTreeView.Nodes.Clear()
                    FillTree(catalog.Nodes, GetTaskManageGroup().loopStorageTreeView.Nodes, False)
                    GetTaskManageGroup().loopStorageTreeView.ExpandAll()
                    GetTaskManageGroup().sqlStatementTreeView.Nodes.Clear()
                    FillTree(catalog.Nodes, GetTaskManageGroup().sqlStatementTreeView.Nodes, True)
                    GetTaskManageGroup().sqlStatementTreeView.ExpandAll()
                End If
            End If
        ElseIf selectedNode.TreeView Is GetTaskManageGroup().myDatabaseTreeView Then

        End If
    End Sub
#End Region

#Region "域名改变"
    ''' <summary>
    ''' Keeps catalog.DatabaseName matched to the combo box text whenever a catalog is loaded; with
    ''' no catalog, the change is ignored.
    ''' </summary>
    Private Sub OnDomainChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim catalog As SourceCatalog = GetTaskManageGroup().pendingImportDataTreeView.Tag
        If Not catalog Is Nothing Then
            catalog.DatabaseName = GetTaskManageGroup().advancedUploadMyDatabaseComboBox.Text
        End If
    End Sub
#End Region
End Module
