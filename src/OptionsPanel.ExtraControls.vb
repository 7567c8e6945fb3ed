Partial Public NotInheritable Class OptionsPanel
    Inherits System.Windows.Forms.UserControl

    ' Controls without a designer declaration. OptionsPanel.Layout places them.

#Region "采集设置 (自定义站点)"
    ''' <summary>
    ''' Each field here is created at declaration, and the constructor places it and assigns it back
    ''' to itself. Place returns the instance it was given, so the field still points at the control
    ''' created here.
    ''' </summary>
    Public WithEvents 来源确认 As Button = New Button
    Public WithEvents 添加采集列表 As Button = New Button
#End Region

#Region "上传设置"
    ''' <summary>
    ''' The constructor raises Maximum to 99999999. Minimum and DecimalPlaces keep the NumericUpDown
    ''' defaults, so the value is a whole number from 0 upward.
    ''' </summary>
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
    ''' <summary>
    ''' The six combo boxes from 采集模块 to 主题替换模块 are laid out by one loop in the constructor. Each
    ''' gets a label and a row 28 px below the previous one, and each becomes a drop-down list.
    ''' </summary>
    Public WithEvents 采集模块 As ComboBox = New ComboBox
    Public WithEvents 采集数据库 As ComboBox = New ComboBox
    Public WithEvents 采集配置模块 As ComboBox = New ComboBox
    Public WithEvents 采集分类模块 As ComboBox = New ComboBox
    Public WithEvents 采集代理模块 As ComboBox = New ComboBox
    Public WithEvents 主题替换模块 As ComboBox = New ComboBox
#End Region

#Region "IP 绑定"
    Public WithEvents IP绑定 As GroupBox = New GroupBox
    ''' <summary>
    ''' This is the only field in this file declared without New. It stays Nothing until the
    ''' constructor creates the TextBox inside IP绑定, so no code may use it before that point of
    ''' construction.
    ''' </summary>
    Public WithEvents IP As TextBox
#End Region

#Region "水印方案"
    ''' <summary>
    ''' The constructor sets no range on this spinner, so it keeps NumericUpDown's default range of
    ''' 0 to 100.
    ''' </summary>
    Public WithEvents watermarkOpacityNumericUpDown As NumericUpDown = New NumericUpDown
#End Region

#Region "高级上传"
    Public WithEvents ShowDataCheckBox As CheckBox = New CheckBox
    Public WithEvents PreviewTableCheckBox As CheckBox = New CheckBox
    Public WithEvents advancedUploadLabelTextBox As TextBox = New TextBox
    Public WithEvents advancedUploadValueTextBox As TextBox = New TextBox
    Public WithEvents advancedUploadInsertButton As Button = New Button
    Public WithEvents advancedUploadDeleteNodeButton As Button = New Button
    Public WithEvents selectedNodePathLabel As Label = New Label
    Public WithEvents selectedNodeTextBox As TextBox = New TextBox
#End Region

#Region "提取规则与数据库过滤"
    Public WithEvents ValueTextBox As TextBox = New TextBox
    Public WithEvents EntryNameTextBox As TextBox = New TextBox
    ''' <summary>
    ''' These three radio buttons are placed on their own inner panel inside RulesGroupBox. That
    ''' makes them exclusive only among themselves. TagListRadioButton starts checked.
    ''' </summary>
    Public WithEvents TagListRadioButton As RadioButton = New RadioButton
    Public WithEvents HtmlRadioButton As RadioButton = New RadioButton
    Public WithEvents TextRadioButton As RadioButton = New RadioButton
    Public WithEvents RuleListView As ListView = New ListView
    Public WithEvents saveRuleButton As Button = New Button
    Public WithEvents UseRules As CheckBox = New CheckBox
    Public WithEvents RulesGroupBox As GroupBox = New GroupBox
    Public WithEvents FilterValueTextBox As TextBox = New TextBox
    Public WithEvents FilterComboBox As ComboBox = New ComboBox
#End Region

#Region "搭配套餐与类目"
    ''' <summary>
    ''' PointXUpDown, PointYUpDown, FetchPointsButton and PointListComboBox start disabled.
    ''' UsePointCheckBox.CheckedChanged is routed to TogglePointInputs once InitializeComponents
    ''' runs.
    ''' </summary>
    Public WithEvents UsePointCheckBox As CheckBox = New CheckBox
    Public WithEvents PointXUpDown As NumericUpDown = New NumericUpDown
    Public WithEvents PointYUpDown As NumericUpDown = New NumericUpDown
    Public WithEvents FetchPointsButton As Button = New Button
    Public WithEvents PointListComboBox As ComboBox = New ComboBox
    Public WithEvents sellerNickComboBox As ComboBox = New ComboBox
    Public WithEvents allCategoriesCheckBox As CheckBox = New CheckBox
#End Region
End Class
