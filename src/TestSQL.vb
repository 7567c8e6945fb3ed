''' <summary>
''' Lets a user build SQL from menu templates and test-run it against the configured database. On
''' load, a dictionary of placeholder statements keyed by name is filled, and the entries under each
''' tool strip drop-down are wired to one of two click handlers. The statement handler replaces the
''' whole text box with a template, while the fragment handler inserts one at the caret or over the
''' selection. Both handlers use the clicked item's Tag as the dictionary key and, where a node is
''' selected, use DatabaseTree and PendingDataTree to fill bracketed tokens. The test button runs
''' the trimmed text through AppUtilities.QueryTable with DatabaseSettings.ConnStr and shows either
''' the rows or the returned error.
''' </summary>
Public Class TestSQL
    Public PendingDataTree As TreeView
    Public DatabaseTree As TreeView
    Public Templates As Dictionary(Of String, String)
    Public DatabaseSettings As Runing.ApplicationData.DataBaseInfo
    Private Sub TestSQL_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The dictionary must exist before any menu click, since both handlers index Templates
            ' without checking it for Nothing.
            FillTemplates()
        Catch ex As Exception

        End Try

        ' Each tool strip item is treated as a drop-down button, and each entry under it gets
        ' exactly one of the two handlers.
        For Each dropDown As ToolStripDropDownButton In Me.MainToolStrip.Items
            For Each item As ToolStripItem In dropDown.DropDownItems
                ' Statement templates overwrite the whole box through OnStatementTemplateClick; all other menus
                ' insert a fragment through OnFragmentTemplateClick.
                If dropDown Is Me.StatementDropDown Then
                    AddHandler item.Click, AddressOf OnStatementTemplateClick
                Else
                    AddHandler item.Click, AddressOf OnFragmentTemplateClick
                End If
            Next
        Next
    End Sub

    Private Sub FillTemplates()
        ' A fresh dictionary on every call means Add never meets keys from an earlier fill; within
        ' one fill each key must appear once, because Add throws on a duplicate.
        Templates = New Dictionary(Of String, String)
        Templates.Add("SELECT", "SELECT 列名1,列名2,列名3... FROM 表名 WHERE 条件")
        Templates.Add("INSERT", "INSERT INTO 表名 (列名1,列名2,...) VALUES (值1,值2,...)")
        Templates.Add("UPDATE", "UPDATE 表名 SET 列名1 = 新值1, 列名2 = 新值2... WHERE 条件")
        Templates.Add("DELETE", "DELETE FROM 表名 WHERE 条件")
        Templates.Add("MIN", "SELECT MIN(列名) FROM 表名 WHERE 条件")
        Templates.Add("MAX", "SELECT MAX(列名) FROM 表名 WHERE 条件")
        Templates.Add("SUM", "SELECT SUM(列名) FROM 表名 WHERE 条件")
        Templates.Add("AVG", "SELECT AVG(列名) FROM 表名 WHERE 条件")
        Templates.Add("COUNT", "SELECT COUNT(列名) FROM 表名 WHERE 条件")
        Templates.Add("NOW", "SELECT 表名.列名, ... NOW() FROM 表名 WHERE 条件")
        Templates.Add("UNIX_TIMESTAMP", "SELECT 表名.列名, ... UNIX_TIMESTAMP(表名.列名) FROM 表名 WHERE 条件")
        Templates.Add("DATEDIFF", "SELECT 表名.列名, ... DATEDIFF(日期1, 日期2) FROM 表名 WHERE 条件")
        Templates.Add("ASC", "SELECT 列名1,列名2,... FROM 表名 WHERE 条件 ORDER BY 列名 ASC")
        Templates.Add("DESC", "SELECT 列名1,列名2,... FROM 表名 WHERE 条件 ORDER BY 列名 DESC")
        Templates.Add("ORDER BY", "SELECT 列名1,列名2,... FROM 表名 ORDER BY 列名 ASC")
        Templates.Add("GROUP BY", "SELECT 列名1,列名2,... FROM 表名 GROUP BY 列名")
        Templates.Add("CONCAT", "SELECT CONCAT(列名1,列名2... ) FROM 表名 WHERE 条件 ORDER BY 列名 ASC")
        Templates.Add("LOWER", "SELECT LOWER(列名) FROM 表名 WHERE 条件 ORDER BY 列名 ASC")
        Templates.Add("UPPER", "SELECT UPPER(列名) FROM 表名 WHERE 条件 ORDER BY 列名 ASC")
    End Sub
    Private Sub OnStatementTemplateClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The Tag is the lookup key, and the default comparer is case-sensitive, so a Tag must
        ' match a key such as "SELECT" exactly.
        Dim key As String = CType(sender, ToolStripItem).Tag
        If key Is Nothing Then Exit Sub
        If Templates.ContainsKey(key) Then
            Dim template As String = Templates(key)
            If DatabaseTree IsNot Nothing AndAlso DatabaseTree.SelectedNode IsNot Nothing Then
                ' A root node counts as the container, so its own text fills [DB]; a child node
                ' puts its parent's text in [DB] and its own text in [C].
                If DatabaseTree.SelectedNode.Parent Is Nothing Then
                    template = template.Replace("[DB]", DatabaseTree.SelectedNode.Text)
                    If key = "SELECT" Then
                        template = template.Replace("[CN]", "列名1,列名2,...")
                    ElseIf key = "INSERT" Then
                        ' With As New on a multi-variable Dim, each of the two variables gets its
                        ' own list.
                        Dim columnTokens, valueTokens As New List(Of String)
                        ' One column token and one value token are added per child, so both lists
                        ' stay the same length and line up by position. For example, children "id"
                        ' (whose first child is "1") and "name" (no children) give 列名id列名,列名name列名
                        ' and 值1值,值1,值2,...
                        For i As Integer = 0 To DatabaseTree.SelectedNode.Nodes.Count - 1
                            columnTokens.Add("列名" & DatabaseTree.SelectedNode.Nodes(i).Text & "列名")
                            If DatabaseTree.SelectedNode.Nodes(i).Nodes.Count > 0 Then
                                valueTokens.Add("值" & DatabaseTree.SelectedNode.Nodes(i).Nodes(0).Text & "值")
                            Else
                                valueTokens.Add("值1,值2,...")
                            End If
                        Next
                        template = template.Replace("[CN]", Join(columnTokens.ToArray, ","))
                        template = template.Replace("[CV]", Join(valueTokens.ToArray, ","))
                    End If
                Else
                    template = template.Replace("[DB]", DatabaseTree.SelectedNode.Parent.Text)
                    template = template.Replace("[C]", DatabaseTree.SelectedNode.Text)
                End If
            End If
            ' Without a selected tree node the template is written unchanged, and the box's
            ' previous text is discarded either way.
            Me.SqlTextBox.Text = template
        End If
    End Sub
    Private Sub OnFragmentTemplateClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim key As String = CType(sender, ToolStripItem).Tag
        If key Is Nothing Then Exit Sub
        If Templates.ContainsKey(key) Then
            Dim template As String = Templates(key)
            If DatabaseTree IsNot Nothing AndAlso DatabaseTree.SelectedNode IsNot Nothing Then

                If DatabaseTree.SelectedNode.Parent Is Nothing Then
                    template = template.Replace("[DB]", DatabaseTree.SelectedNode.Text)
                Else
                    template = template.Replace("[DB]", DatabaseTree.SelectedNode.Parent.Text)
                    template = template.Replace("[C]", DatabaseTree.SelectedNode.Text)
                End If
            End If


            ' Only a non-root node of PendingDataTree fills [CL], wrapped in 《》; a root selection
            ' leaves the token in place.
            If PendingDataTree IsNot Nothing AndAlso PendingDataTree.SelectedNode IsNot Nothing Then
                If PendingDataTree.SelectedNode.Parent IsNot Nothing Then
                    template = template.Replace("[CL]", "《" & PendingDataTree.SelectedNode.Text & "》")
                End If
            End If

            ' With no selection, the fragment goes in at the caret and the rest of the text stays
            ' intact.
            If Me.SqlTextBox.SelectedText.Length = 0 Then
                Me.SqlTextBox.Text = Me.SqlTextBox.Text.Insert(Me.SqlTextBox.SelectionStart, template)
            Else
                ' Only the selected range is replaced; the same text elsewhere in the box stays.
                Me.SqlTextBox.Text = Me.SqlTextBox.Text.Remove(Me.SqlTextBox.SelectionStart, Me.SqlTextBox.SelectionLength).Insert(Me.SqlTextBox.SelectionStart, template)
            End If
            ' The caret moves to the end of the whole text, not to the end of the inserted
            ' fragment.
            Me.SqlTextBox.SelectionStart = Me.SqlTextBox.TextLength
        End If
    End Sub


    Private Sub SqlTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SqlTextBox.TextChanged

    End Sub

    Private Sub TestButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TestButton.Click
        If Me.SqlTextBox.TextLength > 0 Then
            Dim errorText As String = String.Empty
            ' Leading and trailing whitespace, including line breaks, is dropped before the
            ' statement is sent.
            Dim statement As String = Me.SqlTextBox.Text.Trim
            ' Errors come back through errorText; the statement counts as passed only while errorText stays
            ' empty.
            Dim result As DataTable = AppUtilities.QueryTable(Me.DatabaseSettings.ConnStr, statement, errorText)

            ' Clearing the grid first means a failed test never leaves rows from an earlier run on
            ' screen.
            Me.ResultGrid.DataSource = Nothing
            ' Success rests only on the error text being empty; the number of returned rows plays
            ' no part.
            If errorText.Length = 0 Then
                Me.InfoTextBox.Text = "SQL语句通过测试，可以放心使用"
                Me.ResultGrid.DataSource = result
            Else
                Me.InfoTextBox.Text = "SQL语句未通过测试：" & errorText
            End If
        Else
            MessageBox.Show("请写入需要进行测试的SQL语句", "呵呵", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Focus returns to the box so the user can type the statement straight away.
            Me.SqlTextBox.Focus()
        End If
    End Sub
End Class
