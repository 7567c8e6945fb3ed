Imports System.Text
Imports System.Reflection
Imports System.Security.Cryptography
Partial Public Module Runing

    ''' <summary>
    ''' Assigning this field moves every Handles MainForm handler in this module to the new form and
    ''' detaches them from the old one. The WithEvents control fields below follow the same rule:
    ''' their handlers run only once a control is assigned.
    ''' </summary>
    Public WithEvents MainForm As Form1

#Region "模块控件获取"
    '全局控件对像
    Private WithEvents CollectTaskButton As System.Windows.Forms.ToolStripButton
    Private WithEvents TaskManageButton As System.Windows.Forms.ToolStripButton
    Private WithEvents ViewCollectButton As System.Windows.Forms.ToolStripButton
    Private WithEvents OfficialSiteButton As System.Windows.Forms.ToolStripButton
    Private WithEvents VideoTutorialButton As System.Windows.Forms.ToolStripButton
    Private WithEvents AboutUsButton As System.Windows.Forms.ToolStripSplitButton
    Private WithEvents OnlineUpdateMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents ChangePasswordMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents UserManageButton As System.Windows.Forms.ToolStripSplitButton
    Private WithEvents CollectTaskGroup As System.Windows.Forms.GroupBox
    Private WithEvents CollectSettingsGroup As System.Windows.Forms.GroupBox
    Private WithEvents ImageProcessGroup As System.Windows.Forms.GroupBox
    Private WithEvents TaskListGroup As System.Windows.Forms.GroupBox
    Private WithEvents TaskCustomGroup As System.Windows.Forms.GroupBox
    Private WithEvents TaskLogGroup As System.Windows.Forms.GroupBox
    Private WithEvents TaskListGrid As System.Windows.Forms.DataGridView
    Private WithEvents Column0 As System.Windows.Forms.DataGridViewCheckBoxColumn
    Private WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents Column3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents Column4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents Column5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents Column6 As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents TaskLogListBox As System.Windows.Forms.ListBox
    Private WithEvents StartCollectButton As System.Windows.Forms.Button
    Private WithEvents UploadAfterCollectCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents LogAutoScrollCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents ViewCollectGroup As System.Windows.Forms.GroupBox
    Private WithEvents ViewCollectBrowser As System.Windows.Forms.WebBrowser
    Private WithEvents ViewCollectToolsGroupPanel As System.Windows.Forms.Panel
    Private WithEvents ViewCollectToolPanel As System.Windows.Forms.Panel
    Private WithEvents ViewCollectInfoPanel As System.Windows.Forms.FlowLayoutPanel
    Private WithEvents CloseButton As System.Windows.Forms.Button
    Private WithEvents RepairButton As System.Windows.Forms.Button
    Private WithEvents OpenFileButton As System.Windows.Forms.Button
    Private WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog
    Private WithEvents TaskManageGroup As OptionsPanel

#End Region

    ''' <summary>
    ''' This cache has three levels of string keys; the catalogs below have four.
    ''' </summary>
    Public CachedCatalogA As Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String)))

    Public CachedCatalog As Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String))))
    Public LoadedCatalog As Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String))))
    Public Catalog As Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String))))

    Public LastResolvedName As String

    '抓取的任务集合
    Public Tasks As Dictionary(Of String, Runing.AcquisitionTask)

    Public Event TaskChanged As FlagHandler

    '单个采集任务集合
    Public CurrentTask As AcquisitionTask
    '任务采集集合
    Public 任务采集集合 As List(Of AcquisitionTask)

    Public AppData As ApplicationData

    Public _unsafeChars As List(Of Char)

    Public _entryModule As System.Reflection.Module
    Public _entryMethod As MethodInfo

    Private _lastQueryResult As String

    Private _allRowsChecked As Boolean
    Private _isPaused As Boolean
    Private _allChecked As Boolean
    Private _alertShown As Boolean
    Private _isCollectRunning As Boolean
    Private _isTaskDirty As Boolean
    Private _isInitialized As Boolean

    Public OptionEnabled As Boolean = True

    ''' <summary>
    ''' These lists are created when the module starts, so they are never Nothing unless a field is
    ''' reassigned.
    ''' </summary>
    Private _logLines As New List(Of String)
    Private _matchedIds As New List(Of String)
    Private _failedUrls As New List(Of String)
    Private _doneUrls As New List(Of String)
    Private _ignoredUrls As New List(Of String)

    ''' <summary>
    ''' These three values are looked up once, in declaration order, when the module is first
    ''' touched. Changing them later affects only reads made after the change.
    ''' </summary>
    Public AppKey As String = StringLookup.ady(305099334)
    Public _versionUrl As String = StringLookup.ady(305099323)
    Public _configUrl As String = StringLookup.ady(305099276)

    Public Function ComputeMd5Hex(ByVal text As String) As String
        Dim hashBytes As Byte()
        Dim result As String
        Dim index As Integer
        Dim md5Hash As MD5 = MD5.Create()
        ' Encoding.UTF8.GetBytes throws ArgumentNullException when text is Nothing, but an empty
        ' string still yields a full 16-byte MD5 digest.
        hashBytes = md5Hash.ComputeHash(Encoding.UTF8.GetBytes(text))
        Dim builder As New StringBuilder()
        For index = 0 To hashBytes.Length - 1
            ' All 16 digest bytes use the same format string, so the output has a fixed length
            ' only if that format always gives the same width per byte.
            builder.Append(hashBytes(index).ToString(StringLookup.ady(305099749)))
        Next
        result = builder.ToString()
        Return result
    End Function

End Module
