Imports System.IO

''' <summary>The collect-task editor of the settings panel: save, show for editing, delete.</summary>
Public Class TaskEditorTests
    Implements IDisposable

    ''' <summary>
    ''' Saved so Dispose can undo the constructor's key.
    ''' </summary>
    Private ReadOnly _configKey As String = AppUtilities.ConfigKey
    ''' <summary>
    ''' Each FillTask call replaces the gateway with a one-shot server; Dispose restores this
    ''' address.
    ''' </summary>
    Private ReadOnly _gateway As String = Runing.TopServerUrl
    ''' <summary>
    ''' Used as each task's data folder; a fresh GUID per instance keeps tests from seeing one
    ''' another's files.
    ''' </summary>
    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), "TaskEditorTests" & Guid.NewGuid().ToString("N"))
    Private _messages As List(Of String)

    ''' <summary>Task files are DES files, which the stand-in's key cannot make.</summary>
    Public Sub New()
        ' Eight characters, the byte length of a DES key.
        AppUtilities.ConfigKey = "TaskKey8"
        ' Every test starts without tasks; the refusal test relies on this when it accepts
        ' Runing.Tasks being Nothing.
        Runing.Tasks = Nothing
        Directory.CreateDirectory(_folder)
    End Sub

    ''' <summary>
    ''' Restores the shared statics in Runing and AppUtilities that other test classes read, then
    ''' removes the folder and everything written under it.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        DismissMessageBoxes()
        CloseWindows()
        Runing.Tasks = Nothing
        Runing.TopServerUrl = _gateway
        AppUtilities.ConfigKey = _configKey
        AppUtilities.ApplicationTitle = String.Empty
        Directory.Delete(_folder, True)
    End Sub

    ''' <summary>
    ''' Fills a task as a user does: a shop-category collection (categories fetched from the open
    ''' platform's gateway on this machine, 男装 checked), its data folder, and publishing through
    ''' an advanced-upload project into the licensed database.
    ''' </summary>
    Private Sub FillTask(ByVal panel As OptionsPanel, ByVal caption As String)
        ' Two categories, 11 and 12, are served; only 12 is checked below, so the saved case name
        ' is 男装.
        Runing.TopServerUrl = ServeOnce(Text.Encoding.UTF8.GetBytes("{""shopcats_list_get_response"":{""shop_cats"":{""shop_cat"":[{""cid"":11,""name"":""女装""},{""cid"":12,""name"":""男装""}]}}}"), "application/json")
        panel.taobaoShopRadioButton.Checked = True
        ' Brings the button's tab forward before the keys are typed; the click itself is a plain
        ' PerformClick.
        ShowItsTab(panel.taobaoShopGetCategoryButton)
        panel.shopCollectionAppKeyTextBox.Text = "appkey"
        panel.shopCollectionAppSecretTextBox.Text = "secret"
        ' The fetch reads the address just set, which answers only once, so each FillTask call
        ' must set up its own server.
        panel.taobaoShopGetCategoryButton.PerformClick()
        panel.shopCategoryTreeView.Nodes("12").Checked = True
        ' The 任务名称 box beside 保存任务.
        panel._taskNameTextBox.Text = caption
        panel.dataSaveTextBox.Text = _folder
        panel.tableNameTextBox.Text = "goods"
        ' A fresh project each time, so rules stored by one test never show up in another.
        panel.pendingImportDataTreeView.Tag = NewProject()
        panel.enableAdvancedUploadCheckBox.Checked = True
        ' Index 0 selects the first database, which the database-list test shows to be 测试库.
        panel.advancedUploadMyDatabaseComboBox.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' An advanced-upload project. Its tree hangs the list fields under the field named 列表及颜色,
    ''' a name the stand-in hides: the project is given that field as a loaded project has it.
    ''' </summary>
    Private Shared Function NewProject() As Runing.SourceCatalog
        Dim project As New Runing.SourceCatalog("方案甲")
        ' Key and both names are the same string, as the label tree looks the field up by it.
        project.PrimaryFields.Add("列表及颜色", New Runing.SourceCatalog.CatalogField("列表及颜色", "列表及颜色", Runing.SourceCatalog.ValueKind.Text, project, False))
        Return project
    End Function

    ''' <summary>The panel with 启用高级上传 ticked on a project, whose label tree it builds.</summary>
    Private Function OpenProject() As OptionsPanel
        Dim panel As OptionsPanel = OpenPanelOnTheTestDatabase(_messages)
        panel.pendingImportDataTreeView.Tag = NewProject()
        panel.enableAdvancedUploadCheckBox.Checked = True
        ' The trees of the rules look the system labels' root up by a name the stand-in hides.
        panel.pendingImportDataTreeView.Nodes("系统标签").Name = StringTable.GetString(305089435)
        Return panel
    End Function

    Private Shared Function GridCaptions(ByVal grid As DataGridView) As String()
        ' Every row's Tag must be an AcquisitionTask, or the CType throws; the captions come back
        ' in grid order.
        Return grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CType(r.Tag, Runing.AcquisitionTask).GetCaption()).ToArray()
    End Function

    ''' <summary>
    ''' The task file itself is not written under the stand-in: the file's XML declaration takes its
    ''' version from the string table, and XmlDocument refuses the digits.
    ''' </summary>
    <Fact>
    Public Sub SavingAddsTheTaskToTheTasksAndBothGridsAndSavingItsCaptionAgainReplacesIt()
        Dim panel As OptionsPanel = OpenPanelOnTheTestDatabase(_messages)
        FillTask(panel, "任务甲")
        ClickOnItsTab(panel._saveTaskButton)
        ' Tasks are keyed by caption.
        Dim task As Runing.AcquisitionTask = Runing.Tasks("任务甲")
        Assert.Equal(StringTable.GetString(305102658), task.GetWebsite())
        Assert.Equal("男装", task.GetCaseName())
        ' The checked node's cid, "12", is stored under a string-table key.
        Assert.Equal("12", task.ApiShopAcquisition(StringTable.GetString(305095297)))
        Assert.Equal(_folder, task.GetDataLocation())
        ' Both lists, the main window's task grid and the panel's management grid, must show the
        ' one task.
        Assert.Equal({"任务甲"}, GridCaptions(Runing.GetTaskListGrid()))
        Assert.Equal({"任务甲"}, GridCaptions(panel._taskManagementGridView))

        ' A run has finished some items; the task is saved again with another folder.
        task.GetCompleteResultIds().Add("101")
        panel.dataSaveTextBox.Text = Path.Combine(_folder, "新")
        ClickOnItsTab(panel._saveTaskButton)
        Dim replaced As Runing.AcquisitionTask = Runing.Tasks("任务甲")
        ' Saving under the same caption replaces the entry instead of adding a second one.
        Assert.Equal(1, Runing.Tasks.Count)
        Assert.Equal(Path.Combine(_folder, "新"), replaced.GetDataLocation())
        ' The replacement keeps the completed id "101" from the task it replaced.
        Assert.Equal({"101"}, replaced.GetCompleteResultIds())
        Assert.Equal({"任务甲"}, GridCaptions(Runing.GetTaskListGrid()))
        Assert.Equal({"任务甲"}, GridCaptions(panel._taskManagementGridView))
    End Sub

    ''' <summary>
    ''' Under the stand-in the showing stops at the upload rules' "a-b" ranges (their separator is
    ''' hidden), so only the fields shown before them are checked.
    ''' </summary>
    <Fact>
    Public Sub ShowingASelectedTaskPutsItsValuesBackInThePanel()
        Dim panel As OptionsPanel = OpenPanelOnTheTestDatabase(_messages)
        FillTask(panel, "任务乙")
        ' Each value set here is cleared or flipped below, so the values shown after picking the
        ' task can only come from the saved task.
        panel.shopCumulativePromotionCheckBox.Checked = True
        panel.shopCumulativePromotionLowerNumericUpDown.Value = 5
        panel.shopCumulativePromotionUpperNumericUpDown.Value = 50
        panel.downloadImagesCheckBox.Checked = True
        panel.imageSaveTextBox.Text = "pics"
        panel.scheduledCollectionCheckBox.Checked = True
        panel.specifiedTimesListBox.Items.Add("08:30")
        panel.DailyRepeatCheckBox.Checked = True
        ClickOnItsTab(panel._saveTaskButton)
        Assert.True(Runing.Tasks.ContainsKey("任务乙"))

        ' The user changes the fields, then picks the task again.
        panel.dataSaveTextBox.Text = String.Empty
        panel.shopCumulativePromotionCheckBox.Checked = False
        panel.shopCumulativePromotionLowerNumericUpDown.Value = 0
        panel.shopCumulativePromotionUpperNumericUpDown.Value = 0
        panel.downloadImagesCheckBox.Checked = False
        panel.imageSaveTextBox.Text = String.Empty
        panel.scheduledCollectionCheckBox.Checked = False
        panel.specifiedTimesListBox.Items.Clear()
        panel.DailyRepeatCheckBox.Checked = False
        ' Moves the source radio away from the shop option, so the check that the shop radio is
        ' selected again proves the editor restores it.
        panel.taobaoOffSiteRadioButton.Checked = True
        ShowItsTab(panel._taskManagementGridView)
        ' Row 0 is the only task, the one just saved.
        panel._taskManagementGridView.CurrentCell = panel._taskManagementGridView.Rows(0).Cells(0)
        ClickOnItsTab(panel.editTaskButton)

        Assert.True(panel.taobaoShopRadioButton.Checked)
        Assert.True(panel.shopCumulativePromotionCheckBox.Checked)
        Assert.Equal(5D, panel.shopCumulativePromotionLowerNumericUpDown.Value)
        Assert.Equal(50D, panel.shopCumulativePromotionUpperNumericUpDown.Value)
        Assert.Equal(_folder, panel.dataSaveTextBox.Text)
        Assert.True(panel.downloadImagesCheckBox.Checked)
        Assert.Equal("pics", panel.imageSaveTextBox.Text)
        Assert.True(panel.scheduledCollectionCheckBox.Checked)
        ' The time typed as "08:30" comes back with seconds, as "08:30:00".
        Assert.Equal({"08:30:00"}, panel.specifiedTimesListBox.Items.Cast(Of Object)().Select(Function(i) i.ToString()))
        Assert.True(panel.DailyRepeatCheckBox.Checked)
        ' The table name was never cleared, but it must still show the saved value.
        Assert.Equal("goods", panel.tableNameTextBox.Text)
    End Sub

    <Fact>
    Public Sub ATaskMissingARequiredFieldOrOnAnUnlicensedDatabaseIsRefusedAndNotSaved()
        Dim panel As OptionsPanel = OpenPanelOnTheTestDatabase(_messages)
        FillTask(panel, "任务丁")
        ' Kept so the last refusal can put the application title back.
        Dim licence As String = AppUtilities.ApplicationTitle
        ' Breaks one field, saves, and expects exactly one message and no task; it then mends the
        ' field, so each refusal is caused by that field alone.
        Dim refused = Sub(breakIt As Action, mendIt As Action)
                          breakIt()
                          _messages.Clear()
                          ClickOnItsTab(panel._saveTaskButton)
                          Assert.True(PumpUntil(Function() _messages.Count = 1))
                          Assert.True(Runing.Tasks Is Nothing OrElse Runing.Tasks.Count = 0)
                          mendIt()
                      End Sub
        ' A name of only a space counts as missing.
        refused(Sub() panel._taskNameTextBox.Text = " ", Sub() panel._taskNameTextBox.Text = "任务丁")
        refused(Sub() panel.dataSaveTextBox.Text = String.Empty, Sub() panel.dataSaveTextBox.Text = _folder)
        refused(Sub() panel.tableNameTextBox.Text = String.Empty, Sub() panel.tableNameTextBox.Text = "goods")
        refused(Sub() panel.shopCategoryTreeView.Nodes("12").Checked = False, Sub() panel.shopCategoryTreeView.Nodes("12").Checked = True)
        ' Images are ticked, but FillTask types no image folder.
        refused(Sub() panel.downloadImagesCheckBox.Checked = True, Sub() panel.downloadImagesCheckBox.Checked = False)
        ' Scheduling is ticked with no times listed.
        refused(Sub() panel.scheduledCollectionCheckBox.Checked = True, Sub() panel.scheduledCollectionCheckBox.Checked = False)
        ' An empty application title makes the chosen database unlicensed.
        refused(Sub() AppUtilities.ApplicationTitle = String.Empty, Sub() AppUtilities.ApplicationTitle = licence)

        ' With every field mended the same save succeeds, so each refusal above came from its own
        ' break.
        ClickOnItsTab(panel._saveTaskButton)
        Assert.True(Runing.Tasks.ContainsKey("任务丁"))
    End Sub

    <Fact>
    Public Sub DeletingTheSelectedTaskRemovesItAndItsFiles()
        Dim panel As OptionsPanel = OpenPanelOnTheTestDatabase(_messages)
        FillTask(panel, "任务丙")
        ClickOnItsTab(panel._saveTaskButton)
        ' The file the save writes (which the stand-in keeps from being written), and the list of
        ' the items its runs finished beside it.
        Dim taskFile As String = Path.Combine(_folder, "任务丙.task")
        ' The completed-items file is named after the caption plus a string-table suffix, in the
        ' same folder.
        Dim doneFile As String = Path.Combine(_folder, "任务丙" & StringTable.GetString(305093687))
        File.WriteAllText(taskFile, "task")
        File.WriteAllText(doneFile, "101")
        ' Points the task at the file just written, so the delete has a file to remove.
        Runing.Tasks("任务丙").SetTaskFileName(taskFile)

        ShowItsTab(panel._taskManagementGridView)
        panel._taskManagementGridView.CurrentCell = panel._taskManagementGridView.Rows(0).Cells(0)
        ' Answers the confirmation box with OK, so the delete goes ahead.
        _messages = DismissMessageBoxes("OK")
        ClickOnItsTab(panel.deleteTaskButton)
        Assert.True(PumpUntil(Function() Not Runing.Tasks.ContainsKey("任务丙")), String.Join("|", _messages))
        Assert.Empty(Runing.GetTaskListGrid().Rows)
        Assert.Empty(panel._taskManagementGridView.Rows)
        ' Both the task file and the completed-items list beside it must be gone.
        Assert.False(File.Exists(taskFile))
        Assert.False(File.Exists(doneFile))
    End Sub

    <Fact>
    Public Sub TheDatabaseListsShowTheProfileNamesAndDeletingRemovesTheChosenProfile()
        Dim panel As OptionsPanel = OpenPanelOnTheTestDatabase(_messages)
        ' Both combo boxes show the profile's name.
        Assert.Equal("测试库", panel.myDatabaseComboBox.Text)
        Assert.Equal("测试库", panel.advancedUploadMyDatabaseComboBox.Text)
        _messages = DismissMessageBoxes("OK")
        ClickOnItsTab(panel.deleteDatabaseInfoButton)
        Assert.True(PumpUntil(Function() Not Runing.AppData.GetDataBaseInfos().ContainsKey("测试库")))
        ' The list is empty after the delete, so the test profile was its only entry.
        Assert.Empty(panel.myDatabaseComboBox.Items)
    End Sub

    <Fact>
    Public Sub AnAdvancedUploadProjectSavedAndOpenedAgainKeepsItsDatabase()
        Dim panel As OptionsPanel = OpenPanelOnTheTestDatabase(_messages)
        ' A GUID in the name keeps the project file from colliding with an existing one.
        Dim project As New Runing.SourceCatalog("方案" & Guid.NewGuid().ToString("N"))
        panel.pendingImportDataTreeView.Tag = project
        panel.advancedUploadSchemeNameTextBox.Text = project.TemplateName
        ClickOnItsTab(panel.advancedUploadSaveButton)
        ' The saved file's path: the startup folder, a string-table part, the project name, then a
        ' string-table suffix.
        Dim projectFile As String = Application.StartupPath & StringTable.GetString(305089906) & project.TemplateName & StringTable.GetString(305089860)
        Try
            ' Clears the selection, so only the load can set it back.
            panel.advancedUploadMyDatabaseComboBox.SelectedIndex = -1
            ' What 打开 does with the file the dialog gives it.
            GetType(Runing).GetMethod("LoadProject", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, {projectFile})
        Finally
            ' Deleted even if the load throws.
            File.Delete(projectFile)
        End Try
        Assert.Equal("测试库", panel.advancedUploadMyDatabaseComboBox.Text)
    End Sub

    <Fact>
    Public Sub TheKeysTypedFor淘宝店铺采集AreTheKeysTheTaskIsSavedWith()
        Dim panel As OptionsPanel = OpenPanelOnTheTestDatabase(_messages)
        FillTask(panel, "任务戊")
        ' 上传设置 ▸ 链接转换 ▸ API转换, whose key boxes follow the shop's.
        panel.UploadApiConversionRadioButton.Checked = True
        ClickOnItsTab(panel._saveTaskButton)
        Dim rules As Runing.UpRules = Runing.Tasks("任务戊").GetUploadRules()
        ' The rules store exactly the key and secret typed for the shop collection.
        Assert.Equal({"appkey", "secret"}, {rules.GetAppKey(), rules.GetAppSecret()})
    End Sub

    <Fact>
    Public Sub ATaskSavedInTheEditorRunsFromTheCollectionPanelToItsPicturesAndResultFile()
        Dim panel As OptionsPanel = OpenPanelOnTheTestDatabase(_messages)
        FillTask(panel, "任务庚")
        Dim pictures As String = Path.Combine(_folder, "pics")
        panel.downloadImagesCheckBox.Checked = True
        panel.imageSaveTextBox.Text = pictures
        ClickOnItsTab(panel._saveTaskButton)
        ' The site and search that the stand-in hides, as an API task of the open platform has them.
        Dim task As Runing.AcquisitionTask = Runing.Tasks("任务庚")
        task.SetWebsite("商品信息JS")
        ' Category 16 becomes the search; the served response below does not depend on it.
        task.ApiAcquisition = New Dictionary(Of String, String) From {{"cid", "16"}}
        task.SetPage(New Drawing.Point(1, 1))
        ' The run's licence check joins address and database with "/", the editor's with a hidden separator.
        AppUtilities.ApplicationTitle &= ",127.0.0.1/taoke"
        Dim png As New MemoryStream
        ' A blank 40 by 20 bitmap encoded as PNG; its bytes are served once.
        Call New Drawing.Bitmap(40, 20).Save(png, Drawing.Imaging.ImageFormat.Png)
        ' The served address with a file name appended, so the picture URL ends in .png.
        Dim picture As String = ServeOnce(png.ToArray(), "image/png") & "1.png"
        ' One item whose pic_url points at the picture server, so the run downloads exactly one
        ' picture.
        Runing.TopServerUrl = ServeOnce(Text.Encoding.UTF8.GetBytes("{""taobaoke_items_get_response"":{""taobaoke_items"":{""taobaoke_item"":[" &
            "{""num_iid"":111,""title"":""连衣裙"",""nick"":""小店"",""price"":""99.50"",""pic_url"":""" & picture & """,""click_url"":""http://s.click.example/1""}]}}}"), "application/json")
        ' 查重 off: the records are exported, not published.
        Runing.GetUploadAfterCollectCheckBox().Checked = False
        ' Joins the task log, so a timeout shows how far the run got.
        Dim log = Function() String.Join("|", Runing.GetTaskLogListBox().Items.Cast(Of String)())
        Dim project As Runing.SourceCatalog = panel.pendingImportDataTreeView.Tag
        ' Writes the project file, which the Finally block deletes using the same path formula as
        ' the save test.
        project.Save()
        Try
            Runing.GetCollectTaskButton().PerformClick()
            Runing.GetStartCollectButton().PerformClick()
            ' Exactly one file anywhere under the picture folder: the single served picture.
            Assert.True(PumpUntil(Function() Directory.Exists(pictures) AndAlso Directory.GetFiles(pictures, "*", SearchOption.AllDirectories).Length = 1), log())
            ' GetFiles is not recursive, so this waits for a file in the data folder itself, not
            ' in the picture subfolder.
            Assert.True(PumpUntil(Function() Directory.GetFiles(_folder).Length > 0), log())
            ' Under a folder named by the date.
            Assert.Equal(Path.Combine(pictures, Format(Date.Now, "yyyyMM")), Path.GetDirectoryName(Directory.GetFiles(pictures, "*", SearchOption.AllDirectories)(0)))
        Finally
            Runing.GetUploadAfterCollectCheckBox().Checked = True
            File.Delete(Application.StartupPath & StringTable.GetString(305089906) & project.TemplateName & StringTable.GetString(305089860))
        End Try
    End Sub

    <Fact>
    Public Sub SavingARuleStoresTheFieldTypedIn字段()
        Dim panel As OptionsPanel = OpenProject()
        Dim project As Runing.SourceCatalog = panel.pendingImportDataTreeView.Tag
        Dim titleKey As String = StringTable.GetString(305086982)
        panel.EntryNameTextBox.Text = "goods"
        panel.advancedUploadFieldTextBox.Text = "title"
        ' The value names the system-label root, then ".", then the title field's key, as the
        ' rule's source.
        panel.ValueTextBox.Text = StringTable.GetString(305089435) & "." & titleKey
        ClickOnItsTab(panel.saveRuleButton)
        Dim stored As Runing.SourceCatalog.CatalogField.FieldOption = project.PrimaryFields(titleKey).Options.Last()
        ' The stored option pairs the entry name with the field typed in 字段.
        Assert.Equal({"goods", "title"}, {stored.Key, stored.Text})
    End Sub

    <Fact>
    Public Sub AFieldDroppedOnAColumnOf我的数据库IsStoredForThatColumn()
        Dim panel As OptionsPanel = OpenProject()
        Dim project As Runing.SourceCatalog = panel.pendingImportDataTreeView.Tag
        Dim titleKey As String = StringTable.GetString(305086982)
        ' 我的数据库 as 获取表 and 获取字段 fill it.
        Dim tree As TreeView = panel.myDatabaseTreeView
        ' A table node "goods" with one column node "title"; name and text are equal, as the fill
        ' gives them.
        Dim column As TreeNode = tree.Nodes.Add("goods", "goods").Nodes.Add("title", "title")
        ShowItsTab(tree)
        tree.ExpandAll()
        ' The nodes are laid out only once shown and expanded, and the drop point below uses the
        ' column's Bounds.
        Application.DoEvents()
        ' The label dragged from 待导入数据: a primary field under its category node.
        Dim label As TreeNode = New TreeNode(StringTable.GetString(305089435)) With {.Name = StringTable.GetString(305089435)}.Nodes.Add(titleKey, titleKey)
        ' Two pixels inside the column node, converted to screen coordinates, since DragEventArgs
        ' carries its X and Y in screen coordinates.
        Dim at As Drawing.Point = tree.PointToScreen(New Drawing.Point(column.Bounds.X + 2, column.Bounds.Y + 2))
        ' The payload is an Object array of the label node and its key, stored under the array
        ' type's full name; key state 0, all effects allowed, Move chosen.
        Dim drop As New DragEventArgs(New DataObject(GetType(Object()).FullName, New Object() {label, titleKey}), 0, at.X, at.Y, DragDropEffects.All, DragDropEffects.Move)
        ' Calls the protected OnDragDrop, which raises the tree's DragDrop event as a real drop
        ' would.
        GetType(Control).GetMethod("OnDragDrop", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(tree, {drop})
        Dim stored As Runing.SourceCatalog.CatalogField.FieldOption = project.PrimaryFields(titleKey).Options.Last()
        Assert.Equal({"goods", "title"}, {stored.Key, stored.Text})
    End Sub

    <Fact>
    Public Sub ANewTagIsAddedUnder运营商标签AndShownAgainWithItsKindAndSource()
        Dim panel As OptionsPanel = OpenProject()
        panel.advancedUploadDataNameTextBox.Text = "尺码"
        panel.advancedUploadNumberRadioButton.Checked = True
        panel.advancedUploadCustomRadioButton.Checked = True
        ' Adds the tag with the number kind and custom source chosen above.
        ClickOnItsTab(panel.advancedUploadAddButton)
        Dim tags As TreeNode = panel.pendingImportDataTreeView.Nodes("运营商标签")
        Assert.NotNull(tags.Nodes("尺码"))
        ' Flips both choices, so they can only return by being read back from the tag.
        panel.advancedUploadCharacterRadioButton.Checked = True
        panel.advancedUploadDatabaseRadioButton.Checked = True
        ' Selecting the parent first makes selecting the tag a real change of selection.
        panel.pendingImportDataTreeView.SelectedNode = tags
        panel.pendingImportDataTreeView.SelectedNode = tags.Nodes("尺码")
        ' Showing the tag again puts back its number kind and custom source.
        Assert.Equal({True, True}, {panel.advancedUploadNumberRadioButton.Checked, panel.advancedUploadCustomRadioButton.Checked})
    End Sub
End Class
