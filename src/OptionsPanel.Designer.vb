Partial Public NotInheritable Class OptionsPanel
    Inherits System.Windows.Forms.UserControl

    Public WithEvents MainGroup As System.Windows.Forms.GroupBox

    Public WithEvents MainTabs As System.Windows.Forms.TabControl

    Public WithEvents FirstTab As System.Windows.Forms.TabPage

    Public WithEvents SaveButton As System.Windows.Forms.Button

    Public WithEvents TestConnectionButton As System.Windows.Forms.Button

    Public WithEvents NameTextBox As System.Windows.Forms.TextBox

    Public WithEvents TypeComboBox As System.Windows.Forms.ComboBox

    Public WithEvents DatabaseUserTextBox As System.Windows.Forms.TextBox

    Public WithEvents NameLabel As System.Windows.Forms.Label

    Public WithEvents PathTextBox As System.Windows.Forms.TextBox

    Public WithEvents CaptionLabel2 As System.Windows.Forms.Label

    Public WithEvents SizeTextBox As System.Windows.Forms.TextBox

    Public WithEvents SizeLabel As System.Windows.Forms.Label

    Public WithEvents DateLabel As System.Windows.Forms.Label

    Public WithEvents OwnerLabel As System.Windows.Forms.Label

    Public WithEvents CollectionSettingsTabPage As System.Windows.Forms.TabPage

    Public WithEvents EnableCheckBox As System.Windows.Forms.CheckBox

    Public WithEvents ScheduledCollectionGroupBox As System.Windows.Forms.GroupBox

    Public WithEvents ItemsListBox As System.Windows.Forms.ListBox

    Public WithEvents BrowseButton As System.Windows.Forms.Button

    Public WithEvents DailyRepeatCheckBox As System.Windows.Forms.CheckBox

    Public WithEvents StartDatePicker As System.Windows.Forms.DateTimePicker

    Public WithEvents ModeFirstRadio As System.Windows.Forms.RadioButton

    Public WithEvents SpecifiedTimeRadioButton As System.Windows.Forms.RadioButton

    Public WithEvents ModeThirdRadio As System.Windows.Forms.RadioButton

    Public WithEvents ModeFourthRadio As System.Windows.Forms.RadioButton

    Public WithEvents CountUpDown As System.Windows.Forms.NumericUpDown

    Public WithEvents ResetButton As System.Windows.Forms.Button

    Public WithEvents ApplyButton As System.Windows.Forms.Button

    Public WithEvents TitleTextBox As System.Windows.Forms.TextBox

    Public WithEvents TagTextBox As System.Windows.Forms.TextBox

    Public WithEvents FilterTextBox As System.Windows.Forms.TextBox

    Public WithEvents ShowHiddenCheckBox As System.Windows.Forms.CheckBox

    Public WithEvents ReadOnlyCheckBox As System.Windows.Forms.CheckBox

    Public WithEvents CompressCheckBox As System.Windows.Forms.CheckBox

    Public WithEvents ElevatedCheckBox As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' The lower and upper limits are two independent controls. Each is held only to its own
    ''' Minimum and Maximum, so one does not constrain the other. For example, lower 500 with upper
    ''' 100 is accepted by both controls.
    ''' </summary>
    Public WithEvents PriceUpperLimitNumericUpDown As System.Windows.Forms.NumericUpDown

    Public WithEvents RetryUpDown As System.Windows.Forms.NumericUpDown

    Public WithEvents LimitUpDown As System.Windows.Forms.NumericUpDown

    Public WithEvents PriorityUpDown As System.Windows.Forms.NumericUpDown

    Public WithEvents ViewListRadio As System.Windows.Forms.RadioButton

    Public WithEvents ViewGridRadio As System.Windows.Forms.RadioButton

    Public WithEvents NoteTextBox As System.Windows.Forms.TextBox

    Public WithEvents NoteLabel As System.Windows.Forms.Label

    Public WithEvents TitleLabel As System.Windows.Forms.Label

    Public WithEvents StatusLabel As System.Windows.Forms.Label

    Public WithEvents HintLabel As System.Windows.Forms.Label

    Public WithEvents WarningLabel As System.Windows.Forms.Label

    Public WithEvents CollectionSiteComboBox As System.Windows.Forms.ComboBox

    Public WithEvents ThirdTab As System.Windows.Forms.TabPage

    Public WithEvents DelayUpDown As System.Windows.Forms.NumericUpDown

    Public WithEvents LabelSlot1 As System.Windows.Forms.Label

End Class
