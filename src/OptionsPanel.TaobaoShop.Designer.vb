Partial Class OptionsPanel
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents shopCommissionUpperNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents shopCumulativePromotionLowerNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents shopCommissionLowerNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents shopProductCountToLabel As System.Windows.Forms.Label
    Friend WithEvents shopProductCountLowerNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents shopPageCountNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents shopCumulativePromotionToLabel As System.Windows.Forms.Label
    Friend WithEvents shopPageCountUnitLabel As System.Windows.Forms.Label
    Friend WithEvents taobaoShopCreditFromLabel As System.Windows.Forms.Label
    Friend WithEvents taobaoShopCreditTableLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents taobaoShopCreditLowerPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents taobaoShopCreditToLabel As System.Windows.Forms.Label
    Friend WithEvents taobaoShopCreditUpperPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents shopCollectionAppKeyTextBox As System.Windows.Forms.TextBox
    Friend WithEvents shopCollectionAppSecretTextBox As System.Windows.Forms.TextBox
    Public WithEvents shopCollectionAppKeyLabel As System.Windows.Forms.Label
    Public WithEvents shopCollectionAppSecretLabel As System.Windows.Forms.Label
    Friend WithEvents shopCumulativePromotionCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents shopProductCountCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents shopCommissionRateCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents shopPageCountCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents shopCreditRangeCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents tmallShopCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents taobaoShopRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents shopSortAscendingRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents shopSortDescendingRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents channelModelGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents channelModelComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents galleryChannelModelGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents galleryChannelModelComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents articleChannelModelGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents articleChannelModelComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents onSiteCollectShopCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents taobaoShopGetCategoryButton As System.Windows.Forms.Button
    Friend WithEvents wordSegmentationTabPage As System.Windows.Forms.TabPage
    Friend WithEvents specialCharacterFilterTextBox As System.Windows.Forms.TextBox
    Friend WithEvents specialFilterButtonPanel As System.Windows.Forms.Panel
    Friend WithEvents saveSpecialFilterButton As System.Windows.Forms.Button
    Friend WithEvents storageStatementGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents advancedUploadRuleDescriptionTextBox As System.Windows.Forms.TextBox
    Friend WithEvents advancedUploadSourceTextBox As System.Windows.Forms.TextBox
    Friend WithEvents sqlStatementTextBox As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Like the other Splitter controls, this one resizes the control docked to the same edge just
    ''' before it in the z-order.
    ''' </summary>
    Friend WithEvents loopStorageTextSplitter As System.Windows.Forms.Splitter
    Friend WithEvents loopStorageSplitter As System.Windows.Forms.Splitter
    Friend WithEvents loopStorageTextBox As System.Windows.Forms.TextBox
    Friend WithEvents advancedUploadStartDebugButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents insertSqlClearButton As System.Windows.Forms.Button
    Friend WithEvents advancedUploadEditContextMenuStrip As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents addCustomDataMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents removeCustomDataMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
End Class
