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
    ''' <summary>
    ''' Each of these fields is private, so code outside the module reaches it only through the
    ''' matching Get/Set pair below. Calling a setter and assigning the field inside the module have
    ''' the same effect on handler wiring.
    ''' </summary>
    Private WithEvents TaskManageButton As System.Windows.Forms.ToolStripButton
    Private WithEvents ViewCollectButton As System.Windows.Forms.ToolStripButton
    Private WithEvents OfficialSiteButton As System.Windows.Forms.ToolStripButton
    Private WithEvents VideoTutorialButton As System.Windows.Forms.ToolStripButton
    Private WithEvents AboutUsButton As System.Windows.Forms.ToolStripSplitButton
    Private WithEvents AboutMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents ChangePasswordMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents UserManageButton As System.Windows.Forms.ToolStripSplitButton
    Private WithEvents CollectTaskGroup As System.Windows.Forms.GroupBox
    Private WithEvents CollectSettingsGroup As System.Windows.Forms.GroupBox
    Private WithEvents ImageProcessGroup As System.Windows.Forms.GroupBox
    Private WithEvents TaskListGroup As System.Windows.Forms.GroupBox
    Private WithEvents TaskCustomGroup As System.Windows.Forms.GroupBox
    Private WithEvents TaskLogGroup As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' Setting the grid does not fill ExecuteColumn or Column1 to Column6. Each of these fields
    ''' gets a value only through its own assignment, so one can be Nothing while the grid is set.
    ''' </summary>
    Private WithEvents TaskListGrid As System.Windows.Forms.DataGridView
    Private WithEvents ExecuteColumn As System.Windows.Forms.DataGridViewCheckBoxColumn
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
    ''' <summary>
    ''' Unlike its neighbours, TaskManageGroup is typed as OptionsPanel. WithEvents lets Handles
    ''' clauses bind only to events that this type declares.
    ''' </summary>
    Private WithEvents TaskManageGroup As OptionsPanel

    ''' <summary>Getters return Nothing until the control is built.</summary>
    Public Function GetMainForm() As Form1
        ' The result is whatever form was last assigned to MainForm, which is the same field that
        ' Handles MainForm handlers follow.
        Return MainForm
    End Function
    Public Function GetCollectTaskButton() As ToolStripButton
        Return CollectTaskButton
    End Function
    ''' <summary>
    ''' This assignment goes through the WithEvents property, so any Handles CollectTaskButton
    ''' handlers leave the previous button and attach to value. Passing Nothing detaches them
    ''' without attaching them anywhere, and every setter below works the same way.
    ''' </summary>
    Public Sub SetCollectTaskButton(ByVal value As ToolStripButton)
        CollectTaskButton = value
    End Sub
    Public Function GetTaskManageButton() As ToolStripButton
        Return TaskManageButton
    End Function
    Public Sub SetTaskManageButton(ByVal value As ToolStripButton)
        TaskManageButton = value
    End Sub
    Public Function GetViewCollectButton() As ToolStripButton
        Return ViewCollectButton
    End Function
    Public Sub SetViewCollectButton(ByVal value As ToolStripButton)
        ViewCollectButton = value
    End Sub
    Public Function GetOfficialSiteButton() As ToolStripButton
        Return OfficialSiteButton
    End Function
    Public Sub SetOfficialSiteButton(ByVal value As ToolStripButton)
        OfficialSiteButton = value
    End Sub
    Public Function GetVideoTutorialButton() As ToolStripButton
        Return VideoTutorialButton
    End Function
    Public Sub SetVideoTutorialButton(ByVal value As ToolStripButton)
        VideoTutorialButton = value
    End Sub
    Public Function GetAboutUsButton() As ToolStripSplitButton
        Return AboutUsButton
    End Function
    Public Sub SetAboutUsButton(ByVal value As ToolStripSplitButton)
        AboutUsButton = value
    End Sub
    Public Function GetAboutMenuItem() As ToolStripMenuItem
        Return AboutMenuItem
    End Function
    Public Sub SetAboutMenuItem(ByVal value As ToolStripMenuItem)
        AboutMenuItem = value
    End Sub
    Public Function GetChangePasswordMenuItem() As ToolStripMenuItem
        Return ChangePasswordMenuItem
    End Function
    Public Sub SetChangePasswordMenuItem(ByVal value As ToolStripMenuItem)
        ChangePasswordMenuItem = value
    End Sub
    Public Function GetUserManageButton() As ToolStripSplitButton
        Return UserManageButton
    End Function
    Public Sub SetUserManageButton(ByVal value As ToolStripSplitButton)
        UserManageButton = value
    End Sub
    Public Function GetCollectTaskGroup() As GroupBox
        Return CollectTaskGroup
    End Function
    Public Sub SetCollectTaskGroup(ByVal value As GroupBox)
        CollectTaskGroup = value
    End Sub
    Public Function GetTaskListGroup() As GroupBox
        Return TaskListGroup
    End Function
    Public Sub SetTaskListGroup(ByVal value As GroupBox)
        TaskListGroup = value
    End Sub
    Public Function GetTaskCustomGroup() As GroupBox
        Return TaskCustomGroup
    End Function
    Public Sub SetTaskCustomGroup(ByVal value As GroupBox)
        TaskCustomGroup = value
    End Sub
    Public Function GetTaskLogGroup() As GroupBox
        Return TaskLogGroup
    End Function
    Public Sub SetTaskLogGroup(ByVal value As GroupBox)
        TaskLogGroup = value
    End Sub
    Public Function GetTaskListGrid() As DataGridView
        Return TaskListGrid
    End Function
    ''' <summary>
    ''' Replacing the grid copies no rows or columns from the old one. The old grid keeps its data
    ''' but stops raising this module's Handles TaskListGrid handlers.
    ''' </summary>
    Public Sub SetTaskListGrid(ByVal value As DataGridView)
        TaskListGrid = value
    End Sub
    Public Function GetExecuteColumn() As DataGridViewCheckBoxColumn
        Return ExecuteColumn
    End Function
    Public Sub SetExecuteColumn(ByVal value As DataGridViewCheckBoxColumn)
        ExecuteColumn = value
    End Sub
    Public Function GetTaskLogListBox() As ListBox
        Return TaskLogListBox
    End Function
    Public Sub SetTaskLogListBox(ByVal value As ListBox)
        TaskLogListBox = value
    End Sub
    Public Function GetStartCollectButton() As Button
        Return StartCollectButton
    End Function
    Public Sub SetStartCollectButton(ByVal value As Button)
        StartCollectButton = value
    End Sub
    Public Function GetUploadAfterCollectCheckBox() As CheckBox
        Return UploadAfterCollectCheckBox
    End Function
    Public Sub SetUploadAfterCollectCheckBox(ByVal value As CheckBox)
        UploadAfterCollectCheckBox = value
    End Sub
    Public Function GetLogAutoScrollCheckBox() As CheckBox
        Return LogAutoScrollCheckBox
    End Function
    Public Sub SetLogAutoScrollCheckBox(ByVal value As CheckBox)
        LogAutoScrollCheckBox = value
    End Sub
    Public Function GetViewCollectGroup() As GroupBox
        Return ViewCollectGroup
    End Function
    Public Sub SetViewCollectGroup(ByVal value As GroupBox)
        ViewCollectGroup = value
    End Sub
    Public Function GetViewCollectBrowser() As WebBrowser
        Return ViewCollectBrowser
    End Function
    Public Sub SetViewCollectBrowser(ByVal value As WebBrowser)
        ViewCollectBrowser = value
    End Sub
    Public Function GetViewCollectToolsGroupPanel() As Panel
        Return ViewCollectToolsGroupPanel
    End Function
    Public Sub SetViewCollectToolsGroupPanel(ByVal value As Panel)
        ViewCollectToolsGroupPanel = value
    End Sub
    Public Function GetViewCollectToolPanel() As Panel
        Return ViewCollectToolPanel
    End Function
    Public Sub SetViewCollectToolPanel(ByVal value As Panel)
        ViewCollectToolPanel = value
    End Sub
    Public Function GetViewCollectInfoPanel() As FlowLayoutPanel
        Return ViewCollectInfoPanel
    End Function
    Public Sub SetViewCollectInfoPanel(ByVal value As FlowLayoutPanel)
        ViewCollectInfoPanel = value
    End Sub
    Public Function GetCloseButton() As Button
        Return CloseButton
    End Function
    Public Sub SetCloseButton(ByVal value As Button)
        CloseButton = value
    End Sub
    Public Function GetRepairButton() As Button
        Return RepairButton
    End Function
    Public Sub SetRepairButton(ByVal value As Button)
        RepairButton = value
    End Sub
    Public Function GetOpenFileButton() As Button
        Return OpenFileButton
    End Function
    Public Sub SetOpenFileButton(ByVal value As Button)
        OpenFileButton = value
    End Sub
    Public Function GetOpenFileDialog() As OpenFileDialog
        Return OpenFileDialog
    End Function
    Public Sub SetOpenFileDialog(ByVal value As OpenFileDialog)
        OpenFileDialog = value
    End Sub
    Public Function GetTaskManageGroup() As OptionsPanel
        Return TaskManageGroup
    End Function
    Public Sub SetTaskManageGroup(ByVal value As OptionsPanel)
        TaskManageGroup = value
    End Sub

#End Region

    ''' <summary>
    ''' This cache has three levels of string keys; the catalogs below have four.
    ''' </summary>
    Public TmallBrandCatalog As Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String)))

    ''' <summary>
    ''' To read a value, index four keys in turn, as TaobaoBrandCatalog(a)(b)(c)(d). Indexing throws
    ''' KeyNotFoundException at the first missing key, so use TryGetValue at each level when a key
    ''' may be absent. With no initializer, the field is Nothing until assigned.
    ''' </summary>
    Public TaobaoBrandCatalog As Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String))))
    ''' <summary>
    ''' HomePageCatalog and PageCatalog have exactly the same type. Assigning one to the other makes
    ''' both names refer to one dictionary, so a change through either name shows through both.
    ''' </summary>
    Public HomePageCatalog As Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String))))
    Public PageCatalog As Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String))))

    ''' <summary>
    ''' With no initializer, this is Nothing until first assigned, which is different from an empty
    ''' string.
    ''' </summary>
    Public LastTemplateName As String

    '抓取的任务集合
    Public Tasks As Dictionary(Of String, Runing.AcquisitionTask)

    ''' <summary>
    ''' Only code inside this module can RaiseEvent TaskChanged. Other code subscribes with
    ''' AddHandler Runing.TaskChanged, and raising the event with no subscribers does nothing. Its
    ''' arguments follow FlagHandler's signature.
    ''' </summary>
    Public Event TaskChanged As FlagHandler

    '单个采集任务集合
    Public CurrentTask As AcquisitionTask
    '任务采集集合
    Public 任务采集集合 As List(Of AcquisitionTask)

    ''' <summary>
    ''' Module fields are shared, so the program has one AppData value, and it stays Nothing until
    ''' something assigns it.
    ''' </summary>
    Public AppData As ApplicationData

    ''' <summary>
    ''' The list is declared here but not created. Calling Add or Contains before a list is assigned
    ''' throws NullReferenceException.
    ''' </summary>
    Public _unsafeChars As List(Of Char)

    ''' <summary>
    ''' Both reflection fields start as Nothing and are independent. Setting _entryMethod does not
    ''' update _entryModule, and the reverse is also true.
    ''' </summary>
    Public _entryModule As System.Reflection.Module
    Public _entryMethod As MethodInfo

    ''' <summary>
    ''' Because it is private and has no initializer, it stays Nothing until code inside this module
    ''' assigns it.
    ''' </summary>
    Private _blankCategoryId As String

    ''' <summary>
    ''' These flags all start False. Module fields live for the whole process, so once a flag is set
    ''' it stays set until code assigns it again.
    ''' </summary>
    Private _allRowsChecked As Boolean
    Private _resettingLimit As Boolean
    Private _allChecked As Boolean
    Private _alertShown As Boolean
    Private _tagPriceNoticeShown As Boolean
    Private _reducedModeNoticeShown As Boolean
    Private _isInitialized As Boolean

    ''' <summary>
    ''' This is the only flag in the group that starts as True.
    ''' </summary>
    Public OptionEnabled As Boolean = True

    ''' <summary>
    ''' These lists are created when the module starts, so they are never Nothing unless a field is
    ''' reassigned.
    ''' </summary>
    Private _matchedUrls As New List(Of String)
    ''' <summary>
    ''' Each list is a separate instance, so Clear or Add on one leaves the others unchanged. A
    ''' List(Of String) keeps insertion order and allows duplicates.
    ''' </summary>
    Private _matchedIds As New List(Of String)
    Private _convertedUrls As New List(Of String)
    Private _unmatchedUrls As New List(Of String)
    Private _unmatchedIds As New List(Of String)

    ''' <summary>
    ''' These three values are looked up once, in declaration order, when the module is first
    ''' touched. Changing them later affects only reads made after the change.
    ''' </summary>
    Public TopServerUrl As String = StringTable.GetString(305099334)
    ''' <summary>
    ''' These initializers run inside the module's type initializer. If any GetString call throws,
    ''' every later access to a member of Runing raises TypeInitializationException.
    ''' </summary>
    Public _userAppKey As String = StringTable.GetString(305099323)
    Public _userAppSecret As String = StringTable.GetString(305099276)

    ''' <summary>
    ''' The text is encoded as UTF-8 before hashing, so the digest depends on those bytes and not on
    ''' the string's in-memory form. For example, "abc" becomes the three bytes 0x61 0x62 0x63, and
    ''' "é" becomes two bytes. In every case the digest is 16 bytes, and each byte is formatted and
    ''' joined in order.
    ''' </summary>
    Public Function ComputeMd5Hex(ByVal text As String) As String
        Dim hashBytes As Byte()
        Dim index As Integer
        ' Each call creates its own MD5 instance, so concurrent calls do not share hashing state.
        Dim md5Hash As MD5 = MD5.Create()
        ' Encoding.UTF8.GetBytes throws ArgumentNullException when text is Nothing, but an empty
        ' string still yields a full 16-byte MD5 digest.
        hashBytes = md5Hash.ComputeHash(Encoding.UTF8.GetBytes(text))
        Dim builder As New StringBuilder()
        ' For an MD5 digest the loop covers indexes 0 through 15. Bytes are appended in digest
        ' order, so the first byte's text comes first in the result.
        For index = 0 To hashBytes.Length - 1
            ' All 16 digest bytes use the same format string, so the output has a fixed length
            ' only if that format always gives the same width per byte.
            builder.Append(hashBytes(index).ToString(StringTable.GetString(305099749)))
        Next
        Return builder.ToString()
    End Function

End Module
