' Handles the task list and the rule editor: tasks are read from files into the shared Tasks
' dictionary keyed by caption, shown in two grids whose rows carry the task in Tag, and deleted
' together with a companion file. A chain of radio buttons and combo boxes, each tagged with its
' level number, grows or shrinks as each level's selection queries the next table. Rule editing
' works on the SourceCatalog kept in pendingImportDataTreeView.Tag, so a catalog must be stored
' there before the save, detail, open-file and record handlers run. Two helpers convert between
' DateTime and a string of seconds since 1970.
Imports SharpICTCLAS
Imports System.Data
Imports System.Web
Imports TopSdk
Imports System.Threading
Imports System.Security.Cryptography
Imports System.Text
Imports System.IO


Partial Public Module Runing

    ''' <summary>
    ''' Deletes the task selected in the management grid after confirmation: its timer is disposed,
    ''' its two files are removed, its dictionary entry is dropped and both grids are rebuilt.
    ''' </summary>
    Private Sub OnDeleteTaskClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If GetTaskManageGroup()._taskManagementGridView.CurrentRow Is Nothing Then
                MessageBox.Show(StringTable.GetString(305085951), StringTable.GetString(305085896), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If
            ' CurrentTask is shared module state and stays set to this task even when the delete
            ' is refused or cancelled.
            CurrentTask = CType(GetTaskManageGroup()._taskManagementGridView.CurrentRow.Tag, AcquisitionTask)
            If CurrentTask Is Nothing Then Return
            Dim task As AcquisitionTask = CurrentTask
            ' A task in the 采集中 state is refused here, so its files and timer are not touched
            ' while it runs.
            If task.GetState() = MissionState.采集中 Then
                MessageBox.Show(StringTable.GetString(305085913), StringTable.GetString(305085896), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If
            If MessageBox.Show(StringTable.GetString(305085836) & task.GetCaption() & StringTable.GetString(305085847), StringTable.GetString(305085896), MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) = DialogResult.OK Then
                ' The timer is disposed before the files go, so it does not fire again for the
                ' removed task.
                task.GetTimeRun().Dispose()
                ' The companion path is the task file name with its extension text replaced by
                ' another extension from the string table.
                Dim companionFile As String = task.GetTaskFileName().Replace(Path.GetExtension(task.GetTaskFileName()), StringTable.GetString(305093687))
                File.Delete(task.GetTaskFileName())
                File.Delete(companionFile)
                ' The caption is removed because it is the key that LoadTasks used when it added
                ' the task.
                Tasks.Remove(task.GetCaption())
                RebuildTaskGrids()
            End If
        Catch ex As Exception
            ' Any exception from the steps above lands here, and steps that already ran stay done.
            ' For example, if a File.Delete throws, the timer is already disposed but the task is
            ' still in Tasks.
            SendToForm(StringTable.GetString(305101337) & ex.Message & StringTable.GetString(305085802))
        End Try
    End Sub

    '加载任务列表
    Public Sub LoadTasks()
        ' If the folder is missing, nothing is loaded and the grids are not rebuilt.
        If Directory.Exists(StringTable.GetString(305088685)) Then
            Dim files() As String = Directory.GetFiles(StringTable.GetString(305088685), StringTable.GetString(305085761))
            If Tasks Is Nothing Then
                Tasks = New Dictionary(Of String, AcquisitionTask)
            End If
            For i As Integer = 0 To UBound(files)
                ' When UserName converts to 0, only the first three files of this pattern are
                ' tried. CInt throws on a value it cannot convert, and with no handler here that
                ' exception leaves LoadTasks.
                If CInt(AppUtilities.UserName) = 0 AndAlso i >= 3 Then Exit For
                Dim task As New AcquisitionTask()
                ' The caption is the dictionary key: a file whose caption is already loaded is
                ' skipped, so the entry loaded first is kept.
                If task.LoadTaskConfig(files(i)) AndAlso Not Tasks.ContainsKey(task.GetCaption()) Then
                    Tasks.Add(task.GetCaption(), task)
                End If
            Next
            ' The second file pattern uses the same caption check, so a caption already loaded by
            ' the first pass keeps that first file's task.
            files = Directory.GetFiles(StringTable.GetString(305088685), StringTable.GetString(305085781))
            For i As Integer = 0 To UBound(files)
                If CInt(AppUtilities.UserName) = 0 AndAlso i >= 3 Then Exit For
                Dim task As New AcquisitionTask()
                If task.LoadTaskConfig(files(i)) AndAlso Not Tasks.ContainsKey(task.GetCaption()) Then
                    Tasks.Add(task.GetCaption(), task)
                End If
            Next
            RebuildTaskGrids()
        End If
    End Sub

    '显示任务
    Public Sub RebuildTaskGrids()
        Try
            Dim selectedIndex As Integer
            If GetTaskListGrid().CurrentRow IsNot Nothing Then selectedIndex = GetTaskListGrid().CurrentRow.Index
            GetTaskListGrid().Rows.Clear()
            ' Stays 0 when the management grid has no current row, so the first row is reselected
            ' after the rebuild.
            Dim manageGridIndex As Integer
            If GetTaskManageGroup() IsNot Nothing Then
                If GetTaskManageGroup()._taskManagementGridView.CurrentRow IsNot Nothing Then manageGridIndex = GetTaskManageGroup()._taskManagementGridView.CurrentRow.Index
                GetTaskManageGroup()._taskManagementGridView.Rows.Clear()
            End If
            ' With an empty Tasks both grids simply stay cleared. A Tasks of Nothing makes Count
            ' throw, and the Catch below reports it.
            If Tasks.Count > 0 Then
                For Each item As KeyValuePair(Of String, AcquisitionTask) In Tasks
                    Dim task As AcquisitionTask = item.Value
                    Dim index As Integer = GetTaskListGrid().Rows.Add()
                    With GetTaskListGrid().Rows(index)
                        .Cells(StringTable.GetString(305102063)).Value = task.GetExecute()
                        .Cells(StringTable.GetString(305102052)).Value = task.GetCaption()
                        .Cells(StringTable.GetString(305102069)).Value = task.GetWebsite()
                        .Cells(StringTable.GetString(305102022)).Value = task.GetCaseName()
                        .Cells(StringTable.GetString(305102039)).Value = task.GetUploadRules().GetDatabase
                        ' Shows the type name when it is non-empty, otherwise falls back to the
                        ' type id.
                        .Cells(StringTable.GetString(305101996)).Value = IIf(task.GetUploadRules().GetTypeName.Length > 0, task.GetUploadRules().GetTypeName, task.GetUploadRules().GetTypeId)
                        .Cells(StringTable.GetString(305102013)).Value = task.GetKeyword()
                        ' An empty price range shows a placeholder text. Otherwise PointF(10, 50)
                        ' becomes "10", the separator string, then "50".
                        .Cells(StringTable.GetString(305102000)).Value = IIf(task.GetPriceRange() = PointF.Empty, StringTable.GetString(305102583), task.GetPriceRange().X & StringTable.GetString(305102536) & task.GetPriceRange().Y)
                        ' API tasks show a placeholder when the page Y is 10, otherwise only X.
                        ' Other tasks show the placeholder for an empty Point, otherwise "X
                        ' separator Y".
                        .Cells(StringTable.GetString(305101953)).Value = IIf(task.ApiAcquisition IsNot Nothing, IIf(task.GetPage().Y = 10, StringTable.GetString(305102558), task.GetPage().X), IIf(task.GetPage() = Point.Empty, StringTable.GetString(305102558), task.GetPage().X & StringTable.GetString(305102536) & task.GetPage().Y))
                        .Cells(StringTable.GetString(305101970)).Value = task.GetState().ToString
                    End With
                    ' The Tag holds the task itself, and the delete handler reads it back from the
                    ' management grid row the same way.
                    GetTaskListGrid().Rows(index).Tag = task
                    If GetTaskManageGroup() IsNot Nothing Then
                        ' Values are passed by position and must follow the _taskManagementGridView column order.
                        Dim manageRowIndex As Integer = GetTaskManageGroup()._taskManagementGridView.Rows.Add(task.GetCaption(), task.GetCaseName(), task.GetKeyword(), IIf(task.GetPriceRange() = PointF.Empty, StringTable.GetString(305102583), task.GetPriceRange().X & StringTable.GetString(305102536) & task.GetPriceRange().Y), task.GetUrl(), IIf(task.ApiAcquisition IsNot Nothing, IIf(task.GetPage().Y = 10, StringTable.GetString(305102558), task.GetPage().X), IIf(task.GetPage() = Point.Empty, StringTable.GetString(305102558), task.GetPage().X & StringTable.GetString(305102536) & task.GetPage().Y)))
                        GetTaskManageGroup()._taskManagementGridView.Rows(manageRowIndex).Tag = task
                    End If
                Next

                ' Reselects the remembered management row only if the grid still has that many
                ' rows, so after a delete near the end no row is selected.
                If GetTaskManageGroup() IsNot Nothing AndAlso GetTaskManageGroup()._taskManagementGridView.Rows.Count > manageGridIndex Then
                    GetTaskManageGroup()._taskManagementGridView.Rows(manageGridIndex).Selected = True
                End If
            End If
        Catch ex As Exception
            SendToForm(StringTable.GetString(305101337) & ex.Message & StringTable.GetString(305085737))
        End Try
    End Sub

    ''' <summary>
    ''' Grows the cascading selector: the chosen row's key value queries the next table, and the
    ''' controls for the deeper level are rebuilt from that result.
    ''' </summary>
    Private Sub OnLevelSelected(ByVal sender As Object, ByVal e As System.EventArgs)
        If DirectCast(sender, ComboBox).SelectedItem Is Nothing Then Return
        Dim dbinfo As ApplicationData.DataBaseInfo = CType(GetTaskManageGroup().DatabaseComboBox.SelectedItem, KeyValuePair(Of String, ApplicationData.DataBaseInfo)).Value
        ' Each control's Tag holds its level number, and comparisons against it decide which
        ' controls are kept.
        Dim level As Integer = CInt(DirectCast(sender, ComboBox).Tag)
        Dim tableRow As DataRowView = CType(DirectCast(sender, ComboBox).SelectedItem, DataRowView)
        Dim primary As String = CStr(tableRow(StringTable.GetString(305077394)))
        ' The query takes the selected row's value from the named column plus the table name of a
        ' DataTable read from the sender through a property named in the string table.
        Dim dt As DataTable = QueryTable(dbinfo.DataBase, dbinfo.ConnStr, primary, CType(CallByName(sender, StringTable.GetString(305085747), CallType.Get), DataTable).TableName)
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
            Dim radio As RadioButton = Nothing
            Dim combo As ComboBox = Nothing
            ' A copy is enumerated, because disposing a control removes it from Parent.Controls.
            For Each c As Control In DirectCast(sender, Control).Parent.Controls.Cast(Of Control)().ToList()
                ' CInt of an empty Tag gives 0, so controls without a Tag count as level 0 and are
                ' never disposed here.
                If CInt(c.Tag) > level Then c.Dispose()
                If TypeOf c Is RadioButton AndAlso CInt(c.Tag) = level Then
                    radio = CType(c, RadioButton)
                ElseIf TypeOf c Is ComboBox AndAlso CInt(c.Tag) = level Then
                    combo = CType(c, ComboBox)
                End If
            Next
            ' Both the radio button and the combo box of the current level must exist to place the
            ' next level relative to them.
            If radio Is Nothing OrElse combo Is Nothing Then Exit Sub
            ' The new level sits 23 pixels below the current radio. For example, a radio at Top 40
            ' puts the new radio at 63 and its combo at 60, three pixels to the right of the
            ' radio.
            Dim newRadio As New RadioButton With {
                .AutoSize = True,
                .Location = New Point(radio.Left, radio.Top + 23),
                .Text = String.Empty,
                .Tag = level + 1
            }
            DirectCast(sender, Control).Parent.Controls.Add(newRadio)
            Dim newCombo As New ComboBox With {
                .Location = New Point(newRadio.Right + 3, newRadio.Top - 3),
                .Size = New Size(combo.Width, 244),
                .DropDownStyle = ComboBoxStyle.DropDownList,
                .DataSource = dt,
                .DisplayMember = StringTable.GetString(305102130),
                .Tag = level + 1
            }
            AddHandler newCombo.SelectedIndexChanged, AddressOf OnLevelSelected
            DirectCast(sender, Control).Parent.Controls.Add(newCombo)
            radio.Checked = True
            ' Recursing on the new combo keeps adding levels from its first row until a query
            ' returns no rows.
            OnLevelSelected(newCombo, Nothing)
        Else
            ' No rows for this selection means no deeper level exists, so every control above this
            ' level is disposed.
            Dim deeper As New List(Of Control)
            For Each c As Control In DirectCast(sender, Control).Parent.Controls
                If CInt(c.Tag) > level Then deeper.Add(c)
            Next
            If deeper.Count > 0 Then
                Do While deeper.Count > 0
                    deeper(0).Dispose()
                    deeper.RemoveAt(0)
                Loop
            End If
        End If
        ' Leaves the radio button of the level just changed checked.
        For Each c As Control In DirectCast(sender, Control).Parent.Controls
            If TypeOf c Is RadioButton AndAlso CInt(c.Tag) = level Then
                DirectCast(c, RadioButton).Checked = True
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns whole seconds between the given time and 1970-01-01 converted to local time, as a
    ''' string.
    ''' </summary>
    Public Function ToUnixTime(ByVal dt As DateTime) As String
        Dim tz As TimeZone = TimeZone.CurrentTimeZone
        Dim newTime As DateTime = New System.DateTime(1970, 1, 1)
        Dim time As DateTime = tz.ToLocalTime(newTime)
        ' Round-tripping through the default string format drops fractions of a second.
        Dim times As DateTime = DateTime.Parse(dt.ToString)
        Dim ts As TimeSpan = times.Subtract(time)
        Dim sTime As String = ts.Ticks.ToString
        ' Dropping the last seven digits divides the ticks by 10,000,000 per second. For example,
        ' 864000000000 ticks becomes "86400". A span below 1,000,000 ticks has fewer than seven
        ' digits, and Substring throws.
        sTime = sTime.Substring(0, sTime.Length - 7)
        Return sTime
    End Function

    Public Function FromUnixTime(ByVal t As String) As DateTime
        Dim tz As TimeZone = TimeZone.CurrentTimeZone
        Dim newTime As DateTime = New System.DateTime(1970, 1, 1)
        Dim time As DateTime = tz.ToLocalTime(newTime)
        ' Right-padding with zeros to 17 digits turns a 10-digit seconds value into ticks. For
        ' example, "1000000000" becomes 10^16 ticks, which is 10^9 seconds. Shorter strings gain
        ' more zeros, and strings of 17 or more digits are used unchanged.
        Dim pTime As Long = Long.Parse(t.PadRight(17, "0"))
        Dim ts As New TimeSpan(pTime)
        Dim times As DateTime = time.Add(ts)
        Return times
    End Function

    ''' <summary>
    ''' Saves a field-to-value mapping into the catalog: the value path picks a source field, an
    ''' option is added to it, the named rule node is found or created, and the trees and detail
    ''' list are refreshed.
    ''' </summary>
    Private Sub OnSaveRuleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim fieldPath As String = GetTaskManageGroup().ValueTextBox.Text
        Dim parts() As String = fieldPath.Split("."c)
        Dim catalog As SourceCatalog = CType(GetTaskManageGroup().pendingImportDataTreeView.Tag, SourceCatalog)
        Dim entry As SourceCatalog.CatalogField = Nothing
        ' The first path segment picks the field set. The first two cases need a second segment,
        ' while the third uses the whole text as the key. A path without its segment or naming no
        ' field of the set saves nothing, as an unknown set does.
        Select Case parts(0)
            Case StringTable.GetString(305089435)
                If parts.Length < 2 OrElse Not catalog.PrimaryFields.TryGetValue(parts(1), entry) Then Return
            Case StringTable.GetString(305089381)
                If parts.Length < 2 OrElse Not catalog.ExtraFields.TryGetValue(parts(1), entry) Then Return
            Case StringTable.GetString(305089608)
                If Not catalog.SecondaryFields.TryGetValue(GetTaskManageGroup().ValueTextBox.Text, entry) Then Return
            Case Else
                Return
        End Select
        ' The option is appended on every save that gets this far, even when the existing-rule
        ' prompt below is answered No.
        entry.Options.Add(New SourceCatalog.CatalogField.FieldOption(GetTaskManageGroup().EntryNameTextBox.Text, GetTaskManageGroup().advancedUploadFieldTextBox.Text))
        ' A nullable source field also gets its own node named after it, carrying tags for each of
        ' its children.
        If entry.IsNullable Then
            Dim parentRule As SourceCatalog.CatalogNode = FindEntry(catalog.Nodes, entry.Name)
            If parentRule Is Nothing Then
                parentRule = New SourceCatalog.CatalogNode(catalog, entry.Name, entry.Name, entry.Hint, entry)
                catalog.Nodes.Add(entry.Name, parentRule)
            End If
            If entry.Children IsNot Nothing Then
                For Each child As KeyValuePair(Of String, SourceCatalog.CatalogField) In entry.Children
                    parentRule.AddTag(child.Key, child.Value)
                Next
            End If
        End If
        Dim rule As SourceCatalog.CatalogNode = FindEntry(catalog.Nodes, GetTaskManageGroup().EntryNameTextBox.Text)
        If rule Is Nothing Then
            rule = New SourceCatalog.CatalogNode(catalog, GetTaskManageGroup().EntryNameTextBox.Text, GetTaskManageGroup().EntryNameTextBox.Text, GetTaskManageGroup().advancedUploadFieldTextBox.Text, GetTaskManageGroup().ValueTextBox.Text)
            catalog.Nodes.Add(GetTaskManageGroup().EntryNameTextBox.Text, rule)
            ' If none of the three radio buttons is checked, Kind keeps whatever default the node
            ' got at construction.
            If GetTaskManageGroup().TagListRadioButton.Checked Then
                rule.Kind = SourceCatalog.CatalogNode.EntryKind.TagList
            ElseIf GetTaskManageGroup().HtmlRadioButton.Checked Then
                rule.Kind = SourceCatalog.CatalogNode.EntryKind.Html
            ElseIf GetTaskManageGroup().TextRadioButton.Checked Then
                rule.Kind = SourceCatalog.CatalogNode.EntryKind.Text
            End If
        Else
            ' OpenTags and CloseTags are parallel lists, so the index of the wrapped field text in
            ' OpenTags selects the CloseTags entry to overwrite.
            If rule.OpenTags.Contains(StringTable.GetString(305089533) & GetTaskManageGroup().advancedUploadFieldTextBox.Text & StringTable.GetString(305089533)) Then
                If MessageBox.Show(StringTable.GetString(305085698), StringTable.GetString(305086159), MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.Yes Then
                    rule.CloseTags(rule.OpenTags.IndexOf(StringTable.GetString(305089533) & GetTaskManageGroup().advancedUploadFieldTextBox.Text & StringTable.GetString(305089533))) = StringTable.GetString(305089244) & GetTaskManageGroup().ValueTextBox.Text & StringTable.GetString(305089244)
                End If
            Else
                rule.AddTag(GetTaskManageGroup().advancedUploadFieldTextBox.Text, GetTaskManageGroup().ValueTextBox.Text)
            End If
        End If
        ' Only the SQL statement tree is cleared before refilling. The loop storage tree is filled
        ' without clearing here.
        RebuildSourceTrees(catalog)
        FillTree(catalog.Nodes, GetTaskManageGroup().loopStorageTreeView.Nodes, False)
        GetTaskManageGroup().sqlStatementTreeView.Nodes.Clear()
        FillTree(catalog.Nodes, GetTaskManageGroup().sqlStatementTreeView.Nodes, True)
        GetTaskManageGroup().sqlStatementTreeView.ExpandAll()
        ShowRuleDetails(rule.Name)
    End Sub

    ''' <summary>
    ''' Lists a rule's tag pairs when the rule is of kind None or TagList, and writes its name into
    ''' the entry box. A rule of another kind blanks the entry box. An unknown name only empties the
    ''' list.
    ''' </summary>
    Private Sub ShowRuleDetails(ByVal name As String)
        Dim catalog As SourceCatalog = CType(GetTaskManageGroup().pendingImportDataTreeView.Tag, SourceCatalog)
        Dim rule As SourceCatalog.CatalogNode = FindEntry(catalog.Nodes, name)
        GetTaskManageGroup().RuleListView.Items.Clear()
        If (rule IsNot Nothing AndAlso rule.Kind = SourceCatalog.CatalogNode.EntryKind.None) OrElse (rule IsNot Nothing AndAlso rule.Kind = SourceCatalog.CatalogNode.EntryKind.TagList) Then
            If rule.OpenTags IsNot Nothing Then
                GetTaskManageGroup().EntryNameTextBox.Text = name
                For i As Integer = 0 To rule.OpenTags.Count - 1
                    ' The item text comes from CloseTags and the sub-item from OpenTags at the
                    ' same index.
                    Dim item As ListViewItem = GetTaskManageGroup().RuleListView.Items.Add(rule.CloseTags(i))
                    item.SubItems.Add(rule.OpenTags(i))
                Next
            End If
        Else
            If rule IsNot Nothing Then
                GetTaskManageGroup().EntryNameTextBox.Text = String.Empty
            End If
        End If
    End Sub

    Private Sub OnTreeNodeSelected(ByVal sender As Object, ByVal e As TreeViewEventArgs)
        GetTaskManageGroup().selectedNodeTextBox.Text = e.Node.Text
        ShowRuleDetails(e.Node.Name)
    End Sub

    ''' <summary>
    ''' Fills the editor boxes from the node's depth: a third-level node supplies entry, field and
    ''' value; a second-level node supplies entry and field; a root node supplies the entry and
    ''' blanks the field.
    ''' </summary>
    Private Sub SyncNodeSelection(ByVal sender As Object, ByVal e As TreeViewEventArgs)
        If e.Node.Parent IsNot Nothing AndAlso e.Node.Parent.Parent IsNot Nothing Then
            GetTaskManageGroup().EntryNameTextBox.Text = e.Node.Parent.Parent.Name
            GetTaskManageGroup().advancedUploadFieldTextBox.Text = e.Node.Parent.Name
            GetTaskManageGroup().ValueTextBox.Text = e.Node.Name
        ElseIf e.Node.Parent IsNot Nothing Then
            GetTaskManageGroup().EntryNameTextBox.Text = e.Node.Parent.Name
            GetTaskManageGroup().advancedUploadFieldTextBox.Text = e.Node.Name
        Else
            GetTaskManageGroup().EntryNameTextBox.Text = e.Node.Name
            GetTaskManageGroup().advancedUploadFieldTextBox.Text = String.Empty
        End If
        ShowRuleDetails(GetTaskManageGroup().EntryNameTextBox.Text)
    End Sub

    Private Sub OnOpenFileClick(ByVal sender As Object, ByVal e As System.EventArgs)
        GetTaskManageGroup().openFileDialog.Filter = StringTable.GetString(305086174)
        If GetTaskManageGroup().openFileDialog.ShowDialog() = DialogResult.OK Then
            Dim content As String = AppUtilities.DecryptFile(GetTaskManageGroup().openFileDialog.FileName, AppUtilities.ConfigKey)
            Dim result As New AcquisitionResult(Nothing)
            ' The records come from parsing the chosen file through AcquisitionResult.LoadFromXml.
            ' A False result shows a warning and leaves the catalog unchanged.
            If result.LoadFromXml(GetTaskManageGroup().openFileDialog.FileName) Then
                Dim catalog As SourceCatalog = CType(GetTaskManageGroup().pendingImportDataTreeView.Tag, SourceCatalog)
                ' The catalog and the combo box are given the same Records list, which keeps the
                ' combo index usable for SelectRecord.
                catalog.Records = result.Records
                GetTaskManageGroup().recordComboBox.DataSource = result.Records
                GetTaskManageGroup().recordComboBox.DisplayMember = StringTable.GetString(305086982)
                GetTaskManageGroup().AdvancedUploadDataCountLabel.Text = CStr(result.Records.Count) & StringTable.GetString(305100995)
                ' Called directly so the first record is applied as soon as the file loads.
                OnRecordSelected(GetTaskManageGroup().recordComboBox, Nothing)
            Else
                MessageBox.Show(StringTable.GetString(305086143), StringTable.GetString(305087104), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the selected record to the catalog and refreshes the node texts, but only after a
    ''' data source is bound and the import tree has nodes.
    ''' </summary>
    Private Sub OnRecordSelected(ByVal sender As Object, ByVal e As System.EventArgs)
        If GetTaskManageGroup().recordComboBox.DataSource Is Nothing Then Return
        If GetTaskManageGroup().pendingImportDataTreeView.Nodes.Count = 0 Then
            MessageBox.Show(StringTable.GetString(305086098))
        Else
            Dim catalog As SourceCatalog = CType(GetTaskManageGroup().pendingImportDataTreeView.Tag, SourceCatalog)
            ' The combo's index addresses the same list that was stored as Records.
            catalog.SelectRecord(DirectCast(sender, ComboBox).SelectedIndex)
            RefreshNodeTexts()
        End If
    End Sub

End Module
