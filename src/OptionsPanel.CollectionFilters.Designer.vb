Partial NotInheritable Class OptionsPanel
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents taobaoSitePriceRangeCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents thirtyDayPromotionCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents commissionRateCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents collectPageCountCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents creditRangeCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents autoShipCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents sevenDayReturnCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents overseasProductCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents advancePaymentCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents vipCardCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents thirtyDayRepairCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents couponCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents consumerProtectionSellerCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents tmallProductCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents cashOnDeliveryCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents taobaoSiteCategoryTreeView As System.Windows.Forms.TreeView
    Friend WithEvents taobaoSiteKeywordTextBox As System.Windows.Forms.TextBox
    Friend WithEvents reviewCollectionPanel As System.Windows.Forms.Panel
    Public WithEvents reviewCollectionPageCountNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents reviewCollectionSpecifiedPagesRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents reviewCollectionAllPagesRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents reviewCollectionCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents deduplicateShuffleCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents enableSpecialUploadCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents galleryArticleCountNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents specialUploadTabControl As System.Windows.Forms.TabControl
    Friend WithEvents articleTabPage As System.Windows.Forms.TabPage
    Friend WithEvents galleryTabPage As System.Windows.Forms.TabPage
    Friend WithEvents galleryArticleCountLabel As System.Windows.Forms.Label
    Public WithEvents articleColumnGroupBox As System.Windows.Forms.GroupBox
    Public WithEvents articleColumnComboBox As System.Windows.Forms.ComboBox
    Public WithEvents articleColumnRadioButton As System.Windows.Forms.RadioButton
    Public WithEvents galleryColumnGroupBox As System.Windows.Forms.GroupBox
    Public WithEvents galleryColumnComboBox As System.Windows.Forms.ComboBox
    Public WithEvents galleryColumnRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents articleColumnPanel As System.Windows.Forms.Panel
    Friend WithEvents galleryColumnPanel As System.Windows.Forms.Panel
    Friend WithEvents uploadSettingsSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents articleTableLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents taobaoSitePidSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents taobaoOffSiteSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents taobaoSitePidTableLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents offSiteCollectShopCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents taobaoShopCollectionGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents taobaoShopSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents shopCategoryGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents shopCategoryTreeView As System.Windows.Forms.TreeView
    Friend WithEvents shopCollectionKeywordTextBox As System.Windows.Forms.TextBox
    Friend WithEvents shopCollectionKeywordLabel As System.Windows.Forms.Label
    Friend WithEvents shopCollectionSortComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents shopCollectionSortLabel As System.Windows.Forms.Label
    Friend WithEvents shopCommissionToLabel As System.Windows.Forms.Label
    ''' <summary>
    ''' Each shop lower and upper pair is two independent controls, so neither value limits the
    ''' other.
    ''' </summary>
    Friend WithEvents shopCumulativePromotionUpperNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents shopProductCountUpperNumericUpDown As System.Windows.Forms.NumericUpDown
End Class
