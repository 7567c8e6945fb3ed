Imports System.IO

''' <summary>The settings panel's synonym groups, link list and update upload, and the task editor's FTP fields.</summary>
Public Class SettingsEditorTests
    Implements IDisposable

    ''' <summary>
    ''' Captured before the constructor overwrites the key, so Dispose can put the shared value back
    ''' for the other test classes.
    ''' </summary>
    Private ReadOnly _configKey As String = AppUtilities.ConfigKey
    ''' <summary>
    ''' The gateway address as it was; the FTP task test points Runing.TopServerUrl at a one-shot
    ''' local server, and Dispose restores this value.
    ''' </summary>
    Private ReadOnly _gateway As String = Runing.TopServerUrl
    ''' <summary>
    ''' A folder for this instance alone: the GUID in "N" format is 32 hex digits without hyphens,
    ''' so no two runs share it, and Dispose deletes it with its contents.
    ''' </summary>
    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), "SettingsEditorTests" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Starts as Nothing; each test hands it to OpenPanelOnTheTestDatabase and afterwards reads
    ''' from it the texts of the message boxes the panel showed.
    ''' </summary>
    Private _messages As List(Of String)

    ''' <summary>Task files are DES files, which the stand-in's key cannot make.</summary>
    Public Sub New()
        ' Eight characters, the key length in bytes that DES takes.
        AppUtilities.ConfigKey = "TaskKey8"
        ' No tasks loaded, so a save made in a test is the only source of Runing.Tasks entries.
        Runing.Tasks = Nothing
        Directory.CreateDirectory(_folder)
    End Sub

    ''' <summary>
    ''' Puts back each shared static that the constructor or a test changed, since Runing and
    ''' AppUtilities outlive this instance and the other test classes read them.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        DismissMessageBoxes()
        CloseWindows()
        Runing.Tasks = Nothing
        Runing.TopServerUrl = _gateway
        AppUtilities.ConfigKey = _configKey
        AppUtilities.ApplicationTitle = String.Empty
        ' Recursive, so any task or result files written under the folder go with it.
        Directory.Delete(_folder, True)
    End Sub

    <Fact>
    Public Sub ALinkAddedWithoutItsMarkersIsStoredWithThePrefix()
        Dim panel As OptionsPanel = OpenPanelOnTheTestDatabase(_messages)
        panel.internalLinkKeywordTextBox.Text = "连衣裙"
        panel.internalLinkUrlTextBox.Text = "item.example/1"
        ClickOnItsTab(panel.internalLinkAddButton)
        ' Last() picks the row just added; its second column must hold the string-table prefix
        ' followed by exactly the URL typed.
        Assert.Equal(StringTable.GetString(305076804) & "item.example/1", panel._internalLinkListView.Items.Cast(Of ListViewItem)().Last().SubItems(1).Text)
    End Sub

    <Fact>
    Public Sub PairingWordsOfTwoGroupsLeavesBothGroupsAsTheyWere()
        Dim panel As OptionsPanel = OpenPanelOnTheTestDatabase(_messages)
        ' Kept so the Finally block restores the real groups whatever the assertions do.
        Dim groups As Dictionary(Of String, Runing.ApplicationData.KeywordGroup) = Runing.AppData.GetKeywordGroups()
        Runing.AppData.SetKeywordGroups(New Dictionary(Of String, Runing.ApplicationData.KeywordGroup))
        Try
            ' The third pair joins a word of the first group to a word of the second; after it,
            ' both groups must be as the first two pairs made them.
            For Each pair As String() In New String()() {New String() {"美丽", "漂亮"}, New String() {"便宜", "实惠"}, New String() {"美丽", "便宜"}}
                panel.pseudoOriginalWordTextBox.Text = pair(0)
                panel.pseudoOriginalAddWordTextBox.Text = pair(1)
                ClickOnItsTab(panel.pseudoOriginalAddButton)
            Next
            Assert.Equal({"美丽", "漂亮"}, Runing.AppData.GetKeywordGroups()("美丽").Variants)
            Assert.Equal({"便宜", "实惠"}, Runing.AppData.GetKeywordGroups()("便宜").Variants)
            ' Four distinct words were typed in all, so a count of four means the third pair added
            ' no entry.
            Assert.Equal(4, Runing.AppData.GetKeywordGroups().Count)
        Finally
            Runing.AppData.SetKeywordGroups(groups)
        End Try
    End Sub

    <Fact>
    Public Sub TheUpdateFileGoesToThePortOfTheUpdateAddress()
        Dim panel As OptionsPanel = OpenPanelOnTheTestDatabase(_messages)
        Dim program As String = Path.Combine(Application.StartupPath, "淘客采集大师.exe")
        ' True only when the test creates the executable itself, so the Finally block never
        ' deletes one that was already there.
        Dim placed As Boolean = Not File.Exists(program)
        If placed Then File.WriteAllText(program, "exe")
        ' The upload and failure messages share their title, so the server tells what arrived.
        Dim port As Integer = New Random().Next(20000, 40000)
        Dim listener As New Net.HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Dim received As String = Nothing
        ' Accepts a single request; the callback records its decoded path and answers with an
        ' empty response.
        listener.BeginGetContext(Sub(ar)
                                     Dim context As Net.HttpListenerContext = listener.EndGetContext(ar)
                                     ' UnescapeDataString turns the percent-encoded Chinese name
                                     ' back into characters, so it compares with the expected path
                                     ' as written.
                                     received = Uri.UnescapeDataString(context.Request.Url.AbsolutePath)
                                     context.Response.Close()
                                 End Sub, Nothing)
        Try
            panel.FtpServerTextBox.Text = "127.0.0.1"
            panel.FtpPortNumericUpDown.Value = port
            panel.FtpUsernameTextBox.Text = "u"
            panel.UploadFileRadioButton.Checked = True
            ClickOnItsTab(panel.FtpTestLoginButton)
            ' Exactly one message box, whether the upload succeeded or failed; the path the
            ' listener recorded is what tells which.
            Assert.True(PumpUntil(Function() _messages.Count = 1))
            ' The path is /0/, then the program's base name, today's date as yyyyMMdd (eight
            ' digits: year, month, day), then .exe.
            Assert.Equal("/0/淘客采集大师" & Format(Now, "yyyyMMdd") & ".exe", received)
        Finally
            listener.Close()
            If placed Then File.Delete(program)
        End Try
    End Sub

    ''' <summary>A shop-category task published through an advanced-upload project, as TaskEditorTests fills one, with its FTP box ticked.</summary>
    <Fact>
    Public Sub ATaskWithAShortFtpHostAndNoFtpFolderIsSaved()
        Dim panel As OptionsPanel = OpenPanelOnTheTestDatabase(_messages)
        ' The gateway answers once with a single category, cid 12, which the fetch below turns
        ' into the tree node keyed "12".
        Runing.TopServerUrl = ServeOnce(Text.Encoding.UTF8.GetBytes("{""shopcats_list_get_response"":{""shop_cats"":{""shop_cat"":[{""cid"":12,""name"":""男装""}]}}}"), "application/json")
        panel.taobaoShopRadioButton.Checked = True
        panel.shopCollectionAppKeyTextBox.Text = "appkey"
        panel.shopCollectionAppSecretTextBox.Text = "secret"
        ClickOnItsTab(panel.taobaoShopGetCategoryButton)
        panel.shopCategoryTreeView.Nodes("12").Checked = True
        panel._taskNameTextBox.Text = "任务甲"
        panel.dataSaveTextBox.Text = _folder
        panel.tableNameTextBox.Text = "goods"
        ' An advanced-upload project; its tree hangs the list fields under 列表及颜色, a name the stand-in hides.
        Dim project As New Runing.SourceCatalog("方案甲")
        project.PrimaryFields.Add("列表及颜色", New Runing.SourceCatalog.CatalogField("列表及颜色", "列表及颜色", Runing.SourceCatalog.ValueKind.Text, project, False))
        panel.pendingImportDataTreeView.Tag = project
        panel.enableAdvancedUploadCheckBox.Checked = True
        ' Index 0 picks the first database in the list.
        panel.advancedUploadMyDatabaseComboBox.SelectedIndex = 0
        panel.EnableFtpUploadCheckBox.Checked = True
        panel.FtpServerTextBox.Text = "a.cn"
        panel.FtpUsernameTextBox.Text = "u"
        ' The short host "a.cn" together with an empty folder is the case this test covers.
        panel.ftpServerFolderTextBox.Text = String.Empty
        ClickOnItsTab(panel._saveTaskButton)
        ' If the save is refused, the panel's messages, joined with "|", become the failure text.
        Assert.True(Runing.Tasks IsNot Nothing AndAlso Runing.Tasks.ContainsKey("任务甲"), String.Join("|", _messages))
        ' The stored server is the host as typed, after a string-table prefix.
        Assert.Equal(StringTable.GetString(305075334) & "a.cn", Runing.Tasks("任务甲").GetUploadRules().GetFtpServer())
    End Sub
End Class
