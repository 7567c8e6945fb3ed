' Handles the task-management screen: it fills the list of collection times, keeps the task grid's
' check boxes in step with each row's AcquisitionTask, and shows status and progress on the main
' form. It also starts catalog loads on worker threads and points the four category list boxes at
' the handlers for the chosen source. Each catalog field (TaobaoBrandCatalog, HomePageCatalog,
' PageCatalog, TmallBrandCatalog) doubles as a loaded flag: Nothing means not loaded yet. The
' scraping loaders run off the UI thread and reach the form only through Invoke or BeginInvoke
' with UpdateProgress or a populate routine. A source's handlers must be rebound before its lists
' are filled.
Imports System.Text.RegularExpressions
Imports System.Text

Partial Public Module Runing

    ''' <summary>
    ''' Acts on whichever of the four radio buttons is checked. Errors in every branch end in the
    ''' shared Catch, which reports them on the form.
    ''' </summary>
    Private Sub GenerateTimeSlots(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If GetTaskManageGroup().minuteRadioButton.Checked Then
                Dim minutes As Integer = CInt(GetTaskManageGroup().scheduledCollectionNumericUpDown.Value)
                ' "/" is floating division and CInt rounds to the nearest integer, so the loop
                ' below adds slotCount + 1 times. Example: 30 minutes gives 1440/30 - 1 = 47, so
                ' 48 entries spaced 30 minutes apart. With 7 minutes, 204.71 rounds to 205, giving
                ' 206 entries. A value of 0 gives infinity, which CInt rejects with an
                ' OverflowException that the Catch reports.
                Dim slotCount As Integer = CInt(1440 / minutes - 1)
                Dim slotTime As DateTime = DateTime.Parse(StringTable.GetString(305080733))
                ' The generated series replaces the list rather than adding to it.
                GetTaskManageGroup().specifiedTimesListBox.Items.Clear()
                For index As Integer = 0 To slotCount
                    GetTaskManageGroup().specifiedTimesListBox.Items.Add(Format(slotTime, StringTable.GetString(305088732)))
                    slotTime = slotTime.AddMinutes(minutes)
                Next
            ElseIf GetTaskManageGroup().hourRadioButton.Checked Then
                Dim hours As Integer = CInt(GetTaskManageGroup().scheduledCollectionNumericUpDown.Value)
                ' Same count rule in hours. Example: 5 hours gives 24/5 - 1 = 3.8, which rounds to
                ' 4, so 5 entries five hours apart. A value of 0 overflows and is reported by the
                ' Catch.
                Dim slotCount As Integer = CInt(24 / hours - 1)
                Dim slotTime As DateTime = DateTime.Parse(StringTable.GetString(305080733))
                GetTaskManageGroup().specifiedTimesListBox.Items.Clear()
                For index As Integer = 0 To slotCount
                    GetTaskManageGroup().specifiedTimesListBox.Items.Add(Format(slotTime, StringTable.GetString(305088732)))
                    slotTime = slotTime.AddHours(hours)
                Next
            ElseIf GetTaskManageGroup().SpecifiedTimeRadioButton.Checked Then
                ' Appends without clearing, so the same time can be added more than once.
                GetTaskManageGroup().specifiedTimesListBox.Items.Add(Format(GetTaskManageGroup().specifiedTimePicker.Value, StringTable.GetString(305088732)))
            ElseIf GetTaskManageGroup().addTimeToSelectedRadioButton.Checked Then
                If GetTaskManageGroup().specifiedTimesListBox.SelectedIndices.Count > 0 Then
                    ' The selected indices are copied into a fixed array first, so the loop below
                    ' works on a snapshot while items are being replaced.
                    Dim selected(GetTaskManageGroup().specifiedTimesListBox.SelectedIndices.Count - 1) As Integer
                    For i As Integer = 0 To GetTaskManageGroup().specifiedTimesListBox.SelectedIndices.Count - 1
                        selected(i) = GetTaskManageGroup().specifiedTimesListBox.SelectedIndices(i)
                    Next
                    For j As Integer = 0 To UBound(selected)
                        ' The item's text is parsed back into a DateTime. Text that does not parse
                        ' throws a FormatException, which the Catch reports.
                        Dim itemTime As DateTime = DateTime.Parse(GetTaskManageGroup().specifiedTimesListBox.Items(selected(j)).ToString())
                        ' Adds the picker's time of day to the item in place. Example: an item at
                        ' 08:00 plus a picker at 01:30 becomes 09:30. A sum past midnight rolls
                        ' into the next day, and the display format decides whether that shows.
                        GetTaskManageGroup().specifiedTimesListBox.Items(selected(j)) = Format(itemTime.Add(GetTaskManageGroup().specifiedTimePicker.Value.TimeOfDay), StringTable.GetString(305088732))
                    Next
                Else
                    ' With nothing selected the user is told so and the list is left unchanged.
                    MessageBox.Show(StringTable.GetString(305080684))
                    Return
                End If
            End If
        Catch ex As Exception
            ' The exception message is placed between two string-table texts and sent to the form.
            SendToForm(StringTable.GetString(305101337) & ex.Message & StringTable.GetString(305080693))
        End Try
    End Sub

    ''' <summary>
    ''' A click on column 0 with RowIndex below zero is a click on that column's header. It flips
    ''' the shared _allRowsChecked flag and writes the result to every row. The new state comes from
    ''' the flag's last value, not from the rows, so after single rows have been changed by hand,
    ''' all rows are forced to the flag's new value.
    ''' </summary>
    Private Sub ToggleAllRows(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles TaskListGrid.CellClick
        If e.ColumnIndex = 0 AndAlso e.RowIndex < 0 Then
            _allRowsChecked = Not _allRowsChecked
            ' Guarded because the grid may have no current row.
            If GetTaskListGrid().CurrentRow IsNot Nothing Then
                GetTaskListGrid().CurrentRow.Cells(1).Selected = True
            End If
            For row As Integer = 0 To GetTaskListGrid().Rows.Count - 1
                GetTaskListGrid().Rows(row).Cells(StringTable.GetString(305102063)).Value = _allRowsChecked
                ' Every row's Tag must hold an AcquisitionTask. The execute state is kept there as
                ' well as in the check-box cell.
                CType(GetTaskListGrid().Rows(row).Tag, AcquisitionTask).SetExecute(_allRowsChecked)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Handles a click on a check box in a data row and copies its state to that row's
    ''' AcquisitionTask.
    ''' </summary>
    Private Sub SyncRowCheckState(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles TaskListGrid.CellContentClick
        If e.ColumnIndex = 0 AndAlso e.RowIndex >= 0 Then
            ' EditedFormattedValue is read because a check-box cell's Value is not committed until
            ' editing ends, while the edited value already shows the state after this click.
            Dim isChecked As Boolean = CBool(GetTaskListGrid().Rows(e.RowIndex).Cells(StringTable.GetString(305102063)).EditedFormattedValue)
            CType(GetTaskListGrid().Rows(e.RowIndex).Tag, AcquisitionTask).SetExecute(isChecked)
        End If
    End Sub

    ''' <summary>
    ''' Runs on the UI thread through a ProgressCallback delegate, which the worker-thread loaders
    ''' pass to Invoke or BeginInvoke. Passing -1 for value or maximum leaves that setting
    ''' unchanged.
    ''' </summary>
    Private Sub UpdateProgress(ByVal visible As Boolean, ByVal text As String, ByVal showProgress As Boolean, ByVal value As Integer, ByVal maximum As Integer)
        GetMainForm().LoadingLabel.Visible = visible
        GetMainForm().Progress.Visible = showProgress
        GetMainForm().StateText.Text = text
        If value >= 0 Then
            ' Value is applied before Maximum, so a value passed here must fit the maximum the bar
            ' already has.
            GetMainForm().Progress.Value = value
        End If
        If maximum > 0 Then
            GetMainForm().Progress.Maximum = maximum
        End If
    End Sub

#Region "线程开始按钮事件"

    Private Sub OnOptionCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UploadAfterCollectCheckBox.CheckedChanged
        ' Mirrors the check box into OptionEnabled on every change.
        OptionEnabled = GetUploadAfterCollectCheckBox().Checked
    End Sub

    ''' <summary>
    ''' Selected index 0, 1 or 2 picks the source. A worker thread starts only while that source's
    ''' catalog is Nothing, and the combo box and confirm button are disabled during the load so the
    ''' source cannot change mid-load. These are default foreground threads, so a running load keeps
    ''' the process alive until it ends.
    ''' </summary>
    Private Sub StartSelectedLoad(ByVal sender As Object, ByVal e As System.EventArgs)
        Select Case GetTaskManageGroup().CollectionSiteComboBox.SelectedIndex
            Case 0
                If TaobaoBrandCatalog Is Nothing Then
                    GetTaskManageGroup().CollectionSiteComboBox.Enabled = False
                    GetTaskManageGroup().来源确认.Enabled = False
                    ' LoadTaobaoBrandCatalog assigns its catalog before making any request. A
                    ' second call during that load therefore sees a non-Nothing catalog and does
                    ' not start another thread.
                    Dim t As New System.Threading.Thread(AddressOf LoadTaobaoBrandCatalog)
                    t.Start()
                End If
            Case 1
                If HomePageCatalog Is Nothing Then
                    GetTaskManageGroup().CollectionSiteComboBox.Enabled = False
                    GetTaskManageGroup().来源确认.Enabled = False
                    Dim t As New System.Threading.Thread(AddressOf LoadHomePageCatalog)
                    t.Start()
                End If
            Case 2
                If PageCatalog Is Nothing Then
                    GetTaskManageGroup().CollectionSiteComboBox.Enabled = False
                    GetTaskManageGroup().来源确认.Enabled = False
                    Dim t As New System.Threading.Thread(AddressOf LoadCatalogPage)
                    t.Start()
                End If
        End Select
        ' Disabled in every case, including when the catalog is already loaded or nothing is
        ' selected.
        GetTaskManageGroup().添加采集列表.Enabled = False
    End Sub

#End Region

#Region "分类下拉框选中事件"

    Private Sub OnSourceIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The index is -1 when the box has no selection, and then nothing is
        ' rebound.
        Dim index As Integer = CType(sender, ComboBox).SelectedIndex
        If index >= 0 Then
            ' Handlers are rebound before the lists are filled, so the fill triggers only the
            ' chosen source's handlers.
            RebindSelectionHandlers(index)
            Select Case index
                Case 0
                    ' While a source is not loaded, its four level lists are disabled and 添加采集列表
                    ' is enabled. Once loaded, the button is disabled and the lists are filled
                    ' from the cached catalog. Cases 1 and 2 follow the same pattern.
                    If TaobaoBrandCatalog Is Nothing Then
                        GetTaskManageGroup().collectionLevel1CategoryListBox.Enabled = False
                        GetTaskManageGroup().collectionLevel2CategoryListBox.Enabled = False
                        GetTaskManageGroup().collectionLevel3CategoryListBox.Enabled = False
                        GetTaskManageGroup().collectionLevel4CategoryListBox.Enabled = False
                        GetTaskManageGroup().添加采集列表.Enabled = True
                    Else
                        GetTaskManageGroup().添加采集列表.Enabled = False
                        PopulateTaobaoBrandRoots()
                    End If
                Case 1
                    If HomePageCatalog Is Nothing Then
                        GetTaskManageGroup().collectionLevel1CategoryListBox.Enabled = False
                        GetTaskManageGroup().collectionLevel2CategoryListBox.Enabled = False
                        GetTaskManageGroup().collectionLevel3CategoryListBox.Enabled = False
                        GetTaskManageGroup().collectionLevel4CategoryListBox.Enabled = False
                        GetTaskManageGroup().添加采集列表.Enabled = True
                    Else
                        GetTaskManageGroup().添加采集列表.Enabled = False
                        FillHomePageCategoryList(False)
                    End If
                Case 2
                    If PageCatalog Is Nothing Then
                        GetTaskManageGroup().collectionLevel1CategoryListBox.Enabled = False
                        GetTaskManageGroup().collectionLevel2CategoryListBox.Enabled = False
                        GetTaskManageGroup().collectionLevel3CategoryListBox.Enabled = False
                        GetTaskManageGroup().collectionLevel4CategoryListBox.Enabled = False
                        GetTaskManageGroup().添加采集列表.Enabled = True
                    Else
                        GetTaskManageGroup().添加采集列表.Enabled = False
                        FillCategoryList(False)
                    End If
            End Select
        End If
    End Sub

#End Region

#Region "分类下拉框指定事件"

    ''' <summary>
    ''' All twelve handlers are detached first. RemoveHandler on a delegate that is not attached
    ''' does nothing and raises no error. Without this step, switching sources would leave the old
    ''' source's handlers attached, and choosing the same source twice would make each handler run
    ''' twice. An index outside 0 to 2 leaves the lists with no handlers.
    ''' </summary>
    Private Sub RebindSelectionHandlers(ByVal index As Integer)
        With GetTaskManageGroup()
            RemoveHandler .collectionLevel1CategoryListBox.SelectedIndexChanged, AddressOf OnTaobaoBrandFirstChanged
            RemoveHandler .collectionLevel2CategoryListBox.SelectedIndexChanged, AddressOf OnTaobaoBrandSecondChanged
            RemoveHandler .collectionLevel3CategoryListBox.SelectedIndexChanged, AddressOf OnTaobaoBrandThirdChanged
            RemoveHandler .collectionLevel4CategoryListBox.SelectedIndexChanged, AddressOf ShowTaobaoBrandLeafText
            RemoveHandler .collectionLevel1CategoryListBox.SelectedIndexChanged, AddressOf OnHomePageFirstChanged
            RemoveHandler .collectionLevel2CategoryListBox.SelectedIndexChanged, AddressOf OnHomePageSecondChanged
            RemoveHandler .collectionLevel3CategoryListBox.SelectedIndexChanged, AddressOf OnHomePageThirdChanged
            RemoveHandler .collectionLevel4CategoryListBox.SelectedIndexChanged, AddressOf ShowHomePageLeafText
            RemoveHandler .collectionLevel1CategoryListBox.SelectedIndexChanged, AddressOf OnCategorySelected
            RemoveHandler .collectionLevel2CategoryListBox.SelectedIndexChanged, AddressOf OnSubcategorySelected
            RemoveHandler .collectionLevel3CategoryListBox.SelectedIndexChanged, AddressOf OnGroupSelected
            RemoveHandler .collectionLevel4CategoryListBox.SelectedIndexChanged, AddressOf OnEntrySelected
            Select Case index
                Case 0
                    AddHandler .collectionLevel1CategoryListBox.SelectedIndexChanged, AddressOf OnTaobaoBrandFirstChanged
                    AddHandler .collectionLevel2CategoryListBox.SelectedIndexChanged, AddressOf OnTaobaoBrandSecondChanged
                    AddHandler .collectionLevel3CategoryListBox.SelectedIndexChanged, AddressOf OnTaobaoBrandThirdChanged
                    AddHandler .collectionLevel4CategoryListBox.SelectedIndexChanged, AddressOf ShowTaobaoBrandLeafText
                Case 1
                    AddHandler .collectionLevel1CategoryListBox.SelectedIndexChanged, AddressOf OnHomePageFirstChanged
                    AddHandler .collectionLevel2CategoryListBox.SelectedIndexChanged, AddressOf OnHomePageSecondChanged
                    AddHandler .collectionLevel3CategoryListBox.SelectedIndexChanged, AddressOf OnHomePageThirdChanged
                    AddHandler .collectionLevel4CategoryListBox.SelectedIndexChanged, AddressOf ShowHomePageLeafText
                Case 2
                    AddHandler .collectionLevel1CategoryListBox.SelectedIndexChanged, AddressOf OnCategorySelected
                    AddHandler .collectionLevel2CategoryListBox.SelectedIndexChanged, AddressOf OnSubcategorySelected
                    AddHandler .collectionLevel3CategoryListBox.SelectedIndexChanged, AddressOf OnGroupSelected
                    AddHandler .collectionLevel4CategoryListBox.SelectedIndexChanged, AddressOf OnEntrySelected
            End Select
        End With
    End Sub

#End Region

#Region "天猫采集器"

    ''' <summary>
    ''' Builds TmallBrandCatalog as category name, then area name, then brand name to link. It makes
    ''' one page request per category and one per area.
    ''' </summary>
    Private Sub LoadTmallBrandCatalog()
        ' Invoke waits for the status update before any request is made.
        GetMainForm().Invoke(New ProgressCallback(AddressOf UpdateProgress), True, "正在创建采集器...", False, -1, -1)
        ' The catalog is replaced before the first request, so it is non-Nothing while being
        ' built.
        TmallBrandCatalog = New Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String)))
        Dim catalogUrl As String = "http://brand.tmall.com/brandCatalog.htm"
        Dim catalogPage As String = GetHtml(catalogUrl, Nothing, Nothing, Nothing, True)
        ' When the pattern does not match, Value is an empty string rather than Nothing. The check
        ' below then passes, no categories are found, and the catalog stays empty.
        Dim html As String = Regex.Match(catalogPage, StringTable.GetString(305081068)).Groups(0).Value
        If Not html Is Nothing Then
            Dim categoryMatches As MatchCollection = Regex.Matches(html, StringTable.GetString(305081049))
            For Each categoryMatch As Match In categoryMatches
                Dim areas As New Dictionary(Of String, Dictionary(Of String, String))
                ' The link is taken by stripping the href=" prefix and the quotes, then cutting at
                ' the first "?". Example: href="a/b?x=1" becomes a/b.
                Dim categoryUrl As String = Regex.Match(categoryMatch.Value, StringTable.GetString(305081022)).Value.Replace("href=""", String.Empty).Replace("""", String.Empty).Split("?")(0)
                Dim categoryPage As String = GetHtml(categoryUrl, Nothing, Nothing, Nothing, True)
                Dim areaHtml As String = Regex.Match(categoryPage, StringTable.GetString(305080986)).Groups(0).Value
                If Not areaHtml Is Nothing Then
                    Dim categoryEntry As New Dictionary(Of String, String)
                    ' Each category's area map starts with an entry under a fixed string-table key
                    ' that holds the category's own link. Brand maps get the same key at the top,
                    ' so each level can be fetched as a whole.
                    categoryEntry.Add(StringTable.GetString(305080927), categoryUrl)
                    areas.Add(StringTable.GetString(305080927), categoryEntry)
                    Dim areaMatches As MatchCollection = Regex.Matches(areaHtml, StringTable.GetString(305081049))
                    For Each areaMatch As Match In areaMatches
                        Dim brands As New Dictionary(Of String, String)
                        ' Unlike the category link, the area link keeps its query string.
                        Dim areaUrl As String = Regex.Match(areaMatch.Value, StringTable.GetString(305081022)).Value.Replace("href=""", String.Empty).Replace("""", String.Empty)
                        Dim areaPage As String = GetHtml(areaUrl, Nothing, Nothing, Nothing, True)
                        Dim brandHtml As String = Regex.Match(areaPage, StringTable.GetString(305080916)).Groups(0).Value
                        If Not brandHtml Is Nothing Then
                            Dim brandMatches As MatchCollection = Regex.Matches(brandHtml, StringTable.GetString(305081049))
                            brands.Add(StringTable.GetString(305080927), areaUrl)
                            For Each brandMatch As Match In brandMatches
                                Dim brandName As String = Regex.Match(brandMatch.Value, StringTable.GetString(305080858)).Value.Replace(StringTable.GetString(305098669), String.Empty).Replace(StringTable.GetString(305098682), String.Empty)
                                ' Dictionary.Add throws on a brand name repeated within one area.
                                brands.Add(brandName, Regex.Match(brandMatch.Value, StringTable.GetString(305081022)).Value.Replace("href=""", String.Empty).Replace("""", String.Empty))
                                ' BeginInvoke queues the status text without blocking the scraping
                                ' loop.
                                GetMainForm().BeginInvoke(New ProgressCallback(AddressOf UpdateProgress), True, StringTable.GetString(305081319) & brandName, False, -1, -1)
                            Next
                            Dim areaName As String = Regex.Match(areaMatch.Value, StringTable.GetString(305080858)).Value.Replace(StringTable.GetString(305098669), String.Empty).Replace(StringTable.GetString(305098682), String.Empty)
                            ' A repeated area name keeps the first area's brand map, and the later
                            ' one is dropped.
                            If Not areas.ContainsKey(areaName) Then
                                areas.Add(areaName, brands)
                            End If
                            GetMainForm().BeginInvoke(New ProgressCallback(AddressOf UpdateProgress), True, StringTable.GetString(305081319) & areaName, False, -1, -1)
                        End If
                    Next
                    Dim categoryName As String = Regex.Match(categoryMatch.Value, StringTable.GetString(305080858)).Value.Replace(StringTable.GetString(305098669), String.Empty).Replace(StringTable.GetString(305098682), String.Empty)
                    ' Added only after all of its areas are processed. This Add is not guarded, so
                    ' a repeated category name throws.
                    TmallBrandCatalog.Add(categoryName, areas)
                    GetMainForm().BeginInvoke(New ProgressCallback(AddressOf UpdateProgress), True, StringTable.GetString(305081319) & categoryName, False, -1, -1)
                End If
            Next
        End If
        ' Invoke waits for the lists to fill before the final status hides the loading label.
        GetMainForm().Invoke(New RefreshHandler(AddressOf PopulateTmallBrandRoots))
        GetMainForm().Invoke(New ProgressCallback(AddressOf UpdateProgress), False, "采集完成", False, -1, -1)
    End Sub

#End Region

#Region "淘宝采集器"

    ''' <summary>
    ''' Builds TaobaoBrandCatalog as category name, then group name, then entry name, then a two-key map.
    ''' TaobaoBrandCatalog is assigned before any request, so it is non-Nothing for the whole load; a
    ''' failed load sets it back to Nothing.
    ''' </summary>
    Private Sub LoadTaobaoBrandCatalog()
        GetMainForm().Invoke(New ProgressCallback(AddressOf UpdateProgress), True, "正在创建采集器...", False, -1, -1)
        Try
            TaobaoBrandCatalog = New Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String))))
            Dim homeUrl As String = "http://brands.taobao.com/"
            Dim homePage As String = GetHtml(homeUrl, Nothing, Nothing, Nothing, True)
            ' As in the other loader, a non-matching pattern yields an empty string, so no
            ' categories are added.
            Dim html As String = Regex.Match(homePage, StringTable.GetString(305081261)).Groups(0).Value
            If Not html Is Nothing Then
                Dim linkMatches As MatchCollection = Regex.Matches(html, StringTable.GetString(305081236))
                ' Links and names are matched separately and paired by position through index.
                ' There must be at least as many name matches as link matches; otherwise the
                ' indexer throws and the Catch resets the catalog.
                Dim nameMatches As MatchCollection = Regex.Matches(html, StringTable.GetString(305081212))
                Dim index As Integer = 0
                For Each link As Match In linkMatches
                    Dim categoryName As String = nameMatches(index).Groups(1).Value
                    GetMainForm().BeginInvoke(New ProgressCallback(AddressOf UpdateProgress), True, StringTable.GetString(305081319) & categoryName, False, -1, -1)
                    Dim groups As New Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String)))
                    Dim categoryUrl As String = link.Groups(1).Value
                    ' The category page is fetched as an XmlDocument so that its navigation blocks
                    ' can be selected with XPath.
                    Dim xml As Xml.XmlDocument = AppUtilities.FetchWebPageAsXml(categoryUrl, System.Text.Encoding.Default, Nothing, Nothing)
                    Dim navDivs As Xml.XmlNodeList = xml.SelectNodes("//div[@class='mainnav']")
                    Dim map As New Dictionary(Of String, String)
                    ' Each map holds two addresses built from a string-table prefix plus the text
                    ' after the first "?" of the link. A link with no "?" makes Split(...)(1)
                    ' throw, and the Catch resets the catalog.
                    map.Add("下载分类地址", StringTable.GetString(305081140) & categoryUrl.Split("?")(1))
                    map.Add(StringTable.GetString(305124579), StringTable.GetString(305124600) & categoryUrl.Split("?")(1))
                    Dim allEntries As New Dictionary(Of String, Dictionary(Of String, String))
                    allEntries.Add(StringTable.GetString(305124518), map)
                    ' Every category starts with a group and an entry under the same fixed
                    ' string-table key, holding the whole-category map.
                    groups.Add(StringTable.GetString(305124518), allEntries)
                    If navDivs.Count > 0 Then
                        For Each navDiv As Xml.XmlNode In navDivs
                            Dim entries As New Dictionary(Of String, Dictionary(Of String, String))
                            ' Each nav block needs a title child and a list child. The XmlNodeList
                            ' indexer returns Nothing for a missing index, so a block with one
                            ' child fails when it is used below.
                            Dim titleNode As Xml.XmlNode = navDiv.ChildNodes(0)
                            Dim listNode As Xml.XmlNode = navDiv.ChildNodes(1)
                            If listNode.ChildNodes.Count > 0 Then
                                ' The whole-group entry is added only when the title's first child
                                ' has an href.
                                If Not titleNode.ChildNodes(0).Attributes("href") Is Nothing Then
                                    ' A new dictionary is assigned rather than cleared, so the
                                    ' whole-category map already stored in allEntries is left
                                    ' unchanged.
                                    map = New Dictionary(Of String, String)
                                    map.Add("下载分类地址", StringTable.GetString(305081140) & titleNode.ChildNodes(0).Attributes("href").Value.Split("?")(1))
                                    map.Add(StringTable.GetString(305124579), StringTable.GetString(305124600) & titleNode.ChildNodes(0).Attributes("href").Value.Split("?")(1))
                                    entries.Add(StringTable.GetString(305124518), map)
                                End If
                                For Each node As Xml.XmlNode In listNode.ChildNodes
                                    Dim entry As New Dictionary(Of String, String)
                                    entry.Add("下载分类地址", StringTable.GetString(305081140) & node.Attributes("href").Value.Split("?")(1))
                                    entry.Add(StringTable.GetString(305124579), StringTable.GetString(305124600) & node.Attributes("href").Value.Split("?")(1))
                                    ' Entries are keyed by their link text, and a repeated text
                                    ' throws from Add.
                                    entries.Add(node.InnerText, entry)
                                Next
                            Else
                                listNode = navDiv.ChildNodes(1)
                            End If
                            ' Groups with no entries are left out. A repeated title text throws.
                            If entries.Count > 0 Then
                                groups.Add(titleNode.InnerText, entries)
                            End If
                        Next
                    Else
                        ' Used when the page has no nav blocks: each child of the node found by
                        ' this XPath becomes its own group, named by its text and holding one
                        ' entry of that same name.
                        Dim filterNode As Xml.XmlNode = xml.SelectSingleNode(StringTable.GetString(305124528))
                        For Each li As Xml.XmlNode In filterNode.ChildNodes
                            Dim entries As New Dictionary(Of String, Dictionary(Of String, String))
                            Dim entry As New Dictionary(Of String, String)
                            entry.Add("下载分类地址", StringTable.GetString(305081140) & li.ChildNodes(0).Attributes("href").Value.Split("?")(1))
                            entry.Add(StringTable.GetString(305124579), StringTable.GetString(305124600) & li.ChildNodes(0).Attributes("href").Value.Split("?")(1))
                            entries.Add(li.InnerText, entry)
                            If entries.Count > 0 Then
                                groups.Add(li.InnerText, entries)
                            End If
                        Next
                    End If
                    ' Added after all of its groups are built. A repeated category name throws,
                    ' and the Catch discards the whole catalog.
                    TaobaoBrandCatalog.Add(categoryName, groups)
                    ' Keeps the name index in step with the current link.
                    index += 1
                Next
            End If
            GetMainForm().Invoke(New RefreshHandler(AddressOf PopulateTaobaoBrandRoots))
            GetMainForm().Invoke(New ProgressCallback(AddressOf UpdateProgress), False, "采集完成", False, -1, -1)
        Catch ex As Exception
            ' A page that fails to load or parse discards the catalog, so the next load starts again.
            TaobaoBrandCatalog = Nothing
            ' The error message takes the place of the completion text, and the progress bar stays
            ' hidden.
            GetMainForm().Invoke(New ProgressCallback(AddressOf UpdateProgress), False, ex.Message, False, -1, -1)
        End Try
    End Sub

#End Region

End Module
