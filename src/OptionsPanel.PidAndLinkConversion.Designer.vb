Partial Class OptionsPanel
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents RemoveStorageSettingsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents GetTableMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GetFieldMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents collectionLevel4CategoryListBox As System.Windows.Forms.ListBox
    Friend WithEvents UploadPidConversionPanel As System.Windows.Forms.Panel
    Friend WithEvents PidTextBox As System.Windows.Forms.TextBox
    Friend WithEvents PidLabel As System.Windows.Forms.Label
    Friend WithEvents UploadApiConversionPanel As System.Windows.Forms.Panel
    Friend WithEvents UploadLinkConversionGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents UploadPidConversionRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents UploadApiConversionRadioButton As System.Windows.Forms.RadioButton
    ''' <summary>
    ''' Clicking raises LinkClicked. The label opens nothing by itself, so any navigation happens
    ''' only in a handler.
    ''' </summary>
    Friend WithEvents howToGetPidLinkLabel As System.Windows.Forms.LinkLabel
    Friend WithEvents TaobaoSiteApiCollectionPanel As System.Windows.Forms.Panel
    Friend WithEvents TaobaoSiteApiCollectionRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents TaobaoSitePidCollectionRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents taobaoSiteInterfaceGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents TaobaoSitePidCollectionPanel As System.Windows.Forms.Panel
    Friend WithEvents TaobaoSiteMarketAnalysisComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents TaobaoSiteMarketAnalysisButton As System.Windows.Forms.Button
    Friend WithEvents TaobaoSitePidPriceUpperNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents TaobaoSitePidPriceLowerNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents TaobaoSitePidPriceRangeCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents TaobaoSitePidPageLabel As System.Windows.Forms.Label
    Friend WithEvents TaobaoSitePidPageNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents TaobaoSitePidKeywordTextBox As System.Windows.Forms.TextBox
    Friend WithEvents TaobaoSitePidKeywordLabel As System.Windows.Forms.Label
    Friend WithEvents TaobaoSitePidOtherConditionsGroupBox As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' CheckedItems and SelectedItems are independent collections. With CheckOnClick at its default
    ''' of False, the first click on an item only selects it and a second click toggles its check.
    ''' </summary>
    Friend WithEvents TaobaoSitePidOtherConditionsCheckedListBox As System.Windows.Forms.CheckedListBox
    Friend WithEvents TaobaoSitePidGetOtherConditionsButton As System.Windows.Forms.Button
    Friend WithEvents RelatedHotWordsComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents RelatedHotWordsButton As System.Windows.Forms.Button
    Friend WithEvents TaobaoSitePidSortComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents TaobaoSitePidSortLabel As System.Windows.Forms.Label
    Friend WithEvents TaobaoSiteMarketAnalysisLabel As System.Windows.Forms.Label
    Friend WithEvents LinkConversionTabPage As System.Windows.Forms.TabPage
    Friend WithEvents ConversionToolOptionsPanel As System.Windows.Forms.Panel
    Friend WithEvents ConversionToolKeyTableLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ConversionToolAppKeyTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ConversionToolAppSecretTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ConversionToolModePanel As System.Windows.Forms.Panel
    Friend WithEvents ConversionToolPidRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents ConversionToolApiRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents ConversionToolInputTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ConversionToolListsTableLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ConversionToolSourceListBox As System.Windows.Forms.ListBox
    Friend WithEvents ConversionToolResultListBox As System.Windows.Forms.ListBox
    Friend WithEvents ConversionToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents StartConversionButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ConversionOptionsDropDownButton As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents SuccessfulConversionMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FailedConversionMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
