Partial Class OptionsPanel
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents toolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents storeOneRecordMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents storeAllRecordsMenuItem As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' A Splitter resizes the control docked to the same edge just before it in the z-order.
    ''' Changing the docking order of the splitter or its neighbours changes which control it moves.
    ''' </summary>
    Friend WithEvents storageTestSplitter As System.Windows.Forms.Splitter
    Friend WithEvents executionResultTextBox As System.Windows.Forms.TextBox
    Friend WithEvents advancedUploadDebugResultGridView As System.Windows.Forms.DataGridView
    Friend WithEvents tableNameLabel As System.Windows.Forms.Label
    Friend WithEvents recordLabel As System.Windows.Forms.Label
    Friend WithEvents recordComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents AdvancedUploadDataCountLabel As System.Windows.Forms.Label
    Friend WithEvents sqlStatementTreeView As System.Windows.Forms.TreeView
    Friend WithEvents advancedUploadMyDatabaseComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents taobaoSiteCategoryGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents taobaoSiteGetCategoryButton As System.Windows.Forms.Button
    Friend WithEvents taobaoSiteSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents taobaoSiteShopLevelComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents taobaoSiteAppKeyTextBox As System.Windows.Forms.TextBox
    Friend WithEvents taobaoSiteAppSecretTextBox As System.Windows.Forms.TextBox
    Public WithEvents taobaoSiteAppKeyLabel As System.Windows.Forms.Label
    Public WithEvents taobaoSiteAppSecretLabel As System.Windows.Forms.Label
    Friend WithEvents taobaoSiteShopLevelLabel As System.Windows.Forms.Label
    Friend WithEvents taobaoSiteCreditUpperPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents taobaoSiteCreditLowerPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents taobaoSiteCreditTableLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents taobaoSiteCreditFromLabel As System.Windows.Forms.Label
    Friend WithEvents taobaoSiteCreditToLabel As System.Windows.Forms.Label
    ''' <summary>
    ''' Like the other lower and upper pairs, these two NumericUpDown controls do not constrain each
    ''' other.
    ''' </summary>
    Friend WithEvents taobaoSitePriceUpperNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents taobaoSitePromotionUpperNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents taobaoSiteCommissionUpperNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents taobaoSiteCommissionLowerNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents taobaoSitePriceLowerNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents taobaoSitePromotionLowerNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents taobaoSiteKeywordLabel As System.Windows.Forms.Label
    Friend WithEvents taobaoSitePageCountNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents taobaoSitePriceToLabel As System.Windows.Forms.Label
    Friend WithEvents taobaoSitePromotionToLabel As System.Windows.Forms.Label
    Friend WithEvents taobaoSiteRegionGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents taobaoSiteLoadRegionButton As System.Windows.Forms.Button
    Friend WithEvents taobaoSiteRegionTreeView As System.Windows.Forms.TreeView
    Friend WithEvents taobaoSiteSortLabel As System.Windows.Forms.Label
    Friend WithEvents taobaoSiteSortComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents taobaoSiteDealUpperNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents taobaoSiteDealLowerNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents taobaoSiteDealToLabel As System.Windows.Forms.Label
    Friend WithEvents taobaoSiteCommissionToLabel As System.Windows.Forms.Label
    Friend WithEvents taobaoSiteRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents taobaoOffSiteRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents taobaoSiteGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents taobaoOffSiteGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents totalDealCheckBox As System.Windows.Forms.CheckBox
End Class
