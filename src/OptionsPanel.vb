<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public NotInheritable Class OptionsPanel
    Inherits System.Windows.Forms.UserControl

    'Windows 窗体设计器所必需的
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Each Friend WithEvents field is wrapped in a property. Assigning a new control detaches
    ''' every Handles-bound handler from the old instance and attaches it to the new one, and
    ''' assigning Nothing detaches them all. A Handles clause binds through the field name, so
    ''' renaming a field means changing every clause that names it. Friend makes all these controls
    ''' reachable from anywhere in the assembly.
    ''' </summary>
    Friend WithEvents _taskManagementGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _taskManagementTabControl As System.Windows.Forms.TabControl
    Friend WithEvents _databaseSettingsTabPage As System.Windows.Forms.TabPage
    Friend WithEvents _completeDatabaseButton As System.Windows.Forms.Button
    Friend WithEvents _testConnectionButton As System.Windows.Forms.Button
    Friend WithEvents _databasePasswordTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _websiteProgramComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _databaseUserTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _captionLabel1 As System.Windows.Forms.Label
    Friend WithEvents _databaseNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _captionLabel2 As System.Windows.Forms.Label
    Friend WithEvents _databaseAddressTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _captionLabel3 As System.Windows.Forms.Label
    Friend WithEvents _captionLabel5 As System.Windows.Forms.Label
    Friend WithEvents _captionLabel4 As System.Windows.Forms.Label
    Friend WithEvents _collectionSettingsTabPage As System.Windows.Forms.TabPage
    Friend WithEvents _scheduledCollectionCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _scheduledCollectionGroupBox As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' ListBox.Items accepts duplicates and keeps the order in which items were added, not time
    ''' order. Adding the same time twice gives two entries unless the adding code checks first.
    ''' </summary>
    Friend WithEvents _specifiedTimesListBox As System.Windows.Forms.ListBox
    Friend WithEvents _addSpecifiedTimeButton As System.Windows.Forms.Button
    Friend WithEvents _dailyRepeatCheckBox As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Value always carries a date as well as a time, whatever Format displays. Comparing two whole
    ''' Values therefore compares their dates too.
    ''' </summary>
    Friend WithEvents _specifiedTimePicker As System.Windows.Forms.DateTimePicker
    Friend WithEvents _addIntervalRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _specifiedTimeRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _hourRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _minuteRadioButton As System.Windows.Forms.RadioButton
    ''' <summary>
    ''' Value is a Decimal and must lie between Minimum and Maximum. Assigning a value outside that
    ''' range in code throws ArgumentOutOfRangeException, while out-of-range text typed by the user
    ''' is clamped to the nearer bound when validated.
    ''' </summary>
    Friend WithEvents _scheduledCollectionNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _dataSaveButton As System.Windows.Forms.Button
    Friend WithEvents _imageSaveButton As System.Windows.Forms.Button
    Friend WithEvents _dataSaveTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _imageSaveTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _keywordTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _downloadImagesCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _onlyGuideImagesCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _priceRangeCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _keywordCheckBox As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' The lower and upper limits are two independent controls. Each is held only to its own
    ''' Minimum and Maximum, so one does not constrain the other. For example, lower 500 with upper
    ''' 100 is accepted by both controls.
    ''' </summary>
    Friend WithEvents _priceUpperLimitNumericUpDown As System.Windows.Forms.NumericUpDown
    ''' <summary>
    ''' The start and end pages are independent controls, so an end page below the start page is
    ''' accepted by both.
    ''' </summary>
    Friend WithEvents _endPageNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _priceLowerLimitNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _startPageNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _pageRangeRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _allPagesRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _collectionLinkTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _captionLabel11 As System.Windows.Forms.Label
    Friend WithEvents _captionLabel33 As System.Windows.Forms.Label
    Friend WithEvents _captionLabel13 As System.Windows.Forms.Label
    Friend WithEvents _captionLabel12 As System.Windows.Forms.Label
    Friend WithEvents _captionLabel8 As System.Windows.Forms.Label
    Friend WithEvents _collectionSiteComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _uploadSettingsTabPage As System.Windows.Forms.TabPage
    Friend WithEvents _favoriteCountLowerNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _captionLabel18 As System.Windows.Forms.Label
    Friend WithEvents _pseudoOriginalSettingsButton As System.Windows.Forms.Button
    Friend WithEvents _captionLabel19 As System.Windows.Forms.Label
    Friend WithEvents _thumbnailSettingsButton As System.Windows.Forms.Button
    Friend WithEvents _favoriteCountUpperNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _pseudoOriginalBodyCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _imageWatermarkSettingsButton As System.Windows.Forms.Button
    Friend WithEvents _pseudoOriginalTitleCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _addInternalLinkSettingsButton As System.Windows.Forms.Button
    Friend WithEvents _addTagSettingsButton As System.Windows.Forms.Button
    Friend WithEvents _resizeImageSettingsButton As System.Windows.Forms.Button
    Friend WithEvents _thumbnailCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _imageWatermarkCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _resizeImageCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _addInternalLinkCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _addTagCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _enableFtpUploadCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _ftpSettingsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _uploadFileRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _createFolderRadioButton As System.Windows.Forms.RadioButton
    ''' <summary>
    ''' Value is a Decimal; convert it to Integer before passing it as a port number.
    ''' </summary>
    Friend WithEvents _ftpPortNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _ftpTestLoginButton As System.Windows.Forms.Button
    Friend WithEvents _captionLabel26 As System.Windows.Forms.Label
    Friend WithEvents _captionLabel25 As System.Windows.Forms.Label
    Friend WithEvents _captionLabel27 As System.Windows.Forms.Label
    Friend WithEvents _captionLabel24 As System.Windows.Forms.Label
    Friend WithEvents _ftpPasswordTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _ftpUsernameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _ftpServerTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _clickCountUpperNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _clickCountLowerNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _captionLabel17 As System.Windows.Forms.Label
    Friend WithEvents _appSecretTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _appKeyTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _articleSourceTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _addTagComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _addInternalLinkComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _resizeImageComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _thumbnailComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _imageWatermarkComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _reviewStatusComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _databaseComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _captionLabel34 As System.Windows.Forms.Label
    Friend WithEvents _captionLabel16 As System.Windows.Forms.Label
    Friend WithEvents _captionLabel22 As System.Windows.Forms.Label
    Friend WithEvents _captionLabel20 As System.Windows.Forms.Label
    Friend WithEvents _captionLabel21 As System.Windows.Forms.Label
    Friend WithEvents _captionLabel15 As System.Windows.Forms.Label
    Friend WithEvents _captionLabel14 As System.Windows.Forms.Label
    Friend WithEvents _contentGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _contentTabControl As System.Windows.Forms.TabControl
    Friend WithEvents _filesTabPage As System.Windows.Forms.TabPage
    Friend WithEvents _existingTemplateComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _captionLabel10 As System.Windows.Forms.Label
    Friend WithEvents _captionLabel23 As System.Windows.Forms.Label
    Friend WithEvents _deleteContentTemplateButton As System.Windows.Forms.Button
    Friend WithEvents _contentSaveButton As System.Windows.Forms.Button
    Friend WithEvents _columnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents _internalLinkAddButton As System.Windows.Forms.Button
    Friend WithEvents _internalLinkOpenButton As System.Windows.Forms.Button
    Friend WithEvents _internalLinkImportButton As System.Windows.Forms.Button
    Friend WithEvents _internalLinkLibraryNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _internalLinkUrlTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _internalLinkKeywordTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _captionLabel30 As System.Windows.Forms.Label
    Friend WithEvents _captionLabel31 As System.Windows.Forms.Label
    Friend WithEvents _captionLabel29 As System.Windows.Forms.Label
    Friend WithEvents _taskManagementTipGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _helpDescriptionLabel As System.Windows.Forms.Label
    ''' <summary>
    ''' Act on SelectedPath only when ShowDialog returns DialogResult.OK. After Cancel the property
    ''' still holds whatever path it had before, so reading it anyway reuses an earlier folder.
    ''' </summary>
    Friend WithEvents _fileSaveFolderBrowserDialog As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents _clearContextMenuStrip As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents _clearMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _myDatabaseComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _captionLabel38 As System.Windows.Forms.Label
    Friend WithEvents _databaseSettingsNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _captionLabel39 As System.Windows.Forms.Label
    Friend WithEvents _deleteTaskButton As System.Windows.Forms.Button
    ''' <summary>
    ''' Read FileName only when ShowDialog returns DialogResult.OK.
    ''' </summary>
    Friend WithEvents _openFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents _tagReplaceWithTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _tagReplaceFromTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _replaceCharactersButton As System.Windows.Forms.Button
    Friend WithEvents _deleteDatabaseInfoButton As System.Windows.Forms.Button
    Friend WithEvents _secondaryTabControl As System.Windows.Forms.TabControl
    Friend WithEvents _tabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents _tabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents _pseudoOriginalLoadLibraryButton As System.Windows.Forms.Button
    Friend WithEvents _pseudoOriginalViewLibraryButton As System.Windows.Forms.Button
    Friend WithEvents _pseudoOriginalSaveButton As System.Windows.Forms.Button
    Friend WithEvents _pseudoOriginalAddButton As System.Windows.Forms.Button
    Friend WithEvents _captionLabel41 As System.Windows.Forms.Label
    Friend WithEvents _pseudoOriginalSynonymListBox As System.Windows.Forms.ListBox
    Friend WithEvents _pseudoOriginalAddWordTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _pseudoOriginalWordTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _captionLabel40 As System.Windows.Forms.Label
    Friend WithEvents _deleteResizeImageButton As System.Windows.Forms.Button
    Friend WithEvents _deleteImageWatermarkButton As System.Windows.Forms.Button
    Friend WithEvents _helpTitleLabel As System.Windows.Forms.Label
    Friend WithEvents _trialNoticeLabel As System.Windows.Forms.Label
    Friend WithEvents _groupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents _collectionLevel1CategoryListBox As System.Windows.Forms.ListBox
    Friend WithEvents _collectionLevel3CategoryListBox As System.Windows.Forms.ListBox
    Friend WithEvents _collectionLevel2CategoryListBox As System.Windows.Forms.ListBox
    Friend WithEvents _editTaskButton As System.Windows.Forms.Button
    Friend WithEvents _getColumnButton As System.Windows.Forms.Button
    Friend WithEvents _ftpServerFolderTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _captionLabel7 As System.Windows.Forms.Label
    Friend WithEvents _ftpDirectoryLabel As System.Windows.Forms.Label
    Friend WithEvents _advancedUploadSettingsTabPage As System.Windows.Forms.TabPage
    Friend WithEvents _advancedUploadSettingsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _groupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents _tableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents _getFieldButton As System.Windows.Forms.Button
    Friend WithEvents _getTableButton As System.Windows.Forms.Button
    Friend WithEvents _myDatabaseTreeView As System.Windows.Forms.TreeView
    Friend WithEvents _groupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents _pendingImportDataTreeView As System.Windows.Forms.TreeView
    Friend WithEvents _enableAdvancedUploadCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _advancedUploadSaveButton As System.Windows.Forms.Button
    Friend WithEvents _groupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents _advancedUploadSchemeNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _advancedUploadRemarkTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _advancedUploadDataNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _captionLabel44 As System.Windows.Forms.Label
    Friend WithEvents _captionLabel43 As System.Windows.Forms.Label
    Friend WithEvents _captionLabel42 As System.Windows.Forms.Label
    Friend WithEvents _captionLabel9 As System.Windows.Forms.Label
    Friend WithEvents _advancedUploadCustomPanel As System.Windows.Forms.Panel
    Friend WithEvents _captionLabel45 As System.Windows.Forms.Label
    Friend WithEvents _advancedUploadIncrementNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _advancedUploadIncrementCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _advancedUploadValueIdLabel As System.Windows.Forms.Label
    Friend WithEvents _advancedUploadDatabaseRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _advancedUploadCustomRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _advancedUploadRangeBoundsLabel As System.Windows.Forms.Label
    Friend WithEvents _advancedUploadRangeUpperNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _advancedUploadRangeLowerNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _advancedUploadRangeValueCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _advancedUploadCharacterRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _advancedUploadNumberRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _advancedUploadNumberTypePanel As System.Windows.Forms.Panel
    Friend WithEvents _viewEditTabControl As System.Windows.Forms.TabControl
    Friend WithEvents _dataEditTabPage As System.Windows.Forms.TabPage
    Friend WithEvents _storageEditTabPage As System.Windows.Forms.TabPage
    Friend WithEvents _splitPictureBox As System.Windows.Forms.PictureBox
    ''' <summary>
    ''' One ToolTip instance serves many controls. Text is attached to each control separately with
    ''' SetToolTip.
    ''' </summary>
    Friend WithEvents _toolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents _sqlTesterButton As System.Windows.Forms.Button
    Friend WithEvents _groupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents _advancedUploadAddButton As System.Windows.Forms.Button
    Friend WithEvents _advancedUploadNewButton As System.Windows.Forms.Button
    ''' <summary>
    ''' A control that uses ImageIndex finds its picture by position in this list. Inserting or
    ''' reordering images therefore changes which picture each index shows. Lookups by ImageKey go
    ''' by name and are unaffected by order.
    ''' </summary>
    Friend WithEvents _imageList1 As System.Windows.Forms.ImageList
    Friend WithEvents _groupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents _loopStorageTreeView As System.Windows.Forms.TreeView
    Friend WithEvents _toolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents _toolStripMenuButton As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents _advancedUploadOpenButton As System.Windows.Forms.Button
    Friend WithEvents _storageTestTabPage As System.Windows.Forms.TabPage
    Friend WithEvents _executionResultLabel As System.Windows.Forms.Label
    Friend WithEvents _executionResultPanel As System.Windows.Forms.Panel
    Friend WithEvents _sqlStatementLabel As System.Windows.Forms.Label
    Friend WithEvents _fileInfoPanel As System.Windows.Forms.Panel
    Friend WithEvents _fileInfoLabel As System.Windows.Forms.Label
    Friend WithEvents _toolStrip2 As System.Windows.Forms.ToolStrip
    Friend WithEvents _toolStripFileMenuButton As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents _openCollectionFileMenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Clicking the main part of a ToolStripSplitButton raises ButtonClick. Choosing an entry from
    ''' its drop-down raises that item's own Click instead, so each path needs its own handler.
    ''' </summary>
    Friend WithEvents _advancedUploadDebugSplitButton As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents _stepExecuteMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _continuousExecuteMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _toolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _storeOneRecordMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _storeAllRecordsMenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' A Splitter resizes the control docked to the same edge just before it in the z-order.
    ''' Changing the docking order of the splitter or its neighbours changes which control it moves.
    ''' </summary>
    Friend WithEvents _splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents _executionResultTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _advancedUploadDebugResultGridView As System.Windows.Forms.DataGridView
    Friend WithEvents _captionLabel47 As System.Windows.Forms.Label
    Friend WithEvents _captionLabel46 As System.Windows.Forms.Label
    Friend WithEvents _advancedUploadOpenFileComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _advancedUploadDataCountLabel As System.Windows.Forms.Label
    Friend WithEvents _sqlStatementTreeView As System.Windows.Forms.TreeView
    Friend WithEvents _advancedUploadMyDatabaseComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _groupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents _taobaoSiteGetCategoryButton As System.Windows.Forms.Button
    Friend WithEvents _splitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents _taobaoSiteShopLevelComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _taobaoSiteAppKeyTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _taobaoSiteAppSecretTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _captionLabel49 As System.Windows.Forms.Label
    Friend WithEvents _captionLabel50 As System.Windows.Forms.Label
    Friend WithEvents _captionLabel51 As System.Windows.Forms.Label
    Friend WithEvents _taobaoSiteCreditUpperPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents _taobaoSiteCreditLowerPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents _tableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents _captionLabel57 As System.Windows.Forms.Label
    Friend WithEvents _captionLabel55 As System.Windows.Forms.Label
    ''' <summary>
    ''' Like the other lower and upper pairs, these two NumericUpDown controls do not constrain each
    ''' other.
    ''' </summary>
    Friend WithEvents _taobaoSitePriceUpperNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _taobaoSitePromotionUpperNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _taobaoSiteCommissionUpperNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _taobaoSiteCommissionLowerNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _taobaoSitePriceLowerNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _taobaoSitePromotionLowerNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _captionLabel61 As System.Windows.Forms.Label
    Friend WithEvents _taobaoSitePageLowerNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _captionLabel59 As System.Windows.Forms.Label
    Friend WithEvents _captionLabel56 As System.Windows.Forms.Label
    Friend WithEvents _groupBox11 As System.Windows.Forms.GroupBox
    Friend WithEvents _taobaoSiteLoadRegionButton As System.Windows.Forms.Button
    Friend WithEvents _taobaoSiteRegionTreeView As System.Windows.Forms.TreeView
    Friend WithEvents _captionLabel65 As System.Windows.Forms.Label
    Friend WithEvents _taobaoSiteSortComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _taobaoSiteDealUpperNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _taobaoSiteDealLowerNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _captionLabel64 As System.Windows.Forms.Label
    Friend WithEvents _captionLabel62 As System.Windows.Forms.Label
    Friend WithEvents _taobaoSiteRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _taobaoOffSiteRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _taobaoSiteGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _taobaoOffSiteGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _totalDealCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _taobaoSitePriceRangeCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _thirtyDayPromotionCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _commissionRateCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _collectPageCountCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _creditRangeCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _autoShipCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _sevenDayReturnCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _overseasProductCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _advancePaymentCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _vipCardCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _thirtyDayRepairCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _couponCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _consumerProtectionSellerCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _tmallProductCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _cashOnDeliveryCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _taobaoSiteCategoryTreeView As System.Windows.Forms.TreeView
    Friend WithEvents _taobaoSiteKeywordTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _reviewCollectionPanel As System.Windows.Forms.Panel
    Friend WithEvents _reviewCollectionPageCountNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _reviewCollectionSpecifiedPagesRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _reviewCollectionAllPagesRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _reviewCollectionCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _deduplicateShuffleCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _enableSpecialUploadCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _galleryArticleCountNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _tabControl3 As System.Windows.Forms.TabControl
    Friend WithEvents _tabPage6 As System.Windows.Forms.TabPage
    Friend WithEvents _tabPage7 As System.Windows.Forms.TabPage
    Friend WithEvents _captionLabel48 As System.Windows.Forms.Label
    Friend WithEvents _articleColumnGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _articleColumnComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _articleColumnRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _galleryColumnGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _galleryColumnComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _galleryColumnRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _articleColumnPanel As System.Windows.Forms.Panel
    Friend WithEvents _galleryColumnPanel As System.Windows.Forms.Panel
    Friend WithEvents _splitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents _tableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents _splitContainer3 As System.Windows.Forms.SplitContainer
    Friend WithEvents _splitContainer4 As System.Windows.Forms.SplitContainer
    Friend WithEvents _tableLayoutPanel4 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents _offSiteCollectShopCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _taobaoShopCollectionGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _splitContainer5 As System.Windows.Forms.SplitContainer
    Friend WithEvents _groupBox13 As System.Windows.Forms.GroupBox
    Friend WithEvents _shopCategoryTreeView As System.Windows.Forms.TreeView
    Friend WithEvents _shopCollectionKeywordTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _captionLabel52 As System.Windows.Forms.Label
    Friend WithEvents _shopCollectionSortComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _captionLabel53 As System.Windows.Forms.Label
    Friend WithEvents _captionLabel54 As System.Windows.Forms.Label
    ''' <summary>
    ''' Each shop lower and upper pair is two independent controls, so neither value limits the
    ''' other.
    ''' </summary>
    Friend WithEvents _shopCumulativePromotionUpperNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _shopProductCountUpperNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _shopCommissionUpperNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _shopCumulativePromotionLowerNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _shopCommissionLowerNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _captionLabel58 As System.Windows.Forms.Label
    Friend WithEvents _shopProductCountLowerNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _shopPageCountNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _captionLabel63 As System.Windows.Forms.Label
    Friend WithEvents _captionLabel66 As System.Windows.Forms.Label
    Friend WithEvents _captionLabel67 As System.Windows.Forms.Label
    Friend WithEvents _tableLayoutPanel5 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents _taobaoShopCreditLowerPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents _captionLabel68 As System.Windows.Forms.Label
    Friend WithEvents _taobaoShopCreditUpperPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents _shopCollectionAppKeyTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _shopCollectionAppSecretTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _captionLabel69 As System.Windows.Forms.Label
    Friend WithEvents _captionLabel70 As System.Windows.Forms.Label
    Friend WithEvents _shopCumulativePromotionCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _shopProductCountCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _shopCommissionRateCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _shopPageCountCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _shopCreditRangeCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _tmallShopCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _taobaoShopRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _shopSortAscendingRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _shopSortDescendingRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _groupBox12 As System.Windows.Forms.GroupBox
    Friend WithEvents _channelModelComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _groupBox14 As System.Windows.Forms.GroupBox
    Friend WithEvents _galleryChannelModelComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _groupBox15 As System.Windows.Forms.GroupBox
    Friend WithEvents _articleChannelModelComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _onSiteCollectShopCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _taobaoShopGetCategoryButton As System.Windows.Forms.Button
    Friend WithEvents _tabPage8 As System.Windows.Forms.TabPage
    Friend WithEvents _specialCharacterFilterTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _panel3 As System.Windows.Forms.Panel
    Friend WithEvents _saveSpecialFilterButton As System.Windows.Forms.Button
    Friend WithEvents _groupBox16 As System.Windows.Forms.GroupBox
    Friend WithEvents _advancedUploadRuleDescriptionTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _advancedUploadSourceTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _sqlStatementTextBox As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Like the other Splitter controls, this one resizes the control docked to the same edge just
    ''' before it in the z-order.
    ''' </summary>
    Friend WithEvents _splitter2 As System.Windows.Forms.Splitter
    Friend WithEvents _splitter3 As System.Windows.Forms.Splitter
    Friend WithEvents _loopStorageTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _advancedUploadStartDebugButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents _button1 As System.Windows.Forms.Button
    Friend WithEvents _advancedUploadEditContextMenuStrip As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents _addCustomDataMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _removeCustomDataMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _toolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _removeStorageSettingsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _toolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _getTableMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _getFieldMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _collectionLevel4CategoryListBox As System.Windows.Forms.ListBox
    Friend WithEvents _uploadPidConversionPanel As System.Windows.Forms.Panel
    Friend WithEvents _pidTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _captionLabel71 As System.Windows.Forms.Label
    Friend WithEvents _uploadApiConversionPanel As System.Windows.Forms.Panel
    Friend WithEvents _groupBox8 As System.Windows.Forms.GroupBox
    Friend WithEvents _uploadPidConversionRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _uploadApiConversionRadioButton As System.Windows.Forms.RadioButton
    ''' <summary>
    ''' Clicking raises LinkClicked. The label opens nothing by itself, so any navigation happens
    ''' only in a handler.
    ''' </summary>
    Friend WithEvents _linkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents _taobaoSiteApiCollectionPanel As System.Windows.Forms.Panel
    Friend WithEvents _taobaoSiteApiCollectionRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _taobaoSitePidCollectionRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _groupBox9 As System.Windows.Forms.GroupBox
    Friend WithEvents _taobaoSitePidCollectionPanel As System.Windows.Forms.Panel
    Friend WithEvents _taobaoSiteMarketAnalysisComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _taobaoSiteMarketAnalysisButton As System.Windows.Forms.Button
    Friend WithEvents _taobaoSitePidPriceUpperNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _taobaoSitePidPriceLowerNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _taobaoSitePidPriceRangeCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _captionLabel72 As System.Windows.Forms.Label
    Friend WithEvents _taobaoSitePidPageNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _taobaoSitePidKeywordTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _captionLabel60 As System.Windows.Forms.Label
    Friend WithEvents _groupBox10 As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' CheckedItems and SelectedItems are independent collections. With CheckOnClick at its default
    ''' of False, the first click on an item only selects it and a second click toggles its check.
    ''' </summary>
    Friend WithEvents _taobaoSitePidOtherConditionsCheckedListBox As System.Windows.Forms.CheckedListBox
    Friend WithEvents _taobaoSitePidGetOtherConditionsButton As System.Windows.Forms.Button
    Friend WithEvents _relatedHotWordsComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _relatedHotWordsButton As System.Windows.Forms.Button
    Friend WithEvents _taobaoSitePidSortComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _captionLabel73 As System.Windows.Forms.Label
    Friend WithEvents _captionLabel74 As System.Windows.Forms.Label
    Friend WithEvents _tabPage9 As System.Windows.Forms.TabPage
    Friend WithEvents _panel4 As System.Windows.Forms.Panel
    Friend WithEvents _tableLayoutPanel6 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents _conversionToolAppKeyTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _conversionToolAppSecretTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _panel5 As System.Windows.Forms.Panel
    Friend WithEvents _conversionToolPidRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _conversionToolApiRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _conversionToolInputTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _tableLayoutPanel7 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents _conversionToolSourceListBox As System.Windows.Forms.ListBox
    Friend WithEvents _conversionToolResultListBox As System.Windows.Forms.ListBox
    Friend WithEvents _toolStrip3 As System.Windows.Forms.ToolStrip
    Friend WithEvents _startConversionButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents _toolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _conversionOptionsDropDownButton As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents _successfulConversionMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _failedConversionMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _displayDropDownButton As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents _showItemIdMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _showRawDataMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _copyDropDownButton As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents _redoMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _toolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _copyAllMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _copySelectedMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _toolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _goToSelectedMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _insertSqlLabel As System.Windows.Forms.Label
    Friend WithEvents _splitter4 As System.Windows.Forms.Splitter
    Friend WithEvents _insertSqlPanel As System.Windows.Forms.Panel
    Friend WithEvents _insertToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents _updateToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents _deleteToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents _loopAcquisitionDataMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _loopRatesMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _tableLayoutPanel8 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents _captionLabel79 As System.Windows.Forms.Label
    Friend WithEvents _captionLabel80 As System.Windows.Forms.Label
    Friend WithEvents _advancedUploadDataTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _advancedUploadFieldTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _panel6 As System.Windows.Forms.Panel
    Friend WithEvents _captionLabel78 As System.Windows.Forms.Label
    Friend WithEvents _captionLabel75 As System.Windows.Forms.Label
    Friend WithEvents _advancedUploadInsertSqlAddButton As System.Windows.Forms.Button
    Friend WithEvents _textBox3 As System.Windows.Forms.TextBox
    Friend WithEvents _customStatementToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents _toolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _toolStripButton3 As System.Windows.Forms.ToolStripButton
    Friend WithEvents _toolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _advancedUploadTableTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _advancedUploadInsertSqlListView As System.Windows.Forms.ListView
    ''' <summary>
    ''' The first column shows the ListViewItem's Text, which is SubItems(0); the second shows
    ''' SubItems(1).
    ''' </summary>
    Friend WithEvents _columnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents _columnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents _articlesOnlyCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _panel2 As System.Windows.Forms.Panel
    Friend WithEvents _panel1 As System.Windows.Forms.Panel
    Friend WithEvents _taoDianJinUserPidCheckBox As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Cell values are typed Object. An empty cell holds Nothing, or DBNull.Value when the grid is
    ''' bound to a DataTable, so convert each cell only after checking for both.
    ''' </summary>
    Friend WithEvents _column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column6 As System.Windows.Forms.DataGridViewTextBoxColumn
    ''' <summary>
    ''' Value is a Decimal; convert it to Integer before using it as a port number.
    ''' </summary>
    Friend WithEvents _databasePortNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _captionLabel76 As System.Windows.Forms.Label

    ''' <summary>
    ''' Keys are the Control instances themselves, compared by reference, so two controls with
    ''' identical settings are still separate keys. Dictionary.Add throws ArgumentException for a
    ''' control that is already a key, while assigning through the indexer silently replaces its
    ''' number. There is no initializer, so the field is Nothing until some code assigns a
    ''' dictionary. Being Public, it can be replaced or cleared by any caller that holds this panel.
    ''' </summary>
    Public ControlGroups As Dictionary(Of Control, Integer)

    ''' <summary>
    ''' Private, so only code inside this class, in any of its partial files, can read or write it.
    ''' There is no initializer, so it is Nothing until a list is assigned. A List(Of String) keeps
    ''' insertion order, allows duplicate strings and accepts Nothing as an element.
    ''' </summary>
    Private _entries As List(Of String)

    ''' <summary>
    ''' A Public field, not a property, so any holder of the panel can swap the whole list or change
    ''' its contents without this class being told. Every holder of the same list reference sees
    ''' those changes. It is Nothing until assigned.
    ''' </summary>
    Public SharedStrings As List(Of String)
End Class
