' Builds the main window's interface in code: a row of toolbar buttons, a collection area with a
' task grid, an options box and a log list, and a hidden browser area. The window's Load handler
' drives the start-up sequence. It loads the settings, reads a character list from a file in the
' config folder, then builds the toolbar and the collection area, attaches the start/stop handler
' and loads the tasks. Controls are created through Set* calls and then reached only through the
' matching Get* calls.
Partial Public Module Runing



    ''' <summary>
    ''' Adds seven fixed-size 80x56 toolbar items in the order they appear on the strip, left to
    ''' right. AutoSize is switched off on each one so the given Size is kept. With ImageScaling
    ''' None each image is drawn at its own size above the caption. The last two items are split
    ''' buttons, each with a single drop-down entry. The logo label's image is set last.
    ''' </summary>
    Public Sub BuildToolStripButtons()
        SetCollectTaskButton(New ToolStripButton)
        With GetCollectTaskButton()
            .Text = "登录"
            .AutoSize = False
            .Size = New Size(80, 56)
            .Image = GetMainForm().bg_cj
            .ImageScaling = ToolStripItemImageScaling.None
            .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
            .TextImageRelation = TextImageRelation.ImageAboveText
        End With
        GetMainForm().MainToolStrip.Items.Add(GetCollectTaskButton())

        SetTaskManageButton(New ToolStripButton)
        With GetTaskManageButton()
            .Text = "参数设置"
            .AutoSize = False
            .Size = New Size(80, 56)
            .Width = 80
            .Image = GetMainForm().Cog
            .ImageScaling = ToolStripItemImageScaling.None
            .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
            .TextImageRelation = TextImageRelation.ImageAboveText
        End With
        GetMainForm().MainToolStrip.Items.Add(GetTaskManageButton())


        SetViewCollectButton(New ToolStripButton)
        With GetViewCollectButton()
            .Text = "题库管理"
            .AutoSize = False
            .Size = New Size(80, 56)
            .Width = 80
            .Image = GetMainForm().library
            .ImageScaling = ToolStripItemImageScaling.None
            .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
            .TextImageRelation = TextImageRelation.ImageAboveText
        End With
        GetMainForm().MainToolStrip.Items.Add(GetViewCollectButton())

        SetOfficialSiteButton(New ToolStripButton)
        With GetOfficialSiteButton()
            .Text = "采集查看"
            .AutoSize = False
            .Size = New Size(80, 56)
            .Width = 80
            .Image = GetMainForm().Globe_Inactive
            .ImageScaling = ToolStripItemImageScaling.None
            .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
            .TextImageRelation = TextImageRelation.ImageAboveText
        End With
        GetMainForm().MainToolStrip.Items.Add(GetOfficialSiteButton())

        SetVideoTutorialButton(New ToolStripButton)
        With GetVideoTutorialButton()
            .Text = "排名统计"
            .AutoSize = False
            .Size = New Size(80, 56)
            .Width = 80
            .Image = GetMainForm().showreel
            .ImageScaling = ToolStripItemImageScaling.None
            .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
            .TextImageRelation = TextImageRelation.ImageAboveText
        End With
        GetMainForm().MainToolStrip.Items.Add(GetVideoTutorialButton())


        ' A split button has an arrow that opens its DropDownItems, which here hold one menu item.
        SetUserManageButton(New ToolStripSplitButton)
        With GetUserManageButton()
            .Text = "注册"
            .AutoSize = False
            .Size = New Size(80, 56)
            .Width = 80
            .Image = GetMainForm().bg_User
            .ImageScaling = ToolStripItemImageScaling.None
            .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
            .TextImageRelation = TextImageRelation.ImageAboveText

            SetChangePasswordMenuItem(New ToolStripMenuItem)
            GetChangePasswordMenuItem().Text = "我要购买注册码"
            .DropDownItems.AddRange(New ToolStripItem() {GetChangePasswordMenuItem()})

        End With
        GetMainForm().MainToolStrip.Items.Add(GetUserManageButton())


        SetAboutUsButton(New ToolStripSplitButton)
        With GetAboutUsButton()
            .Text = "关于我们"
            .AutoSize = False
            .Size = New Size(80, 56)
            .Width = 80
            .Image = GetMainForm()._32
            .ImageScaling = ToolStripItemImageScaling.None
            .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
            .TextImageRelation = TextImageRelation.ImageAboveText

            SetAboutMenuItem(New ToolStripMenuItem)
            GetAboutMenuItem().Text = "关于我们"
            .DropDownItems.AddRange(New ToolStripItem() {GetAboutMenuItem()})
        End With
        GetMainForm().MainToolStrip.Items.Add(GetAboutUsButton())
        GetMainForm().LogoToolStripLabel.Image = GetMainForm().logo

    End Sub

    ''' <summary>
    ''' Replaces AppData with a fresh ApplicationData and loads its configuration. It runs first in
    ''' the Load handler, so it comes before every other start-up step.
    ''' </summary>
    Public Sub Initialize()
        AppData = New ApplicationData
        AppData.LoadConfig()
    End Sub

    ''' <summary>
    ''' The start order once the main window loads: the settings, the word list of 辅助词库.ini, the
    ''' toolbar, the collection panel with its task grid, then the saved tasks.
    ''' </summary>
    Private Sub OnMainFormLoad(ByVal sender As Object, ByVal e As EventArgs) Handles MainForm.Load
        Initialize()
        Dim wordFile As String = IO.Path.Combine(Application.StartupPath, "config", "辅助词库.ini")
        ' The List(Of Char) constructor takes the file's text as a sequence of characters, so each
        ' character becomes one entry, duplicates included. For example, a file holding "a,b"
        ' gives three entries: 'a', ',' and 'b'. A missing file gives an empty list rather than an
        ' error.
        _unsafeChars = New List(Of Char)(If(IO.File.Exists(wordFile), IO.File.ReadAllText(wordFile), String.Empty))
        BuildToolStripButtons()
        BuildDataGridLayout()
        ' The handler is attached only after the toolbar and the grid exist. LoadTasks runs last,
        ' once the grid and its columns are in place.
        AddHandler GetMainForm().StartCollectMenuItem.Click, AddressOf OnStartStopClick
        LoadTasks()
    End Sub


    ''' <summary>
    ''' Layout is a Fill group holding a horizontal splitter. The top panel holds the result grid.
    ''' The bottom panel holds a Right-docked options box next to a Fill log list.
    ''' </summary>
    Public Sub BuildDataGridLayout()
        SetCollectTaskGroup(New GroupBox)
        With GetCollectTaskGroup()
            .Dock = DockStyle.Fill
        End With

        GetMainForm().Controls.Add(GetCollectTaskGroup())
        ' WinForms docks the front-most control last. Bringing this Fill group to the front makes
        ' it take only the space the form's other docked controls leave.
        GetCollectTaskGroup().BringToFront()

        Dim splitter As New SplitContainer
        With splitter
            .Orientation = Orientation.Horizontal
            .Dock = DockStyle.Fill
        End With
        GetCollectTaskGroup().Controls.Add(splitter)

        SetTaskListGroup(New GroupBox)
        With GetTaskListGroup()
            .Text = "采集结果"
            .TabIndex = 1
            .Dock = DockStyle.Fill
        End With

        SetTaskListGrid(New DataGridView)
        With GetTaskListGrid()
            ' No blank new-row line is shown. Selection is one whole row at a time.
            .AllowUserToAddRows = False
            .AllowUserToResizeRows = False       '是否可以改变行的大小
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill '自动对齐表格(根据白色空间)
            .BackgroundColor = System.Drawing.SystemColors.Window
            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
            .Location = New System.Drawing.Point(6, 15)
            .MultiSelect = False
            .Name = "DataGridView1"
            ' Editing stays on at grid level. Each text column below is made ReadOnly, so only the
            ' check-box column can be changed by the user.
            .ReadOnly = False
            .RowHeadersVisible = False
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .RowTemplate.Height = 23
            .Dock = DockStyle.Fill
        End With
        SetExecuteColumn(New DataGridViewCheckBoxColumn)
        With GetExecuteColumn()
            .FillWeight = 5.0!
            .HeaderText = "选择"
            .Name = StringTable.GetString(305102063)
            .Resizable = DataGridViewTriState.True
        End With
        GetTaskListGrid().Columns.Add(GetExecuteColumn())

        Dim textColumn As DataGridViewTextBoxColumn

        ' Choose is 1-based, so i picks the i-th argument from each list. Ten text columns follow
        ' the check-box column, eleven in all. The fill weights add up to 100: 5 for the check box
        ' plus 15+8+12+9+9+9+9+9+6+9 = 95. In Fill mode each column therefore takes that
        ' percentage of the width, e.g. the first text column gets 15%.
        For i As Integer = 1 To 10
            textColumn = New DataGridViewTextBoxColumn
            With textColumn
                .FillWeight = Choose(i, 15.0!, 8.0!, 12.0!, 9.0!, 9.0!, 9.0!, 9.0!, 9.0!, 6.0!, 9.0!)
                .HeaderText = Choose(i, StringTable.GetString(305102052), StringTable.GetString(305102069), StringTable.GetString(305102022), StringTable.GetString(305102039), StringTable.GetString(305101996), StringTable.GetString(305102013), StringTable.GetString(305102000), StringTable.GetString(305101953), StringTable.GetString(305101970), "下次启动")
                ' Each column's Name copies its header, so these columns are found by header text.
                .Name = .HeaderText
                .ReadOnly = True
                .SortMode = DataGridViewColumnSortMode.NotSortable
            End With
            GetTaskListGrid().Columns.Add(textColumn)
        Next
        GetTaskListGroup().Controls.Add(GetTaskListGrid())


        SetTaskCustomGroup(New GroupBox)
        With GetTaskCustomGroup()
            ' 186 is the box's width while docked Right. The 243 height is replaced by the docked
            ' height.
            .Size = New Size(186, 243)
            .Text = "采集措置"
            .TabIndex = 2
            .Dock = DockStyle.Right
        End With

        SetStartCollectButton(New Button)
        With GetStartCollectButton()
            .Location = New Point(99, 190)
            .Size = New Size(75, 36)
            .Text = "开始采集"
            .TabIndex = 5
            ' Anchored bottom-right, the button keeps its distance from the box's lower-right
            ' corner when the splitter resizes the box. At (99,190) with size 75x36 it starts 12
            ' px from the right and 17 px from the bottom of a 186x243 box.
            .Anchor = CType((AnchorStyles.Bottom Or AnchorStyles.Right), AnchorStyles)
        End With


        SetUploadAfterCollectCheckBox(New CheckBox)
        With GetUploadAfterCollectCheckBox()
            .AutoSize = True
            .Location = New Point(6, 21)
            .Text = "查重"
            .TabIndex = 4
            .Checked = True
        End With
        GetTaskCustomGroup().Controls.Add(GetUploadAfterCollectCheckBox())

        SetLogAutoScrollCheckBox(New CheckBox)
        With GetLogAutoScrollCheckBox()
            .AutoSize = True
            .Location = New Point(6, 203)
            .Text = "自动上传"
            .TabIndex = 4
            .Checked = True
            ' Bottom-left anchoring keeps this check box level with the start button when the
            ' box's height changes.
            .Anchor = CType((AnchorStyles.Bottom Or AnchorStyles.Left), AnchorStyles)
        End With
        GetTaskCustomGroup().Controls.Add(GetLogAutoScrollCheckBox())
        GetTaskCustomGroup().Controls.Add(GetStartCollectButton())

        SetTaskLogGroup(New GroupBox)
        With GetTaskLogGroup()
            .Location = New Point(GetTaskListGroup().Left, GetTaskListGroup().Bottom + 3)
            .Text = "采集日志"
            .TabIndex = 3
            .Dock = DockStyle.Fill
        End With

        SetTaskLogListBox(New ListBox)
        With GetTaskLogListBox()
            .Location = New Point(6, 18)
            .Dock = DockStyle.Fill
        End With
        GetTaskLogGroup().Controls.Add(GetTaskLogListBox())

        splitter.Panel1.Controls.Add(GetTaskListGroup())
        splitter.Panel2.Controls.Add(GetTaskCustomGroup())
        splitter.Panel2.Controls.Add(GetTaskLogGroup())
        ' The top panel, holding the result grid, starts 238 px high. The log area gets the rest.
        splitter.SplitterDistance = 238

        ' Controls.Add put the log group behind the options box. Moving it to the front makes it
        ' docked last, so it fills what remains left of the Right-docked box instead of lying
        ' under it.
        GetTaskLogGroup().BringToFront()
    End Sub

    ''' <summary>
    ''' Builds a browser view that starts hidden. On its left is a 156 px column with three buttons
    ''' on top and a flow panel below. The browser fills the rest.
    ''' </summary>
    Public Sub BuildBrowserPanels()
        '浏览器
        SetViewCollectGroup(New GroupBox)
        With GetViewCollectGroup()
            .Dock = DockStyle.Fill
            ' Built hidden, so creating it leaves the current view as it is until something sets
            ' Visible.
            .Visible = False
        End With

        SetViewCollectToolsGroupPanel(New Panel)
        With GetViewCollectToolsGroupPanel()
            .Dock = DockStyle.Left
            .Size = New Size(156, 39)
        End With
        SetViewCollectToolPanel(New Panel)
        With GetViewCollectToolPanel()
            .Dock = DockStyle.Top
            .Size = New Size(156, 27)
        End With
        SetViewCollectInfoPanel(New FlowLayoutPanel)
        With GetViewCollectInfoPanel()
            .Dock = DockStyle.Fill
        End With
        SetViewCollectBrowser(New WebBrowser)
        With GetViewCollectBrowser()
            .Dock = DockStyle.Fill
            .MinimumSize = New Size(20, 20)
        End With

        SetOpenFileButton(New Button)
        With GetOpenFileButton()
            .Location = New Point(1, 0)
            .Size = New Size(50, 25)
            .Text = "自动"
        End With

        SetCloseButton(New Button)
        With GetCloseButton()
            ' The three buttons sit at x = 1, 52 and 103, each 50 px wide with 1 px gaps. The last
            ' ends at 153, inside the 156 px panel. Only the first button starts enabled.
            .Location = New Point(52, 0)
            .Size = New Size(50, 25)
            .Text = "返回"
            .Enabled = False
        End With

        SetRepairButton(New Button)
        With GetRepairButton()
            .Location = New Point(103, 0)
            .Size = New Size(50, 25)
            .Text = "关闭"
            .Enabled = False
        End With

        SetOpenFileDialog(New OpenFileDialog)
        With GetOpenFileDialog()
            ' The filter's label and pattern are both shown as "ini", and only .ini files are
            ' listed.
            .Filter = "ini|*.ini"
        End With

        ' Add order sets dock order. The later-added Left panel is docked before the Fill browser,
        ' so the browser takes only the width that remains. The same holds below: the Top button
        ' strip is added after the Fill info panel.
        GetViewCollectGroup().Controls.Add(GetViewCollectBrowser())
        GetViewCollectGroup().Controls.Add(GetViewCollectToolsGroupPanel())
        GetViewCollectToolPanel().Controls.Add(GetRepairButton())
        GetViewCollectToolPanel().Controls.Add(GetCloseButton())
        GetViewCollectToolPanel().Controls.Add(GetOpenFileButton())
        GetViewCollectToolsGroupPanel().Controls.Add(GetViewCollectInfoPanel())
        GetViewCollectToolsGroupPanel().Controls.Add(GetViewCollectToolPanel())

        GetMainForm().Controls.Add(GetViewCollectGroup())
        ' At the front of the form's z-order, this group is docked last and covers the collection
        ' area whenever it is made visible.
        GetViewCollectGroup().BringToFront()


    End Sub


End Module
