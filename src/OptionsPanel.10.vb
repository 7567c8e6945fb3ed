Partial Public NotInheritable Class OptionsPanel
    Inherits System.Windows.Forms.UserControl

    ' Further names under which the Runing module and the panel's own handlers reach its
    ' controls. Each name returns the one control it stands for; controls that had no
    ' declaration are created here and wait for the layout to place them.

#Region "淘宝站内 API 采集条件"
#End Region

#Region "淘宝站内 PID 采集"
#End Region

#Region "淘宝店铺采集"
#End Region

#Region "评论采集"
#End Region

#Region "采集设置 (自定义站点)"
    Public WithEvents 来源确认 As Button = New Button
    Public WithEvents 添加采集列表 As Button = New Button
#End Region

#Region "定时采集与保存路径"
#End Region

#Region "上传设置"
    Public WithEvents 更新文件 As NumericUpDown = New NumericUpDown
    Public WithEvents tableNameTextBox As TextBox = New TextBox
    Public WithEvents mainTableCheckBox As CheckBox = New CheckBox
    Public WithEvents secondaryTableCheckBox As CheckBox = New CheckBox
#End Region

#Region "任务列表"
    Public WithEvents TemporaryControl As Control = New Control
#End Region

#Region "数据库设置"
    Public WithEvents 配置_数据库窗体_自动加载 As CheckBox = New CheckBox
    Public WithEvents 选择模块 As CheckBox = New CheckBox
    Public WithEvents 采集模块 As ComboBox = New ComboBox
    Public WithEvents 采集数据库 As ComboBox = New ComboBox
    Public WithEvents 采集配置模块 As ComboBox = New ComboBox
    Public WithEvents 采集分类模块 As ComboBox = New ComboBox
    Public WithEvents 采集代理模块 As ComboBox = New ComboBox
    Public WithEvents 主题替换模块 As ComboBox = New ComboBox
#End Region

#Region "IP 绑定"
    Public WithEvents IP绑定 As GroupBox = New GroupBox
    Public WithEvents IP As TextBox
#End Region

#Region "其他设置: 页签与跳转按钮"
#End Region

#Region "伪原创词库"
#End Region

#Region "标签库"
#End Region

#Region "内链库"
#End Region

#Region "缩略图与缩放方案"
#End Region

#Region "水印方案"
    Public WithEvents watermarkOpacityNumericUpDown As NumericUpDown = New NumericUpDown
#End Region

#Region "链接转换工具"
    Public ReadOnly Property CheckBoxUseApi As CheckBox
        Get
            Return SecondKeywordCheckBox
        End Get
    End Property
    Public ReadOnly Property TextBoxSecret As TextBox
        Get
            Return SecondKeywordTextBox
        End Get
    End Property
    Public ReadOnly Property TextBoxUrls As TextBox
        Get
            Return ThirdHintTextBox
        End Get
    End Property
    Public ReadOnly Property ListBoxSource As ListBox
        Get
            Return KeyListBox
        End Get
    End Property
    Public ReadOnly Property ListBoxResult As ListBox
        Get
            Return LinkListBox
        End Get
    End Property
    Public ReadOnly Property PanelResult As TableLayoutPanel
        Get
            Return TableLayoutPanel7
        End Get
    End Property
    Public ReadOnly Property ButtonStart As ToolStripButton
        Get
            Return StartConversionButton
        End Get
    End Property
    Public ReadOnly Property StartButton As ToolStripButton
        Get
            Return StartConversionButton
        End Get
    End Property
    Public ReadOnly Property ResetViewButton As ToolStripMenuItem
        Get
            Return redoMenuItem
        End Get
    End Property
    Public ReadOnly Property MatchedListButton As ToolStripMenuItem
        Get
            Return SuccessfulConversionMenuItem
        End Get
    End Property
    Public ReadOnly Property UnmatchedListButton As ToolStripMenuItem
        Get
            Return FailedConversionMenuItem
        End Get
    End Property
    Public ReadOnly Property RadioButtonShowUrls As ToolStripMenuItem
        Get
            Return GetMenuItemThree
        End Get
    End Property
    Public ReadOnly Property RadioButtonShowMatched As ToolStripMenuItem
        Get
            Return FirstModeMenuItem
        End Get
    End Property
    Public ReadOnly Property ButtonShowMatched As ToolStripDropDownButton
        Get
            Return ConversionOptionsDropDownButton
        End Get
    End Property
    Public ReadOnly Property ButtonShowUnmatched As ToolStripDropDownButton
        Get
            Return copyDropDownButton
        End Get
    End Property
    Public ReadOnly Property ButtonShowUrls As ToolStripDropDownButton
        Get
            Return displayDropDownButton
        End Get
    End Property
    Public ReadOnly Property ButtonShowIds As ToolStripSeparator
        Get
            Return ToolStripSeparator4
        End Get
    End Property
