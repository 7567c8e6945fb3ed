Partial NotInheritable Class OptionsPanel
    Inherits UserControl

    Friend WithEvents displayDropDownButton As ToolStripDropDownButton
    Friend WithEvents showItemIdMenuItem As ToolStripMenuItem
    Friend WithEvents showRawDataMenuItem As ToolStripMenuItem
    Friend WithEvents copyDropDownButton As ToolStripDropDownButton
    Friend WithEvents redoMenuItem As ToolStripMenuItem
    Friend WithEvents toolStripSeparator5 As ToolStripSeparator
    Friend WithEvents copyAllMenuItem As ToolStripMenuItem
    Friend WithEvents copySelectedMenuItem As ToolStripMenuItem
    Friend WithEvents toolStripSeparator6 As ToolStripSeparator
    Friend WithEvents goToSelectedMenuItem As ToolStripMenuItem
    Friend WithEvents insertSqlLabel As Label
    Friend WithEvents insertSqlSplitter As Splitter
    Friend WithEvents insertSqlPanel As Panel
    Friend WithEvents insertToolStripButton As ToolStripButton
    Friend WithEvents updateToolStripButton As ToolStripButton
    Friend WithEvents deleteToolStripButton As ToolStripButton
    Friend WithEvents loopAcquisitionDataMenuItem As ToolStripMenuItem
    Friend WithEvents loopRatesMenuItem As ToolStripMenuItem
    Friend WithEvents advancedUploadDataFieldTableLayoutPanel As TableLayoutPanel
    Friend WithEvents advancedUploadDataLabel As Label
    Friend WithEvents advancedUploadFieldLabel As Label
    Friend WithEvents advancedUploadDataTextBox As TextBox
    Friend WithEvents advancedUploadFieldTextBox As TextBox
    Friend WithEvents insertSqlInputPanel As Panel
    Friend WithEvents insertSqlValueLabel As Label
    Friend WithEvents insertSqlTableLabel As Label
    Friend WithEvents advancedUploadInsertSqlAddButton As Button
    Friend WithEvents insertSqlValueTextBox As TextBox
    Friend WithEvents customStatementToolStripButton As ToolStripButton
    Friend WithEvents toolStripSeparator7 As ToolStripSeparator
    Friend WithEvents refreshToolStripButton As ToolStripButton
    Friend WithEvents toolStripSeparator8 As ToolStripSeparator
    Friend WithEvents advancedUploadTableTextBox As TextBox
    Friend WithEvents advancedUploadInsertSqlListView As ListView
    ''' <summary>
    ''' The first column shows the ListViewItem's Text, which is SubItems(0); the second shows
    ''' SubItems(1).
    ''' </summary>
    Friend WithEvents insertSqlFieldColumnHeader As ColumnHeader
    Friend WithEvents insertSqlDataColumnHeader As ColumnHeader
    Public WithEvents articlesOnlyCheckBox As CheckBox
    Friend WithEvents pidHelpPanel As Panel
    Public WithEvents pidInputPanel As Panel
    Friend WithEvents taoDianJinUserPidCheckBox As CheckBox
    ''' <summary>
    ''' Cell values are typed Object. An empty cell holds Nothing, or DBNull.Value when the grid is
    ''' bound to a DataTable, so convert each cell only after checking for both.
    ''' </summary>
    Friend WithEvents taskNameColumn As DataGridViewTextBoxColumn
    Friend WithEvents categoryColumn As DataGridViewTextBoxColumn
    Friend WithEvents keywordColumn As DataGridViewTextBoxColumn
    Friend WithEvents priceRangeColumn As DataGridViewTextBoxColumn
    Friend WithEvents collectionUrlColumn As DataGridViewTextBoxColumn
    Friend WithEvents pageCountColumn As DataGridViewTextBoxColumn
    ''' <summary>
    ''' Value is a Decimal; convert it to Integer before using it as a port number.
    ''' </summary>
    Friend WithEvents databasePortNumericUpDown As NumericUpDown
    Public WithEvents databasePortLabel As Label

    Public Sub InitializeItemList()
        InitializeComponents()
        HookMouseEnter(Me)
        CreditLevels = New List(Of String)
        For index As Integer = 0 To 19
            CreditLevels.Add(CStr(Choose(index + 1, _
                StringTable.GetString(305117945), _
                StringTable.GetString(305117900), _
                StringTable.GetString(305117919), _
                StringTable.GetString(305117906), _
                StringTable.GetString(305117861), _
                StringTable.GetString(305117880), _
                StringTable.GetString(305117833), _
                StringTable.GetString(305117850), _
                StringTable.GetString(305117803), _
                StringTable.GetString(305117820), _
                StringTable.GetString(305117773), _
                StringTable.GetString(305117760), _
                StringTable.GetString(305117779), _
                StringTable.GetString(305117734), _
                StringTable.GetString(305117753), _
                StringTable.GetString(305117708), _
                StringTable.GetString(305117721), _
                StringTable.GetString(305118182), _
                StringTable.GetString(305118195), _
                StringTable.GetString(305118144))))
        Next
    End Sub

    Private Sub HookMouseEnter(ByVal parent As Control)
        If parent.Controls.Count > 0 Then
            For Each child As Control In parent.Controls
                AddHandler child.MouseEnter, AddressOf ShowHelpForControl
                HookMouseEnter(child)
            Next
        Else
            AddHandler parent.MouseEnter, AddressOf ShowHelpForControl
        End If
    End Sub
End Class
