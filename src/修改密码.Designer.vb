<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class 修改密码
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
        Me.OldPasswordLabel = New System.Windows.Forms.Label()
        Me.PasswordGroupBox = New System.Windows.Forms.GroupBox()
        Me.ConfirmButton = New System.Windows.Forms.Button()
        Me.ResetButton = New System.Windows.Forms.Button()
        Me.ConfirmPasswordTextBox = New System.Windows.Forms.TextBox()
        Me.NewPasswordTextBox = New System.Windows.Forms.TextBox()
        Me.OldPasswordTextBox = New System.Windows.Forms.TextBox()
        Me.ConfirmPasswordLabel = New System.Windows.Forms.Label()
        Me.NewPasswordLabel = New System.Windows.Forms.Label()
        Me.PasswordGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'OldPasswordLabel
        '
        Me.OldPasswordLabel.AutoSize = True
        Me.OldPasswordLabel.Location = New System.Drawing.Point(74, 38)
        Me.OldPasswordLabel.Name = "OldPasswordLabel"
        Me.OldPasswordLabel.Size = New System.Drawing.Size(59, 12)
        Me.OldPasswordLabel.TabIndex = 0
        Me.OldPasswordLabel.Text = "原密码："
        '
        'PasswordGroupBox
        '
        Me.PasswordGroupBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PasswordGroupBox.Controls.Add(Me.ConfirmButton)
        Me.PasswordGroupBox.Controls.Add(Me.ResetButton)
        Me.PasswordGroupBox.Controls.Add(Me.ConfirmPasswordTextBox)
        Me.PasswordGroupBox.Controls.Add(Me.NewPasswordTextBox)
        Me.PasswordGroupBox.Controls.Add(Me.OldPasswordTextBox)
        Me.PasswordGroupBox.Controls.Add(Me.ConfirmPasswordLabel)
        Me.PasswordGroupBox.Controls.Add(Me.NewPasswordLabel)
        Me.PasswordGroupBox.Controls.Add(Me.OldPasswordLabel)
        Me.PasswordGroupBox.Location = New System.Drawing.Point(12, 12)
        Me.PasswordGroupBox.Name = "PasswordGroupBox"
        Me.PasswordGroupBox.Size = New System.Drawing.Size(338, 173)
        Me.PasswordGroupBox.TabIndex = 1
        Me.PasswordGroupBox.TabStop = False
        '
        'ConfirmButton
        '
        Me.ConfirmButton.Location = New System.Drawing.Point(108, 115)
        Me.ConfirmButton.Name = "ConfirmButton"
        Me.ConfirmButton.Size = New System.Drawing.Size(75, 23)
        Me.ConfirmButton.TabIndex = 4
        Me.ConfirmButton.Text = "确认(&O)"
        Me.ConfirmButton.UseVisualStyleBackColor = True
        '
        'ResetButton
        '
        Me.ResetButton.Location = New System.Drawing.Point(189, 115)
        Me.ResetButton.Name = "ResetButton"
        Me.ResetButton.Size = New System.Drawing.Size(75, 23)
        Me.ResetButton.TabIndex = 3
        Me.ResetButton.Text = "取消(&C)"
        Me.ResetButton.UseVisualStyleBackColor = True
        '
        'ConfirmPasswordTextBox
        '
        Me.ConfirmPasswordTextBox.Location = New System.Drawing.Point(139, 88)
        Me.ConfirmPasswordTextBox.Name = "ConfirmPasswordTextBox"
        Me.ConfirmPasswordTextBox.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.ConfirmPasswordTextBox.Size = New System.Drawing.Size(125, 21)
        Me.ConfirmPasswordTextBox.TabIndex = 2
        '
        'NewPasswordTextBox
        '
        Me.NewPasswordTextBox.Location = New System.Drawing.Point(139, 61)
        Me.NewPasswordTextBox.Name = "NewPasswordTextBox"
        Me.NewPasswordTextBox.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.NewPasswordTextBox.Size = New System.Drawing.Size(125, 21)
        Me.NewPasswordTextBox.TabIndex = 1
        '
        'OldPasswordTextBox
        '
        Me.OldPasswordTextBox.Location = New System.Drawing.Point(139, 34)
        Me.OldPasswordTextBox.Name = "OldPasswordTextBox"
        Me.OldPasswordTextBox.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.OldPasswordTextBox.Size = New System.Drawing.Size(125, 21)
        Me.OldPasswordTextBox.TabIndex = 0
        '
        'ConfirmPasswordLabel
        '
        Me.ConfirmPasswordLabel.AutoSize = True
        Me.ConfirmPasswordLabel.Location = New System.Drawing.Point(74, 92)
        Me.ConfirmPasswordLabel.Name = "ConfirmPasswordLabel"
        Me.ConfirmPasswordLabel.Size = New System.Drawing.Size(59, 12)
        Me.ConfirmPasswordLabel.TabIndex = 0
        Me.ConfirmPasswordLabel.Text = "确认密码："
        '
        'NewPasswordLabel
        '
        Me.NewPasswordLabel.AutoSize = True
        Me.NewPasswordLabel.Location = New System.Drawing.Point(74, 65)
        Me.NewPasswordLabel.Name = "NewPasswordLabel"
        Me.NewPasswordLabel.Size = New System.Drawing.Size(59, 12)
        Me.NewPasswordLabel.TabIndex = 0
        Me.NewPasswordLabel.Text = "新密码："
        '
        '修改密码
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(362, 197)
        Me.Controls.Add(Me.PasswordGroupBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "修改密码"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "修改密码"
        Me.PasswordGroupBox.ResumeLayout(False)
        Me.PasswordGroupBox.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents OldPasswordLabel As System.Windows.Forms.Label
    Friend WithEvents PasswordGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents ConfirmButton As System.Windows.Forms.Button
    Friend WithEvents ResetButton As System.Windows.Forms.Button
    Friend WithEvents ConfirmPasswordTextBox As System.Windows.Forms.TextBox
    Friend WithEvents NewPasswordTextBox As System.Windows.Forms.TextBox
    Friend WithEvents OldPasswordTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ConfirmPasswordLabel As System.Windows.Forms.Label
    Friend WithEvents NewPasswordLabel As System.Windows.Forms.Label
End Class
