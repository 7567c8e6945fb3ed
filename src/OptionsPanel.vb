' Partial lets this designer-marked part merge with the control's other declarations;
' NotInheritable blocks subclassing.
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public NotInheritable Class OptionsPanel
    Inherits System.Windows.Forms.UserControl

    'Windows 窗体设计器所必需的
    Private _components As System.ComponentModel.IContainer

    Friend WithEvents imageSaveTextBox As System.Windows.Forms.TextBox

    ''' <summary>
    ''' Public field, so any caller can replace or change it; it stays Nothing until assigned.
    ''' </summary>
    Public HelpEntryIndexes As Dictionary(Of Control, Integer)

    Private _helpEntries As List(Of String)

    Public CreditLevels As List(Of String)
End Class
