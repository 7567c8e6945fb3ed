' Handles drag-and-drop mapping of catalog fields onto database fields across several tree views,
' plus two keyword searches that fill selection lists from fetched HTML. A drop of an Object()
' payload records a FieldOption on the dragged catalog field and updates the catalog's node
' dictionary. RebuildSourceTrees then redraws table, field and link nodes in myDatabaseTreeView,
' and FillTree mirrors the catalog nodes into loopStorageTreeView and sqlStatementTreeView.
' FindEntry and FindTreeNode are the depth-first name lookups both of these rely on. The two
' searches share one URL base, pass it to GetHtml, pull a block and its items out with regular
' expressions, and bracket the work with progress calls on the main form.
Imports System.Text.RegularExpressions

Partial Public Module Runing

    ''' <summary>
    ''' Only drops carrying an Object() payload are handled. Element 0 is used as the dragged
    ''' TreeNode, and its parent's Name picks which catalog dictionary holds the field.
    ''' </summary>
    Private Sub HandleFieldTreeDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        If e.Data.GetDataPresent(GetType(Object())) = False Then Exit Sub
        Dim targetTree As TreeView = GetTaskManageGroup().myDatabaseTreeView
        Dim pos As New Point(e.X, e.Y)
        ' Drop coordinates arrive in screen space, so they are converted to the tree's client
        ' space before hit-testing. A miss, or a root (table) node, ends the drop.
        Dim targetNode As TreeNode = targetTree.GetNodeAt(targetTree.PointToClient(pos))
        If targetNode Is Nothing OrElse targetNode.Parent Is Nothing Then Exit Sub
        '不能拖到父级节点中
        If targetNode.Parent IsNot Nothing AndAlso targetNode.Nodes.Count > 0 Then Exit Sub
        ' Together with the leaf check above, the target must be a childless node at depth 1 (a
        ' field directly under a table) or at depth 3 or deeper. Depth 2 is where
        ' RebuildSourceTrees puts link nodes, so dropping onto a link is refused. A field that
        ' already shows a link has children, so it is refused too.
        If targetNode.Parent IsNot Nothing AndAlso targetNode.Parent.Parent IsNot Nothing AndAlso targetNode.Parent.Parent.Parent Is Nothing Then Exit Sub
        ' The catalog used by this drop is the one kept in the Tag of pendingImportDataTreeView.
        Dim catalog As SourceCatalog = GetTaskManageGroup().pendingImportDataTreeView.Tag
        Dim data As Object() = DirectCast(e.Data.GetData(GetType(Object())), Object())        '拿到拖动的数据
        Dim draggedNode As TreeNode = data(0)
        Dim entry As SourceCatalog.CatalogField
        ' A dragged node outside the three category parents ends the drop before anything is
        ' changed. The dictionary lookup by node Name expects the field to exist under that key.
        Select Case draggedNode.Parent.Name
            Case StringTable.GetString(305089435)
                entry = catalog.PrimaryFields(draggedNode.Name)
            Case StringTable.GetString(305089381)
                entry = catalog.ExtraFields(draggedNode.Name)
            Case StringTable.GetString(305087306)
                entry = catalog.SecondaryFields(draggedNode.Name)
            Case Else : Exit Sub
        End Select
        ' The option stores the target table name as its key and the field name as its text, and
        ' RebuildSourceTrees reads them back as Options(i).Key and Options(i).Text. Dropping the
        ' same pair twice adds a second equal option, but the rebuild reuses nodes by name, so no
        ' duplicate tree nodes appear.
        entry.Options.Add(New SourceCatalog.CatalogField.FieldOption(targetNode.Parent.Name, targetNode.Name))

        ' A nullable field also gets a catalog node of its own. FindEntry looks for it anywhere in
        ' the catalog; if none exists it is added at the top level. Each child field is then
        ' registered on it with AddTag.
        If entry.IsNullable = True Then
            Dim entryNode As SourceCatalog.CatalogNode = FindEntry(catalog.Nodes, entry.Name)
            If entryNode Is Nothing Then
                entryNode = New SourceCatalog.CatalogNode(catalog, entry.Name, entry.Name, entry.Hint, entry)
                catalog.Nodes.Add(entry.Name, entryNode)
            End If
            If entry.Children IsNot Nothing Then
                For Each pair As KeyValuePair(Of String, SourceCatalog.CatalogField) In entry.Children
                    entryNode.AddTag(pair.Key, pair.Value)
                Next
            End If
        End If
        ' The target table gets a catalog node keyed by its name. The mapping is the target field
        ' name plus a path made of the category name, a separator string and the dragged field
        ' name. It goes to the constructor for a new node, or to AddTag for an existing one.
        Dim parentEntry As SourceCatalog.CatalogNode = FindEntry(catalog.Nodes, targetNode.Parent.Name)
        If parentEntry Is Nothing Then
            catalog.Nodes.Add(targetNode.Parent.Name, New SourceCatalog.CatalogNode(catalog, targetNode.Parent.Name, targetNode.Parent.Name, targetNode.Name, draggedNode.Parent.Name & StringTable.GetString(305094370) & draggedNode.Name))
        Else
            parentEntry.AddTag(targetNode.Name, draggedNode.Parent.Name & StringTable.GetString(305094370) & draggedNode.Name)
        End If
        ' The field tree is rebuilt first. The catalog tree is then filled without clearing, which
        ' reuses existing nodes by name. sqlStatementTreeView is cleared and refilled in display mode, so
        ' its text is always rebuilt from scratch.
        RebuildSourceTrees(catalog)
        FillTree(catalog.Nodes, GetTaskManageGroup().loopStorageTreeView.Nodes, False)
        GetTaskManageGroup().sqlStatementTreeView.Nodes.Clear()
        FillTree(catalog.Nodes, GetTaskManageGroup().sqlStatementTreeView.Nodes, True)
        GetTaskManageGroup().sqlStatementTreeView.ExpandAll()
    End Sub

    ''' <summary>
    ''' Depth-first lookup by key. The current dictionary is checked directly first, then each entry
    ''' with children is searched in enumeration order. The first match in that order wins, even if
    ''' a later branch holds the key nearer the top. Every entry's Children must be non-Nothing
    ''' because Count is read on it. Returns Nothing when no level has the key.
    ''' </summary>
    Public Function FindEntry(ByVal entries As Dictionary(Of String, SourceCatalog.CatalogNode), ByVal name As String) As SourceCatalog.CatalogNode
        If entries.ContainsKey(name) Then
            Return entries(name)
        Else
            Dim found As SourceCatalog.CatalogNode = Nothing
            For Each pair As KeyValuePair(Of String, SourceCatalog.CatalogNode) In entries
                ' found is only reassigned for entries with children, so it stays Nothing after a
                ' miss and the loop keeps going.
                If pair.Value.Children.Count > 0 Then
                    found = FindEntry(pair.Value.Children, name)
                End If
                If found IsNot Nothing Then
                    Return found
                End If
            Next
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' The three loops differ only in the link node's Name and in where the source node is looked
    ''' up. For each option, a table node at the root and a field node under it are created when
    ''' missing. A blue link node (image 5) is then added under the field unless one with that Name
    ''' already exists.
    ''' </summary>
    Private Sub RebuildSourceTrees(ByVal catalog As SourceCatalog)
        For Each pair As KeyValuePair(Of String, SourceCatalog.CatalogField) In catalog.PrimaryFields
            If pair.Value.Options.Count > 0 Then
                For index As Integer = 0 To pair.Value.Options.Count - 1
                    ' TreeNodeCollection's string indexer matches on Name and returns Nothing when
                    ' no node has that key, which is what lets existing table nodes be reused.
                    Dim tableNode As TreeNode = GetTaskManageGroup().myDatabaseTreeView.Nodes(pair.Value.Options(index).Key)
                    If tableNode Is Nothing Then
                        tableNode = New TreeNode(pair.Value.Options(index).Key)
                        tableNode.Name = pair.Value.Options(index).Key
                        tableNode.ToolTipText = StringTable.GetString(305086232) & tableNode.Text
                        GetTaskManageGroup().myDatabaseTreeView.Nodes.Add(tableNode)
                    End If
                    Dim fieldNode As TreeNode = tableNode.Nodes(pair.Value.Options(index).Text)
                    If fieldNode Is Nothing Then
                        fieldNode = New TreeNode(pair.Value.Options(index).Text)
                        fieldNode.Name = pair.Value.Options(index).Text
                        fieldNode.ToolTipText = StringTable.GetString(305084543) & fieldNode.Text
                        fieldNode.ImageIndex = 4
                        tableNode.Nodes.Add(fieldNode)
                    End If
                    ' The prefixed name serves as the duplicate check. Because the prefix is only
                    ' in Name, the visible text is just the field name.
                    If fieldNode.Nodes(StringTable.GetString(305085393) & pair.Value.Name) Is Nothing Then
                        Dim linkNode As New TreeNode(pair.Value.Name)
                        linkNode.Name = StringTable.GetString(305085393) & pair.Value.Name
                        linkNode.ToolTipText = pair.Value.Caption
                        linkNode.ImageIndex = 5
                        linkNode.ForeColor = Color.Blue
                        fieldNode.Nodes.Add(linkNode)
                        fieldNode.Expand()
                        ' The matching source node in pendingImportDataTreeView is switched to
                        ' image 6. Its Tag collects every link node created for it, so one source
                        ' field can point at several database fields.
                        Dim sourceNode As TreeNode = GetTaskManageGroup().pendingImportDataTreeView.Nodes(StringTable.GetString(305089435)).Nodes(pair.Value.Name)
                        sourceNode.ImageIndex = 6
                        Dim links As List(Of TreeNode)
                        ' The list is created on the first link and reused afterwards. Links are
                        ' only appended when a new link node is made, so repeated rebuilds do not
                        ' add duplicates.
                        If sourceNode.Tag Is Nothing Then
                            links = New List(Of TreeNode)
                            sourceNode.Tag = links
                        Else
                            links = CType(sourceNode.Tag, List(Of TreeNode))
                        End If
                        links.Add(linkNode)
                    End If
                Next
            End If
        Next

        For Each pair As KeyValuePair(Of String, SourceCatalog.CatalogField) In catalog.ExtraFields
            If pair.Value.Options.Count > 0 Then
                For index As Integer = 0 To pair.Value.Options.Count - 1
                    Dim tableNode As TreeNode = GetTaskManageGroup().myDatabaseTreeView.Nodes(pair.Value.Options(index).Key)
                    If tableNode Is Nothing Then
                        tableNode = New TreeNode(pair.Value.Options(index).Key)
                        tableNode.Name = pair.Value.Options(index).Key
                        tableNode.ToolTipText = StringTable.GetString(305086232) & tableNode.Text
                        GetTaskManageGroup().myDatabaseTreeView.Nodes.Add(tableNode)
                    End If
                    Dim fieldNode As TreeNode = tableNode.Nodes(pair.Value.Options(index).Text)
                    If fieldNode Is Nothing Then
                        fieldNode = New TreeNode(pair.Value.Options(index).Text)
                        fieldNode.Name = pair.Value.Options(index).Text
                        fieldNode.ToolTipText = StringTable.GetString(305084543) & fieldNode.Text
                        fieldNode.ImageIndex = 4
                        tableNode.Nodes.Add(fieldNode)
                    End If
                    ' Extra fields use their own prefix, so an extra field and a primary field
                    ' with the same name can both link to one database field without colliding.
                    If fieldNode.Nodes(StringTable.GetString(305100614) & pair.Value.Name) Is Nothing Then
                        Dim linkNode As New TreeNode(pair.Value.Name)
                        linkNode.Name = StringTable.GetString(305100614) & pair.Value.Name
                        linkNode.ToolTipText = pair.Value.Caption
                        linkNode.ImageIndex = 5
                        linkNode.ForeColor = Color.Blue
                        fieldNode.Nodes.Add(linkNode)
                        fieldNode.Expand()
                        Dim sourceNode As TreeNode = GetTaskManageGroup().pendingImportDataTreeView.Nodes(StringTable.GetString(305089381)).Nodes(pair.Value.Name)
                        sourceNode.ImageIndex = 6
                        Dim links As List(Of TreeNode)
                        If sourceNode.Tag Is Nothing Then
                            links = New List(Of TreeNode)
                            sourceNode.Tag = links
                        Else
                            links = CType(sourceNode.Tag, List(Of TreeNode))
                        End If
                        links.Add(linkNode)
                    End If
                Next
            End If
        Next

        For Each pair As KeyValuePair(Of String, SourceCatalog.CatalogField) In catalog.SecondaryFields
            If pair.Value.Options.Count > 0 Then
                For index As Integer = 0 To pair.Value.Options.Count - 1
                    Dim tableNode As TreeNode = GetTaskManageGroup().myDatabaseTreeView.Nodes(pair.Value.Options(index).Key)
                    If tableNode Is Nothing Then
                        tableNode = New TreeNode(pair.Value.Options(index).Key)
                        tableNode.Name = pair.Value.Options(index).Key
                        tableNode.ToolTipText = StringTable.GetString(305086232) & tableNode.Text
                        GetTaskManageGroup().myDatabaseTreeView.Nodes.Add(tableNode)
                    End If
                    Dim fieldNode As TreeNode = tableNode.Nodes(pair.Value.Options(index).Text)
                    If fieldNode Is Nothing Then
                        fieldNode = New TreeNode(pair.Value.Options(index).Text)
                        fieldNode.Name = pair.Value.Options(index).Text
                        fieldNode.ToolTipText = StringTable.GetString(305084543) & fieldNode.Text
                        fieldNode.ImageIndex = 4
                        tableNode.Nodes.Add(fieldNode)
                    End If
                    ' Secondary links use the bare field name as their key, unlike the two
                    ' prefixed kinds above.
                    If fieldNode.Nodes(pair.Value.Name) Is Nothing Then
                        Dim linkNode As New TreeNode(pair.Value.Name)
                        linkNode.Name = pair.Value.Name
                        linkNode.ToolTipText = pair.Value.Caption
                        linkNode.ImageIndex = 5
                        linkNode.ForeColor = Color.Blue
                        fieldNode.Nodes.Add(linkNode)
                        fieldNode.Expand()
                        ' Secondary source nodes live inside the secondary category node, which
                        ' itself sits under the primary category node in pendingImportDataTreeView.
                        Dim sourceNode As TreeNode = GetTaskManageGroup().pendingImportDataTreeView.Nodes(StringTable.GetString(305089435)).Nodes(StringTable.GetString(305087306)).Nodes(pair.Value.Name)
                        sourceNode.ImageIndex = 6
                        Dim links As List(Of TreeNode)
                        If sourceNode.Tag Is Nothing Then
                            links = New List(Of TreeNode)
                            sourceNode.Tag = links
                        Else
                            links = CType(sourceNode.Tag, List(Of TreeNode))
                        End If
                        links.Add(linkNode)
                    End If
                Next
            End If
        Next
        ' Everything is expanded after the rebuild so new links are visible at once.
        GetTaskManageGroup().myDatabaseTreeView.ExpandAll()
    End Sub

    ''' <summary>
    ''' Mirrors a catalog node dictionary into a TreeNodeCollection recursively. Existing nodes are
    ''' found with FindTreeNode, which searches the whole subtree, so a key already present anywhere
    ''' below is reused rather than added again. Only new nodes get their Name and Tag set, while
    ''' Text, colour and image are recomputed on every call. forDisplay is passed down unchanged to
    ''' GetDisplayText.
    ''' </summary>
    Private Sub FillTree(ByVal entries As Dictionary(Of String, SourceCatalog.CatalogNode), ByRef nodes As TreeNodeCollection, ByVal forDisplay As Boolean)
        For Each pair As KeyValuePair(Of String, SourceCatalog.CatalogNode) In entries
            Dim node As TreeNode = FindTreeNode(nodes, pair.Key)
            If node Is Nothing Then
                node = New TreeNode()
                node.Name = pair.Key
                node.Tag = pair.Value
                ' Field nodes get image 8 when created, but the branch below overrides it with 14
                ' if the field has children.
                If pair.Value.Kind = SourceCatalog.CatalogNode.EntryKind.Field Then
                    node.ImageIndex = 8
                End If
                nodes.Add(node)
            End If
            ' Entries with children, and table, view or group entries, are shown as green headings
            ' with their key as text. Only the first case recurses.
            If pair.Value.Children.Count > 0 Then
                node.Text = pair.Key
                node.ForeColor = Color.Green
                node.ImageIndex = 14
                FillTree(pair.Value.Children, node.Nodes, forDisplay)
            ElseIf pair.Value.Kind = SourceCatalog.CatalogNode.EntryKind.Table OrElse pair.Value.Kind = SourceCatalog.CatalogNode.EntryKind.View OrElse pair.Value.Kind = SourceCatalog.CatalogNode.EntryKind.Group Then
                node.ImageIndex = 14
                node.Text = pair.Key
                node.ForeColor = Color.Green
            Else
                ' Leaf entries show GetDisplayText. For Field kind it is preceded by the name
                ' wrapped in two fixed strings; for other kinds it is preceded by an empty string.
                node.Text = IIf(pair.Value.Kind = SourceCatalog.CatalogNode.EntryKind.Field, StringTable.GetString(305089517) & pair.Value.Name & StringTable.GetString(305084832), String.Empty) & pair.Value.GetDisplayText(forDisplay)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same search order as FindEntry, but over tree nodes. A direct Name match in this collection
    ''' comes first, then each node with children is searched in index order. Example: with roots A
    ''' and B where only B's child is named x, A's subtree yields nothing and the B branch returns
    ''' x. Returns Nothing when no node in the subtree has that Name.
    ''' </summary>
    Public Function FindTreeNode(ByVal nodes As TreeNodeCollection, ByVal name As String) As TreeNode
        Dim found As TreeNode = nodes(name)
        If found Is Nothing Then
            For index As Integer = 0 To nodes.Count - 1
                If nodes(index).Nodes.Count > 0 Then
                    found = FindTreeNode(nodes(index).Nodes, name)
                End If
                If found IsNot Nothing Then
                    Return found
                End If
            Next
            Return Nothing
        Else
            Return found
        End If
    End Function

    ''' <summary>
    ''' Copy is offered only for the Object() payload and only when myDatabaseTreeView already has
    ''' nodes. Otherwise Effect keeps its default and the drop is refused.
    ''' </summary>
    Private Sub AllowTreeDragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        If e.Data.GetDataPresent(GetType(Object())) = False Then Exit Sub
        If GetTaskManageGroup().myDatabaseTreeView.Nodes.Count > 0 Then
            e.Effect = DragDropEffects.Copy
        End If
    End Sub

    ''' <summary>
    ''' The node is selected first so the user sees what is being dragged. The payload is a string,
    ''' which HandleFieldTreeDrop ignores and the text box accepts.
    ''' </summary>
    Private Sub BeginNodeDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs)
        Dim node As TreeNode = CType(e.Item, TreeNode)
        GetTaskManageGroup().myDatabaseTreeView.SelectedNode = node
        ' Root nodes (tables) send a path built from their own text. First-level nodes (fields)
        ' send one built from their own text and their parent's. Deeper link nodes start no drag.
        If node IsNot Nothing AndAlso node.Parent Is Nothing Then
            Dim path As String = StringTable.GetString(305079366) & node.Text & StringTable.GetString(305079376) '为节点传递路径
            GetTaskManageGroup().myDatabaseTreeView.DoDragDrop(path, DragDropEffects.Copy)
        ElseIf node IsNot Nothing AndAlso node.Parent IsNot Nothing AndAlso node.Parent.Parent Is Nothing Then
            Dim path As String = StringTable.GetString(305079328) & node.Text & StringTable.GetString(305079345) & node.Parent.Text & StringTable.GetString(305079376) '为节点传递路径
            GetTaskManageGroup().myDatabaseTreeView.DoDragDrop(path, DragDropEffects.Copy)
        End If
    End Sub

    Private Sub AllowTextDragOver(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs)
        ' Both payload kinds are accepted here, but only while advancedUploadDatabaseRadioButton is checked.
        If e.Data.GetDataPresent(GetType(Object())) OrElse e.Data.GetDataPresent(GetType(String)) Then
        Else
            Exit Sub
        End If
        If GetTaskManageGroup().advancedUploadDatabaseRadioButton.Checked = True Then
            e.Effect = DragDropEffects.Copy
        End If
    End Sub

    Private Sub HandleTextDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs)
        ' An Object() payload inserts element 1, wrapped between two fixed strings, at the
        ' character nearest the drop point, keeping the existing text around it.
        If e.Data.GetDataPresent(GetType(Object())) Then
            Dim data() As Object = CType(e.Data.GetData(GetType(Object())), Object())
            Dim pos As New Point(e.X, e.Y)
            GetTaskManageGroup().advancedUploadValueTextBox().Text = GetTaskManageGroup().advancedUploadValueTextBox().Text.Insert(GetTaskManageGroup().advancedUploadValueTextBox().GetCharIndexFromPosition(GetTaskManageGroup().advancedUploadValueTextBox().PointToClient(pos)), StringTable.GetString(305089517) & CStr(data(1)) & StringTable.GetString(305089509))
        ElseIf e.Data.GetDataPresent(GetType(String)) Then
            GetTaskManageGroup().advancedUploadValueTextBox().Text = e.Data.GetData(DataFormats.Text)
        End If
    End Sub

    ''' <summary>
    ''' An empty or whitespace keyword shows a warning and returns before any progress call, so the
    ''' closing progress call is skipped too. Otherwise the URL is the fixed base plus the trimmed
    ''' keyword.
    ''' </summary>
    Private Sub RunSearch(ByVal sender As System.Object, ByVal e As System.EventArgs)
        With GetTaskManageGroup()
            If .TaobaoSitePidKeywordTextBox.Text.Trim.Length = 0 Then
                MessageBox.Show(StringTable.GetString(305079298), StringTable.GetString(305079783), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                .TaobaoSitePidKeywordTextBox.Focus()
                Exit Sub
            End If

            Dim keyword As String = .TaobaoSitePidKeywordTextBox.Text.Trim
            Dim url As String = StringTable.GetString(305079800) & keyword
            Try
                ' UpdateProgress is invoked on the main form with a five-element argument array.
                ' True here and False in the closing call after End With bracket the request.
                GetMainForm().Invoke(New ProgressCallback(AddressOf UpdateProgress), New Object() {True, StringTable.GetString(305079762), False, -1, -1})
                Dim html As String = GetHtml(url, CreateCookies(), Nothing, Nothing, True)
                ' Singleline lets the pattern's dot span newlines, so a multi-line block of the
                ' page can be captured. An empty Value means no match; it leads to the warning in
                ' the Else branch and leaves the previous combo items in place.
                Dim block As String = Regex.Match(html, StringTable.GetString(305079733), RegexOptions.Singleline).Value
                If block.Length > 0 Then
                    Dim matches As MatchCollection = Regex.Matches(block, StringTable.GetString(305079673), RegexOptions.Singleline)
                    .RelatedHotWordsComboBox.Items.Clear()
                    For Each m As Match In matches
                        ' Each word is group 1 of a further pattern applied to one match, trimmed.
                        ' A match without that group adds an empty string.
                        Dim word As String = Regex.Match(m.Value, StringTable.GetString(305079617)).Groups(1).Value.Trim
                        .RelatedHotWordsComboBox.Items.Add(word)
                    Next
                    ' Tag is set before SelectedIndex, so SyncSearchSelection, on its next call,
                    ' only clears Tag instead of copying the first word back into the keyword box.
                    ' With zero words, setting SelectedIndex to 0 throws, and the Catch shows the
                    ' error message.
                    .RelatedHotWordsComboBox.Tag = 0
                    .RelatedHotWordsComboBox.SelectedIndex = 0
                Else
                    MessageBox.Show(StringTable.GetString(305079595), StringTable.GetString(305079783), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            Catch ex As Exception
                ' Any failure during the fetch or the parsing is reported with one generic
                ' warning, and the progress reset after End With still runs.
                MessageBox.Show(StringTable.GetString(305079554), StringTable.GetString(305079783), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End With

        GetMainForm().Invoke(New ProgressCallback(AddressOf UpdateProgress), New Object() {False, StringTable.GetString(305092415), False, -1, -1})
    End Sub

    ''' <summary>
    ''' Tag acts as a one-shot flag. While it is Nothing, the selected word is copied into the
    ''' keyword text box; when it is set, this call only clears it, so the following call copies
    ''' again.
    ''' </summary>
    Private Sub SyncSearchSelection(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If GetTaskManageGroup().RelatedHotWordsComboBox.SelectedItem IsNot Nothing AndAlso GetTaskManageGroup().RelatedHotWordsComboBox.Tag Is Nothing Then
            GetTaskManageGroup().TaobaoSitePidKeywordTextBox.Text = GetTaskManageGroup().RelatedHotWordsComboBox.SelectedItem.ToString
        ElseIf GetTaskManageGroup().RelatedHotWordsComboBox.Tag IsNot Nothing Then
            GetTaskManageGroup().RelatedHotWordsComboBox.Tag = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Uses the same URL as RunSearch but a different block pattern, and fills the checked list box
    ''' with titles instead of filling the combo box.
    ''' </summary>
    Private Sub RunDetailSearch(ByVal sender As System.Object, ByVal e As System.EventArgs)
        With GetTaskManageGroup()
            If .TaobaoSitePidKeywordTextBox.Text.Trim.Length = 0 Then
                MessageBox.Show(StringTable.GetString(305079298), StringTable.GetString(305080033), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                .TaobaoSitePidKeywordTextBox.Focus()
                Exit Sub
            End If

            Dim keyword As String = .TaobaoSitePidKeywordTextBox.Text.Trim
            Dim url As String = StringTable.GetString(305079800) & keyword
            Try
                GetMainForm().Invoke(New ProgressCallback(AddressOf UpdateProgress), New Object() {True, StringTable.GetString(305080014), False, -1, -1})
                Dim html As String = GetHtml(url, CreateCookies(), Nothing, Nothing, True)
                '开始获取分类列表
                Dim block As String = Regex.Match(html, StringTable.GetString(305080017), RegexOptions.Singleline).Value
                If block.Length > 0 Then
                    Dim matches As MatchCollection = Regex.Matches(block, StringTable.GetString(305079958), RegexOptions.Singleline)
                    Dim results As New List(Of String)
                    .TaobaoSitePidOtherConditionsCheckedListBox.Items.Clear()
                    For Each m As Match In matches
                        ' The stored link joins group 1 of two patterns with a separator. Titles
                        ' containing a fixed string are skipped before anything is added, so Items
                        ' and results stay parallel: results(i) holds the link, another separator
                        ' and the title shown at Items(i).
                        Dim link As String = Regex.Match(m.Value, StringTable.GetString(305079878)).Groups(1).Value & StringTable.GetString(305090434) & Regex.Match(m.Value, StringTable.GetString(305079853)).Groups(1).Value
                        Dim title As String = Regex.Match(m.Value, StringTable.GetString(305079859), RegexOptions.Singleline).Groups(1).Value.Trim
                        If title.Contains(StringTable.GetString(305080301)) Then Continue For
                        .TaobaoSitePidOtherConditionsCheckedListBox.Items.Add(title)
                        results.Add(link & StringTable.GetString(305088618) & title)
                    Next
                    ' The list replaces the previous Tag only when a block was found. After a
                    ' failed search, both the old items and the old Tag remain.
                    .TaobaoSitePidOtherConditionsCheckedListBox.Tag = results
                Else
                    MessageBox.Show(StringTable.GetString(305079595), StringTable.GetString(305080033), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            Catch ex As Exception
                MessageBox.Show(StringTable.GetString(305079554), StringTable.GetString(305080033), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End With

        ' Clears the progress state with the same call shape as at the start, after a success or a
        ' caught error.
        GetMainForm().Invoke(New ProgressCallback(AddressOf UpdateProgress), New Object() {False, StringTable.GetString(305092415), False, -1, -1})
    End Sub

End Module
