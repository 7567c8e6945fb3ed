Partial Class OptionsPanel
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents pendingImportDataGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents pendingImportDataTreeView As System.Windows.Forms.TreeView
    Friend WithEvents enableAdvancedUploadCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents advancedUploadSaveButton As System.Windows.Forms.Button
    Friend WithEvents advancedUploadSchemeGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents advancedUploadSchemeNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents advancedUploadRemarkTextBox As System.Windows.Forms.TextBox
    Friend WithEvents advancedUploadDataNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents advancedUploadDataNameLabel As System.Windows.Forms.Label
    Friend WithEvents advancedUploadRemarkLabel As System.Windows.Forms.Label
    Friend WithEvents advancedUploadSchemeNameLabel As System.Windows.Forms.Label
    Friend WithEvents advancedUploadSchemeInfoLabel As System.Windows.Forms.Label
    Friend WithEvents advancedUploadCustomPanel As System.Windows.Forms.Panel
    Friend WithEvents advancedUploadValueLabel As System.Windows.Forms.Label
    Friend WithEvents advancedUploadIncrementNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents advancedUploadIncrementCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents advancedUploadValueIdLabel As System.Windows.Forms.Label
    Friend WithEvents advancedUploadDatabaseRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents advancedUploadCustomRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents advancedUploadRangeBoundsLabel As System.Windows.Forms.Label
    Friend WithEvents advancedUploadRangeUpperNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents advancedUploadRangeLowerNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents advancedUploadRangeValueCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents advancedUploadCharacterRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents advancedUploadNumberRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents advancedUploadNumberTypePanel As System.Windows.Forms.Panel
    Friend WithEvents viewEditTabControl As System.Windows.Forms.TabControl
    Friend WithEvents dataEditTabPage As System.Windows.Forms.TabPage
    Friend WithEvents storageEditTabPage As System.Windows.Forms.TabPage
    Friend WithEvents splitPictureBox As System.Windows.Forms.PictureBox
    ''' <summary>
    ''' One ToolTip instance serves many controls. Text is attached to each control separately with
    ''' SetToolTip.
    ''' </summary>
    Friend WithEvents toolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents sqlTesterButton As System.Windows.Forms.Button
    Friend WithEvents customDataGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents advancedUploadAddButton As System.Windows.Forms.Button
    Friend WithEvents advancedUploadNewButton As System.Windows.Forms.Button
    ''' <summary>
    ''' A control that uses ImageIndex finds its picture by position in this list. Inserting or
    ''' reordering images therefore changes which picture each index shows. Lookups by ImageKey go
    ''' by name and are unaffected by order.
    ''' </summary>
    Friend WithEvents imageList1 As System.Windows.Forms.ImageList
    Friend WithEvents loopStorageGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents loopStorageTreeView As System.Windows.Forms.TreeView
    Friend WithEvents loopStorageToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents loopDropDownButton As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents advancedUploadOpenButton As System.Windows.Forms.Button
    Friend WithEvents storageTestTabPage As System.Windows.Forms.TabPage
    Friend WithEvents executionResultLabel As System.Windows.Forms.Label
    Friend WithEvents executionResultPanel As System.Windows.Forms.Panel
    Friend WithEvents sqlStatementLabel As System.Windows.Forms.Label
    Friend WithEvents fileInfoPanel As System.Windows.Forms.Panel
    Friend WithEvents fileInfoLabel As System.Windows.Forms.Label
    Friend WithEvents storageTestToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents fileDropDownButton As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents openCollectionFileMenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Clicking the main part of a ToolStripSplitButton raises ButtonClick. Choosing an entry from
    ''' its drop-down raises that item's own Click instead, so each path needs its own handler.
    ''' </summary>
    Friend WithEvents advancedUploadDebugSplitButton As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents stepExecuteMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents continuousExecuteMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
