Partial Public NotInheritable Class OptionsPanel
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Each WithEvents field is wrapped in a property. Assigning a new control detaches
    ''' every Handles-bound handler from the old instance and attaches it to the new one, and
    ''' assigning Nothing detaches them all. A Handles clause binds through the field name, so
    ''' renaming a field means changing every clause that names it. Public and Friend make all these
    ''' controls reachable from anywhere in the assembly.
    ''' </summary>
    Public WithEvents taskManagementGroupBox As System.Windows.Forms.GroupBox

    Public WithEvents taskManagementTabControl As System.Windows.Forms.TabControl

    Public WithEvents databaseSettingsTabPage As System.Windows.Forms.TabPage

    Public WithEvents completeDatabaseButton As System.Windows.Forms.Button

    Public WithEvents TestConnectionButton As System.Windows.Forms.Button

    Public WithEvents databasePasswordTextBox As System.Windows.Forms.TextBox

    Public WithEvents websiteProgramComboBox As System.Windows.Forms.ComboBox

    Public WithEvents DatabaseUserTextBox As System.Windows.Forms.TextBox

    Public WithEvents databaseUserLabel As System.Windows.Forms.Label

    Public WithEvents databaseNameTextBox As System.Windows.Forms.TextBox

    Public WithEvents databaseNameLabel As System.Windows.Forms.Label

    Public WithEvents databaseAddressTextBox As System.Windows.Forms.TextBox

    Public WithEvents databaseAddressLabel As System.Windows.Forms.Label

    Public WithEvents databasePasswordLabel As System.Windows.Forms.Label

    Public WithEvents websiteProgramLabel As System.Windows.Forms.Label

    Public WithEvents CollectionSettingsTabPage As System.Windows.Forms.TabPage

    Public WithEvents scheduledCollectionCheckBox As System.Windows.Forms.CheckBox

    Public WithEvents ScheduledCollectionGroupBox As System.Windows.Forms.GroupBox

    ''' <summary>
    ''' ListBox.Items accepts duplicates and keeps the order in which items were added, not time
    ''' order. Adding the same time twice gives two entries unless the adding code checks first.
    ''' </summary>
    Public WithEvents specifiedTimesListBox As System.Windows.Forms.ListBox

    Public WithEvents addSpecifiedTimeButton As System.Windows.Forms.Button

    Public WithEvents DailyRepeatCheckBox As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' Value always carries a date as well as a time, whatever Format displays. Comparing two whole
    ''' Values therefore compares their dates too.
    ''' </summary>
    Public WithEvents specifiedTimePicker As System.Windows.Forms.DateTimePicker

    Public WithEvents addTimeToSelectedRadioButton As System.Windows.Forms.RadioButton

    Public WithEvents SpecifiedTimeRadioButton As System.Windows.Forms.RadioButton

    Public WithEvents hourRadioButton As System.Windows.Forms.RadioButton

    Public WithEvents minuteRadioButton As System.Windows.Forms.RadioButton

    ''' <summary>
    ''' Value is a Decimal and must lie between Minimum and Maximum. Assigning a value outside that
    ''' range in code throws ArgumentOutOfRangeException, while out-of-range text typed by the user
    ''' is clamped to the nearer bound when validated.
    ''' </summary>
    Public WithEvents scheduledCollectionNumericUpDown As System.Windows.Forms.NumericUpDown

    Public WithEvents dataSaveButton As System.Windows.Forms.Button

    Public WithEvents imageSaveButton As System.Windows.Forms.Button

    Public WithEvents dataSaveTextBox As System.Windows.Forms.TextBox


    Public WithEvents keywordTextBox As System.Windows.Forms.TextBox

    Public WithEvents downloadImagesCheckBox As System.Windows.Forms.CheckBox

    Public WithEvents onlyGuideProductsCheckBox As System.Windows.Forms.CheckBox

    Public WithEvents priceRangeCheckBox As System.Windows.Forms.CheckBox

    Public WithEvents keywordCheckBox As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' The lower and upper limits are two independent controls. Each is held only to its own
    ''' Minimum and Maximum, so one does not constrain the other. For example, lower 500 with upper
    ''' 100 is accepted by both controls.
    ''' </summary>
    Public WithEvents PriceUpperLimitNumericUpDown As System.Windows.Forms.NumericUpDown

    ''' <summary>
    ''' The start and end pages are independent controls, so an end page below the start page is
    ''' accepted by both.
    ''' </summary>
    Public WithEvents endPageNumericUpDown As System.Windows.Forms.NumericUpDown

    Public WithEvents priceLowerLimitNumericUpDown As System.Windows.Forms.NumericUpDown

    Public WithEvents startPageNumericUpDown As System.Windows.Forms.NumericUpDown

    Public WithEvents pageRangeRadioButton As System.Windows.Forms.RadioButton

    Public WithEvents allPagesRadioButton As System.Windows.Forms.RadioButton

    Public WithEvents collectionLinkTextBox As System.Windows.Forms.TextBox

    Public WithEvents collectionLinkLabel As System.Windows.Forms.Label

    Public WithEvents priceToLabel As System.Windows.Forms.Label

    Public WithEvents pageToLabel As System.Windows.Forms.Label

    Public WithEvents pageUnitLabel As System.Windows.Forms.Label

    Public WithEvents collectionSiteLabel As System.Windows.Forms.Label

    Public WithEvents CollectionSiteComboBox As System.Windows.Forms.ComboBox

    Public WithEvents uploadSettingsTabPage As System.Windows.Forms.TabPage

    Public WithEvents favoriteCountLowerNumericUpDown As System.Windows.Forms.NumericUpDown

    Public WithEvents favoriteCountLabel As System.Windows.Forms.Label

End Class
