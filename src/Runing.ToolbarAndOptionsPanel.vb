' Builds the task-management options panel and switches which of the main window's top-level
' panels is visible. BuildTaskManageGroup runs on the first TaskManageButton click. It creates the
' panel, docks it into the main form and attaches its control handlers. It then fills its lists
' from AppData, from folders under the startup path and from Tasks. Each toolbar handler calls
' ShowOnlyPanel first and sets its own button image afterwards, because ShowOnlyPanel resets all
' three images. The integer value of AppUtilities.UserName decides whether the restricted variant
' of the panel is built and whether the browse panels are offered.
Imports System.IO
Partial Public Module Runing

    ''' <summary>
    ''' 初始化UI
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub BuildTaskManageGroup()

        ' A new panel is built on every call. OnTaskManageClick only calls this while the group is
        ' Nothing, so each handler below is attached once.
        SetTaskManageGroup(New OptionsPanel())

        ' Everything inside the With block acts on the panel that was just stored, so the getter
        ' must return the same instance that SetTaskManageGroup received.
        With GetTaskManageGroup()
            .Dock = DockStyle.Fill
            ' The panel is added to the main form's controls before BringToFront, because
            ' BringToFront only reorders a control within its current parent.
            GetMainForm().Controls.Add(GetTaskManageGroup())
            .BringToFront()

            ' Makes sure the "默认" filter exists before ExistingTemplateComboBox is filled, so that list always
            ' has an entry to select.
            If Not AppData.GetContentTemplates.ContainsKey("默认") Then AppData.GetContentTemplates().Add("默认", New ApplicationData.ContentTemplate("默认", "何*"))
            ' The handlers are attached before the SelectedIndex assignments further down. Those
            ' assignments therefore already run the handlers during startup, for example
            ' StartBackgroundLoad when DatabaseComboBox gets index 0. Moving this block below them would
            ' stop that.
            AddHandler .CollectionSiteComboBox.SelectedIndexChanged, AddressOf OnSourceIndexChanged
            AddHandler .添加采集列表.Click, AddressOf StartSelectedLoad
            AddHandler ._resizeThumbnailRadioButton.CheckedChanged, AddressOf RefreshResizeSchemeLists
            AddHandler ._resizeContentImageRadioButton.CheckedChanged, AddressOf RefreshResizeSchemeLists
            AddHandler ._resizeSchemeListComboBox.SelectedIndexChanged, AddressOf LoadResizeScheme
            AddHandler ._resizeSchemeSaveButton.Click, AddressOf SaveResizeScheme
            AddHandler .ResizeImageSettingsButton.Click, AddressOf ShowImageResizeTab
            AddHandler .deleteResizeImageButton.Click, AddressOf DeleteResizeScheme
            AddHandler ._watermarkSchemeSaveButton.Click, AddressOf SaveWatermarkScheme
            AddHandler .deleteImageWatermarkButton.Click, AddressOf DeleteWatermarkScheme
            AddHandler .ImageWatermarkSettingsButton.Click, AddressOf ShowWatermarkTab
            AddHandler .ContentSaveButton.Click, AddressOf SaveContentTemplate
            AddHandler .TestConnectionButton.Click, AddressOf SubmitConfiguration
            AddHandler .completeDatabaseButton.Click, AddressOf OnSaveSettingsClick
            AddHandler .deleteDatabaseInfoButton.Click, AddressOf ConfirmRemoveDatabase
            AddHandler .myDatabaseComboBox.SelectedIndexChanged, AddressOf FillConnectionFields
            AddHandler .addSpecifiedTimeButton.Click, AddressOf GenerateTimeSlots
            AddHandler .ExistingTemplateComboBox.SelectedIndexChanged, AddressOf ShowSelectedContentTemplate
            AddHandler .FtpTestLoginButton.Click, AddressOf TestFtpLogin
            AddHandler .DeleteContentTemplateButton.Click, AddressOf DeleteContentTemplate
            AddHandler ._uploadColumnComboBox.SelectedIndexChanged, AddressOf OnLevelSelected
            ' The three column combo boxes share OnLevelSelected, so that handler receives
            ' whichever box changed as its sender.
            AddHandler .galleryColumnComboBox.SelectedIndexChanged, AddressOf OnLevelSelected
            AddHandler .articleColumnComboBox.SelectedIndexChanged, AddressOf OnLevelSelected
            AddHandler .DatabaseComboBox.SelectedIndexChanged, AddressOf StartBackgroundLoad
            AddHandler .internalLinkAddButton.Click, AddressOf AddInternalLink
            ' The URL and keyword text boxes send KeyDown to the same handler.
            AddHandler .internalLinkUrlTextBox.KeyDown, AddressOf AddInternalLinkOnEnter
            AddHandler .internalLinkKeywordTextBox.KeyDown, AddressOf AddInternalLinkOnEnter
            AddHandler ._internalLinkSaveButton.Click, AddressOf SaveInternalLinkFile
            AddHandler .internalLinkOpenButton.Click, AddressOf OpenInternalLinkFile
            AddHandler ._internalLinkListView.KeyDown, AddressOf DeleteSelectedItemsOnKey
            AddHandler .AddInternalLinkSettingsButton.Click, AddressOf ShowInternalLinkTab
            AddHandler ._tagLibrarySaveButton.Click, AddressOf SaveTagFile
            AddHandler ._tagLibraryOpenButton.Click, AddressOf OpenTagFile
            AddHandler .AddTagSettingsButton.Click, AddressOf ShowTagLibraryTab
            AddHandler ._saveTaskButton.Click, AddressOf OnSaveTaskClick
            AddHandler .deleteTaskButton.Click, AddressOf OnDeleteTaskClick
            AddHandler ._watermarkFileOpenButton.Click, AddressOf BrowseWatermarkFile
            ' Two check boxes and the opacity NumericUpDown all run RefreshDatabaseListsOnChange,
            ' so a change to any of the three triggers it.
            AddHandler .AddTagCheckBox.CheckedChanged, AddressOf RefreshDatabaseListsOnChange
            AddHandler .AddInternalLinkCheckBox.CheckedChanged, AddressOf RefreshDatabaseListsOnChange
            AddHandler .watermarkOpacityNumericUpDown.ValueChanged, AddressOf RefreshDatabaseListsOnChange
            AddHandler .ThumbnailSettingsButton.Click, AddressOf ShowThumbnailResizeTab
            ' Changing the watermark file text, either offset or any base-point radio button runs
            ' OnPreviewClick, so every edit to these settings triggers it.
            AddHandler ._watermarkFileTextBox.TextChanged, AddressOf OnPreviewClick
            AddHandler ._watermarkSchemeListComboBox.SelectedIndexChanged, AddressOf LoadWatermarkScheme
            AddHandler ._xOffsetNumericUpDown.ValueChanged, AddressOf OnPreviewClick
            AddHandler ._yOffsetNumericUpDown.ValueChanged, AddressOf OnPreviewClick
            ' If these radio buttons share a container, switching the base point raises
            ' CheckedChanged on both the old and the new button, so OnPreviewClick runs twice per
            ' switch.
            AddHandler ._basePointBottomRightRadioButton.CheckedChanged, AddressOf OnPreviewClick
            AddHandler ._basePointBottomCenterRadioButton.CheckedChanged, AddressOf OnPreviewClick
            AddHandler ._basePointBottomLeftRadioButton.CheckedChanged, AddressOf OnPreviewClick
            AddHandler ._basePointMiddleRightRadioButton.CheckedChanged, AddressOf OnPreviewClick
            AddHandler ._basePointMiddleCenterRadioButton.CheckedChanged, AddressOf OnPreviewClick
            AddHandler ._basePointMiddleLeftRadioButton.CheckedChanged, AddressOf OnPreviewClick
            AddHandler ._basePointTopRightRadioButton.CheckedChanged, AddressOf OnPreviewClick
            AddHandler ._basePointTopCenterRadioButton.CheckedChanged, AddressOf OnPreviewClick
            AddHandler ._basePointTopLeftRadioButton.CheckedChanged, AddressOf OnPreviewClick
            AddHandler .pseudoOriginalLoadLibraryButton.Click, AddressOf LoadWordGroups
            AddHandler .pseudoOriginalViewLibraryButton.Click, AddressOf OpenWordGroupsFile
            AddHandler .pseudoOriginalWordTextBox.TextChanged, AddressOf FilterWordList
            AddHandler .pseudoOriginalAddButton.Click, AddressOf AddWordPair
            AddHandler .pseudoOriginalSaveButton.Click, AddressOf ExportWordGroups
            AddHandler .PseudoOriginalSettingsButton.Click, AddressOf ShowWordGroupTab
            AddHandler .UseRules.CheckedChanged, AddressOf OnUseRulesCheckedChanged
            AddHandler .getTableButton.Click, AddressOf OnLoadTablesClick
            ' The toolbar button and the menu item run the same handler, as getField/GetField do
            ' below.
            AddHandler .GetTableMenuItem.Click, AddressOf OnLoadTablesClick
            AddHandler .getFieldButton.Click, AddressOf OnLoadColumnsClick
            AddHandler .GetFieldMenuItem.Click, AddressOf OnLoadColumnsClick
            AddHandler .enableAdvancedUploadCheckBox.CheckedChanged, AddressOf BuildLabelTree
            AddHandler .pendingImportDataTreeView.AfterSelect, AddressOf OnLabelNodeSelected
            AddHandler .sqlTesterButton.Click, AddressOf OnTestSqlClick
            AddHandler .advancedUploadNewButton.Click, AddressOf OnSelectDataNodeClick
            AddHandler .addCustomDataMenuItem.Click, AddressOf OnSelectDataNodeClick
            AddHandler .advancedUploadAddButton.Click, AddressOf SaveLabelClick
            AddHandler .pendingImportDataTreeView.ItemDrag, AddressOf StartNodeDrag
            ' myDatabaseTreeView is both a drag source (ItemDrag, attached below) and a drop
            ' target. DragEnter sets the allowed effect, and without it the DragDrop handler would
            ' not run.
            AddHandler .myDatabaseTreeView.DragDrop, AddressOf HandleFieldTreeDrop
            AddHandler .myDatabaseTreeView.DragEnter, AddressOf AllowTreeDragOver
            AddHandler .openCollectionFileMenuItem.Click, AddressOf OnOpenFileClick
            AddHandler .recordComboBox.SelectedIndexChanged, AddressOf OnRecordSelected
            AddHandler .advancedUploadValueTextBox.DragDrop, AddressOf HandleTextDrop
            AddHandler .myDatabaseTreeView.ItemDrag, AddressOf BeginNodeDrag
            AddHandler .advancedUploadValueTextBox.DragEnter, AddressOf AllowTextDragOver
            AddHandler .advancedUploadSaveButton.Click, AddressOf SaveProjectClick
            AddHandler .taobaoSiteGetCategoryButton.Click, AddressOf OnLoadItemCatsClick
            AddHandler .taobaoSiteCategoryTreeView.AfterExpand, AddressOf OnTreeNodeExpanded
            AddHandler .taobaoSiteLoadRegionButton.Click, AddressOf OnLoadAreasClick
            AddHandler .taobaoShopGetCategoryButton.Click, AddressOf OnLoadShopCatsClick
            AddHandler .配置_数据库窗体_自动加载.CheckedChanged, AddressOf OnAutoLoadChecked
            AddHandler .loopStorageTreeView.DragDrop, AddressOf HandleCatalogTreeDrop
            AddHandler .loopAcquisitionDataMenuItem.Click, AddressOf AddRowRuleClick
            AddHandler .loopRatesMenuItem.Click, AddressOf AddColumnRuleClick
            AddHandler .advancedUploadOpenButton.Click, AddressOf OpenProjectClick
            AddHandler .advancedUploadDebugSplitButton.ButtonClick, AddressOf RunBinding
            AddHandler .advancedUploadStartDebugButton.Click, AddressOf BindSelectedDatabase
            AddHandler .sqlStatementTreeView.KeyDown, AddressOf OnF8KeyDown
            AddHandler .removeCustomDataMenuItem.Click, AddressOf DeleteNodeClick
            AddHandler .RemoveStorageSettingsMenuItem.Click, AddressOf DeleteTreeSelection
            AddHandler .advancedUploadMyDatabaseComboBox.SelectedIndexChanged, AddressOf OnDomainChanged
            AddHandler .FetchPointsButton.Click, AddressOf OnFetchPointsClick
            AddHandler .TaobaoSitePidGetOtherConditionsButton.Click, AddressOf RunDetailSearch
            AddHandler .RelatedHotWordsButton.Click, AddressOf RunSearch
            AddHandler .RelatedHotWordsComboBox.SelectedIndexChanged, AddressOf SyncSearchSelection
            AddHandler .StartConversionButton.Click, AddressOf OnStartClicked
            AddHandler .redoMenuItem.Click, AddressOf ResetView
            AddHandler .SuccessfulConversionMenuItem.Click, AddressOf ShowMatchedList
            AddHandler .FailedConversionMenuItem.Click, AddressOf ShowUnmatchedList
            AddHandler .showRawDataMenuItem.Click, AddressOf ShowItemsList
            AddHandler .showItemIdMenuItem.Click, AddressOf ShowIdsList
            AddHandler .saveRuleButton.Click, AddressOf OnSaveRuleClick
            ' pendingImportDataTreeView.AfterSelect has a second handler here, attached after
            ' OnLabelNodeSelected, so both run on each selection in that order.
            AddHandler .pendingImportDataTreeView.AfterSelect, AddressOf OnTreeNodeSelected
            AddHandler .myDatabaseTreeView.AfterSelect, AddressOf SyncNodeSelection
            ' CInt throws if UserName is not numeric. A value of zero builds the restricted panel
            ' and any other value builds the full one.
            If CInt(AppUtilities.UserName) = 0 Then
                .CollectionSiteComboBox.Enabled = False
                .trialNoticeLabel.Visible = True
                .ResizeImageComboBox.Enabled = False
                ' The restricted panel is fixed to a page range of 1 to 1.
                .pageRangeRadioButton.Checked = True
                .startPageNumericUpDown.Value = 1
                .endPageNumericUpDown.Value = 1
                ' The panel's own handlers that keep the start and end pages in step are removed,
                ' and both boxes then report to OnLimitChanged. The assignments just above happen
                ' before this swap, so they run the old handlers and not OnLimitChanged.
                RemoveHandler .startPageNumericUpDown.ValueChanged, AddressOf .RaiseEndPageToStartPage
                RemoveHandler .endPageNumericUpDown.ValueChanged, AddressOf .LowerStartPageToEndPage
                AddHandler .startPageNumericUpDown.ValueChanged, AddressOf OnLimitChanged
                AddHandler .endPageNumericUpDown.ValueChanged, AddressOf OnLimitChanged
                .AddInternalLinkComboBox.Enabled = False
                .AddInternalLinkComboBox.Text = "www.baidu.com"
                ' The restricted panel offers one site entry and the full panel offers two, so
                ' SelectedIndex 0 below is valid in both branches.
                .CollectionSiteComboBox.Items.Add("通用")
                .collectPageCountCheckBox.Enabled = False
                .shopPageCountCheckBox.Enabled = False
            Else
                .CollectionSiteComboBox.Items.AddRange(New Object() {"通用", "公用"})
                ' The root node's Name is set as well as its Text, so it can be looked up by key
                ' in the tree's Nodes collection.
                Dim rootNode As New TreeNode("淘宝客")
                rootNode.Name = "淘宝客"
                rootNode.Checked = True
                .taobaoSiteCategoryTreeView.Nodes.Add(rootNode)
            End If
            ' These assignments run any handler already attached to them. For example,
            ' CollectionSiteComboBox runs OnSourceIndexChanged here.
            .CollectionSiteComboBox.SelectedIndex = 0
            .taobaoSiteShopLevelComboBox.SelectedIndex = 0
            .websiteProgramComboBox.SelectedIndex = 0
            ' Each item is the dictionary pair itself. With DisplayMember set to "Key", the list
            ' shows template names, and the selected item still carries the ContentTemplate value.
            For Each filter As KeyValuePair(Of String, ApplicationData.ContentTemplate) In AppData.GetContentTemplates()
                .ExistingTemplateComboBox.Items.Add(filter)
            Next
            .ExistingTemplateComboBox.DisplayMember = "Key"
            ' The "默认" entry is guaranteed above, so this check passes. Selecting index 0
            ' therefore runs ShowSelectedContentTemplate during startup.
            If AppData.GetContentTemplates.Count > 0 Then
                .ExistingTemplateComboBox.SelectedIndex = 0
            End If
            ' The same thumbnail-size entries fill both lists, so their indexes line up.
            For Each kvp As KeyValuePair(Of String, ApplicationData.PictureSize) In AppData.GetThumbnailSizes
                .ThumbnailComboBox.Items.Add(kvp)
                ._resizeSchemeListComboBox.Items.Add(kvp)
            Next
            .ThumbnailComboBox.DisplayMember = "Key"
            ._resizeSchemeListComboBox.DisplayMember = "Key"
            If AppData.GetThumbnailSizes.Count > 0 Then
                .ThumbnailComboBox.SelectedIndex = 0
            End If
            ' Only _resizeSchemeListComboBox has a handler attached, so this selection runs
            ' LoadResizeScheme. The ThumbnailComboBox selection just above runs no handler
            ' attached here.
            If AppData.GetThumbnailSizes.Count > 0 Then
                ._resizeSchemeListComboBox.SelectedIndex = 0
            End If
            For Each kvp As KeyValuePair(Of String, ApplicationData.PictureSize) In AppData.GetSmallPictureSizes()
                .ResizeImageComboBox.Items.Add(kvp)
            Next
            .ResizeImageComboBox.DisplayMember = "Key"
            If AppData.GetSmallPictureSizes.Count > 0 Then
                .ResizeImageComboBox.SelectedIndex = 0
            End If
            ' Watermark schemes fill both lists. Selecting index 0 in _watermarkSchemeListComboBox
            ' below runs LoadWatermarkScheme.
            For Each kvp As KeyValuePair(Of String, ApplicationData.Watermark) In AppData.GetWatermarks
                ._watermarkSchemeListComboBox.Items.Add(kvp)
                .ImageWatermarkComboBox.Items.Add(kvp)
            Next
            ._watermarkSchemeListComboBox.DisplayMember = "Key"
            .ImageWatermarkComboBox.DisplayMember = "Key"
            If AppData.GetWatermarks.Count > 0 Then
                ._watermarkSchemeListComboBox.SelectedIndex = 0
            End If
            If AppData.GetWatermarks.Count > 0 Then
                .ImageWatermarkComboBox.SelectedIndex = 0
            End If
            ' Each stored database appears in three lists. When there is at least one, the index-0
            ' selections below run FillConnectionFields, StartBackgroundLoad and OnDomainChanged
            ' in that order. With none, none of the three runs.
            For Each kvp As KeyValuePair(Of String, ApplicationData.DataBaseInfo) In AppData.GetDataBaseInfos
                .myDatabaseComboBox.Items.Add(kvp)
                .DatabaseComboBox.Items.Add(kvp)
                .advancedUploadMyDatabaseComboBox.Items.Add(kvp)
            Next
            .myDatabaseComboBox.DisplayMember = "Key"
            .DatabaseComboBox.DisplayMember = "Key"
            .advancedUploadMyDatabaseComboBox.DisplayMember = "Key"
            If AppData.GetDataBaseInfos.Count > 0 Then
                .myDatabaseComboBox.SelectedIndex = 0
            End If
            If AppData.GetDataBaseInfos.Count > 0 Then
                .DatabaseComboBox.SelectedIndex = 0
            End If
            If AppData.GetDataBaseInfos.Count > 0 Then
                .advancedUploadMyDatabaseComboBox.SelectedIndex = 0
            End If
            .ReviewStatusComboBox.Items.AddRange(New String() {"标题敏感词", "内容敏感词"})

            .ReviewStatusComboBox.SelectedIndex = 0
            ' These column and channel-model lists are not filled here. Only their display
            ' property is set, so pairs added to them later show their keys.
            ._uploadColumnComboBox.DisplayMember = "Key"
            .channelModelComboBox.DisplayMember = "Key"
            .galleryColumnComboBox.DisplayMember = "Key"
            .articleColumnComboBox.DisplayMember = "Key"
            .galleryChannelModelComboBox.DisplayMember = "Key"
            .articleChannelModelComboBox.DisplayMember = "Key"
            ' These three bindings form a loop. Text typed into any of AppKeyTextBox,
            ' shopCollectionAppKeyTextBox or taobaoSiteAppKeyTextBox is carried to the other two. The same holds for the
            ' AppSecretTextBox group below.
            .shopCollectionAppKeyTextBox.DataBindings.Add("Text", .AppKeyTextBox, "Text")
            .taobaoSiteAppKeyTextBox.DataBindings.Add("Text", .shopCollectionAppKeyTextBox, "Text")
            .AppKeyTextBox.DataBindings.Add("Text", .taobaoSiteAppKeyTextBox, "Text")
            .shopCollectionAppSecretTextBox.DataBindings.Add("Text", .AppSecretTextBox, "Text")
            .taobaoSiteAppSecretTextBox.DataBindings.Add("Text", .shopCollectionAppSecretTextBox, "Text")
            .AppSecretTextBox.DataBindings.Add("Text", .taobaoSiteAppSecretTextBox, "Text")

            ' Every file in the config folder is listed by name without its extension. Two files
            ' that differ only in extension give two identical entries, and 辅助词库.ini, which is
            ' read below, is listed too.
            If System.IO.Directory.Exists(Application.StartupPath & "\config\") Then
                Dim files() As String = System.IO.Directory.GetFiles(Application.StartupPath & "\config\", "*.*")
                ' For an empty folder UBound returns -1, so the loop body does not run. The Length
                ' check then skips the selection.
                For i As Integer = 0 To UBound(files)
                    .AddInternalLinkComboBox.Items.Add(Path.GetFileNameWithoutExtension(files(i)))
                Next
                If files.Length > 0 Then
                    .AddInternalLinkComboBox.SelectedIndex = 0
                End If
            End If
            ' The Dic folder fills AddTagComboBox by the same rule as the config folder above.
            If System.IO.Directory.Exists(Application.StartupPath & "\Dic\") Then
                Dim files() As String = System.IO.Directory.GetFiles(Application.StartupPath & "\Dic\", "*.*")
                For i As Integer = 0 To UBound(files)
                    .AddTagComboBox.Items.Add(Path.GetFileNameWithoutExtension(files(i)))
                Next
                If files.Length > 0 Then
                    .AddTagComboBox.SelectedIndex = 0
                End If
            End If
            ' The whole file is placed in the filter text box unchanged. If the file is absent,
            ' the box keeps its designer text.
            If System.IO.File.Exists(Application.StartupPath & "\config\辅助词库.ini") Then
                Dim wordList As String = System.IO.File.ReadAllText(Application.StartupPath & "\config\辅助词库.ini")
                .specialCharacterFilterTextBox.Text = wordList
            End If

            ' A Nothing Tasks collection leaves the grid empty and is not treated as an error.
            If Not Tasks Is Nothing Then
                Dim row As Integer
                For Each kvp As KeyValuePair(Of String, AcquisitionTask) In Tasks
                    Dim task As AcquisitionTask = kvp.Value
                    ' The price column shows "未定位" when the range equals its default value, and
                    ' otherwise shows "X,Y". The page column depends on ApiAcquisition. For an API
                    ' task, page (3,10) shows "翻页" and page (3,5) shows 3. For any other task, a
                    ' default page shows "翻页" and page (2,4) shows "2,4".
                    row = ._taskManagementGridView.Rows.Add(task.GetCaption, task.GetCaseName, task.GetKeyword, IIf(task.GetPriceRange = Nothing, "未定位", task.GetPriceRange.X & "," & task.GetPriceRange.Y), task.GetUrl, IIf(Not task.ApiAcquisition Is Nothing, IIf(task.GetPage.Y = 10, "翻页", task.GetPage.X), IIf(task.GetPage = Nothing, "翻页", task.GetPage.X & "," & task.GetPage.Y)))
                    ' The task object is kept on the row, so row handlers can reach the task
                    ' without looking it up by its caption.
                    ._taskManagementGridView.Rows(row).Tag = task
                Next
            End If

            ' Rows added to the grid can leave the first row selected, so the selection is cleared
            ' and no task appears chosen at startup.
            ._taskManagementGridView.ClearSelection()
            ' This handler is attached only after the grid is filled, unlike the handlers above.
            AddHandler .editTaskButton.Click, AddressOf ShowSelectedTask
            .InitializeItemList()
            .taobaoSiteSortComboBox.SelectedIndex = 0
            .shopCollectionSortComboBox.SelectedIndex = 0
            ' Disposing the control also removes it from its parent's controls.
            .TemporaryControl.Dispose()
        End With
    End Sub

#Region "右上工具栏"
    '//////////////////////////////////////////////////////////////////////////////////
    '上面工具栏切换按钮

    Private Sub OnCollectTaskClick(ByVal sender As Object, ByVal e As EventArgs) Handles CollectTaskButton.Click

        ' ShowOnlyPanel resets every toolbar image, so the highlighted image is set only after
        ' that call.
        ShowOnlyPanel(GetCollectTaskGroup())
        GetCollectTaskButton().Image = GetMainForm().bg_cj


    End Sub
    Private Sub OnViewCollectClick(ByVal sender As Object, ByVal e As EventArgs) Handles ViewCollectButton.Click
        ' This uses the same UserName gate as BuildTaskManageGroup. A positive value opens the
        ' browse panels, and zero or a negative value shows the offer dialog instead.
        If CInt(AppUtilities.UserName) > 0 Then
            If GetViewCollectGroup() Is Nothing Then
                ' The browse panels are built only on first use and then reused.
                BuildBrowserPanels()
            End If
            ShowOnlyPanel(GetViewCollectGroup())

            GetViewCollectButton().Image = GetMainForm().bg_ck

        Else
            If MessageBox.Show("你的授权不支持本服务，是否立即开通授权？", "温馨提示", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.Yes Then
                ' Process.Start hands the URL to the shell, which opens it in the default browser.
                Process.Start("http://www.vendor.example")
            End If
        End If


    End Sub
    ''' <summary>
    ''' Both link buttons share this handler.
    ''' </summary>
    Private Sub OnLinkClick(ByVal sender As Object, ByVal e As EventArgs) Handles OfficialSiteButton.Click, VideoTutorialButton.Click
        ' The clicked button is identified by reference.
        If sender Is GetOfficialSiteButton() Then
            Process.Start("http://www.software-site.example/software")
        ElseIf (sender Is GetVideoTutorialButton()) Then
            Process.Start("http://blog.tutorial.example")
        End If
    End Sub

    Private Sub OnAboutClick(ByVal sender As Object, ByVal e As EventArgs) Handles AboutMenuItem.Click

        GetMainForm().ShowAbout()

    End Sub
    Private Sub OnHelpFileClick(ByVal sender As Object, ByVal e As EventArgs) Handles AboutUsButton.ButtonClick

        ' A directory separator is added only when StartupPath does not already end with one. For
        ' example, D:\Tool gives D:\Tool\taobao.chm, and D:\ gives D:\taobao.chm.
        Dim helpFile As String = Application.StartupPath & IIf(Application.StartupPath.Substring(Application.StartupPath.Length - 1, 1) <> Path.DirectorySeparatorChar, Path.DirectorySeparatorChar, String.Empty) & "taobao.chm"
        ' If the local help file is missing, the user is told and the online help page opens
        ' instead.
        If System.IO.File.Exists(helpFile) Then
            Process.Start(helpFile)
        Else
            MessageBox.Show("教学文件不存在，正在转到官网教学...")
            Process.Start("http://www.vendor.example/dist/")
        End If


    End Sub
    Private Sub OnTaskManageClick(ByVal sender As Object, ByVal e As EventArgs) Handles TaskManageButton.Click

        ' The panel is built once and kept. Later clicks show the same instance with whatever the
        ' user last entered.
        If GetTaskManageGroup() Is Nothing Then
            BuildTaskManageGroup()
        End If

        ShowOnlyPanel(GetTaskManageGroup())
        GetTaskManageButton().Image = GetMainForm().bg_rw


    End Sub

    ''' <summary>
    ''' Every group that has been built is hidden and its button image reset, and only then is the
    ''' requested panel shown. If that panel is one of the three groups, it is hidden and shown
    ''' again in the same call, and passing Nothing throws at Show.
    ''' </summary>
    Public Sub ShowOnlyPanel(ByVal panel As Control)
        If Not GetCollectTaskGroup() Is Nothing Then
            GetCollectTaskGroup().Hide()
            GetCollectTaskButton().Image = GetMainForm().News
        End If
        If Not GetViewCollectGroup() Is Nothing Then
            GetViewCollectGroup().Hide()
            GetViewCollectButton().Image = GetMainForm().library
        End If
        If Not GetTaskManageGroup() Is Nothing Then
            GetTaskManageGroup().Hide()
            GetTaskManageButton().Image = GetMainForm().Cog
        End If
        panel.Show()
    End Sub

#Region "右下角"
    Private Sub OnChangePasswordClick(ByVal sender As Object, ByVal e As EventArgs) Handles ChangePasswordMenuItem.Click
        ' Any exception during setup is caught and dropped. That includes a ServerName with no
        ' tab, which makes the index 1 fail, and then no dialog appears.
        Try
            ' A new dialog is created on every click, so several can be open at once, each
            ' subscribed separately.
            Dim dialog = New 修改密码


            ' ServerName is the account record "account<TAB>password<TAB>server" that Loading sets
            ' and 修改密码.ResetOk rewrites; the password is its second field.
            dialog.CurrentPassword = Split(AppUtilities.ServerName, vbTab)(1)
            ' The dialog gets the main form's client object.
            dialog.Client = GetMainForm().Client
            ' Each opening subscribes this dialog's handlers to the form's result events, until it closes.
            AddHandler GetMainForm().ResetPasswordOk, AddressOf dialog.ResetOk
            AddHandler GetMainForm().ResetPasswordErr, AddressOf dialog.ResetErr
            ' The lambda removes the subscriptions when the dialog closes. Otherwise the form's
            ' events would keep calling closed dialogs and keep them in memory.
            AddHandler dialog.FormClosed, Sub()
                                              RemoveHandler GetMainForm().ResetPasswordOk, AddressOf dialog.ResetOk
                                              RemoveHandler GetMainForm().ResetPasswordErr, AddressOf dialog.ResetErr
                                          End Sub
            ' Show is modeless, so this handler returns at once while the dialog stays open and
            ' waits for the form's result events.
            dialog.Show()
        Catch ex As Exception


        End Try
    End Sub
    Private Sub OnWebsiteClick(ByVal sender As Object, ByVal e As EventArgs) Handles UserManageButton.ButtonClick

        Process.Start("http://www.vendor.example")

    End Sub
#End Region
#End Region

End Module
