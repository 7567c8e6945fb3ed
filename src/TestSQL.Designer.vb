<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TestSQL
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TestSQL))
        Me.ResultGrid = New System.Windows.Forms.DataGridView
        Me.SqlGroup = New System.Windows.Forms.GroupBox
        Me.SqlTextBox = New System.Windows.Forms.TextBox
        Me.ActionGroup = New System.Windows.Forms.GroupBox
        Me.RunButton = New System.Windows.Forms.Button
        Me.TestButton = New System.Windows.Forms.Button
        Me.MainSplitter = New System.Windows.Forms.SplitContainer
        Me.MainToolStrip = New System.Windows.Forms.ToolStrip
        Me.StatementDropDown = New System.Windows.Forms.ToolStripDropDownButton
        Me.SelectMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.InsertMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.UpdateMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DeleteMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AggregateDropDown = New System.Windows.Forms.ToolStripDropDownButton
        Me.MinMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MaxMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SumMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AvgMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CountMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DateDropDown = New System.Windows.Forms.ToolStripDropDownButton
        Me.NowMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.UnixTimestampMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DateDiffMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ClauseDropDown = New System.Windows.Forms.ToolStripDropDownButton
        Me.AscMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DescMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.OrderByMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.GroupByMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.StringDropDown = New System.Windows.Forms.ToolStripDropDownButton
        Me.ConcatMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.LowerMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.UpperMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.InfoTextBox = New System.Windows.Forms.TextBox
        CType(Me.ResultGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SqlGroup.SuspendLayout()
        Me.ActionGroup.SuspendLayout()
        Me.MainSplitter.Panel1.SuspendLayout()
        Me.MainSplitter.Panel2.SuspendLayout()
        Me.MainSplitter.SuspendLayout()
        Me.MainToolStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'ResultGrid
        '
        Me.ResultGrid.AllowUserToAddRows = False
        Me.ResultGrid.AllowUserToResizeRows = False
        Me.ResultGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ResultGrid.BackgroundColor = System.Drawing.SystemColors.Window
        Me.ResultGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ResultGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ResultGrid.Location = New System.Drawing.Point(0, 0)
        Me.ResultGrid.MultiSelect = False
        Me.ResultGrid.Name = "DataGridView1"
        Me.ResultGrid.ReadOnly = True
        Me.ResultGrid.RowHeadersVisible = False
        Me.ResultGrid.RowTemplate.Height = 23
        Me.ResultGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ResultGrid.Size = New System.Drawing.Size(784, 231)
        Me.ResultGrid.TabIndex = 4
        '
        'SqlGroup
        '
        Me.SqlGroup.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SqlGroup.Controls.Add(Me.SqlTextBox)
        Me.SqlGroup.Location = New System.Drawing.Point(12, 28)
        Me.SqlGroup.Name = "GroupBox1"
        Me.SqlGroup.Size = New System.Drawing.Size(665, 74)
        Me.SqlGroup.TabIndex = 5
        Me.SqlGroup.TabStop = False
        Me.SqlGroup.Text = "参数值"
        '
        'SqlTextBox
        '
        Me.SqlTextBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SqlTextBox.Location = New System.Drawing.Point(3, 17)
        Me.SqlTextBox.Multiline = True
        Me.SqlTextBox.Name = "TextBox1"
        Me.SqlTextBox.Size = New System.Drawing.Size(659, 54)
        Me.SqlTextBox.TabIndex = 0
        '
        'ActionGroup
        '
        Me.ActionGroup.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ActionGroup.Controls.Add(Me.RunButton)
        Me.ActionGroup.Controls.Add(Me.TestButton)
        Me.ActionGroup.Location = New System.Drawing.Point(683, 28)
        Me.ActionGroup.Name = "GroupBox3"
        Me.ActionGroup.Size = New System.Drawing.Size(89, 74)
        Me.ActionGroup.TabIndex = 7
        Me.ActionGroup.TabStop = False
        '
        'RunButton
        '
        Me.RunButton.Location = New System.Drawing.Point(8, 44)
        Me.RunButton.Name = "Button2"
        Me.RunButton.Size = New System.Drawing.Size(75, 23)
        Me.RunButton.TabIndex = 0
        Me.RunButton.Text = "执行(&E)"
        Me.RunButton.UseVisualStyleBackColor = True
        '
        'TestButton
        '
        Me.TestButton.Location = New System.Drawing.Point(8, 15)
        Me.TestButton.Name = "Button1"
        Me.TestButton.Size = New System.Drawing.Size(75, 23)
        Me.TestButton.TabIndex = 0
        Me.TestButton.Text = "测试(&T)"
        Me.TestButton.UseVisualStyleBackColor = True
        '
        'MainSplitter
        '
        Me.MainSplitter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainSplitter.Location = New System.Drawing.Point(0, 0)
        Me.MainSplitter.Name = "SplitContainer1"
        Me.MainSplitter.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'MainSplitter.Panel1
        '
        Me.MainSplitter.Panel1.Controls.Add(Me.InfoTextBox)
        Me.MainSplitter.Panel1.Controls.Add(Me.MainToolStrip)
        Me.MainSplitter.Panel1.Controls.Add(Me.SqlGroup)
        Me.MainSplitter.Panel1.Controls.Add(Me.ActionGroup)
        '
        'MainSplitter.Panel2
        '
        Me.MainSplitter.Panel2.Controls.Add(Me.ResultGrid)
        Me.MainSplitter.Size = New System.Drawing.Size(784, 362)
        Me.MainSplitter.SplitterDistance = 127
        Me.MainSplitter.TabIndex = 8
        '
        'MainToolStrip
        '
        Me.MainToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.MainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatementDropDown, Me.AggregateDropDown, Me.DateDropDown, Me.ClauseDropDown, Me.StringDropDown})
        Me.MainToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.MainToolStrip.Name = "ToolStrip1"
        Me.MainToolStrip.Size = New System.Drawing.Size(784, 25)
        Me.MainToolStrip.TabIndex = 8
        Me.MainToolStrip.Text = "ToolStrip1"
        '
        'StatementDropDown
        '
        Me.StatementDropDown.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.StatementDropDown.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SelectMenuItem, Me.InsertMenuItem, Me.UpdateMenuItem, Me.DeleteMenuItem})
        Me.StatementDropDown.Image = CType(resources.GetObject("ToolStripDropDownButton1.Image"), System.Drawing.Image)
        Me.StatementDropDown.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.StatementDropDown.Name = "ToolStripDropDownButton1"
        Me.StatementDropDown.Size = New System.Drawing.Size(85, 22)
        Me.StatementDropDown.Text = "基本SQL"
        '
        'SelectMenuItem
        '
        Me.SelectMenuItem.Name = "SELECTToolStripMenuItem"
        Me.SelectMenuItem.Size = New System.Drawing.Size(140, 22)
        Me.SelectMenuItem.Tag = "SELECT"
        Me.SelectMenuItem.Text = "SELECT 查询"
        '
        'InsertMenuItem
        '
        Me.InsertMenuItem.Name = "INSERTToolStripMenuItem"
        Me.InsertMenuItem.Size = New System.Drawing.Size(140, 22)
        Me.InsertMenuItem.Tag = "INSERT"
        Me.InsertMenuItem.Text = "INSERT 插入"
        '
        'UpdateMenuItem
        '
        Me.UpdateMenuItem.Name = "UPDATEToolStripMenuItem"
        Me.UpdateMenuItem.Size = New System.Drawing.Size(140, 22)
        Me.UpdateMenuItem.Tag = "UPDATE"
        Me.UpdateMenuItem.Text = "UPDATE 更新"
        '
        'DeleteMenuItem
        '
        Me.DeleteMenuItem.Name = "DELETEToolStripMenuItem"
        Me.DeleteMenuItem.Size = New System.Drawing.Size(140, 22)
        Me.DeleteMenuItem.Tag = "DELETE"
        Me.DeleteMenuItem.Text = "DELETE 删除"
        '
        'AggregateDropDown
        '
        Me.AggregateDropDown.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.AggregateDropDown.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MinMenuItem, Me.MaxMenuItem, Me.SumMenuItem, Me.AvgMenuItem, Me.CountMenuItem})
        Me.AggregateDropDown.Image = CType(resources.GetObject("ToolStripDropDownButton2.Image"), System.Drawing.Image)
        Me.AggregateDropDown.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.AggregateDropDown.Name = "ToolStripDropDownButton2"
        Me.AggregateDropDown.Size = New System.Drawing.Size(85, 22)
        Me.AggregateDropDown.Text = "统计分析"
        '
        'MinMenuItem
        '
        Me.MinMenuItem.Name = "MINNToolStripMenuItem"
        Me.MinMenuItem.Size = New System.Drawing.Size(136, 22)
        Me.MinMenuItem.Tag = "MIN"
        Me.MinMenuItem.Text = "MIN 最小值"
        '
        'MaxMenuItem
        '
        Me.MaxMenuItem.Name = "MAXXToolStripMenuItem"
        Me.MaxMenuItem.Size = New System.Drawing.Size(136, 22)
        Me.MaxMenuItem.Tag = "MAX"
        Me.MaxMenuItem.Text = "MAX 最大值"
        '
        'SumMenuItem
        '
        Me.SumMenuItem.Name = "SUMSToolStripMenuItem"
        Me.SumMenuItem.Size = New System.Drawing.Size(136, 22)
        Me.SumMenuItem.Tag = "SUM"
        Me.SumMenuItem.Text = "SUM 求和"
        '
        'AvgMenuItem
        '
        Me.AvgMenuItem.Name = "AVGAToolStripMenuItem"
        Me.AvgMenuItem.Size = New System.Drawing.Size(136, 22)
        Me.AvgMenuItem.Tag = "AVG"
        Me.AvgMenuItem.Text = "AVG 平均值"
        '
        'CountMenuItem
        '
        Me.CountMenuItem.Name = "COUNTCToolStripMenuItem"
        Me.CountMenuItem.Size = New System.Drawing.Size(136, 22)
        Me.CountMenuItem.Tag = "COUNT"
        Me.CountMenuItem.Text = "COUNT 计数"
        '
        'DateDropDown
        '
        Me.DateDropDown.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.DateDropDown.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NowMenuItem, Me.UnixTimestampMenuItem, Me.DateDiffMenuItem})
        Me.DateDropDown.Image = CType(resources.GetObject("ToolStripDropDownButton3.Image"), System.Drawing.Image)
        Me.DateDropDown.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.DateDropDown.Name = "ToolStripDropDownButton3"
        Me.DateDropDown.Size = New System.Drawing.Size(86, 22)
        Me.DateDropDown.Text = "时间函数"
        '
        'NowMenuItem
        '
        Me.NowMenuItem.Name = "NOWNToolStripMenuItem"
        Me.NowMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.NowMenuItem.Tag = "NOW"
        Me.NowMenuItem.Text = "NOW 当前日期和时间"
        '
        'UnixTimestampMenuItem
        '
        Me.UnixTimestampMenuItem.Name = "UNIXTIMESTAMPUToolStripMenuItem"
        Me.UnixTimestampMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.UnixTimestampMenuItem.Tag = "UNIX_TIMESTAMP"
        Me.UnixTimestampMenuItem.Text = "UNIX_TIMESTAMP 当前时间戳"
        '
        'DateDiffMenuItem
        '
        Me.DateDiffMenuItem.Name = "DATEDIFFAToolStripMenuItem"
        Me.DateDiffMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.DateDiffMenuItem.Tag = "DATEDIFF"
        Me.DateDiffMenuItem.Text = "DATEDIFF 返回时间差"
        '
        'ClauseDropDown
        '
        Me.ClauseDropDown.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ClauseDropDown.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AscMenuItem, Me.DescMenuItem, Me.OrderByMenuItem, Me.GroupByMenuItem})
        Me.ClauseDropDown.Image = CType(resources.GetObject("ToolStripDropDownButton4.Image"), System.Drawing.Image)
        Me.ClauseDropDown.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ClauseDropDown.Name = "ToolStripDropDownButton4"
        Me.ClauseDropDown.Size = New System.Drawing.Size(60, 22)
        Me.ClauseDropDown.Text = "排序"
        '
        'AscMenuItem
        '
        Me.AscMenuItem.Name = "ASCAToolStripMenuItem"
        Me.AscMenuItem.Size = New System.Drawing.Size(155, 22)
        Me.AscMenuItem.Tag = "ASC"
        Me.AscMenuItem.Text = "ASC 升序排列"
        '
        'DescMenuItem
        '
        Me.DescMenuItem.Name = "DESCDToolStripMenuItem"
        Me.DescMenuItem.Size = New System.Drawing.Size(155, 22)
        Me.DescMenuItem.Tag = "DESC"
        Me.DescMenuItem.Text = "DESC 降序排列"
        '
        'OrderByMenuItem
        '
        Me.OrderByMenuItem.Name = "ORDERBYOToolStripMenuItem"
        Me.OrderByMenuItem.Size = New System.Drawing.Size(155, 22)
        Me.OrderByMenuItem.Tag = "ORDER BY"
        Me.OrderByMenuItem.Text = "ORDER BY 排序"
        '
        'GroupByMenuItem
        '
        Me.GroupByMenuItem.Name = "GROUPBYGToolStripMenuItem"
        Me.GroupByMenuItem.Size = New System.Drawing.Size(155, 22)
        Me.GroupByMenuItem.Tag = "GROUP BY"
        Me.GroupByMenuItem.Text = "GROUP BY 分组"
        '
        'StringDropDown
        '
        Me.StringDropDown.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.StringDropDown.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ConcatMenuItem, Me.LowerMenuItem, Me.UpperMenuItem})
        Me.StringDropDown.Image = CType(resources.GetObject("ToolStripDropDownButton5.Image"), System.Drawing.Image)
        Me.StringDropDown.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.StringDropDown.Name = "ToolStripDropDownButton5"
        Me.StringDropDown.Size = New System.Drawing.Size(84, 22)
        Me.StringDropDown.Text = "字符函数"
        '
        'ConcatMenuItem
        '
        Me.ConcatMenuItem.Name = "CONCATCToolStripMenuItem"
        Me.ConcatMenuItem.Size = New System.Drawing.Size(143, 22)
        Me.ConcatMenuItem.Tag = "CONCAT"
        Me.ConcatMenuItem.Text = "CONCAT 连接"
        '
        'LowerMenuItem
        '
        Me.LowerMenuItem.Name = "LOWEROToolStripMenuItem"
        Me.LowerMenuItem.Size = New System.Drawing.Size(143, 22)
        Me.LowerMenuItem.Tag = "LOWER"
        Me.LowerMenuItem.Text = "LOWER 小写转换"
        '
        'UpperMenuItem
        '
        Me.UpperMenuItem.Name = "UPPERUToolStripMenuItem"
        Me.UpperMenuItem.Size = New System.Drawing.Size(143, 22)
        Me.UpperMenuItem.Tag = "UPPER"
        Me.UpperMenuItem.Text = "UPPER 大写转换"
        '
        'InfoTextBox
        '
        Me.InfoTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.InfoTextBox.Location = New System.Drawing.Point(12, 107)
        Me.InfoTextBox.Name = "InfoTextBox"
        Me.InfoTextBox.ReadOnly = True
        Me.InfoTextBox.Size = New System.Drawing.Size(760, 14)
        Me.InfoTextBox.TabIndex = 9
        '
        'TestSQL
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 362)
        Me.Controls.Add(Me.MainSplitter)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "TestSQL"
        Me.Text = "SQL解析器"
        CType(Me.ResultGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SqlGroup.ResumeLayout(False)
        Me.SqlGroup.PerformLayout()
        Me.ActionGroup.ResumeLayout(False)
        Me.MainSplitter.Panel1.ResumeLayout(False)
        Me.MainSplitter.Panel1.PerformLayout()
        Me.MainSplitter.Panel2.ResumeLayout(False)
        Me.MainSplitter.ResumeLayout(False)
        Me.MainToolStrip.ResumeLayout(False)
        Me.MainToolStrip.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ResultGrid As System.Windows.Forms.DataGridView
    Friend WithEvents SqlGroup As System.Windows.Forms.GroupBox
    Friend WithEvents SqlTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ActionGroup As System.Windows.Forms.GroupBox
    Friend WithEvents RunButton As System.Windows.Forms.Button
    Friend WithEvents TestButton As System.Windows.Forms.Button
    Friend WithEvents MainSplitter As System.Windows.Forms.SplitContainer
    Friend WithEvents MainToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents StatementDropDown As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents SelectMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InsertMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UpdateMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AggregateDropDown As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents MinMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MaxMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SumMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AvgMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CountMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DateDropDown As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents NowMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UnixTimestampMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DateDiffMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ClauseDropDown As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents AscMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DescMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OrderByMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GroupByMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StringDropDown As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents ConcatMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LowerMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UpperMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InfoTextBox As System.Windows.Forms.TextBox
End Class