#End Region

#Region "高级上传"
    Public WithEvents GetTreeView2 As TreeView
    Public WithEvents GetTreeView3 As TreeView
    Public WithEvents ShowDataCheckBox As CheckBox = New CheckBox
    Public WithEvents PreviewTableCheckBox As CheckBox = New CheckBox
    Public WithEvents GetLabelTextBox As TextBox = New TextBox
    Public WithEvents GetFifthTextBox As TextBox = New TextBox
    Public WithEvents GetInsertItemControl As Button = New Button
    Public WithEvents GetDeleteTreeItemButton As Button = New Button
    Public WithEvents GetNodeContextMenu As ContextMenuStrip
    Public WithEvents GetMoveUpMenuItem As ToolStripMenuItem
    Public WithEvents GetSecondMenuItem As ToolStripMenuItem
    Public WithEvents GetFirstSeparator As ToolStripSeparator
    Public WithEvents GetDeleteNodeMenuItem As ToolStripMenuItem
    Public WithEvents GetSortUpMenuItem As ToolStripSeparator
    Public WithEvents GetSortDownMenuItem As ToolStripMenuItem
    Public WithEvents GetGoToCollectedPageMenuItem As ToolStripMenuItem
    Public WithEvents GetNodePathLabel As Label = New Label
    Public WithEvents GetSixthTextBox As TextBox = New TextBox
    Public ReadOnly Property GetTreeView1 As TreeView
        Get
            Return pendingImportDataTreeView
        End Get
    End Property
    Public ReadOnly Property RuleTree As TreeView
        Get
            Return pendingImportDataTreeView
        End Get
    End Property
    Public ReadOnly Property SourceTreeView As TreeView
        Get
            Return pendingImportDataTreeView
        End Get
    End Property
    Public ReadOnly Property GetSourceTreeView As TreeView
        Get
            Return loopStorageTreeView
        End Get
    End Property
    Public ReadOnly Property atsOtherAPI As TreeView
        Get
            Return pendingImportDataTreeView
        End Get
    End Property
    Public ReadOnly Property GetTableTreeView As TreeView
        Get
            Return myDatabaseTreeView
        End Get
    End Property
    Public ReadOnly Property CatalogTree As TreeView
        Get
            Return GetTreeView2
        End Get
    End Property
    Public ReadOnly Property GetCatalogTree As TreeView
        Get
            Return GetTreeView2
        End Get
    End Property
    Public ReadOnly Property RuleTreeView As TreeView
        Get
            Return GetTreeView2
        End Get
    End Property
    Public ReadOnly Property AddressTree As TreeView
        Get
            Return GetTreeView3
        End Get
    End Property
    Public ReadOnly Property GetGroupTreeView As TreeView
        Get
            Return GetTreeView3
        End Get
    End Property
    Public ReadOnly Property GetFieldTree As TreeView
        Get
            Return myDatabaseTreeView
        End Get
    End Property
    Public ReadOnly Property TargetTreeView As TreeView
        Get
            Return myDatabaseTreeView
        End Get
    End Property
    Public ReadOnly Property DatabaseTree As TreeView
        Get
            Return TreeViewFirst
        End Get
    End Property
    Public ReadOnly Property PreviewTreeView As TreeView
        Get
            Return TreeViewFirst
        End Get
    End Property
    Public ReadOnly Property GetTextBox1 As TextBox
        Get
            Return advancedUploadSchemeNameTextBox
        End Get
    End Property
    Public ReadOnly Property GetFourthTextBox As TextBox
        Get
            Return advancedUploadRuleDescriptionTextBox
        End Get
    End Property
    Public ReadOnly Property GetButton1 As Button
        Get
            Return advancedUploadSaveButton
        End Get
    End Property
    Public ReadOnly Property GetButton5 As Button
        Get
            Return advancedUploadOpenButton
        End Get
    End Property
    Public ReadOnly Property GetButton2 As Button
        Get
            Return sqlTesterButton
        End Get
    End Property
    Public ReadOnly Property GetButton3 As Button
        Get
            Return advancedUploadAddButton
        End Get
    End Property
    Public ReadOnly Property GetButton4 As Button
        Get
            Return advancedUploadNewButton
        End Get
    End Property
    Public ReadOnly Property SelectDataNodeMenuItem As ToolStripMenuItem
        Get
            Return addCustomDataMenuItem
        End Get
    End Property
    Public ReadOnly Property GetMenuItemEight As ToolStripMenuItem
        Get
            Return loopAcquisitionDataMenuItem
        End Get
    End Property
    Public ReadOnly Property GetMenuItemNine As ToolStripMenuItem
        Get
            Return loopRatesMenuItem
        End Get
    End Property
    Public ReadOnly Property GetToolStripMenuItem1 As ToolStripMenuItem
        Get
            Return openCollectionFileMenuItem
        End Get
    End Property
    Public ReadOnly Property RecordComboBox As ComboBox
        Get
            Return ComboBoxFirst
        End Get
    End Property
    Public ReadOnly Property PageComboBox As ComboBox
        Get
            Return ComboBoxFirst
        End Get
    End Property
    Public ReadOnly Property RecordCountLabel As Label
        Get
            Return AdvancedUploadDataCountLabel
        End Get
    End Property
    Public ReadOnly Property LoadTablesButton As Button
        Get
            Return getTableButton
        End Get
    End Property
    Public ReadOnly Property LoadTablesMenuItem As ToolStripMenuItem
        Get
            Return GetTableMenuItem
        End Get
    End Property
    Public ReadOnly Property LoadColumnsButton As Button
        Get
            Return getFieldButton
        End Get
    End Property
    Public ReadOnly Property LoadColumnsMenuItem As ToolStripMenuItem
        Get
            Return GetFieldMenuItem
        End Get
    End Property
    Public ReadOnly Property StatusSplitButton As ToolStripSplitButton
        Get
            Return advancedUploadDebugSplitButton
        End Get
    End Property
    Public ReadOnly Property RefreshDataButton As ToolStripSplitButton
        Get
            Return advancedUploadDebugSplitButton
        End Get
    End Property
    Public ReadOnly Property GetSettingsDropDown As ToolStripSplitButton
        Get
            Return advancedUploadDebugSplitButton
        End Get
    End Property
    Public ReadOnly Property GetToolStripMenuItem2 As ToolStripMenuItem
        Get
            Return stepExecuteMenuItem
        End Get
    End Property
    Public ReadOnly Property F8ShortcutCheckBox As ToolStripMenuItem
        Get
            Return stepExecuteMenuItem
        End Get
    End Property
    Public ReadOnly Property GetToolStripMenuItem3 As ToolStripMenuItem
        Get
            Return continuousExecuteMenuItem
        End Get
    End Property
    Public ReadOnly Property GetAlternateMenuItem As ToolStripMenuItem
        Get
            Return MenuItemThird
        End Get
    End Property
    Public ReadOnly Property GetFirstToolStripButton As ToolStripButton
        Get
            Return advancedUploadStartDebugButton
        End Get
    End Property
    Public ReadOnly Property ConnectDatabaseButton As ToolStripButton
        Get
            Return advancedUploadStartDebugButton
        End Get
    End Property
    Public ReadOnly Property TableDataGrid As DataGridView
        Get
            Return DataGridFirst
        End Get
    End Property
    Public ReadOnly Property TableNameLabel As Label
        Get
            Return CaptionLabel47
        End Get
    End Property
    Public ReadOnly Property ShowTreeCheckBox As CheckBox
        Get
            Return enableAdvancedUploadCheckBox
        End Get
    End Property
    Public ReadOnly Property GetLabelCheckBox As CheckBox
        Get
            Return enableAdvancedUploadCheckBox
        End Get
    End Property
    Public ReadOnly Property GetLoadButton As CheckBox
        Get
            Return enableAdvancedUploadCheckBox
        End Get
    End Property
    Public ReadOnly Property atsStorageSecondaryData As CheckBox
        Get
            Return enableAdvancedUploadCheckBox
        End Get
    End Property
    Public ReadOnly Property ProjectRadio As CheckBox
        Get
            Return enableAdvancedUploadCheckBox
        End Get
    End Property
    Public ReadOnly Property GetTextBox3 As TextBox
        Get
            Return advancedUploadDataNameTextBox
        End Get
    End Property
    Public ReadOnly Property GetTextBox2 As TextBox
        Get
            Return advancedUploadRemarkTextBox
        End Get
    End Property
    Public ReadOnly Property GetRadioButton4 As RadioButton
        Get
            Return advancedUploadNumberRadioButton
        End Get
    End Property
    Public ReadOnly Property GetRadioButton3 As RadioButton
        Get
            Return advancedUploadCharacterRadioButton
        End Get
    End Property
    Public ReadOnly Property GetRadioButton1 As RadioButton
        Get
            Return advancedUploadDatabaseRadioButton
        End Get
    End Property
    Public ReadOnly Property GetRadioButton2 As RadioButton
        Get
            Return advancedUploadCustomRadioButton
        End Get
    End Property
    Public ReadOnly Property GetPanel1 As Panel
        Get
            Return advancedUploadCustomPanel
        End Get
    End Property
    Public ReadOnly Property GetPanel2 As Panel
        Get
            Return advancedUploadNumberTypePanel
        End Get
    End Property
    Public ReadOnly Property GetCheckBox3 As CheckBox
        Get
            Return advancedUploadIncrementCheckBox
        End Get
    End Property
    Public ReadOnly Property GetNumericUpDown2 As NumericUpDown
        Get
            Return advancedUploadIncrementNumericUpDown
        End Get
    End Property
    Public ReadOnly Property GetCheckBox4 As CheckBox
        Get
            Return advancedUploadRangeValueCheckBox
        End Get
    End Property
    Public ReadOnly Property GetCollectWordsToggle As CheckBox
        Get
            Return advancedUploadRangeValueCheckBox
        End Get
    End Property
    Public ReadOnly Property GetNumericUpDown3 As NumericUpDown
        Get
            Return advancedUploadRangeLowerNumericUpDown
        End Get
    End Property
    Public ReadOnly Property GetNumericUpDown4 As NumericUpDown
        Get
            Return advancedUploadRangeUpperNumericUpDown
        End Get
    End Property
    Public ReadOnly Property GetLabel6 As Label
        Get
            Return advancedUploadValueIdLabel
        End Get
    End Property
    Public ReadOnly Property GetToolStripButtonOne As ToolStripButton
        Get
            Return insertToolStripButton
        End Get
    End Property
    Public ReadOnly Property GetToolStripButtonTwo As ToolStripButton
        Get
            Return updateToolStripButton
        End Get
    End Property
    Public ReadOnly Property GetToolStripButtonThree As ToolStripButton
        Get
            Return deleteToolStripButton
        End Get
    End Property
    Public ReadOnly Property GetToolStripButtonFour As ToolStripButton
        Get
            Return customStatementToolStripButton
        End Get
    End Property
    Public ReadOnly Property GetToolOptionsPanel As Panel
        Get
            Return insertSqlPanel
        End Get
    End Property
    Public ReadOnly Property GetLabelFour As Label
        Get
            Return insertSqlLabel
        End Get
    End Property
    Public ReadOnly Property GetPanelTwo As Panel
        Get
            Return panel6
        End Get
    End Property
    Public ReadOnly Property GetPanel4 As Panel
        Get
            Return executionResultPanel
        End Get
    End Property
    Public ReadOnly Property GetLabel10 As Label
        Get
            Return executionResultLabel
        End Get
    End Property
    Public ReadOnly Property GetCollapsiblePanel As Panel
        Get
            Return fileInfoPanel
        End Get
    End Property
    Public ReadOnly Property GetLabelOne As Label
        Get
            Return fileInfoLabel
        End Get
    End Property
    Public ReadOnly Property GetPanel3 As TreeView
        Get
            Return TreeViewFirst
        End Get
    End Property
    Public ReadOnly Property GetLabel8 As Label
        Get
            Return sqlStatementLabel
        End Get
    End Property
    Public ReadOnly Property TreeContextMenu As ContextMenuStrip
        Get
            Return GetNodeContextMenu
        End Get
    End Property
    Public ReadOnly Property DeleteSelectionMenuItem As ToolStripMenuItem
        Get
            Return GetDeleteNodeMenuItem
        End Get
    End Property
    Public ReadOnly Property NodeTextLabel As TextBox
        Get
            Return GetSixthTextBox
        End Get
    End Property
