Partial Class OptionsPanel
    Inherits System.Windows.Forms.UserControl

    Public WithEvents PseudoOriginalSettingsButton As System.Windows.Forms.Button
    Public WithEvents FavoriteCountToLabel As System.Windows.Forms.Label
    Public WithEvents ThumbnailSettingsButton As System.Windows.Forms.Button
    Public WithEvents FavoriteCountUpperNumericUpDown As System.Windows.Forms.NumericUpDown
    Public WithEvents PseudoOriginalBodyCheckBox As System.Windows.Forms.CheckBox
    Public WithEvents ImageWatermarkSettingsButton As System.Windows.Forms.Button
    Public WithEvents PseudoOriginalTitleCheckBox As System.Windows.Forms.CheckBox
    Public WithEvents AddInternalLinkSettingsButton As System.Windows.Forms.Button
    Public WithEvents AddTagSettingsButton As System.Windows.Forms.Button
    Public WithEvents ResizeImageSettingsButton As System.Windows.Forms.Button
    Public WithEvents ThumbnailCheckBox As System.Windows.Forms.CheckBox
    Public WithEvents ImageWatermarkCheckBox As System.Windows.Forms.CheckBox
    Public WithEvents ResizeImageCheckBox As System.Windows.Forms.CheckBox
    Public WithEvents AddInternalLinkCheckBox As System.Windows.Forms.CheckBox
    Public WithEvents AddTagCheckBox As System.Windows.Forms.CheckBox
    Public WithEvents EnableFtpUploadCheckBox As System.Windows.Forms.CheckBox
    Public WithEvents FtpSettingsGroupBox As System.Windows.Forms.GroupBox
    Public WithEvents UploadFileRadioButton As System.Windows.Forms.RadioButton
    Public WithEvents CreateFolderRadioButton As System.Windows.Forms.RadioButton
    ''' <summary>
    ''' Value is a Decimal; convert it to Integer before passing it as a port number.
    ''' </summary>
    Public WithEvents FtpPortNumericUpDown As System.Windows.Forms.NumericUpDown
    Public WithEvents FtpTestLoginButton As System.Windows.Forms.Button
    Public WithEvents FtpUsernameLabel As System.Windows.Forms.Label
    Public WithEvents FtpPortLabel As System.Windows.Forms.Label
    Public WithEvents FtpPasswordLabel As System.Windows.Forms.Label
    Public WithEvents FtpServerLabel As System.Windows.Forms.Label
    Public WithEvents FtpPasswordTextBox As System.Windows.Forms.TextBox
    Public WithEvents FtpUsernameTextBox As System.Windows.Forms.TextBox
    Public WithEvents FtpServerTextBox As System.Windows.Forms.TextBox
    Public WithEvents ClickCountUpperNumericUpDown As System.Windows.Forms.NumericUpDown
    Public WithEvents ClickCountLowerNumericUpDown As System.Windows.Forms.NumericUpDown
    Public WithEvents ClickCountLabel As System.Windows.Forms.Label
    Public WithEvents AppSecretTextBox As System.Windows.Forms.TextBox
    Public WithEvents AppKeyTextBox As System.Windows.Forms.TextBox
    Public WithEvents ArticleSourceTextBox As System.Windows.Forms.TextBox
    Public WithEvents AddTagComboBox As System.Windows.Forms.ComboBox
    Public WithEvents AddInternalLinkComboBox As System.Windows.Forms.ComboBox
    Public WithEvents ResizeImageComboBox As System.Windows.Forms.ComboBox
    Public WithEvents ThumbnailComboBox As System.Windows.Forms.ComboBox
    Public WithEvents ImageWatermarkComboBox As System.Windows.Forms.ComboBox
    Public WithEvents ReviewStatusComboBox As System.Windows.Forms.ComboBox
    Public WithEvents DatabaseComboBox As System.Windows.Forms.ComboBox
    Public WithEvents ProcessingOrderNoteLabel As System.Windows.Forms.Label
    Public WithEvents ArticleSourceLabel As System.Windows.Forms.Label
    Public WithEvents ClickCountToLabel As System.Windows.Forms.Label
    Public WithEvents AppKeyLabel As System.Windows.Forms.Label
    Public WithEvents AppSecretLabel As System.Windows.Forms.Label
    Public WithEvents ReviewStatusLabel As System.Windows.Forms.Label
    Public WithEvents DatabaseLabel As System.Windows.Forms.Label
    Public WithEvents ContentGroupBox As System.Windows.Forms.GroupBox
    Public WithEvents ContentTabControl As System.Windows.Forms.TabControl
    Public WithEvents FilesTabPage As System.Windows.Forms.TabPage
    Public WithEvents ExistingTemplateComboBox As System.Windows.Forms.ComboBox
    Public WithEvents ExistingTemplateLabel As System.Windows.Forms.Label
    Public WithEvents ContentTemplateNameLabel As System.Windows.Forms.Label
    Public WithEvents DeleteContentTemplateButton As System.Windows.Forms.Button
    Public WithEvents ContentSaveButton As System.Windows.Forms.Button
End Class
