' Declares the fields behind an options user control: its text boxes, buttons, lists, tabs and
' dialogs, all WithEvents, so methods with Handles clauses follow whatever instance a field
' currently holds. Nothing here creates a control, so each field stays Nothing until assigned, and
' reassigning one moves those handlers to the new instance.
Partial Public NotInheritable Class OptionsPanel
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' A ColumnHeader shows only after it is added to a ListView's Columns collection, and its
    ''' position there, not this declaration order, sets the column order.
    ''' </summary>
    Public WithEvents internalLinkKeywordColumnHeader As System.Windows.Forms.ColumnHeader
    Public WithEvents internalLinkUrlColumnHeader As System.Windows.Forms.ColumnHeader
    Public WithEvents internalLinkAddButton As System.Windows.Forms.Button
    Public WithEvents internalLinkOpenButton As System.Windows.Forms.Button
    Public WithEvents internalLinkImportButton As System.Windows.Forms.Button
    Public WithEvents internalLinkLibraryNameTextBox As System.Windows.Forms.TextBox
    Public WithEvents internalLinkUrlTextBox As System.Windows.Forms.TextBox
    ''' <summary>
    ''' TextBox.Text returns an empty string, not Nothing, when the box is blank, so blank checks
    ''' should test for "" or use String.IsNullOrEmpty.
    ''' </summary>
    Public WithEvents internalLinkKeywordTextBox As System.Windows.Forms.TextBox
    Public WithEvents internalLinkKeywordLabel As System.Windows.Forms.Label
    Public WithEvents internalLinkUrlLabel As System.Windows.Forms.Label
    Public WithEvents internalLinkLibraryNameLabel As System.Windows.Forms.Label
    Public WithEvents taskManagementTipGroupBox As System.Windows.Forms.GroupBox
    Public WithEvents helpDescriptionLabel As System.Windows.Forms.Label
    ''' <summary>
    ''' Any code can assign these Public fields, not just this class. Changing one to Private or
    ''' Friend breaks every caller outside the class that reaches it.
    ''' Act on SelectedPath only when ShowDialog returns DialogResult.OK. After Cancel the property
    ''' still holds whatever path it had before, so reading it anyway reuses an earlier folder.
    ''' </summary>
    Public WithEvents fileSaveFolderBrowserDialog As System.Windows.Forms.FolderBrowserDialog
    Public WithEvents clearContextMenuStrip As System.Windows.Forms.ContextMenuStrip
    ''' <summary>
    ''' The item appears only once added to a strip's Items, and a ContextMenuStrip opens only on
    ''' controls whose ContextMenuStrip property points to it.
    ''' </summary>
    Public WithEvents clearMenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' When nothing is chosen, SelectedIndex is -1 and SelectedItem is Nothing, so code reading the
    ''' chosen entry must handle that case first.
    ''' </summary>
    Public WithEvents myDatabaseComboBox As System.Windows.Forms.ComboBox
    Public WithEvents savedDatabaseLabel As System.Windows.Forms.Label
    Public WithEvents databaseSettingsNameTextBox As System.Windows.Forms.TextBox
    Public WithEvents databaseSettingsNameLabel As System.Windows.Forms.Label
    Public WithEvents deleteTaskButton As System.Windows.Forms.Button
    ''' <summary>
    ''' VB names ignore case, so inside this class the bare name OpenFileDialog resolves to this
    ''' field rather than the type, which is why the type is written out in full here. Creating a
    ''' new dialog needs the qualified name too.
    ''' </summary>
    Public WithEvents openFileDialog As System.Windows.Forms.OpenFileDialog
    Public WithEvents tagReplaceWithTextBox As System.Windows.Forms.TextBox
    Public WithEvents tagReplaceFromTextBox As System.Windows.Forms.TextBox
    Public WithEvents replaceCharactersButton As System.Windows.Forms.Button
    Public WithEvents deleteDatabaseInfoButton As System.Windows.Forms.Button
    Public WithEvents secondaryTabControl As System.Windows.Forms.TabControl
    Public WithEvents pseudoOriginalTabPage As System.Windows.Forms.TabPage
    Public WithEvents tagAndInternalLinkTabPage As System.Windows.Forms.TabPage
    Public WithEvents pseudoOriginalLoadLibraryButton As System.Windows.Forms.Button
    Public WithEvents pseudoOriginalViewLibraryButton As System.Windows.Forms.Button
    Public WithEvents pseudoOriginalSaveButton As System.Windows.Forms.Button
    Public WithEvents pseudoOriginalAddButton As System.Windows.Forms.Button
    Public WithEvents pseudoOriginalSynonymLabel As System.Windows.Forms.Label
    ''' <summary>
    ''' A ListBox with no selection reports SelectedIndex -1, and indexing Items with that value
    ''' throws.
    ''' </summary>
    Public WithEvents pseudoOriginalSynonymListBox As System.Windows.Forms.ListBox
    Public WithEvents pseudoOriginalAddWordTextBox As System.Windows.Forms.TextBox
    Public WithEvents pseudoOriginalWordTextBox As System.Windows.Forms.TextBox
    Public WithEvents pseudoOriginalWordLabel As System.Windows.Forms.Label
    Public WithEvents deleteResizeImageButton As System.Windows.Forms.Button
    Public WithEvents deleteImageWatermarkButton As System.Windows.Forms.Button
    Public WithEvents helpTitleLabel As System.Windows.Forms.Label
    ''' <summary>
    ''' Friend fields are visible to all code in this assembly but hidden from other assemblies, so
    ''' changing one to Public widens who can assign it.
    ''' </summary>
    Friend WithEvents trialNoticeLabel As System.Windows.Forms.Label
    Friend WithEvents collectionCategoryGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents collectionLevel1CategoryListBox As System.Windows.Forms.ListBox
    Friend WithEvents collectionLevel3CategoryListBox As System.Windows.Forms.ListBox
    Friend WithEvents collectionLevel2CategoryListBox As System.Windows.Forms.ListBox
    Friend WithEvents editTaskButton As System.Windows.Forms.Button
    Friend WithEvents getColumnButton As System.Windows.Forms.Button
    Friend WithEvents ftpServerFolderTextBox As System.Windows.Forms.TextBox
    Public WithEvents ftpServerFolderLabel As System.Windows.Forms.Label
    Friend WithEvents ftpDirectoryLabel As System.Windows.Forms.Label
    Friend WithEvents advancedUploadSettingsTabPage As System.Windows.Forms.TabPage
    Friend WithEvents advancedUploadSettingsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents myDatabaseGroupBox As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' A TableLayoutPanel places children by cell, so moving a button means changing its row or
    ''' column, because setting Location has no lasting effect.
    ''' </summary>
    Friend WithEvents myDatabaseButtonsTableLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents getFieldButton As System.Windows.Forms.Button
    Friend WithEvents getTableButton As System.Windows.Forms.Button
    ''' <summary>
    ''' SelectedNode is Nothing when no node is selected, and a top-level TreeNode has Parent
    ''' Nothing, so a walk up the tree ends there.
    ''' </summary>
    Friend WithEvents myDatabaseTreeView As System.Windows.Forms.TreeView
End Class