#End Region

#Region "提取规则与数据库过滤"
    Public WithEvents ValueTextBox As TextBox = New TextBox
    Public WithEvents EntryNameTextBox As TextBox = New TextBox
    Public WithEvents TagListRadioButton As RadioButton = New RadioButton
    Public WithEvents HtmlRadioButton As RadioButton = New RadioButton
    Public WithEvents TextRadioButton As RadioButton = New RadioButton
    Public WithEvents RuleListView As ListView = New ListView
    Public WithEvents GetButtonOne As Button = New Button
    Public WithEvents UseRules As CheckBox = New CheckBox
    Public WithEvents RulesGroupBox As GroupBox = New GroupBox
    Public WithEvents filterValue As TextBox = New TextBox
    Public WithEvents FiltercomboBox As ComboBox = New ComboBox
#End Region

#Region "搭配套餐与类目"
    Public WithEvents UsePointCheckBox As CheckBox = New CheckBox
    Public WithEvents PointXUpDown As NumericUpDown = New NumericUpDown
    Public WithEvents PointYUpDown As NumericUpDown = New NumericUpDown
    Public WithEvents PointPickControl As Button = New Button
    Public WithEvents PointListComboBox As ComboBox = New ComboBox
    Public WithEvents toalkeCombo As ComboBox = New ComboBox
    Public WithEvents allCatCheckbox As CheckBox = New CheckBox
    Public ReadOnly Property FetchPointsButton As Button
        Get
            Return PointPickControl
        End Get
    End Property
    Public ReadOnly Property combos As ComboBox
        Get
            Return PointListComboBox
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Credit-level text at a picker index: the inverse of the SharedStrings.IndexOf that puts a
    ''' stored level back into a picture box Tag when a task is shown.
    ''' </summary>
    Public ReadOnly Property PriceCode(ByVal index As Integer) As String
        Get
            Return SharedStrings(index)
        End Get
    End Property

    ''' <summary> Checked node names, with their texts through checkedTexts (CollectCheckedNames). </summary>
    Public Function AssignCateToTree(ByVal nodes As TreeNodeCollection, ByRef checkedTexts As String) As String
        Return CollectCheckedNames(nodes, checkedTexts)
    End Function

    ''' <summary> Checked node names or texts (GetCheckedNodeValues). </summary>
    Public Function AssignCateToTree(ByVal nodes As TreeNodeCollection, ByVal useNames As Boolean) As String
        Return GetCheckedNodeValues(nodes, useNames)
    End Function
End Class
