Partial Public NotInheritable Class OptionsPanel
    Inherits System.Windows.Forms.UserControl

    ''' <summary> 创建并排列设置面板的全部控件 </summary>
    Public Sub New()
        ' The container owns the tooltip, the image list and both context menus created below, so
        ' they can be disposed together with it. The two file dialogs are not added to it.
        _components = New System.ComponentModel.Container()
        ' Every Place call below uses fixed pixel offsets measured against this 980 x 660 size.
        ' Absolutely placed rows do not reflow on resize; only docked containers stretch, and a
        ' few pages scroll through AutoScroll.
        Size = New Size(980, 660)
        toolTip1 = New ToolTip(_components)
        imageList1 = New ImageList(_components)
        ' This loop fills imageList1 with sixteen blank 16 x 16 bitmaps, giving valid indexes 0 to
        ' 15. The four header labels use index 12, and the four tree views share this list, so
        ' shrinking it breaks those indexes.
        For index As Integer = 0 To 15
            imageList1.Images.Add(New Bitmap(16, 16))
        Next
        fileSaveFolderBrowserDialog = New FolderBrowserDialog()
        openFileDialog = New openFileDialog

        '== 外框与帮助区
        taskManagementGroupBox = DockIn(Me, New GroupBox, DockStyle.Fill, "任务管理")
        ' WinForms docks children starting from the one added last. So each Fill child is added
        ' first and gets whatever space its later Top, Bottom, Left or Right siblings leave. The
        ' whole constructor relies on this add order.
        taskManagementTabControl = DockIn(taskManagementGroupBox, New TabControl, DockStyle.Fill)
        ' The tip box is docked Bottom with height 72, and the notice label is docked Top later.
        ' The vertical order is therefore notice, tab control, tip box. A hidden docked control
        ' takes no space.
        taskManagementTipGroupBox = DockIn(taskManagementGroupBox, New GroupBox, DockStyle.Bottom, "操作提示", 72)
        helpTitleLabel = Place(taskManagementTipGroupBox, New Label, 8, 18, 160, 18, "提示")
        helpTitleTextBox = Place(taskManagementTipGroupBox, New TextBox, 170, 16, 200, 21)
        ' The text box next to the tip title is read-only, so it only displays text and cannot be
        ' edited.
        helpTitleTextBox.ReadOnly = True
        helpDescriptionLabel = Place(taskManagementTipGroupBox, New Label, 8, 40, 700, 28, "将鼠标移到设置项上可查看说明。")
        ' The 24 x 24 picture box sits at the right edge of the tip box. InitializeComponents
        ' wires its Click to ToggleLabelControl and its MouseEnter and MouseLeave to the two icon
        ' handlers.
        labelControlPictureBox = Place(taskManagementTipGroupBox, New PictureBox, 860, 16, 24, 24)
        labelEditButton = Place(taskManagementTipGroupBox, New Button, 780, 16, 75, 23, "标签编辑")
        ' The edit button is placed but starts hidden. Some other code must set Visible before it
        ' can be clicked.
        labelEditButton.Visible = False
        ' The notice label is docked Top at 20 px high and starts hidden. Once it is made visible
        ' it takes space above the tab control and shrinks that control, with no other layout
        ' change.
        trialNoticeLabel = DockIn(taskManagementGroupBox, New Label, DockStyle.Top, "试用版：部分功能受限，注册后可使用全部功能。", 20)
        trialNoticeLabel.ForeColor = Color.Red
        trialNoticeLabel.Visible = False

        ' Tabs appear in the order they are added. Each page field keeps the returned TabPage, so
        ' the later sections build into these fields directly.
        databaseSettingsTabPage = AddPage(taskManagementTabControl, New TabPage, "数据库设置")
        CollectionSettingsTabPage = AddPage(taskManagementTabControl, New TabPage, "采集设置")
        uploadSettingsTabPage = AddPage(taskManagementTabControl, New TabPage, "上传设置")
        _taskListTabPage = AddPage(taskManagementTabControl, New TabPage, "任务列表")
        _otherSettingsTabPage = AddPage(taskManagementTabControl, New TabPage, "其它设置")
        advancedUploadSettingsTabPage = AddPage(taskManagementTabControl, New TabPage, "高级上传")
        LinkConversionTabPage = AddPage(taskManagementTabControl, New TabPage, "链接转换")

        '== 数据库设置
        savedDatabaseLabel = Place(databaseSettingsTabPage, New Label, 20, 23, 90, 18, "已存数据库:")
        ' DropDownList stops free typing, so a value can only be chosen from Items. The same style
        ' is used for every combo box below that sets it.
        myDatabaseComboBox = Place(databaseSettingsTabPage, New ComboBox, 115, 20, 220, 21)
        myDatabaseComboBox.DropDownStyle = ComboBoxStyle.DropDownList
        deleteDatabaseInfoButton = Place(databaseSettingsTabPage, New Button, 345, 19, 75, 23, "删除")
        databaseSettingsNameLabel = Place(databaseSettingsTabPage, New Label, 20, 58, 90, 18, "配置名称:")
        databaseSettingsNameTextBox = Place(databaseSettingsTabPage, New TextBox, 115, 55, 220, 21)
        databaseAddressLabel = Place(databaseSettingsTabPage, New Label, 20, 88, 90, 18, "数据库地址:")
        databaseAddressTextBox = Place(databaseSettingsTabPage, New TextBox, 115, 85, 220, 21)
        databasePortLabel = Place(databaseSettingsTabPage, New Label, 345, 88, 40, 18, "端口:")
        ' The port spinner accepts whole numbers from 0 to 65535 and starts at 3306. Spin keeps
        ' that value because Math.Max(0, 3306) is 3306.
        databasePortNumericUpDown = Spin(databaseSettingsTabPage, 390, 85, 70, 0, 65535, 0, 3306)
        databaseNameLabel = Place(databaseSettingsTabPage, New Label, 20, 118, 90, 18, "数据库名:")
        databaseNameTextBox = Place(databaseSettingsTabPage, New TextBox, 115, 115, 220, 21)
        databaseUserLabel = Place(databaseSettingsTabPage, New Label, 20, 148, 90, 18, "用户名:")
        DatabaseUserTextBox = Place(databaseSettingsTabPage, New TextBox, 115, 145, 220, 21)
        databasePasswordLabel = Place(databaseSettingsTabPage, New Label, 20, 178, 90, 18, "密码:")
        databasePasswordTextBox = Place(databaseSettingsTabPage, New TextBox, 115, 175, 220, 21)
        ' PasswordChar only masks what is displayed. Text still returns the typed password
        ' unchanged.
        databasePasswordTextBox.PasswordChar = "*"c
        websiteProgramLabel = Place(databaseSettingsTabPage, New Label, 20, 208, 90, 18, "网站程序:")
        websiteProgramComboBox = Place(databaseSettingsTabPage, New ComboBox, 115, 205, 220, 21)
        websiteProgramComboBox.DropDownStyle = ComboBoxStyle.DropDownList
        ' The list starts with exactly one entry, read from StringTable by its id. As a
        ' DropDownList it offers no other choice until code adds items.
        websiteProgramComboBox.Items.Add(StringTable.GetString(305073327))
        TestConnectionButton = Place(databaseSettingsTabPage, New Button, 115, 240, 100, 25, "测试连接")
        completeDatabaseButton = Place(databaseSettingsTabPage, New Button, 235, 240, 100, 25, "完成")
        配置_数据库窗体_自动加载 = Place(databaseSettingsTabPage, 配置_数据库窗体_自动加载, 115, 272, 220, 20, "启动时自动加载")
        选择模块 = Place(databaseSettingsTabPage, 选择模块, 20, 302, 220, 20, "使用采集模块")
        ' moduleRow holds the top of the current combo row, starting 26 px below the auto-load
        ' checkbox row at 302.
        Dim moduleRow As Integer = 328
        ' Each pair gives one row: a new label with the key text, and the existing combo field.
        ' Place infers T as ComboBox for the second call, which lets DropDownStyle be set on the
        ' returned value directly.
        For Each pair As KeyValuePair(Of String, ComboBox) In New Dictionary(Of String, ComboBox) From {{"采集模块:", 采集模块}, {"采集数据库:", 采集数据库}, {"配置模块:", 采集配置模块}, {"分类模块:", 采集分类模块}, {"代理模块:", 采集代理模块}, {"主题替换:", 主题替换模块}}
            ' The label is drawn 3 px lower than the combo so its text lines up with the 21 px
            ' box. Its return value is dropped because no field keeps these labels.
            Place(databaseSettingsTabPage, New Label, 20, moduleRow + 3, 90, 18, pair.Key)
            Place(databaseSettingsTabPage, pair.Value, 115, moduleRow, 220, 21).DropDownStyle = ComboBoxStyle.DropDownList
            ' Rows are 28 px apart: 328, 356, 384, 412, 440 and 468 for the six entries. The last
            ' combo ends at y 489.
            moduleRow += 28
        Next

        '== 采集设置：采集方式
        CollectionSettingsTabPage.AutoScroll = True
        ' The three mode radio buttons share the tab page as parent, so exactly one of them is
        ' checked at a time. Each one's CheckedChanged goes to ShowCollectionModeGroup in
        ' InitializeComponents.
        taobaoSiteRadioButton = Place(CollectionSettingsTabPage, New RadioButton, 10, 6, 120, 20, "淘宝站内采集")
        taobaoOffSiteRadioButton = Place(CollectionSettingsTabPage, New RadioButton, 140, 6, 120, 20, "自定义站点采集")
        taobaoShopRadioButton = Place(CollectionSettingsTabPage, New RadioButton, 270, 6, 120, 20, "淘宝店铺采集")
        ' Off-site mode is checked by default. This matches taobaoOffSiteGroupBox being the only
        ' one of the three stacked mode groups that is left visible.
        taobaoOffSiteRadioButton.Checked = True

        '== 采集设置：淘宝站内
        taobaoSiteGroupBox = Place(CollectionSettingsTabPage, New GroupBox, 5, 30, 945, 330, "淘宝站内采集")
        ' The three mode group boxes share the same bounds (5, 30, 945 x 330) and lie on top of
        ' each other. Visible alone decides which one the user sees.
        taobaoSiteGroupBox.Visible = False
        ' The split container fills the group. The interface group is docked Top after it, so the
        ' interface group takes the top 42 px first and the splitter uses the rest.
        taobaoSiteSplitContainer = DockIn(taobaoSiteGroupBox, New SplitContainer, DockStyle.Fill)
        ' Panel1 is fixed at 260 px, but only once the container is wider than 360 px. Until then
        ' the split container keeps its own default distance.
        Split(taobaoSiteSplitContainer, 260)
        taobaoSiteInterfaceGroupBox = DockIn(taobaoSiteGroupBox, New GroupBox, DockStyle.Top, "采集接口", 42)
        TaobaoSiteApiCollectionRadioButton = Place(taobaoSiteInterfaceGroupBox, New RadioButton, 10, 16, 100, 20, "API采集")
        TaobaoSitePidCollectionRadioButton = Place(taobaoSiteInterfaceGroupBox, New RadioButton, 120, 16, 100, 20, "PID采集")
        ' API mode is the default, which matches the PID panel being created hidden further down.
        TaobaoSiteApiCollectionRadioButton.Checked = True
        ' The category group fills Panel1. The region group, added after it and docked Bottom at
        ' 130 px, takes the lower part, and the category tree uses what remains above.
        taobaoSiteCategoryGroupBox = DockIn(taobaoSiteSplitContainer.Panel1, New GroupBox, DockStyle.Fill, "商品类目")
        taobaoSiteCategoryTreeView = DockIn(taobaoSiteCategoryGroupBox, New TreeView, DockStyle.Fill)
        ' Node checkboxes are shown. AfterCheck on this tree goes to CheckTreeNodeRecursively once
        ' InitializeComponents runs.
        taobaoSiteCategoryTreeView.CheckBoxes = True
        ' Inside the category group, the button docks Top and the free-select checkbox docks
        ' Bottom. Both were added after the tree, so the tree fills the space between them.
        taobaoSiteGetCategoryButton = DockIn(taobaoSiteCategoryGroupBox, New Button, DockStyle.Top, "获取类目", 25)
        FreeSelectCheckBox = DockIn(taobaoSiteCategoryGroupBox, New CheckBox, DockStyle.Bottom, "自由选择类目", 20)
        taobaoSiteRegionGroupBox = DockIn(taobaoSiteSplitContainer.Panel1, New GroupBox, DockStyle.Bottom, "所在地区", 130)
        taobaoSiteRegionTreeView = DockIn(taobaoSiteRegionGroupBox, New TreeView, DockStyle.Fill)
        taobaoSiteRegionTreeView.CheckBoxes = True
        ' Nodes.Add(key, text) uses a key from StringTable and the text 【无】. The returned node is
        ' checked at once, so the region tree starts with one checked node and AfterCheck is not
        ' yet wired.
        taobaoSiteRegionTreeView.Nodes.Add(StringTable.GetString(305094166), "【无】").Checked = True
        taobaoSiteLoadRegionButton = DockIn(taobaoSiteRegionGroupBox, New Button, DockStyle.Top, "加载地区", 25)
        ' sitePanel is a local alias. Controls below are placed at fixed offsets inside Panel2,
        ' under the 86 px band taken by the API panel.
        Dim sitePanel As SplitterPanel = taobaoSiteSplitContainer.Panel2
        ' Passing Nothing as the text leaves Panel.Text untouched. The 86 px height holds three
        ' input rows at y 4, 31 and 58.
        TaobaoSiteApiCollectionPanel = DockIn(sitePanel, New Panel, DockStyle.Top, Nothing, 86)
        taobaoSiteAppKeyLabel = Place(TaobaoSiteApiCollectionPanel, New Label, 5, 7, 70, 18, "AppKey:")
        taobaoSiteAppKeyTextBox = Place(TaobaoSiteApiCollectionPanel, New TextBox, 80, 4, 150, 21)
        taobaoSiteAppSecretLabel = Place(TaobaoSiteApiCollectionPanel, New Label, 240, 7, 80, 18, "AppSecret:")
        taobaoSiteAppSecretTextBox = Place(TaobaoSiteApiCollectionPanel, New TextBox, 325, 4, 200, 21)
        taobaoSiteShopLevelLabel = Place(TaobaoSiteApiCollectionPanel, New Label, 5, 34, 70, 18, "店铺等级:")
        taobaoSiteShopLevelComboBox = Place(TaobaoSiteApiCollectionPanel, New ComboBox, 80, 31, 150, 21)
        taobaoSiteShopLevelComboBox.DropDownStyle = ComboBoxStyle.DropDownList
        taobaoSiteShopLevelComboBox.Items.AddRange(New Object() {"不限", "1(彩色钻石店)", "2(黄金店铺)", "3(旺铺专业版)", "78(C店)", "7(三皇冠账户)", "9(四皇冠账户)", "11(五皇冠账户)", "14(一钻账户)", "16(二钻账户)", "18(三钻账户)", "20五钻账户以及以上所有月币月捷豹客户"})
        taobaoSiteSortLabel = Place(TaobaoSiteApiCollectionPanel, New Label, 240, 34, 80, 18, "排序方式:")
        taobaoSiteSortComboBox = Place(TaobaoSiteApiCollectionPanel, New ComboBox, 325, 31, 200, 21)
        taobaoSiteSortComboBox.DropDownStyle = ComboBoxStyle.DropDownList
        ' The first sort entry is a literal and the other eleven come from StringTable by id.
        ' SelectedIndex is not set, so nothing is preselected.
        taobaoSiteSortComboBox.Items.AddRange(New Object() {"默认排序", StringTable.GetString(305077048), StringTable.GetString(305076999), StringTable.GetString(305077015), StringTable.GetString(305071333), StringTable.GetString(305071307), StringTable.GetString(305071314), StringTable.GetString(305071289), StringTable.GetString(305071233), StringTable.GetString(305071205), StringTable.GetString(305071178), StringTable.GetString(305071188)})
        taobaoSiteKeywordLabel = Place(TaobaoSiteApiCollectionPanel, New Label, 5, 61, 70, 18, "关键字:")
        taobaoSiteKeywordTextBox = Place(TaobaoSiteApiCollectionPanel, New TextBox, 80, 58, 300, 21)
        onSiteCollectShopCheckBox = Place(TaobaoSiteApiCollectionPanel, New CheckBox, 390, 59, 130, 20, "同时采集店铺")
        ' Each range filter row follows one pattern: a checkbox at x 5, the lower spinner at 110,
        ' a "至" label at 205 and the upper spinner at 225. Rows sit 26 px apart, starting at y 91.
        ' InitializeComponents wires CheckedChanged and both ValueChanged events per row.
        totalDealCheckBox = Place(sitePanel, New CheckBox, 5, 92, 100, 20, "累计成交")
        ' Deal counts are whole numbers from 0 to 99999999 and start at 0.
        taobaoSiteDealLowerNumericUpDown = Spin(sitePanel, 110, 91, 90, 0, 99999999)
        taobaoSiteDealToLabel = Place(sitePanel, New Label, 205, 94, 20, 18, "至")
        taobaoSiteDealUpperNumericUpDown = Spin(sitePanel, 225, 91, 90, 0, 99999999)
        taobaoSitePriceRangeCheckBox = Place(sitePanel, New CheckBox, 5, 118, 100, 20, "价格区间")
        ' The third-from-last argument gives two decimal places, so price bounds can hold cents,
        ' for example 12.50, while counts stay whole.
        taobaoSitePriceLowerNumericUpDown = Spin(sitePanel, 110, 117, 90, 0, 99999999, 2)
        taobaoSitePriceToLabel = Place(sitePanel, New Label, 205, 120, 20, 18, "至")
        taobaoSitePriceUpperNumericUpDown = Spin(sitePanel, 225, 117, 90, 0, 99999999, 2)
        thirtyDayPromotionCheckBox = Place(sitePanel, New CheckBox, 5, 144, 100, 20, "30天推广量")
        taobaoSitePromotionLowerNumericUpDown = Spin(sitePanel, 110, 143, 90, 0, 99999999)
        taobaoSitePromotionToLabel = Place(sitePanel, New Label, 205, 146, 20, 18, "至")
        taobaoSitePromotionUpperNumericUpDown = Spin(sitePanel, 225, 143, 90, 0, 99999999)
        commissionRateCheckBox = Place(sitePanel, New CheckBox, 5, 170, 100, 20, "佣金比率(%)")
        ' Commission bounds range from 0 to 100 with two decimals, matching the percent sign in
        ' the checkbox text.
        taobaoSiteCommissionLowerNumericUpDown = Spin(sitePanel, 110, 169, 90, 0, 100, 2)
        taobaoSiteCommissionToLabel = Place(sitePanel, New Label, 205, 172, 20, 18, "至")
        taobaoSiteCommissionUpperNumericUpDown = Spin(sitePanel, 225, 169, 90, 0, 100, 2)
        collectPageCountCheckBox = Place(sitePanel, New CheckBox, 5, 196, 100, 20, "采集页数")
        ' Page count is a single spinner with no upper partner. It ranges from 1 to 9999 and
        ' starts at 1, because Spin's value of 1 is at least the minimum.
        taobaoSitePageCountNumericUpDown = Spin(sitePanel, 110, 195, 90, 1, 9999, 0, 1)
        creditRangeCheckBox = Place(sitePanel, New CheckBox, 5, 224, 100, 20, "信用范围")
        ' The credit table has four columns: from label, lower picture, to label and upper
        ' picture, all in row 0. A loop further down sets the widths of its labels and pictures.
        taobaoSiteCreditTableLayoutPanel = Place(sitePanel, New TableLayoutPanel, 110, 220, 210, 30)
        taobaoSiteCreditTableLayoutPanel.ColumnCount = 4
        taobaoSiteCreditFromLabel = Cell(taobaoSiteCreditTableLayoutPanel, New Label, 0, 0, "从")
        taobaoSiteCreditLowerPictureBox = Cell(taobaoSiteCreditTableLayoutPanel, New PictureBox, 1, 0)
        taobaoSiteCreditToLabel = Cell(taobaoSiteCreditTableLayoutPanel, New Label, 2, 0, "到")
        taobaoSiteCreditUpperPictureBox = Cell(taobaoSiteCreditTableLayoutPanel, New PictureBox, 3, 0)
        ' The lower and upper picture boxes start with Tag values 0 and 19. The shop pair gets the
        ' same values, and clicks on all four go to ShowImagePicker.
        taobaoSiteCreditLowerPictureBox.Tag = 0
        taobaoSiteCreditUpperPictureBox.Tag = 19
        ' pointPanel is not stored in a field. Its children are reached through their own fields.
        Dim pointPanel As Panel = Place(sitePanel, New Panel, 5, 252, 560, 54)
        UsePointCheckBox = Place(pointPanel, UsePointCheckBox, 0, 2, 95, 20, "搭配套餐")
        sellerNickComboBox = Place(pointPanel, sellerNickComboBox, 100, 0, 150, 21)
        FetchPointsButton = Place(pointPanel, FetchPointsButton, 255, 0, 60, 23, "获取")
        PointListComboBox = Place(pointPanel, PointListComboBox, 320, 0, 200, 21)
        PointListComboBox.DropDownStyle = ComboBoxStyle.DropDownList
        PointXUpDown = Place(pointPanel, PointXUpDown, 100, 28, 120, 21)
        PointYUpDown = Place(pointPanel, PointYUpDown, 225, 28, 120, 21)
        ' Maximum is raised to Integer.MaxValue because NumericUpDown would otherwise cap at 100.
        ' Minimum stays at the default 0.
        For Each upDown As NumericUpDown In New NumericUpDown() {PointXUpDown, PointYUpDown}
            upDown.Maximum = Integer.MaxValue
        Next
        allCategoriesCheckBox = Place(pointPanel, allCategoriesCheckBox, 350, 29, 100, 20, "所有类目")
        ' All four point controls start disabled. Only UsePointCheckBox stays usable, and its
        ' CheckedChanged goes to TogglePointInputs.
        For Each c As Control In New Control() {PointXUpDown, PointYUpDown, FetchPointsButton, PointListComboBox}
            c.Enabled = False
        Next
        ' These flag checkboxes form two columns at x 340 and x 460. They reuse the 26 px row
        ' spacing of the range filters to their left.
        autoShipCheckBox = Place(sitePanel, New CheckBox, 340, 92, 110, 20, "自动发货")
        sevenDayReturnCheckBox = Place(sitePanel, New CheckBox, 340, 118, 110, 20, "7天退换")
        overseasProductCheckBox = Place(sitePanel, New CheckBox, 340, 144, 110, 20, "海外商品")
        advancePaymentCheckBox = Place(sitePanel, New CheckBox, 340, 170, 110, 20, "先行赔付")
        vipCardCheckBox = Place(sitePanel, New CheckBox, 340, 196, 110, 20, "VIP卡")
        thirtyDayRepairCheckBox = Place(sitePanel, New CheckBox, 340, 222, 110, 20, "30天维修")
        couponCheckBox = Place(sitePanel, New CheckBox, 460, 92, 110, 20, "优惠券")
        consumerProtectionSellerCheckBox = Place(sitePanel, New CheckBox, 460, 118, 110, 20, "消保卖家")
        tmallProductCheckBox = Place(sitePanel, New CheckBox, 460, 144, 110, 20, "天猫商品")
        cashOnDeliveryCheckBox = Place(sitePanel, New CheckBox, 460, 170, 110, 20, "货到付款")
        ' One hidden picker is shared by the four credit picture boxes. OwnerDrawFixed with
        ' ItemHeight 18 means each item is drawn only by the DrawItem handler, DrawComboImage, in
        ' an 18 px row.
        ImagePickerComboBox = Place(sitePanel, New ComboBox, 0, 0, 60, 21)
        ImagePickerComboBox.DropDownStyle = ComboBoxStyle.DropDownList
        ImagePickerComboBox.DrawMode = DrawMode.OwnerDrawFixed
        ImagePickerComboBox.ItemHeight = 18
        ImagePickerComboBox.Visible = False
        ' The PID panel is a Fill child, added after both the Top-docked API panel and the
        ' absolutely placed filter controls.
        TaobaoSitePidCollectionPanel = DockIn(sitePanel, New Panel, DockStyle.Fill)
        TaobaoSitePidCollectionPanel.Visible = False
        ' BringToFront moves the panel to the front of the z-order. It is then docked last, taking
        ' the area below the API band, and paints over the filter controls whenever it is visible.
        TaobaoSitePidCollectionPanel.BringToFront()
        taobaoSitePidSplitContainer = DockIn(TaobaoSitePidCollectionPanel, New SplitContainer, DockStyle.Fill)
        ' Panel1 is fixed at 380 px once the container is wider than 480 px.
        Split(taobaoSitePidSplitContainer, 380)
        taobaoSitePidTableLayoutPanel = DockIn(taobaoSitePidSplitContainer.Panel1, New TableLayoutPanel, DockStyle.Fill)
        ' The table uses three columns: a label, the main input, and a second input or button.
        taobaoSitePidTableLayoutPanel.ColumnCount = 3
        TaobaoSitePidKeywordLabel = Cell(taobaoSitePidTableLayoutPanel, New Label, 0, 0, "模板名称:")
        TaobaoSitePidKeywordTextBox = Cell(taobaoSitePidTableLayoutPanel, New TextBox, 1, 0)
        TaobaoSitePidPageLabel = Cell(taobaoSitePidTableLayoutPanel, New Label, 0, 1, "采集页数:")
        ' Spin with a Nothing parent returns an unattached control, and Cell then adds it to the
        ' table. Inside a cell the x and y passed to Spin have no effect. The range is 1 to 100
        ' and the value starts at 1.
        TaobaoSitePidPageNumericUpDown = Cell(taobaoSitePidTableLayoutPanel, Spin(Nothing, 0, 0, 90, 1, 100, 0, 1), 1, 1)
        TaobaoSitePidPriceRangeCheckBox = Cell(taobaoSitePidTableLayoutPanel, New CheckBox, 0, 2, "价格区间")
        TaobaoSitePidPriceLowerNumericUpDown = Cell(taobaoSitePidTableLayoutPanel, Spin(Nothing, 0, 0, 90, 0, 99999999, 2), 1, 2)
        ' The upper price spinner shares row 2 with the lower one, in column 2.
        TaobaoSitePidPriceUpperNumericUpDown = Cell(taobaoSitePidTableLayoutPanel, Spin(Nothing, 0, 0, 90, 0, 99999999, 2), 2, 2)
        TaobaoSitePidSortLabel = Cell(taobaoSitePidTableLayoutPanel, New Label, 0, 3, "排序方式:")
        TaobaoSitePidSortComboBox = Cell(taobaoSitePidTableLayoutPanel, New ComboBox, 1, 3)
        TaobaoSitePidSortComboBox.DropDownStyle = ComboBoxStyle.DropDownList
        ' All seven sort entries come from StringTable by id. None is preselected.
        TaobaoSitePidSortComboBox.Items.AddRange(New Object() {StringTable.GetString(305071167), StringTable.GetString(305071153), StringTable.GetString(305071104), StringTable.GetString(305071120), StringTable.GetString(305071614), StringTable.GetString(305071565), StringTable.GetString(305071580)})
        TaobaoSiteMarketAnalysisLabel = Cell(taobaoSitePidTableLayoutPanel, New Label, 0, 4, "市场分析:")
        TaobaoSiteMarketAnalysisComboBox = Cell(taobaoSitePidTableLayoutPanel, New ComboBox, 1, 4)
        TaobaoSiteMarketAnalysisButton = Cell(taobaoSitePidTableLayoutPanel, New Button, 2, 4, "分析")
        ' Row 5 leaves column 0 empty, so the hot-word combo and its button line up under the
        ' market-analysis pair.
        RelatedHotWordsComboBox = Cell(taobaoSitePidTableLayoutPanel, New ComboBox, 1, 5)
        RelatedHotWordsButton = Cell(taobaoSitePidTableLayoutPanel, New Button, 2, 5, "相关热词")
        TaobaoSitePidOtherConditionsGroupBox = DockIn(taobaoSitePidSplitContainer.Panel2, New GroupBox, DockStyle.Fill, "其它条件")
        TaobaoSitePidOtherConditionsCheckedListBox = DockIn(TaobaoSitePidOtherConditionsGroupBox, New CheckedListBox, DockStyle.Fill)
        ' With CheckOnClick a single click toggles an item's check, instead of first selecting the
        ' item and needing a second click.
        TaobaoSitePidOtherConditionsCheckedListBox.CheckOnClick = True
        ' The button docks Top after the list's Fill, so it sits above the list.
        TaobaoSitePidGetOtherConditionsButton = DockIn(TaobaoSitePidOtherConditionsGroupBox, New Button, DockStyle.Top, "获取其它条件", 25)

        '== 采集设置：自定义站点
        taobaoOffSiteGroupBox = Place(CollectionSettingsTabPage, New GroupBox, 5, 30, 945, 330, "自定义站点采集")
        taobaoOffSiteSplitContainer = DockIn(taobaoOffSiteGroupBox, New SplitContainer, DockStyle.Fill)
        ' Panel1 is fixed at 440 px once the container is wider than 540 px. It leaves room for
        ' the 435 px category group.
        Split(taobaoOffSiteSplitContainer, 440)
        collectionSiteLabel = Place(taobaoOffSiteSplitContainer.Panel1, New Label, 0, 3, 75, 18, "采集站点:")
        CollectionSiteComboBox = Place(taobaoOffSiteSplitContainer.Panel1, New ComboBox, 80, 0, 200, 21)
        CollectionSiteComboBox.DropDownStyle = ComboBoxStyle.DropDownList
        ' The three site entries come from StringTable by id. The confirm and refresh buttons are
        ' placed beside this combo.
        CollectionSiteComboBox.Items.AddRange(New Object() {StringTable.GetString(305102183), StringTable.GetString(305102204), StringTable.GetString(305102718)})
        来源确认 = Place(taobaoOffSiteSplitContainer.Panel1, 来源确认, 285, 0, 70, 23, "确认")
        添加采集列表 = Place(taobaoOffSiteSplitContainer.Panel1, 添加采集列表, 360, 0, 75, 23, "刷新列表")
        collectionCategoryGroupBox = Place(taobaoOffSiteSplitContainer.Panel1, New GroupBox, 0, 26, 435, 280, "商品分类")
        ' The four category list boxes are each 102 px wide and start 106 px apart (x 6, 112, 218,
        ' 324). Together they end at 426, inside the 435 px group.
        collectionLevel1CategoryListBox = Place(collectionCategoryGroupBox, New ListBox, 6, 18, 102, 254)
        collectionLevel2CategoryListBox = Place(collectionCategoryGroupBox, New ListBox, 112, 18, 102, 254)
        collectionLevel3CategoryListBox = Place(collectionCategoryGroupBox, New ListBox, 218, 18, 102, 254)
        collectionLevel4CategoryListBox = Place(collectionCategoryGroupBox, New ListBox, 324, 18, 102, 254)
        Dim customPanel As SplitterPanel = taobaoOffSiteSplitContainer.Panel2
        collectionLinkLabel = Place(customPanel, New Label, 5, 8, 70, 18, "采集链接:")
        collectionLinkTextBox = Place(customPanel, New TextBox, 80, 5, 400, 21)
        keywordCheckBox = Place(customPanel, New CheckBox, 5, 36, 80, 20, "关键字")
        keywordTextBox = Place(customPanel, New TextBox, 90, 35, 200, 21)
        ' The keyword box starts disabled. keywordCheckBox goes to ToggleKeywordTextBox, and text
        ' changes go to BuildCollectionLink.
        keywordTextBox.Enabled = False
        priceRangeCheckBox = Place(customPanel, New CheckBox, 5, 64, 80, 20, "价格区间")
        priceLowerLimitNumericUpDown = Spin(customPanel, 90, 63, 90, 0, 99999999, 2)
        priceToLabel = Place(customPanel, New Label, 185, 66, 20, 18, "至")
        PriceUpperLimitNumericUpDown = Spin(customPanel, 205, 63, 90, 0, 99999999, 2)
        ' Both price spinners start disabled. priceRangeCheckBox goes to TogglePriceRangeInputs.
        ' The pair's ValueChanged events go to RaiseUpperPriceToLowerPrice and
        ' LowerLowerPriceToUpperPrice.
        priceLowerLimitNumericUpDown.Enabled = False
        PriceUpperLimitNumericUpDown.Enabled = False
        allPagesRadioButton = Place(customPanel, New RadioButton, 5, 92, 80, 20, "全部页")
        pageRangeRadioButton = Place(customPanel, New RadioButton, 90, 92, 80, 20, "指定页")
        ' All-pages and range radio buttons are exclusive within customPanel, and all-pages starts
        ' checked.
        allPagesRadioButton.Checked = True
        ' Both page spinners range from 0 to 9999 and start at 0.
        startPageNumericUpDown = Spin(customPanel, 175, 91, 70, 0, 9999)
        pageToLabel = Place(customPanel, New Label, 250, 94, 20, 18, "至")
        endPageNumericUpDown = Spin(customPanel, 270, 91, 70, 0, 9999)
        pageUnitLabel = Place(customPanel, New Label, 345, 94, 20, 18, "页")
        ' Both page spinners stay disabled until pageRangeRadioButton is checked. Its handler and
        ' the two ValueChanged handlers are attached at the end of New.
        startPageNumericUpDown.Enabled = False
        endPageNumericUpDown.Enabled = False
        onlyGuideProductsCheckBox = Place(customPanel, New CheckBox, 5, 120, 150, 20, "只采集导购商品")
        articlesOnlyCheckBox = Place(customPanel, New CheckBox, 160, 120, 150, 20, "只采集资讯")
        offSiteCollectShopCheckBox = Place(customPanel, New CheckBox, 5, 146, 150, 20, "同时采集店铺")

        '== 采集设置：淘宝店铺
        taobaoShopCollectionGroupBox = Place(CollectionSettingsTabPage, New GroupBox, 5, 30, 945, 330, "淘宝店铺采集")
        ' The shop group is created hidden. It appears only when the shop mode radio button
        ' selects it.
        taobaoShopCollectionGroupBox.Visible = False
        taobaoShopSplitContainer = DockIn(taobaoShopCollectionGroupBox, New SplitContainer, DockStyle.Fill)
        ' Panel1 is fixed at 260 px once the container is wider than 360 px.
        Split(taobaoShopSplitContainer, 260)
        shopCategoryGroupBox = DockIn(taobaoShopSplitContainer.Panel1, New GroupBox, DockStyle.Fill, "店铺类目")
        shopCategoryTreeView = DockIn(shopCategoryGroupBox, New TreeView, DockStyle.Fill)
        shopCategoryTreeView.CheckBoxes = True
        taobaoShopGetCategoryButton = DockIn(shopCategoryGroupBox, New Button, DockStyle.Top, "获取店铺类目", 25)
        Dim shopPanel As SplitterPanel = taobaoShopSplitContainer.Panel2
        shopCollectionAppKeyLabel = Place(shopPanel, New Label, 5, 7, 70, 18, "AppKey:")
        shopCollectionAppKeyTextBox = Place(shopPanel, New TextBox, 80, 4, 150, 21)
        shopCollectionAppSecretLabel = Place(shopPanel, New Label, 240, 7, 80, 18, "AppSecret:")
        shopCollectionAppSecretTextBox = Place(shopPanel, New TextBox, 325, 4, 200, 21)
        shopCollectionKeywordLabel = Place(shopPanel, New Label, 5, 34, 70, 18, "关键字:")
        shopCollectionKeywordTextBox = Place(shopPanel, New TextBox, 80, 31, 150, 21)
        shopCollectionSortLabel = Place(shopPanel, New Label, 240, 34, 80, 18, "排序方式:")
        shopCollectionSortComboBox = Place(shopPanel, New ComboBox, 325, 31, 120, 21)
        shopCollectionSortComboBox.DropDownStyle = ComboBoxStyle.DropDownList
        ' The first entry is a literal and three more come from StringTable by id.
        shopCollectionSortComboBox.Items.AddRange(New Object() {"默认排序", StringTable.GetString(305071547), StringTable.GetString(305071493), StringTable.GetString(305071505)})
        shopSortDescendingRadioButton = Place(shopPanel, New RadioButton, 450, 32, 55, 20, "降序")
        shopSortAscendingRadioButton = Place(shopPanel, New RadioButton, 505, 32, 55, 20, "升序")
        ' Descending is the default. The two direction radio buttons are the only radio buttons in
        ' shopPanel, so they form one exclusive pair.
        shopSortDescendingRadioButton.Checked = True
        shopCommissionRateCheckBox = Place(shopPanel, New CheckBox, 5, 92, 100, 20, "佣金比率(%)")
        ' Shop commission bounds range from 0 to 100 with two decimals, the same as the site
        ' filter.
        shopCommissionLowerNumericUpDown = Spin(shopPanel, 110, 91, 90, 0, 100, 2)
        shopCommissionToLabel = Place(shopPanel, New Label, 205, 94, 20, 18, "至")
        shopCommissionUpperNumericUpDown = Spin(shopPanel, 225, 91, 90, 0, 100, 2)
        shopProductCountCheckBox = Place(shopPanel, New CheckBox, 5, 118, 100, 20, "商品数量")
        shopProductCountLowerNumericUpDown = Spin(shopPanel, 110, 117, 90, 0, 99999999)
        shopProductCountToLabel = Place(shopPanel, New Label, 205, 120, 20, 18, "至")
        shopProductCountUpperNumericUpDown = Spin(shopPanel, 225, 117, 90, 0, 99999999)
        shopCumulativePromotionCheckBox = Place(shopPanel, New CheckBox, 5, 144, 100, 20, "累计推广量")
        shopCumulativePromotionLowerNumericUpDown = Spin(shopPanel, 110, 143, 90, 0, 99999999)
        shopCumulativePromotionToLabel = Place(shopPanel, New Label, 205, 146, 20, 18, "至")
        shopCumulativePromotionUpperNumericUpDown = Spin(shopPanel, 225, 143, 90, 0, 99999999)
        shopPageCountCheckBox = Place(shopPanel, New CheckBox, 5, 170, 100, 20, "采集页数")
        ' Shop page count ranges from 1 to 9999 and starts at 1. The "页" label follows it.
        shopPageCountNumericUpDown = Spin(shopPanel, 110, 169, 90, 1, 9999, 0, 1)
        shopPageCountUnitLabel = Place(shopPanel, New Label, 205, 172, 20, 18, "页")
        ' The credit row sits at y 224 with its table at y 220, skipping the 26 px step used by
        ' the rows above.
        shopCreditRangeCheckBox = Place(shopPanel, New CheckBox, 5, 224, 100, 20, "信用范围")
        taobaoShopCreditTableLayoutPanel = Place(shopPanel, New TableLayoutPanel, 110, 220, 210, 30)
        taobaoShopCreditTableLayoutPanel.ColumnCount = 4
        taobaoShopCreditFromLabel = Cell(taobaoShopCreditTableLayoutPanel, New Label, 0, 0, "从")
        taobaoShopCreditLowerPictureBox = Cell(taobaoShopCreditTableLayoutPanel, New PictureBox, 1, 0)
        taobaoShopCreditToLabel = Cell(taobaoShopCreditTableLayoutPanel, New Label, 2, 0, "到")
        taobaoShopCreditUpperPictureBox = Cell(taobaoShopCreditTableLayoutPanel, New PictureBox, 3, 0)
        ' The shop credit pair starts with the same Tag values as the site pair, 0 and 19.
        taobaoShopCreditLowerPictureBox.Tag = 0
        taobaoShopCreditUpperPictureBox.Tag = 19
        ' All four from/to labels are narrowed to 24 px so the pictures fit the 210 px table.
        For Each c As Control In New Control() {taobaoSiteCreditFromLabel, taobaoSiteCreditToLabel, taobaoShopCreditFromLabel, taobaoShopCreditToLabel}
            c.Width = 24
        Next
        ' All four credit picture boxes are sized 60 x 22 after Cell has placed them.
        For Each c As Control In New Control() {taobaoSiteCreditUpperPictureBox, taobaoSiteCreditLowerPictureBox, taobaoShopCreditLowerPictureBox, taobaoShopCreditUpperPictureBox}
            c.Size = New Size(60, 22)
        Next
        ' Only one flag checkbox is placed in the shop panel's second column.
        tmallShopCheckBox = Place(shopPanel, New CheckBox, 340, 92, 110, 20, "天猫店铺")

        '== 采集设置：通用（定时、保存、评价）
        scheduledCollectionCheckBox = Place(CollectionSettingsTabPage, New CheckBox, 10, 366, 100, 20, "定时采集")
        ' The schedule group is placed below the mode groups, starting at y 388 where they end.
        ScheduledCollectionGroupBox = Place(CollectionSettingsTabPage, New GroupBox, 5, 388, 470, 170, "采集时间")
        specifiedTimesListBox = Place(ScheduledCollectionGroupBox, New ListBox, 8, 18, 150, 144)
        ' MultiExtended lets Shift and Ctrl select several times at once. The right-click menu,
        ' wired to RemoveSelectedItems, works on the whole selection.
        specifiedTimesListBox.SelectionMode = SelectionMode.MultiExtended
        ' The four time-mode radio buttons are exclusive within the schedule group. Minute mode
        ' starts checked.
        addTimeToSelectedRadioButton = Place(ScheduledCollectionGroupBox, New RadioButton, 170, 18, 130, 20, "选中项加时间")
        SpecifiedTimeRadioButton = Place(ScheduledCollectionGroupBox, New RadioButton, 170, 42, 130, 20, "指定时间")
        hourRadioButton = Place(ScheduledCollectionGroupBox, New RadioButton, 170, 66, 130, 20, "每隔(小时)")
        minuteRadioButton = Place(ScheduledCollectionGroupBox, New RadioButton, 170, 90, 130, 20, "每隔(分钟)")
        minuteRadioButton.Checked = True
        ' The picker uses time format with an up-down spin box instead of a calendar drop-down.
        specifiedTimePicker = Place(ScheduledCollectionGroupBox, New DateTimePicker, 310, 40, 100, 21)
        specifiedTimePicker.Format = DateTimePickerFormat.Time
        specifiedTimePicker.ShowUpDown = True
        ' The interval spinner starts with a range of 1 to 1440 and a value of 30. Changes on the
        ' minute and hour radio buttons go to UpdateRangeLimits.
        scheduledCollectionNumericUpDown = Spin(ScheduledCollectionGroupBox, 310, 88, 100, 1, 1440, 0, 30)
        ' DailyRepeatCheckBox and scheduledCollectionCheckBox both feed UpdatePickerEnabled.
        DailyRepeatCheckBox = Place(ScheduledCollectionGroupBox, New CheckBox, 170, 118, 100, 20, "每天重复")
        addSpecifiedTimeButton = Place(ScheduledCollectionGroupBox, New Button, 310, 134, 100, 25, "生成/添加")
        ' Download, folder and review settings form a right-hand column starting at x 490.
        downloadImagesCheckBox = Place(CollectionSettingsTabPage, New CheckBox, 490, 366, 150, 20, "下载图片并保存到本地")
        ' The two folder buttons sit at x 850, to the right of their 350 px text boxes.
        imageSaveButton = Place(CollectionSettingsTabPage, New Button, 850, 392, 75, 23, "图片目录")
        imageSaveTextBox = Place(CollectionSettingsTabPage, New TextBox, 490, 393, 350, 21)
        dataSaveButton = Place(CollectionSettingsTabPage, New Button, 850, 420, 75, 23, "数据目录")
        dataSaveTextBox = Place(CollectionSettingsTabPage, New TextBox, 490, 421, 350, 21)
        ' Both folder text boxes start disabled. downloadImagesCheckBox goes to
        ' ToggleSaveFolderInputs.
        imageSaveTextBox.Enabled = False
        dataSaveTextBox.Enabled = False
        reviewCollectionCheckBox = Place(CollectionSettingsTabPage, New CheckBox, 490, 452, 100, 20, "采集评价")
        ' A disabled panel also disables every child, so the review radio buttons are unusable
        ' until reviewCollectionCheckBox enables the panel.
        reviewCollectionPanel = Place(CollectionSettingsTabPage, New Panel, 590, 448, 340, 28)
        reviewCollectionPanel.Enabled = False
        reviewCollectionAllPagesRadioButton = Place(reviewCollectionPanel, New RadioButton, 0, 4, 80, 20, "全部页")
        reviewCollectionSpecifiedPagesRadioButton = Place(reviewCollectionPanel, New RadioButton, 85, 4, 80, 20, "指定页数")
        reviewCollectionAllPagesRadioButton.Checked = True
        ' The review page spinner ranges from 1 to 998 and starts at 1.
        reviewCollectionPageCountNumericUpDown = Spin(reviewCollectionPanel, 170, 3, 80, 1, 998, 0, 1)
        ' The spinner is also disabled on its own. Enabling the panel therefore leaves it off
        ' until the specified-pages radio button triggers ToggleReviewPageCount.
        reviewCollectionPageCountNumericUpDown.Enabled = False
        deduplicateShuffleCheckBox = Place(CollectionSettingsTabPage, New CheckBox, 490, 480, 200, 20, "评价随机打乱")

        '== 上传设置
        uploadSettingsTabPage.AutoScroll = True
        ' The upload split fills the page, with Panel1 fixed at 470 px once the container is wider
        ' than 570 px.
        uploadSettingsSplitContainer = DockIn(uploadSettingsTabPage, New SplitContainer, DockStyle.Fill)
        Split(uploadSettingsSplitContainer, 470)
        Dim upPanel As SplitterPanel = uploadSettingsSplitContainer.Panel1
        ' Panel1 scrolls because its content reaches about y 726, past the visible height.
        upPanel.AutoScroll = True
        DatabaseLabel = Place(upPanel, New Label, 5, 8, 80, 18, "上传数据库:")
        DatabaseComboBox = Place(upPanel, New ComboBox, 90, 5, 200, 21)
        DatabaseComboBox.DropDownStyle = ComboBoxStyle.DropDownList
        getColumnButton = Place(upPanel, New Button, 300, 4, 80, 23, "获取栏目")
        _uploadColumnGroupBox = Place(upPanel, New GroupBox, 5, 32, 220, 48, "商品栏目")
        ' The radio button has no text and is only 20 px wide. It sits at the left of the combo
        ' and starts checked.
        _uploadColumnRadioButton = Place(_uploadColumnGroupBox, New RadioButton, 6, 18, 20, 20)
        _uploadColumnComboBox = Place(_uploadColumnGroupBox, New ComboBox, 28, 17, 185, 21)
        _uploadColumnRadioButton.Checked = True
        channelModelGroupBox = Place(upPanel, New GroupBox, 235, 32, 220, 48, "频道模型")
        channelModelComboBox = Place(channelModelGroupBox, New ComboBox, 6, 17, 205, 21)
        ReviewStatusLabel = Place(upPanel, New Label, 5, 90, 80, 18, "审核状态:")
        ReviewStatusComboBox = Place(upPanel, New ComboBox, 90, 87, 120, 21)
        ArticleSourceLabel = Place(upPanel, New Label, 220, 90, 70, 18, "文章来源:")
        ArticleSourceTextBox = Place(upPanel, New TextBox, 295, 87, 160, 21)
        favoriteCountLabel = Place(upPanel, New Label, 5, 118, 80, 18, "收藏数:")
        ' Both favorite spinners feed ClampFavoriteCountRange, and both click spinners feed
        ' ClampClickCountRange.
        favoriteCountLowerNumericUpDown = Spin(upPanel, 90, 115, 80, 0, 99999999)
        FavoriteCountToLabel = Place(upPanel, New Label, 175, 118, 20, 18, "至")
        FavoriteCountUpperNumericUpDown = Spin(upPanel, 195, 115, 80, 0, 99999999)
        ClickCountLabel = Place(upPanel, New Label, 5, 146, 80, 18, "点击数:")
        ClickCountLowerNumericUpDown = Spin(upPanel, 90, 143, 80, 0, 99999999)
        ClickCountToLabel = Place(upPanel, New Label, 175, 146, 20, 18, "至")
        ClickCountUpperNumericUpDown = Spin(upPanel, 195, 143, 80, 0, 99999999)
        ' Each processing option is a row of checkbox, combo and settings button, 28 px apart from
        ' y 174 to y 314. Each checkbox has its own CheckedChanged handler.
        PseudoOriginalTitleCheckBox = Place(upPanel, New CheckBox, 5, 174, 100, 20, "标题伪原创")
        PseudoOriginalBodyCheckBox = Place(upPanel, New CheckBox, 110, 174, 100, 20, "内容伪原创")
        PseudoOriginalSettingsButton = Place(upPanel, New Button, 380, 172, 75, 23, "设置")
        AddTagCheckBox = Place(upPanel, New CheckBox, 5, 202, 100, 20, "添加标签")
        AddTagComboBox = Place(upPanel, New ComboBox, 110, 201, 260, 21)
        AddTagSettingsButton = Place(upPanel, New Button, 380, 200, 75, 23, "设置")
        AddInternalLinkCheckBox = Place(upPanel, New CheckBox, 5, 230, 100, 20, "添加内链")
        AddInternalLinkComboBox = Place(upPanel, New ComboBox, 110, 229, 260, 21)
        AddInternalLinkSettingsButton = Place(upPanel, New Button, 380, 228, 75, 23, "设置")
        ResizeImageCheckBox = Place(upPanel, New CheckBox, 5, 258, 100, 20, "图片缩放")
        ResizeImageComboBox = Place(upPanel, New ComboBox, 110, 257, 260, 21)
        ResizeImageSettingsButton = Place(upPanel, New Button, 380, 256, 75, 23, "设置")
        ThumbnailCheckBox = Place(upPanel, New CheckBox, 5, 286, 100, 20, "生成缩略图")
        ThumbnailComboBox = Place(upPanel, New ComboBox, 110, 285, 260, 21)
        ThumbnailSettingsButton = Place(upPanel, New Button, 380, 284, 75, 23, "设置")
        ImageWatermarkCheckBox = Place(upPanel, New CheckBox, 5, 314, 100, 20, "图片水印")
        ImageWatermarkComboBox = Place(upPanel, New ComboBox, 110, 313, 260, 21)
        ImageWatermarkSettingsButton = Place(upPanel, New Button, 380, 312, 75, 23, "设置")
        ' All five processing combos become drop-down lists, so a scheme can only be chosen from
        ' Items.
        For Each box As ComboBox In New ComboBox() {AddTagComboBox, AddInternalLinkComboBox, ResizeImageComboBox, ThumbnailComboBox, ImageWatermarkComboBox}
            box.DropDownStyle = ComboBoxStyle.DropDownList
        Next
        ProcessingOrderNoteLabel = Place(upPanel, New Label, 5, 342, 450, 18, "以上处理在上传前按顺序执行。")
        UploadLinkConversionGroupBox = Place(upPanel, New GroupBox, 5, 364, 450, 130, "链接转换")
        ' The PID and API radio buttons are exclusive within the link conversion group. PID starts
        ' checked.
        UploadPidConversionRadioButton = Place(UploadLinkConversionGroupBox, New RadioButton, 8, 16, 100, 20, "PID转换")
        UploadApiConversionRadioButton = Place(UploadLinkConversionGroupBox, New RadioButton, 120, 16, 100, 20, "API转换")
        UploadPidConversionRadioButton.Checked = True
        ' The PID panel and the API panel share bounds (4, 40, 440 x 86), and the API panel starts
        ' hidden.
        UploadPidConversionPanel = Place(UploadLinkConversionGroupBox, New Panel, 4, 40, 440, 86)
        taoDianJinUserPidCheckBox = Place(UploadPidConversionPanel, New CheckBox, 4, 2, 200, 20, "淘点金用户PID")
        ' The input panel (30 px) and the help panel (28 px) are stacked inside the PID panel
        ' under the checkbox. That checkbox goes to TogglePidPanels.
        pidInputPanel = Place(UploadPidConversionPanel, New Panel, 0, 26, 440, 30)
        PidLabel = Place(pidInputPanel, New Label, 4, 6, 40, 18, "PID:")
        PidTextBox = Place(pidInputPanel, New TextBox, 50, 3, 300, 21)
        pidHelpPanel = Place(UploadPidConversionPanel, New Panel, 0, 56, 440, 28)
        ' Clicking the link label goes to OpenLinkOnClick.
        howToGetPidLinkLabel = Place(pidHelpPanel, New LinkLabel, 4, 6, 200, 18, "如何获取PID?")
        UploadApiConversionPanel = Place(UploadLinkConversionGroupBox, New Panel, 4, 40, 440, 86)
        UploadApiConversionPanel.Visible = False
        AppKeyLabel = Place(UploadApiConversionPanel, New Label, 4, 8, 80, 18, "AppKey:")
        AppKeyTextBox = Place(UploadApiConversionPanel, New TextBox, 90, 5, 250, 21)
        AppSecretLabel = Place(UploadApiConversionPanel, New Label, 4, 36, 80, 18, "AppSecret:")
        AppSecretTextBox = Place(UploadApiConversionPanel, New TextBox, 90, 33, 250, 21)
        ' The table-name and update-file rows sit at y 677 and y 705, below the tab control that
        ' ends at 672, although they are created before it. Coordinates, not statement order,
        ' decide where absolutely placed controls appear.
        Place(upPanel, New Label, 5, 680, 60, 18, "表名:")
        tableNameTextBox = Place(upPanel, tableNameTextBox, 70, 677, 150, 21)
        mainTableCheckBox = Place(upPanel, mainTableCheckBox, 230, 678, 100, 20, "存入主表")
        secondaryTableCheckBox = Place(upPanel, secondaryTableCheckBox, 335, 678, 110, 20, "存入副表")
        Place(upPanel, New Label, 5, 708, 60, 18, "更新文件:")
        更新文件 = Place(upPanel, 更新文件, 70, 705, 100, 21)
        更新文件.Maximum = 99999999
        ' The special-upload checkbox goes to UpdateDependentControlsEnabled.
        enableSpecialUploadCheckBox = Place(upPanel, New CheckBox, 5, 500, 200, 20, "启用文章/图集上传")
        ' The special-upload tab control spans y 522 to y 672 under its checkbox.
        specialUploadTabControl = Place(upPanel, New TabControl, 5, 522, 450, 150)
        articleTabPage = AddPage(specialUploadTabControl, New TabPage, "文章")
        articleTableLayoutPanel = DockIn(articleTabPage, New TableLayoutPanel, DockStyle.Fill)
        ' The article page uses a two-column table, one group per column.
        articleTableLayoutPanel.ColumnCount = 2
        articleColumnGroupBox = Cell(articleTableLayoutPanel, New GroupBox, 0, 0, "文章栏目")
        ' Both group boxes are resized to 210 x 60 after Cell places them. They keep the default
        ' Top and Left anchor.
        articleColumnGroupBox.Size = New Size(210, 60)
        articleColumnPanel = Place(articleColumnGroupBox, New Panel, 4, 16, 202, 40)
        articleColumnRadioButton = Place(articleColumnPanel, New RadioButton, 2, 4, 20, 20)
        articleColumnRadioButton.Checked = True
        articleColumnComboBox = Place(articleColumnPanel, New ComboBox, 24, 3, 170, 21)
        articleChannelModelGroupBox = Cell(articleTableLayoutPanel, New GroupBox, 1, 0, "文章频道模型")
        articleChannelModelGroupBox.Size = New Size(210, 60)
        articleChannelModelComboBox = Place(articleChannelModelGroupBox, New ComboBox, 6, 20, 195, 21)
        galleryTabPage = AddPage(specialUploadTabControl, New TabPage, "图集")
        ' The gallery page uses fixed offsets instead of a table, with groups at x 4 and x 220.
        galleryColumnGroupBox = Place(galleryTabPage, New GroupBox, 4, 4, 210, 60, "图集栏目")
        galleryColumnPanel = Place(galleryColumnGroupBox, New Panel, 4, 16, 202, 40)
        galleryColumnRadioButton = Place(galleryColumnPanel, New RadioButton, 2, 4, 20, 20)
        galleryColumnRadioButton.Checked = True
        galleryColumnComboBox = Place(galleryColumnPanel, New ComboBox, 24, 3, 170, 21)
        galleryChannelModelGroupBox = Place(galleryTabPage, New GroupBox, 220, 4, 210, 60, "图集频道模型")
        galleryChannelModelComboBox = Place(galleryChannelModelGroupBox, New ComboBox, 6, 20, 195, 21)
        galleryArticleCountLabel = Place(galleryTabPage, New Label, 4, 74, 110, 18, "每图集文章数:")
        ' The per-gallery article count ranges from 0 to 9999 and starts at 0.
        galleryArticleCountNumericUpDown = Spin(galleryTabPage, 120, 71, 80, 0, 9999)

        ' The template group is added first as Fill. The FTP checkbox (Bottom, 22 px) and the FTP
        ' group (Bottom, 200 px) come after, so from the bottom up the order is FTP group, then
        ' checkbox, and the template group fills the rest.
        ContentGroupBox = DockIn(uploadSettingsSplitContainer.Panel2, New GroupBox, DockStyle.Fill, "内容模板")
        ContentTabControl = DockIn(ContentGroupBox, New TabControl, DockStyle.Fill)
        ' The content tabs are template, code and preview, in that order.
        FilesTabPage = AddPage(ContentTabControl, New TabPage, "模板")
        _codeTabPage = AddPage(ContentTabControl, New TabPage, "代码")
        _contentPreviewTabPage = AddPage(ContentTabControl, New TabPage, "预览")
        ExistingTemplateLabel = Place(FilesTabPage, New Label, 5, 10, 70, 18, "现有模板:")
        ExistingTemplateComboBox = Place(FilesTabPage, New ComboBox, 80, 7, 200, 21)
        ExistingTemplateComboBox.DropDownStyle = ComboBoxStyle.DropDownList
        DeleteContentTemplateButton = Place(FilesTabPage, New Button, 290, 6, 75, 23, "删除")
        ContentTemplateNameLabel = Place(FilesTabPage, New Label, 5, 40, 70, 18, "模板名称:")
        _contentTemplateNameTextBox = Place(FilesTabPage, New TextBox, 80, 37, 200, 21)
        ContentSaveButton = Place(FilesTabPage, New Button, 290, 36, 75, 23, "保存")
        IP绑定 = Place(FilesTabPage, IP绑定, 5, 66, 360, 50, "IP绑定")
        ' The IP text box is first created here. Any use of the IP field has to come after this
        ' statement.
        IP = Place(IP绑定, New TextBox, 8, 20, 340, 21)
        ' The code text box fills its page with both scroll bars. Its TextChanged goes to
        ' RefreshPreviewHtml, which serves the WebBrowser on the preview page.
        _contentTextBox = DockIn(_codeTabPage, New TextBox, DockStyle.Fill)
        _contentTextBox.Multiline = True
        _contentTextBox.ScrollBars = ScrollBars.Both
        _contentWebBrowser = DockIn(_contentPreviewTabPage, New WebBrowser, DockStyle.Fill)
        EnableFtpUploadCheckBox = DockIn(uploadSettingsSplitContainer.Panel2, New CheckBox, DockStyle.Bottom, "启用FTP上传图片", 22)
        FtpSettingsGroupBox = DockIn(uploadSettingsSplitContainer.Panel2, New GroupBox, DockStyle.Bottom, "FTP设置", 200)
        FtpServerLabel = Place(FtpSettingsGroupBox, New Label, 8, 22, 70, 18, "服务器:")
        ' Text or value changes on the FTP server, port and folder fields all go to
        ' ShowFtpDirectory.
        FtpServerTextBox = Place(FtpSettingsGroupBox, New TextBox, 80, 19, 200, 21)
        FtpPortLabel = Place(FtpSettingsGroupBox, New Label, 290, 22, 40, 18, "端口:")
        ' The FTP port ranges from 0 to 65535 and starts at 21.
        FtpPortNumericUpDown = Spin(FtpSettingsGroupBox, 335, 19, 70, 0, 65535, 0, 21)
        FtpUsernameLabel = Place(FtpSettingsGroupBox, New Label, 8, 50, 70, 18, "用户名:")
        FtpUsernameTextBox = Place(FtpSettingsGroupBox, New TextBox, 80, 47, 200, 21)
        FtpPasswordLabel = Place(FtpSettingsGroupBox, New Label, 8, 78, 70, 18, "密码:")
        FtpPasswordTextBox = Place(FtpSettingsGroupBox, New TextBox, 80, 75, 200, 21)
        FtpPasswordTextBox.PasswordChar = "*"c
        ftpServerFolderLabel = Place(FtpSettingsGroupBox, New Label, 8, 106, 70, 18, "目录:")
        ftpServerFolderTextBox = Place(FtpSettingsGroupBox, New TextBox, 80, 103, 200, 21)
        ' Passing an empty string, unlike Nothing, sets Text to empty, so the label starts blank.
        ftpDirectoryLabel = Place(FtpSettingsGroupBox, New Label, 8, 132, 440, 18, "")
        ' The two FTP mode radio buttons are exclusive within the FTP group, and
        ' UploadFileRadioButton starts checked.
        UploadFileRadioButton = Place(FtpSettingsGroupBox, New RadioButton, 8, 156, 120, 20, "上传文件")
        CreateFolderRadioButton = Place(FtpSettingsGroupBox, New RadioButton, 130, 156, 120, 20, "按日期建目录")
        UploadFileRadioButton.Checked = True
        ' The test-login button sits to the right of the password box, at x 290.
        FtpTestLoginButton = Place(FtpSettingsGroupBox, New Button, 290, 74, 90, 25, "测试登录")

        '== 任务列表
        _taskManagementGridView = DockIn(_taskListTabPage, New DataGridView, DockStyle.Fill)
        Dim taskTop As Panel = DockIn(_taskListTabPage, New Panel, DockStyle.Top, Nothing, 34)
        _taskNameLabel = Place(taskTop, New Label, 5, 9, 70, 18, "任务名称:")
        _taskNameTextBox = Place(taskTop, New TextBox, 80, 6, 220, 21)
        _saveTaskButton = Place(taskTop, New Button, 310, 5, 80, 24, "保存任务")
        editTaskButton = Place(taskTop, New Button, 395, 5, 80, 24, "编辑任务")
        deleteTaskButton = Place(taskTop, New Button, 480, 5, 80, 24, "删除任务")
        ' TextColumn sets each column's Name to its header, so a column can be found by that text,
        ' for example Columns("任务名称").
        taskNameColumn = TextColumn("任务名称")
        categoryColumn = TextColumn("分类")
        keywordColumn = TextColumn("关键字")
        priceRangeColumn = TextColumn("价格区间")
        collectionUrlColumn = TextColumn("采集地址")
        pageCountColumn = TextColumn("页数")
        ' The grid is read-only, has no empty new-row line, allows one full-row selection at a
        ' time and hides row headers. Fill mode spreads the width across all six columns.
        With _taskManagementGridView
            .Columns.AddRange(New DataGridViewColumn() {taskNameColumn, categoryColumn, keywordColumn, priceRangeColumn, collectionUrlColumn, pageCountColumn})
            .AllowUserToAddRows = False
            .ReadOnly = True
            .MultiSelect = False
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .RowHeadersVisible = False
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        End With

        '== 其它设置
        secondaryTabControl = DockIn(_otherSettingsTabPage, New TabControl, DockStyle.Fill)
        _mainTabControl = DockIn(_otherSettingsTabPage, New TabControl, DockStyle.Left, Nothing, 470)
        ' Page order follows each tab control's own add order. The main control gets 图片缩放, 图片水印,
        ' 分词字库; the secondary control gets 伪原创词库, 标签与内链.
        _resizeImageTabPage = AddPage(_mainTabControl, New TabPage, "图片缩放")
        _imageWatermarkTabPage = AddPage(_mainTabControl, New TabPage, "图片水印")
        pseudoOriginalTabPage = AddPage(secondaryTabControl, New TabPage, "伪原创词库")
        tagAndInternalLinkTabPage = AddPage(secondaryTabControl, New TabPage, "标签与内链")
        wordSegmentationTabPage = AddPage(_mainTabControl, New TabPage, "分词字库")

        _resizeSchemeNameLabel = Place(_resizeImageTabPage, New Label, 8, 12, 70, 18, "方案名称:")
        _resizeSchemeNameTextBox = Place(_resizeImageTabPage, New TextBox, 80, 9, 160, 21)
        _resizeSchemeSaveButton = Place(_resizeImageTabPage, New Button, 250, 8, 75, 23, "保存")
        _resizeSchemeListComboBox = Place(_resizeImageTabPage, New ComboBox, 80, 38, 160, 21)
        _resizeSchemeListComboBox.DropDownStyle = ComboBoxStyle.DropDownList
        deleteResizeImageButton = Place(_resizeImageTabPage, New Button, 250, 37, 75, 23, "删除")
        ' Separate panels keep the target pair and the side pair of radio buttons independent of
        ' each other. Thumbnail and width start checked.
        Dim resizeTarget As Panel = Place(_resizeImageTabPage, New Panel, 8, 66, 300, 24)
        _resizeContentImageRadioButton = Place(resizeTarget, New RadioButton, 0, 2, 110, 20, "内容图片")
        _resizeThumbnailRadioButton = Place(resizeTarget, New RadioButton, 120, 2, 110, 20, "缩略图")
        _resizeThumbnailRadioButton.Checked = True
        Dim resizeSide As Panel = Place(_resizeImageTabPage, New Panel, 8, 92, 300, 24)
        _resizeWidthRadioButton = Place(resizeSide, New RadioButton, 0, 2, 110, 20, "按宽度")
        _resizeHeightRadioButton = Place(resizeSide, New RadioButton, 120, 2, 110, 20, "按高度")
        _resizeWidthRadioButton.Checked = True
        _resizePixelLabel = Place(_resizeImageTabPage, New Label, 8, 124, 70, 18, "像素:")
        ' The pixel spinner ranges from 1 to 10000 and starts at 400.
        _resizePixelNumericUpDown = Spin(_resizeImageTabPage, 80, 121, 90, 1, 10000, 0, 400)
        _resizeImagePictureBox = Place(_resizeImageTabPage, New PictureBox, 8, 152, 440, 260)
        ' Zoom scales the preview image to fit while keeping its aspect ratio.
        _resizeImagePictureBox.SizeMode = PictureBoxSizeMode.Zoom

        _watermarkSchemeNameLabel = Place(_imageWatermarkTabPage, New Label, 8, 12, 70, 18, "方案名称:")
        _watermarkSchemeTextBox = Place(_imageWatermarkTabPage, New TextBox, 80, 9, 160, 21)
        _watermarkSchemeSaveButton = Place(_imageWatermarkTabPage, New Button, 250, 8, 75, 23, "保存")
        _watermarkSchemeListComboBox = Place(_imageWatermarkTabPage, New ComboBox, 80, 38, 160, 21)
        _watermarkSchemeListComboBox.DropDownStyle = ComboBoxStyle.DropDownList
        deleteImageWatermarkButton = Place(_imageWatermarkTabPage, New Button, 250, 37, 75, 23, "删除")
        _watermarkFileLabel = Place(_imageWatermarkTabPage, New Label, 8, 70, 70, 18, "水印图片:")
        _watermarkFileTextBox = Place(_imageWatermarkTabPage, New TextBox, 80, 67, 260, 21)
        _watermarkFileOpenButton = Place(_imageWatermarkTabPage, New Button, 350, 66, 75, 23, "浏览...")
        ' The nine base-point radio buttons form a 3 x 3 grid at x 10, 70, 130 and y 20, 50, 80.
        ' They are exclusive within the group, and bottom-right starts checked.
        _imageWatermarkBaseGroupBox = Place(_imageWatermarkTabPage, New GroupBox, 8, 96, 200, 110, "基准点")
        _basePointTopLeftRadioButton = Place(_imageWatermarkBaseGroupBox, New RadioButton, 10, 20, 60, 20, "左上")
        _basePointTopCenterRadioButton = Place(_imageWatermarkBaseGroupBox, New RadioButton, 70, 20, 60, 20, "中上")
        _basePointTopRightRadioButton = Place(_imageWatermarkBaseGroupBox, New RadioButton, 130, 20, 60, 20, "右上")
        _basePointMiddleLeftRadioButton = Place(_imageWatermarkBaseGroupBox, New RadioButton, 10, 50, 60, 20, "左中")
        _basePointMiddleCenterRadioButton = Place(_imageWatermarkBaseGroupBox, New RadioButton, 70, 50, 60, 20, "正中")
        _basePointMiddleRightRadioButton = Place(_imageWatermarkBaseGroupBox, New RadioButton, 130, 50, 60, 20, "右中")
        _basePointBottomLeftRadioButton = Place(_imageWatermarkBaseGroupBox, New RadioButton, 10, 80, 60, 20, "左下")
        _basePointBottomCenterRadioButton = Place(_imageWatermarkBaseGroupBox, New RadioButton, 70, 80, 60, 20, "中下")
        _basePointBottomRightRadioButton = Place(_imageWatermarkBaseGroupBox, New RadioButton, 130, 80, 60, 20, "右下")
        _basePointBottomRightRadioButton.Checked = True
        _xOffsetGroupBox = Place(_imageWatermarkTabPage, New GroupBox, 215, 96, 110, 50, "X偏移")
        ' Offsets range from -9999 to 9999 and start at 0, because Math.Max(-9999, 0) is 0.
        _xOffsetNumericUpDown = Spin(_xOffsetGroupBox, 8, 20, 90, -9999, 9999)
        _yOffsetGroupBox = Place(_imageWatermarkTabPage, New GroupBox, 215, 156, 110, 50, "Y偏移")
        _yOffsetNumericUpDown = Spin(_yOffsetGroupBox, 8, 20, 90, -9999, 9999)
        Place(_imageWatermarkTabPage, New Label, 335, 100, 60, 18, "透明度:")
        ' The opacity spinner is placed with no range set, so it keeps 0 to 100.
        watermarkOpacityNumericUpDown = Place(_imageWatermarkTabPage, watermarkOpacityNumericUpDown, 335, 120, 80, 21)
        _imageWatermarkPictureBox = Place(_imageWatermarkTabPage, New PictureBox, 8, 214, 440, 200)
        _imageWatermarkPictureBox.SizeMode = PictureBoxSizeMode.Zoom

        pseudoOriginalWordLabel = Place(pseudoOriginalTabPage, New Label, 8, 12, 60, 18, "词语:")
        pseudoOriginalWordTextBox = Place(pseudoOriginalTabPage, New TextBox, 70, 9, 150, 21)
        pseudoOriginalSynonymLabel = Place(pseudoOriginalTabPage, New Label, 230, 12, 60, 18, "同义词:")
        pseudoOriginalAddWordTextBox = Place(pseudoOriginalTabPage, New TextBox, 290, 9, 150, 21)
        pseudoOriginalAddButton = Place(pseudoOriginalTabPage, New Button, 445, 8, 60, 23, "添加")
        ' The synonym list takes the page width below the word input row, with the three library
        ' buttons under it.
        pseudoOriginalSynonymListBox = Place(pseudoOriginalTabPage, New ListBox, 8, 38, 497, 300)
        pseudoOriginalLoadLibraryButton = Place(pseudoOriginalTabPage, New Button, 8, 344, 90, 25, "载入词库")
        pseudoOriginalViewLibraryButton = Place(pseudoOriginalTabPage, New Button, 104, 344, 90, 25, "查看词库")
        pseudoOriginalSaveButton = Place(pseudoOriginalTabPage, New Button, 200, 344, 90, 25, "保存词库")

        _tagLibraryNameLabel = Place(tagAndInternalLinkTabPage, New Label, 8, 12, 60, 18, "标签库:")
        _tagLibraryNameTextBox = Place(tagAndInternalLinkTabPage, New TextBox, 70, 9, 180, 21)
        _tagLibraryOpenButton = Place(tagAndInternalLinkTabPage, New Button, 255, 8, 60, 23, "打开")
        _tagLibrarySaveButton = Place(tagAndInternalLinkTabPage, New Button, 320, 8, 60, 23, "保存")
        ' The multiline settings box has a vertical scroll bar and is 90 px tall, above the
        ' replace row.
        _tagLabelSettingsTextBox = Place(tagAndInternalLinkTabPage, New TextBox, 8, 36, 497, 90)
        _tagLabelSettingsTextBox.Multiline = True
        _tagLabelSettingsTextBox.ScrollBars = ScrollBars.Vertical
        tagReplaceFromTextBox = Place(tagAndInternalLinkTabPage, New TextBox, 8, 132, 150, 21)
        tagReplaceWithTextBox = Place(tagAndInternalLinkTabPage, New TextBox, 165, 132, 150, 21)
        replaceCharactersButton = Place(tagAndInternalLinkTabPage, New Button, 320, 131, 80, 23, "替换")
        ' The replace button starts disabled. The two replace text boxes and the settings box all
        ' go to UpdateButtonEnabledFromTextBoxes, and a click goes to ReplaceTextInTarget.
        replaceCharactersButton.Enabled = False
        _internalLinkSettingsGroupBox = Place(tagAndInternalLinkTabPage, New GroupBox, 8, 160, 497, 230, "内链设置")
        internalLinkLibraryNameLabel = Place(_internalLinkSettingsGroupBox, New Label, 8, 22, 60, 18, "内链库:")
        internalLinkLibraryNameTextBox = Place(_internalLinkSettingsGroupBox, New TextBox, 70, 19, 150, 21)
        internalLinkOpenButton = Place(_internalLinkSettingsGroupBox, New Button, 225, 18, 60, 23, "打开")
        internalLinkImportButton = Place(_internalLinkSettingsGroupBox, New Button, 290, 18, 60, 23, "导入")
        _internalLinkSaveButton = Place(_internalLinkSettingsGroupBox, New Button, 355, 18, 60, 23, "保存")
        internalLinkKeywordLabel = Place(_internalLinkSettingsGroupBox, New Label, 8, 50, 60, 18, "关键字:")
        internalLinkKeywordTextBox = Place(_internalLinkSettingsGroupBox, New TextBox, 70, 47, 120, 21)
        internalLinkUrlLabel = Place(_internalLinkSettingsGroupBox, New Label, 195, 50, 40, 18, "链接:")
        internalLinkUrlTextBox = Place(_internalLinkSettingsGroupBox, New TextBox, 235, 47, 180, 21)
        internalLinkAddButton = Place(_internalLinkSettingsGroupBox, New Button, 420, 46, 60, 23, "添加")
        ' The list view's two ColumnHeader fields are kept so other code can reach the headers
        ' directly.
        _internalLinkListView = Place(_internalLinkSettingsGroupBox, New ListView, 8, 76, 480, 146)
        internalLinkKeywordColumnHeader = New ColumnHeader With {.Text = "关键字", .Width = 150}
        internalLinkUrlColumnHeader = New ColumnHeader With {.Text = "链接", .Width = 300}
        With _internalLinkListView
            .Columns.AddRange(New ColumnHeader() {internalLinkKeywordColumnHeader, internalLinkUrlColumnHeader})
            ' Details view is needed for the column headers to show. FullRowSelect highlights the
            ' keyword and the link together.
            .View = View.Details
            .FullRowSelect = True
        End With

        ' The word text box is added as Fill before the 32 px bottom panel holding the save
        ' button. That button goes to SaveSegmentationWords.
        specialCharacterFilterTextBox = DockIn(wordSegmentationTabPage, New TextBox, DockStyle.Fill)
        specialCharacterFilterTextBox.Multiline = True
        specialCharacterFilterTextBox.ScrollBars = ScrollBars.Vertical
        specialFilterButtonPanel = DockIn(wordSegmentationTabPage, New Panel, DockStyle.Bottom, Nothing, 32)
        saveSpecialFilterButton = Place(specialFilterButtonPanel, New Button, 4, 4, 90, 24, "保存")

        '== 高级上传
        advancedUploadSettingsGroupBox = DockIn(advancedUploadSettingsTabPage, New GroupBox, DockStyle.Fill, "高级上传设置")
        ' The checkbox is docked Top on the tab page after the group's Fill. It sits above the
        ' group, outside it.
        enableAdvancedUploadCheckBox = DockIn(advancedUploadSettingsTabPage, New CheckBox, DockStyle.Top, "启用高级上传", 22)
        viewEditTabControl = DockIn(advancedUploadSettingsGroupBox, New TabControl, DockStyle.Fill)
        ' The scheme group is docked Top at 78 px after the tab control's Fill, so the tab control
        ' takes what remains below it.
        advancedUploadSchemeGroupBox = DockIn(advancedUploadSettingsGroupBox, New GroupBox, DockStyle.Top, "上传方案", 78)
        advancedUploadSchemeNameLabel = Place(advancedUploadSchemeGroupBox, New Label, 8, 22, 70, 18, "方案名称:")
        advancedUploadSchemeNameTextBox = Place(advancedUploadSchemeGroupBox, New TextBox, 80, 19, 150, 21)
        advancedUploadRemarkLabel = Place(advancedUploadSchemeGroupBox, New Label, 240, 22, 50, 18, "备注:")
        advancedUploadRemarkTextBox = Place(advancedUploadSchemeGroupBox, New TextBox, 290, 19, 200, 21)
        advancedUploadDataNameLabel = Place(advancedUploadSchemeGroupBox, New Label, 8, 50, 70, 18, "数据名称:")
        advancedUploadDataNameTextBox = Place(advancedUploadSchemeGroupBox, New TextBox, 80, 47, 150, 21)
        advancedUploadSchemeInfoLabel = Place(advancedUploadSchemeGroupBox, New Label, 240, 50, 250, 18, "")
        ' The four scheme action buttons are 75 px apart from x 500. The SQL test button below
        ' them spans the first two.
        advancedUploadNewButton = Place(advancedUploadSchemeGroupBox, New Button, 500, 18, 70, 23, "新建")
        advancedUploadOpenButton = Place(advancedUploadSchemeGroupBox, New Button, 575, 18, 70, 23, "打开")
        advancedUploadSaveButton = Place(advancedUploadSchemeGroupBox, New Button, 650, 18, 70, 23, "保存")
        advancedUploadAddButton = Place(advancedUploadSchemeGroupBox, New Button, 725, 18, 70, 23, "添加")
        sqlTesterButton = Place(advancedUploadSchemeGroupBox, New Button, 500, 46, 145, 23, "SQL语句测试")
        dataEditTabPage = AddPage(viewEditTabControl, New TabPage, "数据编辑")
        storageEditTabPage = AddPage(viewEditTabControl, New TabPage, "入库编辑")
        storageTestTabPage = AddPage(viewEditTabControl, New TabPage, "入库测试")

        ' The custom-data group fills. The 6 px picture strip (Left), the pending group (Left, 220
        ' px) and the database group (Right, 240 px) come after, so left to right the order is
        ' pending group, strip, custom data, database group.
        customDataGroupBox = DockIn(dataEditTabPage, New GroupBox, DockStyle.Fill, "自定义数据")
        splitPictureBox = DockIn(dataEditTabPage, New PictureBox, DockStyle.Left, Nothing, 6)
        pendingImportDataGroupBox = DockIn(dataEditTabPage, New GroupBox, DockStyle.Left, "待导入数据", 220)
        pendingImportDataTreeView = DockIn(pendingImportDataGroupBox, New TreeView, DockStyle.Fill)
        ' No size is passed, so the text box keeps its default height. The path label is docked
        ' Top after it and sits above it.
        selectedNodeTextBox = DockIn(pendingImportDataGroupBox, selectedNodeTextBox, DockStyle.Top)
        selectedNodeTextBox.ReadOnly = True
        selectedNodePathLabel = DockIn(pendingImportDataGroupBox, selectedNodePathLabel, DockStyle.Top, "", 18)
        myDatabaseGroupBox = DockIn(dataEditTabPage, New GroupBox, DockStyle.Right, "我的数据库", 240)
        myDatabaseTreeView = DockIn(myDatabaseGroupBox, New TreeView, DockStyle.Fill)
        ' The button table is docked Top at 32 px, and the combo is docked Top after it. The combo
        ' is therefore topmost, the buttons sit under it, and the tree fills below.
        myDatabaseButtonsTableLayoutPanel = DockIn(myDatabaseGroupBox, New TableLayoutPanel, DockStyle.Top, Nothing, 32)
        myDatabaseButtonsTableLayoutPanel.ColumnCount = 2
        getTableButton = Cell(myDatabaseButtonsTableLayoutPanel, New Button, 0, 0, "获取表")
        getFieldButton = Cell(myDatabaseButtonsTableLayoutPanel, New Button, 1, 0, "获取字段")
        advancedUploadMyDatabaseComboBox = DockIn(myDatabaseGroupBox, New ComboBox, DockStyle.Top)
        advancedUploadMyDatabaseComboBox.DropDownStyle = ComboBoxStyle.DropDownList
        ' The rules group is docked Bottom at 150 px before UseRules. UseRules is therefore the
        ' bottom strip with the rules group above it, and the data-field table takes the top 60
        ' px.
        RulesGroupBox = DockIn(customDataGroupBox, RulesGroupBox, DockStyle.Bottom, "提取规则", 150)
        Place(RulesGroupBox, New Label, 8, 21, 40, 18, "名称:")
        EntryNameTextBox = Place(RulesGroupBox, EntryNameTextBox, 50, 18, 120, 21)
        Place(RulesGroupBox, New Label, 175, 21, 30, 18, "值:")
        ValueTextBox = Place(RulesGroupBox, ValueTextBox, 205, 18, 120, 21)
        saveRuleButton = Place(RulesGroupBox, saveRuleButton, 330, 17, 70, 23, "保存规则")
        Dim ruleKind As Panel = Place(RulesGroupBox, New Panel, 8, 44, 300, 24)
        TagListRadioButton = Place(ruleKind, TagListRadioButton, 0, 2, 80, 20, "标签列表")
        HtmlRadioButton = Place(ruleKind, HtmlRadioButton, 85, 2, 70, 20, "HTML")
        TextRadioButton = Place(ruleKind, TextRadioButton, 160, 2, 70, 20, "文本")
        TagListRadioButton.Checked = True
        UseRules = DockIn(customDataGroupBox, UseRules, DockStyle.Bottom, "过滤", 20)
        ' The filter combo and its value box form a third row of the rules group at y 71, under
        ' the rule-kind radio buttons.
        FilterComboBox = Place(RulesGroupBox, FilterComboBox, 90, 71, 110, 21)
        FilterValueTextBox = Place(RulesGroupBox, FilterValueTextBox, 205, 71, 120, 21)
        ' The rule list is 390 x 48 in Details view, with two columns of 150 and 200 px.
        RuleListView = Place(RulesGroupBox, RuleListView, 8, 96, 390, 48)
        RuleListView.View = View.Details
        RuleListView.Columns.Add("标签", 150)
        RuleListView.Columns.Add("值", 200)
        advancedUploadDataFieldTableLayoutPanel = DockIn(customDataGroupBox, New TableLayoutPanel, DockStyle.Top, Nothing, 60)
        advancedUploadDataFieldTableLayoutPanel.ColumnCount = 2
        advancedUploadDataLabel = Cell(advancedUploadDataFieldTableLayoutPanel, New Label, 0, 0, "数据:")
        advancedUploadDataTextBox = Cell(advancedUploadDataFieldTableLayoutPanel, New TextBox, 1, 0)
        advancedUploadFieldLabel = Cell(advancedUploadDataFieldTableLayoutPanel, New Label, 0, 1, "字段:")
        advancedUploadFieldTextBox = Cell(advancedUploadDataFieldTableLayoutPanel, New TextBox, 1, 1)
        ' The custom panel is placed at a fixed offset, 84 px down, below the 60 px data-field
        ' table.
        advancedUploadCustomPanel = Place(customDataGroupBox, New Panel, 6, 84, 380, 230)
        ' The database and custom radio buttons are exclusive within this panel. The character and
        ' number pair lives on its own inner panel and is independent of them.
        advancedUploadDatabaseRadioButton = Place(advancedUploadCustomPanel, New RadioButton, 4, 4, 110, 20, "数据库数据")
        advancedUploadCustomRadioButton = Place(advancedUploadCustomPanel, New RadioButton, 120, 4, 110, 20, "自定义数据")
        advancedUploadDatabaseRadioButton.Checked = True
        ' The number-type panel holds the increment and range inputs at y 84, under the value row.
        ' Mode radio changes go to UpdateModeVisibility.
        advancedUploadNumberTypePanel = Place(advancedUploadCustomPanel, New Panel, 4, 84, 294, 52)
        Dim valueKind As Panel = Place(advancedUploadCustomPanel, New Panel, 4, 28, 220, 24)
        advancedUploadCharacterRadioButton = Place(valueKind, New RadioButton, 0, 2, 100, 20, "字符")
        advancedUploadNumberRadioButton = Place(valueKind, New RadioButton, 110, 2, 100, 20, "数字")
        advancedUploadCharacterRadioButton.Checked = True
        advancedUploadValueLabel = Place(advancedUploadCustomPanel, New Label, 4, 60, 60, 18, "值:")
        advancedUploadValueIdLabel = Place(advancedUploadCustomPanel, New Label, 70, 60, 200, 18, "")
        ' Both value-mode checkboxes go to OnValueModeCheckedChanged.
        advancedUploadIncrementCheckBox = Place(advancedUploadNumberTypePanel, New CheckBox, 0, 2, 80, 20, "递增")
        ' The increment and range spinners accept -99999999 to 99999999 and start at 0.
        advancedUploadIncrementNumericUpDown = Spin(advancedUploadNumberTypePanel, 86, 1, 90, -99999999, 99999999)
        advancedUploadRangeValueCheckBox = Place(advancedUploadNumberTypePanel, New CheckBox, 0, 30, 80, 20, "随机范围")
        advancedUploadRangeLowerNumericUpDown = Spin(advancedUploadNumberTypePanel, 86, 29, 90, -99999999, 99999999)
        advancedUploadRangeBoundsLabel = Place(advancedUploadNumberTypePanel, New Label, 181, 32, 20, 18, "至")
        advancedUploadRangeUpperNumericUpDown = Spin(advancedUploadNumberTypePanel, 201, 29, 90, -99999999, 99999999)
        advancedUploadInsertButton = Place(advancedUploadCustomPanel, advancedUploadInsertButton, 300, 84, 75, 23, "插入")
        ' The insert button starts hidden, and the delete button and label box start disabled.
        ' Other code must change these states before they can be used.
        advancedUploadInsertButton.Visible = False
        advancedUploadDeleteNodeButton = Place(advancedUploadCustomPanel, advancedUploadDeleteNodeButton, 300, 112, 75, 23, "删除节点")
        advancedUploadDeleteNodeButton.Enabled = False
        advancedUploadLabelTextBox = Place(advancedUploadCustomPanel, advancedUploadLabelTextBox, 4, 142, 290, 21)
        advancedUploadLabelTextBox.Enabled = False
        ' The value box is a 370 x 56 multiline box. MouseClick goes to SelectTextSpanAtMouse.
        advancedUploadValueTextBox = Place(advancedUploadCustomPanel, advancedUploadValueTextBox, 4, 168, 370, 56)
        advancedUploadValueTextBox.Multiline = True

        ' The statement group fills. The bottom splitter and insert panel, then the left splitter
        ' and loop group, come after. The loop group takes the full left height, its splitter sits
        ' beside it, the insert panel takes the bottom of the rest, and its splitter sits above
        ' it.
        storageStatementGroupBox = DockIn(storageEditTabPage, New GroupBox, DockStyle.Fill, "入库语句")
        ' A Splitter resizes the control docked just before it on the same edge. Here that is
        ' insertSqlPanel, and for the left splitter it is loopStorageGroupBox.
        insertSqlSplitter = DockIn(storageEditTabPage, New Splitter, DockStyle.Bottom)
        insertSqlPanel = DockIn(storageEditTabPage, New Panel, DockStyle.Bottom, Nothing, 170)
        loopStorageSplitter = DockIn(storageEditTabPage, New Splitter, DockStyle.Left)
        loopStorageGroupBox = DockIn(storageEditTabPage, New GroupBox, DockStyle.Left, "循环入库", 230)
        loopStorageTreeView = DockIn(loopStorageGroupBox, New TreeView, DockStyle.Fill)
        ' The tool strip is docked Top after the tree's Fill, so the tree sits under the buttons.
        loopStorageToolStrip = DockIn(loopStorageGroupBox, New ToolStrip, DockStyle.Top)
        ' The statement text box fills. The splitter, loop text, source and rule description boxes
        ' dock Top after it. From the top down: rule description, source, loop text, splitter,
        ' then the statement text.
        sqlStatementTextBox = DockIn(storageStatementGroupBox, New TextBox, DockStyle.Fill)
        sqlStatementTextBox.Multiline = True
        sqlStatementTextBox.ScrollBars = ScrollBars.Both
        loopStorageTextSplitter = DockIn(storageStatementGroupBox, New Splitter, DockStyle.Top)
        loopStorageTextBox = DockIn(storageStatementGroupBox, New TextBox, DockStyle.Top, Nothing, 50)
        loopStorageTextBox.Multiline = True
        advancedUploadSourceTextBox = DockIn(storageStatementGroupBox, New TextBox, DockStyle.Top)
        advancedUploadRuleDescriptionTextBox = DockIn(storageStatementGroupBox, New TextBox, DockStyle.Top)
        ' The list view fills, with the input panel (30 px) and the label (18 px) docked Top after
        ' it. The label ends up above the input row.
        advancedUploadInsertSqlListView = DockIn(insertSqlPanel, New ListView, DockStyle.Fill)
        insertSqlFieldColumnHeader = New ColumnHeader With {.Text = "字段", .Width = 150}
        insertSqlDataColumnHeader = New ColumnHeader With {.Text = "数据", .Width = 300}
        With advancedUploadInsertSqlListView
            .Columns.AddRange(New ColumnHeader() {insertSqlFieldColumnHeader, insertSqlDataColumnHeader})
            .View = View.Details
            .FullRowSelect = True
        End With
        insertSqlInputPanel = DockIn(insertSqlPanel, New Panel, DockStyle.Top, Nothing, 30)
        insertSqlLabel = DockIn(insertSqlPanel, New Label, DockStyle.Top, "插入语句", 18)
        insertSqlTableLabel = Place(insertSqlInputPanel, New Label, 4, 7, 40, 18, "表:")
        advancedUploadTableTextBox = Place(insertSqlInputPanel, New TextBox, 45, 4, 140, 21)
        insertSqlValueLabel = Place(insertSqlInputPanel, New Label, 195, 7, 40, 18, "值:")
        insertSqlValueTextBox = Place(insertSqlInputPanel, New TextBox, 235, 4, 180, 21)
        advancedUploadInsertSqlAddButton = Place(insertSqlInputPanel, New Button, 420, 3, 60, 23, "添加")
        insertSqlClearButton = Place(insertSqlInputPanel, New Button, 485, 3, 60, 23, "清空")

        ' The grid fills. The splitter and the 300 px left panel dock Left after it. The tool
        ' strip, added last, spans the full width at the top.
        advancedUploadDebugResultGridView = DockIn(storageTestTabPage, New DataGridView, DockStyle.Fill)
        advancedUploadDebugResultGridView.AllowUserToAddRows = False
        advancedUploadDebugResultGridView.ReadOnly = True
        storageTestSplitter = DockIn(storageTestTabPage, New Splitter, DockStyle.Left)
        Dim testLeft As Panel = DockIn(storageTestTabPage, New Panel, DockStyle.Left, Nothing, 300)
        storageTestToolStrip = DockIn(storageTestTabPage, New ToolStrip, DockStyle.Top)
        ' The tree fills testLeft. Docking puts the file-info label at the top with its panel
        ' under it, the execution-result panel at the bottom with its label above it, and the SQL
        ' label under the file-info panel. Each header sits next to the part it toggles.
        sqlStatementTreeView = DockIn(testLeft, New TreeView, DockStyle.Fill)
        sqlStatementLabel = DockIn(testLeft, New Label, DockStyle.Top, "SQL语句", 20)
        executionResultLabel = DockIn(testLeft, New Label, DockStyle.Bottom, "执行结果", 20)
        executionResultPanel = DockIn(testLeft, New Panel, DockStyle.Bottom, Nothing, 110)
        executionResultTextBox = DockIn(executionResultPanel, New TextBox, DockStyle.Fill)
        executionResultTextBox.Multiline = True
        executionResultTextBox.ScrollBars = ScrollBars.Vertical
        fileInfoPanel = DockIn(testLeft, New Panel, DockStyle.Top, Nothing, 56)
        fileInfoLabel = DockIn(testLeft, New Label, DockStyle.Top, "文件信息", 20)
        recordLabel = Place(fileInfoPanel, New Label, 4, 6, 60, 18, "记录:")
        recordComboBox = Place(fileInfoPanel, New ComboBox, 66, 3, 120, 21)
        recordComboBox.DropDownStyle = ComboBoxStyle.DropDownList
        tableNameLabel = Place(fileInfoPanel, New Label, 4, 32, 60, 18, "记录数:")
        ' The record-count label starts with the text "0".
        AdvancedUploadDataCountLabel = Place(fileInfoPanel, New Label, 66, 32, 120, 18, "0")
        ShowDataCheckBox = Place(fileInfoPanel, ShowDataCheckBox, 190, 4, 100, 20, "显示数据")
        PreviewTableCheckBox = Place(fileInfoPanel, PreviewTableCheckBox, 190, 30, 100, 20, "预览表")
        ' The four header labels get image 12 on the left, centered text and a dark background.
        ' Clicks on the execution-result, file-info and SQL labels go to their toggle handlers.
        For Each header As Label In New Label() {executionResultLabel, sqlStatementLabel, fileInfoLabel, insertSqlLabel}
            header.ImageList = imageList1
            header.ImageIndex = 12
            header.ImageAlign = ContentAlignment.MiddleLeft
            header.TextAlign = ContentAlignment.MiddleCenter
            header.BackColor = SystemColors.ControlDark
        Next
        ' The four trees share imageList1 and accept drops. HideSelection set to False keeps the
        ' selected node highlighted after focus moves away, for example while a context menu is
        ' open.
        For Each tree As TreeView In New TreeView() {pendingImportDataTreeView, myDatabaseTreeView, loopStorageTreeView, sqlStatementTreeView}
            tree.ImageList = imageList1
            tree.AllowDrop = True
            tree.HideSelection = False
        Next
        ' These six text boxes accept drops.
        For Each box As TextBox In New TextBox() {advancedUploadDataTextBox, advancedUploadFieldTextBox, sqlStatementTextBox, loopStorageTextBox, insertSqlValueTextBox, advancedUploadValueTextBox}
            box.AllowDrop = True
        Next

        '== 高级上传：菜单与工具栏
        loopDropDownButton = New ToolStripDropDownButton("循环")
        ' The loop drop-down offers two menu items.
        loopAcquisitionDataMenuItem = New ToolStripMenuItem("循环采集数据")
        loopRatesMenuItem = New ToolStripMenuItem("循环评价")
        loopDropDownButton.DropDownItems.AddRange(New ToolStripItem() {loopAcquisitionDataMenuItem, loopRatesMenuItem})
        toolStripSeparator7 = New ToolStripSeparator()
        insertToolStripButton = New ToolStripButton("插入")
        updateToolStripButton = New ToolStripButton("更新")
        deleteToolStripButton = New ToolStripButton("删除")
        customStatementToolStripButton = New ToolStripButton("自定义")
        toolStripSeparator8 = New ToolStripSeparator()
        refreshToolStripButton = New ToolStripButton("刷新")
        ' The insert button starts checked. All four statement-type buttons go to
        ' HandleToolStripButtonChecked.
        insertToolStripButton.Checked = True
        loopStorageToolStrip.Items.AddRange(New ToolStripItem() {loopDropDownButton, toolStripSeparator7, insertToolStripButton, updateToolStripButton, deleteToolStripButton, customStatementToolStripButton, toolStripSeparator8, refreshToolStripButton})
        fileDropDownButton = New ToolStripDropDownButton("文件")
        openCollectionFileMenuItem = New ToolStripMenuItem("打开采集结果文件")
        fileDropDownButton.DropDownItems.Add(openCollectionFileMenuItem)
        advancedUploadDebugSplitButton = New ToolStripSplitButton("调试设置")
        ' The default-settings item starts checked. Store-one starts checked but disabled and
        ' store-all starts disabled, so neither can be chosen until other code enables them.
        stepExecuteMenuItem = New ToolStripMenuItem("默认设置") With {.Checked = True}
        continuousExecuteMenuItem = New ToolStripMenuItem("自定义设置")
        toolStripSeparator1 = New ToolStripSeparator()
        storeOneRecordMenuItem = New ToolStripMenuItem("存储一条记录") With {.Checked = True, .Enabled = False}
        storeAllRecordsMenuItem = New ToolStripMenuItem("存储全部记录") With {.Enabled = False}
        advancedUploadDebugSplitButton.DropDownItems.AddRange(New ToolStripItem() {stepExecuteMenuItem, continuousExecuteMenuItem, toolStripSeparator1, storeOneRecordMenuItem, storeAllRecordsMenuItem})
        advancedUploadStartDebugButton = New ToolStripButton("开始调试")
        storageTestToolStrip.Items.AddRange(New ToolStripItem() {fileDropDownButton, advancedUploadDebugSplitButton, advancedUploadStartDebugButton})
        ' This context menu and the clear menu are registered with _components and are disposed
        ' with it.
        advancedUploadEditContextMenuStrip = New ContextMenuStrip(_components)
        addCustomDataMenuItem = New ToolStripMenuItem("添加自定义数据")
        removeCustomDataMenuItem = New ToolStripMenuItem("删除自定义数据")
        toolStripSeparator2 = New ToolStripSeparator()
        RemoveStorageSettingsMenuItem = New ToolStripMenuItem("删除入库设置")
        ToolStripSeparator3 = New ToolStripSeparator()
        GetTableMenuItem = New ToolStripMenuItem("获取表")
        GetFieldMenuItem = New ToolStripMenuItem("获取字段")
        advancedUploadEditContextMenuStrip.Items.AddRange(New ToolStripItem() {addCustomDataMenuItem, removeCustomDataMenuItem, toolStripSeparator2, RemoveStorageSettingsMenuItem, ToolStripSeparator3, GetTableMenuItem, GetFieldMenuItem})
        ' The get-field item starts disabled, while get-table stays enabled.
        GetFieldMenuItem.Enabled = False
        ' Both data trees share one context menu. NodeMouseClick goes to ShowNodeContextMenu, and
        ' the menu's Opening and Closed events go to the configure and reset handlers.
        pendingImportDataTreeView.ContextMenuStrip = advancedUploadEditContextMenuStrip
        myDatabaseTreeView.ContextMenuStrip = advancedUploadEditContextMenuStrip
        clearContextMenuStrip = New ContextMenuStrip(_components)
        clearMenuItem = New ToolStripMenuItem("删除选中时间")
        clearContextMenuStrip.Items.Add(clearMenuItem)
        ' The menu belongs to the time list. The list's MouseDown goes to EnableOnRightClick.
        specifiedTimesListBox.ContextMenuStrip = clearContextMenuStrip

        '== 链接转换
        ConversionToolListsTableLayoutPanel = DockIn(LinkConversionTabPage, New TableLayoutPanel, DockStyle.Fill)
        ' Two equal 50 percent columns hold the source and result lists. Each list is docked Fill
        ' inside its cell.
        ConversionToolListsTableLayoutPanel.ColumnCount = 2
        ConversionToolListsTableLayoutPanel.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
        ConversionToolListsTableLayoutPanel.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
        ConversionToolSourceListBox = Cell(ConversionToolListsTableLayoutPanel, New ListBox, 0, 0)
        ConversionToolResultListBox = Cell(ConversionToolListsTableLayoutPanel, New ListBox, 1, 0)
        ConversionToolSourceListBox.Dock = DockStyle.Fill
        ConversionToolResultListBox.Dock = DockStyle.Fill
        ' The tool strip, the 80 px input box and the 32 px options panel dock Top after the
        ' lists' Fill. From the top down: options, input, tool strip, lists.
        ConversionToolStrip = DockIn(LinkConversionTabPage, New ToolStrip, DockStyle.Top)
        ConversionToolInputTextBox = DockIn(LinkConversionTabPage, New TextBox, DockStyle.Top, Nothing, 80)
        ConversionToolInputTextBox.Multiline = True
        ConversionToolInputTextBox.ScrollBars = ScrollBars.Vertical
        ConversionToolOptionsPanel = DockIn(LinkConversionTabPage, New Panel, DockStyle.Top, Nothing, 32)
        ' The mode panel is docked Left at 200 px inside the options panel, holding the PID and
        ' API radio buttons. PID starts checked.
        ConversionToolModePanel = DockIn(ConversionToolOptionsPanel, New Panel, DockStyle.Left, Nothing, 200)
        ConversionToolPidRadioButton = Place(ConversionToolModePanel, New RadioButton, 4, 6, 90, 20, "PID转换")
        ConversionToolApiRadioButton = Place(ConversionToolModePanel, New RadioButton, 100, 6, 90, 20, "API转换")
        ConversionToolPidRadioButton.Checked = True
        ConversionToolKeyTableLayoutPanel = DockIn(ConversionToolOptionsPanel, New TableLayoutPanel, DockStyle.Fill)
        ' The key table has three columns: two 50 percent columns for key and secret, and an
        ' auto-size column for the API checkbox.
        ConversionToolKeyTableLayoutPanel.ColumnCount = 3
        ConversionToolKeyTableLayoutPanel.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
        ConversionToolKeyTableLayoutPanel.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
        ConversionToolKeyTableLayoutPanel.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        ' The key table was added after the mode panel. BringToFront makes it docked last, so it
        ' fills the space right of the mode panel instead of taking the whole panel first.
        ConversionToolKeyTableLayoutPanel.BringToFront()
        ConversionToolAppKeyTextBox = Cell(ConversionToolKeyTableLayoutPanel, New TextBox, 0, 0)
        ConversionToolAppSecretTextBox = Cell(ConversionToolKeyTableLayoutPanel, New TextBox, 1, 0)
        ConversionToolUseApiCheckBox = Cell(ConversionToolKeyTableLayoutPanel, New CheckBox, 2, 0, "API")
        ConversionToolAppKeyTextBox.Dock = DockStyle.Fill
        ConversionToolAppSecretTextBox.Dock = DockStyle.Fill
        ' The key box spans both percent columns while the secret box is hidden.
        ' ToggleAppSecretBox handles the checkbox.
        ConversionToolKeyTableLayoutPanel.SetColumnSpan(ConversionToolAppKeyTextBox, 2)
        ConversionToolAppSecretTextBox.Visible = False
        StartConversionButton = New ToolStripButton("开始转换")
        ToolStripSeparator4 = New ToolStripSeparator()
        ' The results drop-down starts labelled "全部结果". Its two items go to the success and
        ' failure handlers.
        ConversionOptionsDropDownButton = New ToolStripDropDownButton("全部结果")
        SuccessfulConversionMenuItem = New ToolStripMenuItem("转换成功")
        FailedConversionMenuItem = New ToolStripMenuItem("转换失败")
        ConversionOptionsDropDownButton.DropDownItems.AddRange(New ToolStripItem() {SuccessfulConversionMenuItem, FailedConversionMenuItem})
        displayDropDownButton = New ToolStripDropDownButton("显示")
        showItemIdMenuItem = New ToolStripMenuItem("显示商品ID")
        ' Raw data starts checked. Both display items have their own Click handlers.
        showRawDataMenuItem = New ToolStripMenuItem("显示原始数据") With {.Checked = True}
        displayDropDownButton.DropDownItems.AddRange(New ToolStripItem() {showItemIdMenuItem, showRawDataMenuItem})
        copyDropDownButton = New ToolStripDropDownButton("操作")
        redoMenuItem = New ToolStripMenuItem("重新转换")
        toolStripSeparator5 = New ToolStripSeparator()
        copyAllMenuItem = New ToolStripMenuItem("复制全部")
        copySelectedMenuItem = New ToolStripMenuItem("复制选中")
        toolStripSeparator6 = New ToolStripSeparator()
        goToSelectedMenuItem = New ToolStripMenuItem("打开选中链接")
        ' The action drop-down groups redo, copy-all, copy-selected and open-selected, separated
        ' into three blocks.
        copyDropDownButton.DropDownItems.AddRange(New ToolStripItem() {redoMenuItem, toolStripSeparator5, copyAllMenuItem, copySelectedMenuItem, toolStripSeparator6, goToSelectedMenuItem})
        ConversionToolStrip.Items.AddRange(New ToolStripItem() {StartConversionButton, ToolStripSeparator4, ConversionOptionsDropDownButton, displayDropDownButton, copyDropDownButton})

        '== 内容模板的保存按钮与类目下拉框
        ContentSaveButton.Enabled = False
        ' These four combo boxes are created without a parent. This constructor does not add them
        ' to any container.
        LevelOneComboBox = New ComboBox : LevelTwoComboBox = New ComboBox : LevelThreeComboBox = New ComboBox : LevelFourComboBox = New ComboBox
        '== 页码区间：BuildTaskManageGroup 在 InitializeItemList 之前的试用设置依赖这三个处理器（勾选后启用页码框，再换上 OnLimitChanged）
        AddHandler pageRangeRadioButton.CheckedChanged, AddressOf TogglePageRangeInputs
        ' Apart from the SizeChanged handlers added by Split, these are the only handlers the
        ' constructor attaches itself. The start and end page spinners go to
        ' RaiseEndPageToStartPage and LowerStartPageToEndPage.
        AddHandler startPageNumericUpDown.ValueChanged, AddressOf RaiseEndPageToStartPage
        AddHandler endPageNumericUpDown.ValueChanged, AddressOf LowerStartPageToEndPage
    End Sub

    ''' <summary> 处理器挂接之后的一次性设置 </summary>
    Private Sub InitializeComponents()
        '== 帮助区标签开关
        AddHandler labelControlPictureBox.Click, AddressOf ToggleLabelControl
        AddHandler labelControlPictureBox.MouseEnter, AddressOf ShowHoveredToggleIcon
        AddHandler labelControlPictureBox.MouseLeave, AddressOf ShowRestingToggleIcon
        '== 采集方式与淘宝站内条件
        AddHandler taobaoSiteRadioButton.CheckedChanged, AddressOf ShowCollectionModeGroup
        AddHandler taobaoOffSiteRadioButton.CheckedChanged, AddressOf ShowCollectionModeGroup
        AddHandler taobaoShopRadioButton.CheckedChanged, AddressOf ShowCollectionModeGroup
        AddHandler TaobaoSiteApiCollectionRadioButton.CheckedChanged, AddressOf ShowApiCollectionPanel
        AddHandler TaobaoSitePidCollectionRadioButton.CheckedChanged, AddressOf ShowPidCollectionPanel
        AddHandler taobaoSiteCategoryTreeView.AfterCheck, AddressOf CheckTreeNodeRecursively
        AddHandler taobaoSiteRegionTreeView.AfterCheck, AddressOf HandleTreeAfterCheck
        AddHandler commissionRateCheckBox.CheckedChanged, AddressOf OnCommissionRateCheckedChanged
        AddHandler taobaoSiteCommissionLowerNumericUpDown.ValueChanged, AddressOf OnTaobaoSiteCommissionLowerChanged
        AddHandler taobaoSiteCommissionUpperNumericUpDown.ValueChanged, AddressOf OnTaobaoSiteCommissionUpperChanged
        AddHandler thirtyDayPromotionCheckBox.CheckedChanged, AddressOf OnThirtyDayPromotionCheckedChanged
        AddHandler taobaoSitePromotionLowerNumericUpDown.ValueChanged, AddressOf OnTaobaoSitePromotionLowerChanged
        AddHandler taobaoSitePromotionUpperNumericUpDown.ValueChanged, AddressOf OnTaobaoSitePromotionUpperChanged
        AddHandler taobaoSitePriceRangeCheckBox.CheckedChanged, AddressOf OnTaobaoSitePriceRangeCheckedChanged
        AddHandler taobaoSitePriceLowerNumericUpDown.ValueChanged, AddressOf OnTaobaoSitePriceLowerChanged
        AddHandler taobaoSitePriceUpperNumericUpDown.ValueChanged, AddressOf OnTaobaoSitePriceUpperChanged
        AddHandler totalDealCheckBox.CheckedChanged, AddressOf OnTotalDealCheckedChanged
        AddHandler taobaoSiteDealLowerNumericUpDown.ValueChanged, AddressOf OnTaobaoSiteDealLowerChanged
        AddHandler taobaoSiteDealUpperNumericUpDown.ValueChanged, AddressOf OnTaobaoSiteDealUpperChanged
        AddHandler collectPageCountCheckBox.CheckedChanged, AddressOf OnCollectPageCountCheckedChanged
        AddHandler UsePointCheckBox.CheckedChanged, AddressOf TogglePointInputs
        AddHandler PointListComboBox.SelectedIndexChanged, AddressOf LoadPointIntoFields
        '== 信用图标选择（站内与店铺共用一个图片下拉框）
        AddHandler creditRangeCheckBox.CheckedChanged, AddressOf ResetTaobaoSiteCreditPictures
        AddHandler shopCreditRangeCheckBox.CheckedChanged, AddressOf ResetTaobaoShopCreditPictures
        AddHandler taobaoSiteCreditLowerPictureBox.Click, AddressOf ShowImagePicker
        AddHandler taobaoSiteCreditUpperPictureBox.Click, AddressOf ShowImagePicker
        AddHandler taobaoShopCreditLowerPictureBox.Click, AddressOf ShowImagePicker
        AddHandler taobaoShopCreditUpperPictureBox.Click, AddressOf ShowImagePicker
        AddHandler ImagePickerComboBox.DrawItem, AddressOf DrawComboImage
        AddHandler ImagePickerComboBox.SelectedIndexChanged, AddressOf ApplyPickedCreditLevel
        AddHandler ImagePickerComboBox.SelectionChangeCommitted, AddressOf HideDropdownOnSelect
        AddHandler ImagePickerComboBox.DropDownClosed, AddressOf HideDropdownOnDismiss
        '== 淘宝店铺条件
        AddHandler shopCommissionRateCheckBox.CheckedChanged, AddressOf OnShopCommissionRateCheckedChanged
        AddHandler shopCommissionLowerNumericUpDown.ValueChanged, AddressOf OnShopCommissionLowerChanged
        AddHandler shopCommissionUpperNumericUpDown.ValueChanged, AddressOf OnShopCommissionUpperChanged
        AddHandler shopProductCountCheckBox.CheckedChanged, AddressOf OnShopProductCountCheckedChanged
        AddHandler shopProductCountLowerNumericUpDown.ValueChanged, AddressOf OnShopProductCountLowerChanged
        AddHandler shopProductCountUpperNumericUpDown.ValueChanged, AddressOf OnShopProductCountUpperChanged
        AddHandler shopCumulativePromotionCheckBox.CheckedChanged, AddressOf OnShopCumulativePromotionCheckedChanged
        AddHandler shopCumulativePromotionLowerNumericUpDown.ValueChanged, AddressOf OnShopCumulativePromotionLowerChanged
        AddHandler shopCumulativePromotionUpperNumericUpDown.ValueChanged, AddressOf OnShopCumulativePromotionUpperChanged
        AddHandler shopPageCountCheckBox.CheckedChanged, AddressOf OnShopPageCountCheckedChanged
        '== 自定义站点条件（页码三处理器在 New 中挂接）
        AddHandler keywordTextBox.TextChanged, AddressOf BuildCollectionLink
        AddHandler keywordCheckBox.CheckedChanged, AddressOf ToggleKeywordTextBox
        AddHandler priceLowerLimitNumericUpDown.ValueChanged, AddressOf RaiseUpperPriceToLowerPrice
        AddHandler PriceUpperLimitNumericUpDown.ValueChanged, AddressOf LowerLowerPriceToUpperPrice
        AddHandler priceRangeCheckBox.CheckedChanged, AddressOf TogglePriceRangeInputs
        AddHandler onlyGuideProductsCheckBox.CheckedChanged, AddressOf OnOnlyGuideProductsCheckedChanged
        AddHandler articlesOnlyCheckBox.CheckedChanged, AddressOf OnArticlesOnlyCheckedChanged
        '== 定时采集、保存目录、评价
        AddHandler scheduledCollectionCheckBox.CheckedChanged, AddressOf OnScheduledCollectionCheckedChanged
        AddHandler scheduledCollectionCheckBox.CheckedChanged, AddressOf UpdatePickerEnabled
        AddHandler DailyRepeatCheckBox.CheckedChanged, AddressOf UpdatePickerEnabled
        AddHandler minuteRadioButton.CheckedChanged, AddressOf UpdateRangeLimits
        AddHandler hourRadioButton.CheckedChanged, AddressOf UpdateRangeLimits
        AddHandler specifiedTimesListBox.MouseDown, AddressOf EnableOnRightClick
        AddHandler clearMenuItem.Click, AddressOf RemoveSelectedItems
        AddHandler downloadImagesCheckBox.CheckedChanged, AddressOf ToggleSaveFolderInputs
        AddHandler imageSaveButton.Click, AddressOf PickImageSaveFolder
        AddHandler dataSaveButton.Click, AddressOf PickDataSaveFolder
        AddHandler reviewCollectionCheckBox.CheckedChanged, AddressOf ToggleReviewCollectionPanel
        AddHandler reviewCollectionSpecifiedPagesRadioButton.CheckedChanged, AddressOf ToggleReviewPageCount
        '== 上传设置
        AddHandler AddInternalLinkCheckBox.CheckedChanged, AddressOf OnAddInternalLinkCheckedChanged
        AddHandler AddTagCheckBox.CheckedChanged, AddressOf OnAddTagCheckedChanged
        AddHandler ThumbnailCheckBox.CheckedChanged, AddressOf OnThumbnailCheckedChanged
        AddHandler ImageWatermarkCheckBox.CheckedChanged, AddressOf OnImageWatermarkCheckedChanged
        AddHandler ResizeImageCheckBox.CheckedChanged, AddressOf OnResizeImageCheckedChanged
        AddHandler ClickCountLowerNumericUpDown.ValueChanged, AddressOf ClampClickCountRange
        AddHandler ClickCountUpperNumericUpDown.ValueChanged, AddressOf ClampClickCountRange
        AddHandler favoriteCountLowerNumericUpDown.ValueChanged, AddressOf ClampFavoriteCountRange
        AddHandler FavoriteCountUpperNumericUpDown.ValueChanged, AddressOf ClampFavoriteCountRange
        AddHandler enableSpecialUploadCheckBox.CheckedChanged, AddressOf UpdateDependentControlsEnabled
        AddHandler taoDianJinUserPidCheckBox.CheckedChanged, AddressOf TogglePidPanels
        AddHandler howToGetPidLinkLabel.LinkClicked, AddressOf OpenLinkOnClick
        AddHandler _contentTextBox.TextChanged, AddressOf RefreshPreviewHtml
        AddHandler FtpServerTextBox.TextChanged, AddressOf ShowFtpDirectory
        AddHandler FtpPortNumericUpDown.ValueChanged, AddressOf ShowFtpDirectory
        AddHandler ftpServerFolderTextBox.TextChanged, AddressOf ShowFtpDirectory
        '== 数据库设置：IP 绑定
        AddHandler _contentTemplateNameTextBox.TextChanged, AddressOf OnContentTemplateNameChanged
        '== 其它设置：标签替换、分词字库
        AddHandler tagReplaceFromTextBox.TextChanged, AddressOf UpdateButtonEnabledFromTextBoxes
        AddHandler tagReplaceWithTextBox.TextChanged, AddressOf UpdateButtonEnabledFromTextBoxes
        AddHandler _tagLabelSettingsTextBox.TextChanged, AddressOf UpdateButtonEnabledFromTextBoxes
        AddHandler replaceCharactersButton.Click, AddressOf ReplaceTextInTarget
        AddHandler saveSpecialFilterButton.Click, AddressOf SaveSegmentationWords
        '== 高级上传：自定义数据
        AddHandler advancedUploadIncrementCheckBox.CheckedChanged, AddressOf OnValueModeCheckedChanged
        AddHandler advancedUploadRangeValueCheckBox.CheckedChanged, AddressOf OnValueModeCheckedChanged
        AddHandler advancedUploadDatabaseRadioButton.CheckedChanged, AddressOf UpdateModeVisibility
        AddHandler advancedUploadCustomRadioButton.CheckedChanged, AddressOf UpdateModeVisibility
        AddHandler advancedUploadNumberRadioButton.CheckedChanged, AddressOf UpdateModeVisibility
        AddHandler advancedUploadValueTextBox.MouseClick, AddressOf SelectTextSpanAtMouse
        '== 高级上传：数据树与右键菜单
        AddHandler pendingImportDataTreeView.AfterSelect, AddressOf ShowSelectedNodeText
        AddHandler pendingImportDataTreeView.AfterSelect, AddressOf UpdateNodePathLabel
        AddHandler pendingImportDataTreeView.NodeMouseClick, AddressOf ShowNodeContextMenu
        AddHandler myDatabaseTreeView.NodeMouseClick, AddressOf ShowNodeContextMenu
        AddHandler advancedUploadEditContextMenuStrip.Opening, AddressOf ConfigureContextMenuOpening
        AddHandler advancedUploadEditContextMenuStrip.Closed, AddressOf ResetContextMenuState
        AddHandler loopStorageTreeView.ItemDrag, AddressOf BeginTreeNodeDrag
        AddHandler loopStorageTreeView.DragEnter, AddressOf ValidateTreeNodeDrag
        '== 高级上传：入库语句类型、调试设置、折叠标题
        AddHandler insertToolStripButton.Click, AddressOf HandleToolStripButtonChecked
        AddHandler updateToolStripButton.Click, AddressOf HandleToolStripButtonChecked
        AddHandler deleteToolStripButton.Click, AddressOf HandleToolStripButtonChecked
        AddHandler customStatementToolStripButton.Click, AddressOf HandleToolStripButtonChecked
        AddHandler stepExecuteMenuItem.Click, AddressOf ApplyDefaultSettings
        AddHandler continuousExecuteMenuItem.Click, AddressOf SelectCustomSettings
        AddHandler storeOneRecordMenuItem.Click, AddressOf SelectStoreOneRecord
        AddHandler storeAllRecordsMenuItem.Click, AddressOf SelectStoreAllRecords
        AddHandler executionResultLabel.Click, AddressOf ToggleExecutionResultPanel
        AddHandler fileInfoLabel.Click, AddressOf ToggleFileInfoPanel
        AddHandler sqlStatementLabel.Click, AddressOf ToggleSqlStatementTree
        '== 链接转换
        AddHandler ConversionToolUseApiCheckBox.CheckedChanged, AddressOf ToggleAppSecretBox
        AddHandler ConversionToolAppKeyTextBox.Enter, AddressOf ClearAppKeyHintOnEnter
        AddHandler ConversionToolAppKeyTextBox.Leave, AddressOf RestoreAppKeyHintOnLeave
        AddHandler ConversionToolAppSecretTextBox.Enter, AddressOf ClearAppSecretHintOnEnter
        AddHandler ConversionToolAppSecretTextBox.Leave, AddressOf RestoreAppSecretHintOnLeave
        AddHandler ConversionToolInputTextBox.Enter, AddressOf ClearInputHintOnEnter
        AddHandler ConversionToolInputTextBox.Leave, AddressOf RestoreInputHintOnLeave
        AddHandler SuccessfulConversionMenuItem.Click, AddressOf ShowSuccessfulConversions
        AddHandler FailedConversionMenuItem.Click, AddressOf ShowFailedConversions
        AddHandler showRawDataMenuItem.Click, AddressOf ShowRawData
        AddHandler showItemIdMenuItem.Click, AddressOf ShowItemIds
        AddHandler ConversionToolSourceListBox.SelectedIndexChanged, AddressOf SyncListSelectionLeft
        AddHandler ConversionToolResultListBox.SelectedIndexChanged, AddressOf SyncListSelectionRight
        AddHandler copySelectedMenuItem.Click, AddressOf CopySelectedItem
        AddHandler copyAllMenuItem.Click, AddressOf CopyAllItems
        AddHandler goToSelectedMenuItem.Click, AddressOf OpenSelectedItem
        HelpEntryIndexes = New Dictionary(Of Control, Integer)
        _helpEntries = New List(Of String)
    End Sub

    ''' <summary>
    ''' Place sets bounds and optional text, adds the control to its parent and returns the same
    ''' typed instance. A declared control can then be assigned back to its field, and a property
    ''' such as DropDownStyle can be set on the result.
    ''' </summary>
    Private Shared Function Place(Of T As Control)(ByVal parent As Control, ByVal c As T, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer, Optional ByVal text As String = Nothing) As T
        ' SetBounds uses the parent's client coordinates in pixels.
        c.SetBounds(x, y, w, h)
        ' Nothing leaves the control's own text as it is, while an empty string clears it.
        If text IsNot Nothing Then c.Text = text
        parent.Controls.Add(c)
        ' The returned value is the argument itself, not a copy, so callers may ignore it.
        Return c
    End Function

    ''' <summary> size is the height of a Top/Bottom dock or the width of a Left/Right dock </summary>
    Private Shared Function DockIn(Of T As Control)(ByVal parent As Control, ByVal c As T, ByVal dock As DockStyle, Optional ByVal text As String = Nothing, Optional ByVal size As Integer = 0) As T
        ' Text is applied only when it is given, the same as in Place.
        If text IsNot Nothing Then c.Text = text
        ' A size of zero or less keeps the control's own dimension. For example, a TextBox docked
        ' Top keeps its default height.
        If size > 0 Then
            ' Left and Right docks take size as Width; every other style takes it as Height. For
            ' Fill the height is set but docking then overrides it.
            If dock = DockStyle.Left OrElse dock = DockStyle.Right Then c.Width = size Else c.Height = size
        End If
        ' Dock is set before the control is added. The order of Add calls on the same parent then
        ' decides which docked child claims its edge first.
        c.Dock = dock
        parent.Controls.Add(c)
        Return c
    End Function

    ''' <summary>
    ''' Cell adds the control at the given column and row, with optional text. The table adds rows
    ''' as needed, because RowCount is never set.
    ''' </summary>
    Private Shared Function Cell(Of T As Control)(ByVal table As TableLayoutPanel, ByVal c As T, ByVal column As Integer, ByVal row As Integer, Optional ByVal text As String = Nothing) As T
        If text IsNot Nothing Then c.Text = text
        ' Labels and checkboxes are anchored Left only, so they keep their size and are centered
        ' vertically in the cell. Other controls keep their default Top and Left anchor.
        If TypeOf c Is Label OrElse TypeOf c Is CheckBox Then c.Anchor = AnchorStyles.Left
        table.Controls.Add(c, column, row)
        Return c
    End Function

    ''' <summary>
    ''' Spin builds a NumericUpDown with the given range, decimal places and starting value, and
    ''' parents it only when parent is not Nothing.
    ''' </summary>
    Private Shared Function Spin(ByVal parent As Control, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal minimum As Decimal, ByVal maximum As Decimal, Optional ByVal places As Integer = 0, Optional ByVal value As Decimal = 0) As NumericUpDown
        ' Minimum and Maximum are set before Value. Value is raised to the minimum when it falls
        ' below it: (1, 9999) with the default 0 gives 1, and (-9999, 9999) gives 0. Value is not
        ' lowered to the maximum, so callers must pass a value no greater than it.
        Dim upDown As New NumericUpDown With {.Minimum = minimum, .Maximum = maximum, .DecimalPlaces = places, .Value = Math.Max(minimum, value)}
        ' The height is always 21 px, matching the text boxes and combo boxes on the same rows.
        upDown.SetBounds(x, y, w, 21)
        ' A Nothing parent leaves the control unattached, so Cell can place it in a table.
        If parent IsNot Nothing Then parent.Controls.Add(upDown)
        Return upDown
    End Function

    ''' <summary> the distance is applied once the container is wide enough, then Panel1 keeps its width </summary>
    Private Shared Sub Split(ByVal container As SplitContainer, ByVal distance As Integer)
        ' applied is captured by the lambda below, so each Split call has its own flag.
        Dim applied As Boolean = False
        ' With Panel1 fixed, changes in the container's width go to Panel2 and Panel1 keeps its
        ' width.
        container.FixedPanel = FixedPanel.Panel1
        ' The handler stays attached for the container's lifetime. After the first application it
        ' only checks the flag and returns.
        AddHandler container.SizeChanged, Sub(sender As Object, e As EventArgs)
                                              ' The distance is applied only once the width
                                              ' exceeds distance + 100. For example, 260 is
                                              ' applied when the width passes 360, and 440 when it
                                              ' passes 540. A newly created container is narrower
                                              ' than these distances, so setting them earlier
                                              ' would fall outside the range its width allows.
                                              If Not applied AndAlso container.Width > distance + 100 Then
                                                  ' The flag is set before the distance, so later
                                                  ' resizes and splitter drags by the user are never
                                                  ' reset.
                                                  applied = True
                                                  container.SplitterDistance = distance
                                              End If
                                          End Sub
    End Sub

    ''' <summary>
    ''' AddPage sets the tab text, appends the page to the tab control and returns it, so the caller
    ''' can keep it in a field.
    ''' </summary>
    Private Shared Function AddPage(ByVal tabs As TabControl, ByVal page As TabPage, ByVal text As String) As TabPage
        page.Text = text
        ' UseVisualStyleBackColor paints the page background to match the themed tab control.
        page.UseVisualStyleBackColor = True
        tabs.TabPages.Add(page)
        Return page
    End Function

    ''' <summary>
    ''' Both HeaderText and Name get the header string, so each column can be found by the same text
    ''' it shows.
    ''' </summary>
    Private Shared Function TextColumn(ByVal header As String) As DataGridViewTextBoxColumn
        Return New DataGridViewTextBoxColumn With {.HeaderText = header, .Name = header}
    End Function
End Class
