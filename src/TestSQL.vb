Public Class TestSQL
    Public TreeNodes As TreeView
    Public DataBase As TreeView
    Public SQL As Dictionary(Of String, String)
    Public Dti As Runing.ApplicationData.DataBaseInfo
    Private Sub TestSQL_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            InitSQL()
        Catch ex As Exception

        End Try

        ' Every toolbar item must be a ToolStripDropDownButton; any other item type here throws
        ' InvalidCastException on load.
        For Each ts As ToolStripDropDownButton In Me.MainToolStrip.Items
            For Each ds As ToolStripItem In ts.DropDownItems
                ' Statement templates overwrite the whole box through InitClick; all other menus
                ' insert a fragment through InitClick0.
                If ts Is Me.StatementDropDown Then
                    AddHandler ds.Click, AddressOf InitClick
                Else
                    AddHandler ds.Click, AddressOf InitClick0
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' A new dictionary is built on each call, so Add never meets a duplicate key. Keys must equal
    ''' the menu items' Tag strings exactly, case included.
    ''' </summary>
    Private Sub InitSQL()
        SQL = New Dictionary(Of String, String)
        SQL.Add("SELECT", "SELECT 列名1,列名2,列名3... FROM 表名 WHERE 条件")
        SQL.Add("INSERT", "INSERT INTO 表名 (列名1,列名2,...) VALUES (值1,值2,...)")
        SQL.Add("UPDATE", "UPDATE 表名 SET 列名1 = 新值1, 列名2 = 新值2... WHERE 条件")
        SQL.Add("DELETE", "DELETE FROM 表名 WHERE 条件")
        SQL.Add("MIN", "SELECT MIN(列名) FROM 表名 WHERE 条件")
        SQL.Add("MAX", "SELECT MAX(列名) FROM 表名 WHERE 条件")
        SQL.Add("SUM", "SELECT SUM(列名) FROM 表名 WHERE 条件")
        SQL.Add("AVG", "SELECT AVG(列名) FROM 表名 WHERE 条件")
        SQL.Add("COUNT", "SELECT COUNT(列名) FROM 表名 WHERE 条件")
        SQL.Add("NOW", "SELECT 表名.列名, ... NOW() FROM 表名 WHERE 条件")
        SQL.Add("UNIX_TIMESTAMP", "SELECT 表名.列名, ... UNIX_TIMESTAMP(表名.列名) FROM 表名 WHERE 条件")
        SQL.Add("DATEDIFF", "SELECT 表名.列名, ... DATEDIFF(日期1, 日期2) FROM 表名 WHERE 条件")
        SQL.Add("ASC", "SELECT 列名1,列名2,... FROM 表名 WHERE 条件 ORDER BY 列名 ASC")
        SQL.Add("DESC", "SELECT 列名1,列名2,... FROM 表名 WHERE 条件 ORDER BY 列名 DESC")
        SQL.Add("ORDER BY", "SELECT 列名1,列名2,... FROM 表名 ORDER BY 列名 ASC")
        SQL.Add("GROUP BY", "SELECT 列名1,列名2,... FROM 表名 GROUP BY 列名")
        SQL.Add("CONCAT", "SELECT CONCAT(列名1,列名2... ) FROM 表名 WHERE 条件 ORDER BY 列名 ASC")
        SQL.Add("LOWER", "SELECT LOWER(列名) FROM 表名 WHERE 条件 ORDER BY 列名 ASC")
        SQL.Add("UPPER", "SELECT UPPER(列名) FROM 表名 WHERE 条件 ORDER BY 列名 ASC")
    End Sub
    Private Sub InitClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim key As String = CType(sender, ToolStripItem).Tag
        If key Is Nothing Then Exit Sub
        If SQL.ContainsKey(key) Then
            Dim sql_item As String = SQL(key)
            If DataBase IsNot Nothing AndAlso DataBase.SelectedNode IsNot Nothing Then
                If DataBase.SelectedNode.Parent Is Nothing Then
                    sql_item = sql_item.Replace("[DB]", DataBase.SelectedNode.Text)
                    If key = "SELECT" Then
                        sql_item = sql_item.Replace("[CN]", "列名1,列名2,...")
                    ElseIf key = "INSERT" Then
                        Dim str_1, str_2 As New List(Of String)
                        ' Each child node adds one column token, and its first grandchild, if any,
                        ' adds a sample value. Children "id" and "title" give "列名id列名,列名title列名".
                        For i As Integer = 0 To DataBase.SelectedNode.Nodes.Count - 1
                            str_1.Add("列名" & DataBase.SelectedNode.Nodes(i).Text & "列名")
                            If DataBase.SelectedNode.Nodes(i).Nodes.Count > 0 Then
                                str_2.Add("值" & DataBase.SelectedNode.Nodes(i).Nodes(0).Text & "值")
                            Else
                                str_2.Add("值1,值2,...")
                            End If
                        Next
                        sql_item = sql_item.Replace("[CN]", Join(str_1.ToArray, ","))
                        sql_item = sql_item.Replace("[CV]", Join(str_2.ToArray, ","))
                    End If
                Else
                    sql_item = sql_item.Replace("[DB]", DataBase.SelectedNode.Parent.Text)
                    sql_item = sql_item.Replace("[C]", DataBase.SelectedNode.Text)
                End If
            End If
            Me.SqlTextBox.Text = sql_item
        End If
    End Sub
    Private Sub InitClick0(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim key As String = CType(sender, ToolStripItem).Tag
        If key Is Nothing Then Exit Sub
        If SQL.ContainsKey(key) Then
            Dim sql_item As String = SQL(key)
            If DataBase IsNot Nothing AndAlso DataBase.SelectedNode IsNot Nothing Then

                If DataBase.SelectedNode.Parent Is Nothing Then
                    sql_item = sql_item.Replace("[DB]", DataBase.SelectedNode.Text)
                Else
                    sql_item = sql_item.Replace("[DB]", DataBase.SelectedNode.Parent.Text)
                    sql_item = sql_item.Replace("[C]", DataBase.SelectedNode.Text)
                End If
            End If


            If TreeNodes IsNot Nothing AndAlso TreeNodes.SelectedNode IsNot Nothing Then
                If TreeNodes.SelectedNode.Parent IsNot Nothing Then
                    ' Only non-root nodes are used, wrapped in 《》.
                    sql_item = sql_item.Replace("[CL]", "《" & TreeNodes.SelectedNode.Text & "》")
                End If
            End If

            If Me.SqlTextBox.SelectedText.Length = 0 Then
                Me.SqlTextBox.Text = Me.SqlTextBox.Text.Insert(Me.SqlTextBox.SelectionStart, sql_item)
            Else
                ' Only the selected range is replaced; the same text elsewhere in the box stays.
                Me.SqlTextBox.Text = Me.SqlTextBox.Text.Remove(Me.SqlTextBox.SelectionStart, Me.SqlTextBox.SelectionLength).Insert(Me.SqlTextBox.SelectionStart, sql_item)
            End If
            ' Assigning Text resets the caret, so it is moved to the end.
            Me.SqlTextBox.SelectionStart = Me.SqlTextBox.TextLength
        End If
    End Sub


    Private Sub SqlTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SqlTextBox.TextChanged

    End Sub

    Private Sub ExecuteButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExecuteButton.Click
        ' Whitespace-only text passes this check, and the trimmed empty statement is still sent.
        If Me.SqlTextBox.TextLength > 0 Then
            Dim sci As String = String.Empty
            Dim sql_text As String = Me.SqlTextBox.Text.Trim
            ' Errors come back through sci; the statement counts as passed only while sci stays
            ' empty.
            Dim dts As DataTable = AppUtilities.QueryTable(Me.Dti.ConnStr, sql_text, sci)

            ' The grid is cleared first so a failed test never leaves the previous result showing.
            Me.ResultGrid.DataSource = Nothing
            If sci.Length = 0 Then
                Me.InfoTextBox.Text = "SQL语句通过测试，可以放心使用"
                Me.ResultGrid.DataSource = dts
            Else
                Me.InfoTextBox.Text = "SQL语句未通过测试：" & sci
            End If
        Else
            MessageBox.Show("请写入需要进行测试的SQL语句", "呵呵", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.SqlTextBox.Focus()
        End If
    End Sub
End Class
