Imports 淘客采集大师.Runing.SourceCatalog

''' <summary>高级上传's trees of the rules, the catalog and 我的数据库: delete, drag-drop, connect, 获取字段, and the SQL test window.</summary>
Public Class RuleTreeTests
    Implements IDisposable

    ''' <summary>
    ''' These are the texts of dismissed message boxes. The list is reassigned at each step, so its
    ''' count covers only that step's boxes.
    ''' </summary>
    Private _messages As List(Of String)

    Public Sub Dispose() Implements IDisposable.Dispose
        DismissMessageBoxes()
        CloseWindows()
        ' Resets the application title after each test.
        AppUtilities.ApplicationTitle = String.Empty
    End Sub

    ''' <summary>
    ''' A project with the field 标题 and the replacement word 词A, and the tree of the rules as the
    ''' delete reads it: 标题 and the group 标题内容替换词组 under 采集内容, 词A in the group.
    ''' </summary>
    Private Shared Function NewRuleTree(ByVal panel As OptionsPanel, ByVal word As String) As TreeNode
        ' The project keeps the title as a primary field and the word as a secondary field. The
        ' tree below mirrors that structure for the delete.
        Dim project As New Runing.SourceCatalog()
        project.PrimaryFields.Add("标题", New CatalogField("标题", "标题", ValueKind.Text, project, False))
        project.SecondaryFields.Add(word, New CatalogField(word, word, ValueKind.Text, project, False))
        ' The panel reads the project from this tree's Tag.
        panel.pendingImportDataTreeView.Tag = project
        panel.pendingImportDataTreeView.Nodes.Clear()
        Dim content As TreeNode = panel.pendingImportDataTreeView.Nodes.Add("采集内容", "采集内容")
        content.Nodes.Add("标题", "标题")
        ' Returns the word's node, three levels deep: 采集内容, then 标题内容替换词组, then the word.
        Return content.Nodes.Add("标题内容替换词组", "标题内容替换词组").Nodes.Add(word, word)
    End Function

    ''' <summary>A link node in 我的数据库 under goods ▸ title, listed in the Tag of the rule node it links.</summary>
    Private Shared Function Link(ByVal panel As OptionsPanel, ByVal ruleNode As TreeNode, ByVal name As String) As TreeNode
        ' Each call adds a new goods ▸ title path, so repeated calls leave several goods roots
        ' with the same key.
        Dim column As TreeNode = panel.myDatabaseTreeView.Nodes.Add("goods", "goods").Nodes.Add("title", "title")
        Dim node As TreeNode = column.Nodes.Add(name, name)
        ' The Tag is replaced, not appended to, so after each call the word lists exactly this one
        ' link.
        ruleNode.Tag = New List(Of TreeNode) From {node}
        Return node
    End Function

    Private Shared Sub DeleteFromMenu(ByVal panel As OptionsPanel, ByVal node As TreeNode)
        ' The context menu's Tag names the node the delete applies to; PerformClick runs the
        ' handler as a user click would.
        panel.advancedUploadEditContextMenuStrip.Tag = node
        panel.RemoveStorageSettingsMenuItem.PerformClick()
    End Sub

    <Fact>
    Public Sub DeletingTheReplacementWordsRemovesEachWordsLinks()
        Dim panel As OptionsPanel = OpenPanelOnTheTestDatabase(_messages)
        Dim word As TreeNode = NewRuleTree(panel, "词A")
        ' Every prompt is answered OK and its text recorded.
        _messages = DismissMessageBoxes("OK")
        ' Through the group node itself.
        Dim linked As TreeNode = Link(panel, word, "词A")
        ' word.Parent is the group node.
        DeleteFromMenu(panel, word.Parent)
        ' A Nothing TreeView means the link was taken out of its tree.
        Assert.Null(linked.TreeView)
        Assert.Null(word.Tag)
        ' Through the root 采集内容, which asks first.
        linked = Link(panel, word, "词A")
        ' Deleting from the root prompts once. Deleting the group prompted none, since the list
        ' was set before both deletes.
        DeleteFromMenu(panel, word.Parent.Parent)
        Assert.Equal(1, _messages.Count)
        Assert.Null(linked.TreeView)
        Assert.Null(word.Tag)
    End Sub

    ''' <summary>
    ''' The link's name is the group, the hidden separator and the word; the stand-in's digits are not
    ''' stripped from it, so the word is keyed by the whole name.
    ''' </summary>
    <Fact>
    Public Sub DeletingAReplacementWordsLinkIn我的数据库UnlistsItFromTheWord()
        Dim panel As OptionsPanel = OpenPanelOnTheTestDatabase(_messages)
        ' The word and its link share the full dotted name.
        Dim word As TreeNode = NewRuleTree(panel, "标题内容替换词组.词A")
        Dim linked As TreeNode = Link(panel, word, "标题内容替换词组.词A")
        _messages = DismissMessageBoxes("OK")
        DeleteFromMenu(panel, linked)
        Assert.Null(linked.TreeView)
        ' Unlike deleting the group, which set the word's Tag to Nothing, this keeps the list and
        ' only empties it.
        Assert.Empty(CType(word.Tag, List(Of TreeNode)))
    End Sub

    <Fact>
    Public Sub DraggingInTheCatalogTreeKeepsEachEntryOnceAndNeverIntoItself()
        Dim panel As OptionsPanel = OpenPanelOnTheTestDatabase(_messages)
        Dim project As New Runing.SourceCatalog()
        ' 乙 is a child of 甲 in the catalog. Each tree node's Tag holds its entry.
        Dim a As New CatalogNode(project, "甲"), b As New CatalogNode(project, "乙")
        a.Children.Add("乙", b)
        project.Nodes.Add("甲", a)
        panel.pendingImportDataTreeView.Tag = project
        Dim tree As TreeView = panel.loopStorageTreeView
        Dim nodeA As TreeNode = tree.Nodes.Add("甲", "甲")
        nodeA.Tag = a
        Dim nodeB As TreeNode = nodeA.Nodes.Add("乙", "乙")
        nodeB.Tag = b
        ' Showing the tab, expanding all nodes and pumping events gives the nodes real Bounds for
        ' the drop points.
        ShowItsTab(tree)
        tree.ExpandAll()
        Application.DoEvents()
        ' This raises the protected OnDragDrop through reflection, with screen coordinates as real
        ' drag events carry them and the dragged node inside a DataObject.
        Dim drop = Sub(dragged As TreeNode, at As Drawing.Point)
                       Dim screen As Drawing.Point = tree.PointToScreen(at)
                       Dim e As New DragEventArgs(New DataObject(dragged), 0, screen.X, screen.Y, DragDropEffects.All, DragDropEffects.Move)
                       GetType(Control).GetMethod("OnDragDrop", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(tree, {e})
                   End Sub
        ' The container 甲 onto the middle of its own child.
        drop(nodeA, New Drawing.Point(nodeB.Bounds.X + 2, nodeB.Bounds.Y + nodeB.Bounds.Height \ 2))
        ' A container dropped onto its own child moves nothing, and the catalog still holds 甲.
        Assert.Same(nodeA, tree.Nodes("甲"))
        Assert.Same(nodeB, nodeA.Nodes("乙"))
        Assert.True(project.Nodes.ContainsKey("甲"))
        ' Its last child 乙 out onto empty space.
        drop(nodeB, New Drawing.Point(2, tree.ClientSize.Height - 2))
        ' 乙 leaves 甲's children. The SQL tree follows, with 乙 now at the top level.
        Assert.Empty(project.Nodes("甲").Children)
        Assert.Equal(0, panel.sqlStatementTreeView.Nodes("甲").Nodes.Count)
        Assert.NotNull(panel.sqlStatementTreeView.Nodes("乙"))
    End Sub

    <Fact>
    Public Sub ConnectingAgainAfterChoosingAnotherDatabaseUsesThatDatabase()
        Dim panel As OptionsPanel = OpenPanelOnTheTestDatabase(_messages)
        Dim project As New Runing.SourceCatalog()
        project.Nodes.Add("甲", New CatalogNode(project, "甲"))
        project.Records = New List(Of Runing.AcquisitionResult.Record)
        panel.pendingImportDataTreeView.Tag = project
        ' A second database, reached through the combo box at index 1.
        Dim other As New Runing.ApplicationData.DataBaseInfo("库乙", "127.0.0.1", "3306", "other", "taoke", "taoke", String.Empty, Runing.ApplicationData.DataType.MySql)
        panel.advancedUploadMyDatabaseComboBox.Items.Add(New KeyValuePair(Of String, Runing.ApplicationData.DataBaseInfo)("库乙", other))
        panel.advancedUploadMyDatabaseComboBox.SelectedIndex = 0
        ' The first click connects with the first entry, and the second click repeats that
        ' connection.
        ClickOnItsTab(panel.advancedUploadStartDebugButton)
        ClickOnItsTab(panel.advancedUploadStartDebugButton)
        panel.advancedUploadMyDatabaseComboBox.SelectedIndex = 1
        ClickOnItsTab(panel.advancedUploadStartDebugButton)
        ' The panel keeps the binding in the SQL tree's Tag.
        Dim binding As CatalogBinding = panel.sqlStatementTreeView.Tag
        Assert.True(binding.IsBuilt())
        ' After reconnecting, the binding holds the very instance chosen in the box.
        Assert.Same(other, binding.Database)
    End Sub

    <Fact>
    Public Sub SavingARuleWhosePathNamesNoFieldSavesNothing()
        Dim panel As OptionsPanel = OpenPanelOnTheTestDatabase(_messages)
        Dim project As New Runing.SourceCatalog("方案甲")
        panel.pendingImportDataTreeView.Tag = project
        panel.EntryNameTextBox.Text = "goods"
        ' The first path is the string on its own; the second adds a field name that does not
        ' exist.
        For Each path As String In {StringTable.GetString(305089435), StringTable.GetString(305089435) & ".无此字段"}
            panel.ValueTextBox.Text = path
            ClickOnItsTab(panel.saveRuleButton)
            ' No entry is added for either path.
            Assert.Empty(project.Nodes)
        Next
    End Sub

    <Fact>
    Public Sub ATagEditRefusedForAnEmptyTextLeavesTheTagAsItWas()
        Dim panel As OptionsPanel = OpenPanelOnTheTestDatabase(_messages)
        ' The label tree hangs the list fields under 列表及颜色, a name the stand-in hides.
        Dim project As New Runing.SourceCatalog("方案甲")
        project.PrimaryFields.Add("列表及颜色", New CatalogField("列表及颜色", "列表及颜色", ValueKind.Text, project, False))
        panel.pendingImportDataTreeView.Tag = project
        ' These settings add a tag named 颜色 whose value is 红.
        panel.enableAdvancedUploadCheckBox.Checked = True
        panel.advancedUploadDataNameTextBox.Text = "颜色"
        panel.advancedUploadCharacterRadioButton.Checked = True
        panel.advancedUploadDatabaseRadioButton.Checked = True
        panel.advancedUploadValueTextBox.Text = "红"
        ClickOnItsTab(panel.advancedUploadAddButton)
        ' Extra fields are keyed by the data name.
        Dim tag As CatalogField = project.ExtraFields("颜色")

        ' The match text emptied and the tag hidden: the save is refused.
        _messages = DismissMessageBoxes()
        panel.advancedUploadIncrementCheckBox.Checked = True
        panel.advancedUploadValueTextBox.Text = String.Empty
        ClickOnItsTab(panel.advancedUploadAddButton)
        ' One refusal box, and none of the edit is applied.
        Assert.Equal(1, _messages.Count)
        ' The hint is still 红 and the tag is not hidden.
        Assert.Equal({"红", "False"}, {tag.Hint, tag.IsHidden.ToString()})

        ' As a delimiter rule with no delimiter, answered No.
        _messages = DismissMessageBoxes("No")
        panel.advancedUploadCustomRadioButton.Checked = True
        ClickOnItsTab(panel.advancedUploadAddButton)
        Assert.Equal(1, _messages.Count)
        ' Answering No abandons the save. IsHidden stays False even though the increment box is
        ' still checked.
        Assert.Equal({"True", "False"}, {tag.IsNullable.ToString(), tag.IsHidden.ToString()})
    End Sub

    <Fact>
    Public Sub 获取字段WithNoConnectionChosenSaysSo()
        Dim panel As OptionsPanel = OpenPanelOnTheTestDatabase(_messages)
        panel.pendingImportDataTreeView.Tag = New Runing.SourceCatalog()
        Dim tree As TreeView = panel.myDatabaseTreeView
        ShowItsTab(tree)
        tree.SelectedNode = tree.Nodes.Add("goods", "goods")
        ' -1 leaves no connection chosen.
        panel.advancedUploadMyDatabaseComboBox.SelectedIndex = -1
        panel.getFieldButton.PerformClick()
        ' The message comes through the message loop, so events are pumped until exactly one box
        ' appears.
        Assert.True(PumpUntil(Function() _messages.Count = 1))
        ' No columns are added under goods.
        Assert.Empty(tree.Nodes("goods").Nodes)
    End Sub

    <Fact>
    Public Sub AFragmentReplacesOnlyTheSelectedText()
        Dim window As New TestSQL With {.DatabaseSettings = DatabaseTests.TestDatabase()}
        window.Show()
        window.SqlTextBox.Text = "SELECT a FROM t WHERE a > 0"
        ' "SELECT " is seven characters, so index 7 selects only the "a".
        window.SqlTextBox.Select(7, 1)
        window.MinMenuItem.PerformClick()
        ' Only that one character is replaced by the fragment; the text on both sides stays as it
        ' was.
        Assert.Equal("SELECT SELECT MIN(列名) FROM 表名 WHERE 条件 FROM t WHERE a > 0", window.SqlTextBox.Text)
    End Sub
End Class
