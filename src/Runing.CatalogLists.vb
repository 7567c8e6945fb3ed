' Fills a cascade of up to four category selectors on the task-management panel from nested string
' dictionaries, then turns the final selection into a link in collectionLinkTextBox.
' TmallBrandCatalog (three levels) and TaobaoBrandCatalog (four levels) are read as they stand.
' HomePageCatalog is built by LoadHomePageCatalog, which downloads the home page and one page per
' category block and scrapes them with regular expressions. Each "Changed" handler clears the next
' selector, fills it with the keys under the current selections and selects its first item, so a
' choice ripples down to the last level. LoadHomePageCatalog reaches the form only through Invoke
' and BeginInvoke, and hands the finished or discarded catalog to FillHomePageCategoryList.
Imports System.Text.RegularExpressions
Imports System.Text

Partial Public Module Runing

    ''' <summary>
    ''' Fills only the root selector. TmallBrandCatalog ends in strings after three levels, so the
    ''' fourth selector is never touched here. With an empty catalog, setting index 0 below throws
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Private Sub PopulateTmallBrandRoots()
        GetTaskManageGroup().collectionLevel1CategoryListBox.Items.Clear()
        For Each d As KeyValuePair(Of String, Dictionary(Of String, Dictionary(Of String, String))) In TmallBrandCatalog
            GetTaskManageGroup().collectionLevel1CategoryListBox.Items.Add(d.Key)
        Next
        GetTaskManageGroup().collectionLevel2CategoryListBox.Enabled = True
        GetTaskManageGroup().collectionLevel3CategoryListBox.Enabled = True
        ' Items.Clear leaves nothing selected, so this selects the first root whenever there is
        ' one. Setting the index raises the selector's change event, which is what lets an
        ' attached handler fill the lower levels.
        If GetTaskManageGroup().collectionLevel1CategoryListBox.SelectedIndex < 0 Then
            GetTaskManageGroup().collectionLevel1CategoryListBox.SelectedIndex = 0
        End If
        GetTaskManageGroup().collectionLevel1CategoryListBox.Enabled = True
        GetTaskManageGroup().collectionLevel2CategoryListBox.Enabled = True
        GetTaskManageGroup().collectionLevel3CategoryListBox.Enabled = True
    End Sub

    ''' <summary>
    ''' Same as PopulateTmallBrandRoots, but TaobaoBrandCatalog has one more level, so the fourth
    ''' selector is enabled as well.
    ''' </summary>
    Private Sub PopulateTaobaoBrandRoots()
        GetTaskManageGroup().collectionLevel1CategoryListBox.Items.Clear()
        For Each d As KeyValuePair(Of String, Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String)))) In TaobaoBrandCatalog
            GetTaskManageGroup().collectionLevel1CategoryListBox.Items.Add(d.Key)
        Next
        GetTaskManageGroup().collectionLevel2CategoryListBox.Enabled = True
        GetTaskManageGroup().collectionLevel3CategoryListBox.Enabled = True
        If GetTaskManageGroup().collectionLevel1CategoryListBox.SelectedIndex < 0 Then
            GetTaskManageGroup().collectionLevel1CategoryListBox.SelectedIndex = 0
        End If
        GetTaskManageGroup().collectionLevel1CategoryListBox.Enabled = True
        GetTaskManageGroup().collectionLevel2CategoryListBox.Enabled = True
        GetTaskManageGroup().collectionLevel3CategoryListBox.Enabled = True
        GetTaskManageGroup().collectionLevel4CategoryListBox.Enabled = True
    End Sub

    ''' <summary>
    ''' Refills the second selector with the keys under the selected root. A root must be selected:
    ''' SelectedItem is read as text and used as a key, so no selection, or text that is not a
    ''' catalog key, throws.
    ''' </summary>
    Private Sub OnTaobaoBrandFirstChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If GetTaskManageGroup().collectionLevel2CategoryListBox Is Nothing Then
            Exit Sub
        End If
        GetTaskManageGroup().collectionLevel2CategoryListBox.Items.Clear()
        For Each d As KeyValuePair(Of String, Dictionary(Of String, Dictionary(Of String, String))) In TaobaoBrandCatalog(GetTaskManageGroup().collectionLevel1CategoryListBox.SelectedItem.ToString())
            GetTaskManageGroup().collectionLevel2CategoryListBox.Items.Add(d.Key)
        Next
        ' Throws ArgumentOutOfRangeException if the root has no children. Otherwise selecting the
        ' first child passes the cascade on to the third level.
        GetTaskManageGroup().collectionLevel2CategoryListBox.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Indexes the catalog by the first two selections. The selectors must hold the catalog keys
    ''' exactly as they were added, because their text is used for the lookup.
    ''' </summary>
    Private Sub OnTaobaoBrandSecondChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If GetTaskManageGroup().collectionLevel3CategoryListBox Is Nothing Then
            Exit Sub
        End If
        GetTaskManageGroup().collectionLevel3CategoryListBox.Items.Clear()
        For Each d As KeyValuePair(Of String, Dictionary(Of String, String) _
            ) In TaobaoBrandCatalog(GetTaskManageGroup().collectionLevel1CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel2CategoryListBox.SelectedItem.ToString())
            GetTaskManageGroup().collectionLevel3CategoryListBox.Items.Add(d.Key)
        Next
        GetTaskManageGroup().collectionLevel3CategoryListBox.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Values at the fourth level are strings, so only their keys are listed here.
    ''' ShowTaobaoBrandLeafText looks the value up again from all four selections.
    ''' </summary>
    Private Sub OnTaobaoBrandThirdChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If GetTaskManageGroup().collectionLevel4CategoryListBox Is Nothing Then
            Exit Sub
        End If
        GetTaskManageGroup().collectionLevel4CategoryListBox.Items.Clear()
        For Each d As KeyValuePair(Of String, String) In TaobaoBrandCatalog(GetTaskManageGroup().collectionLevel1CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel2CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel3CategoryListBox.SelectedItem.ToString())
            GetTaskManageGroup().collectionLevel4CategoryListBox.Items.Add(d.Key)
        Next
        GetTaskManageGroup().collectionLevel4CategoryListBox.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' With no keyword, shows the selected leaf string unchanged. With a keyword, builds a search
    ''' link from the leaf instead.
    ''' </summary>
    Private Sub ShowTaobaoBrandLeafText(ByVal sender As Object, ByVal e As System.EventArgs)
        If GetTaskManageGroup().collectionLevel3CategoryListBox.SelectedIndex < 0 Then
            Exit Sub
        End If
        ' A keyword made only of spaces counts as none, because it is trimmed before the length
        ' test.
        If Not GetTaskManageGroup().keywordTextBox.Text.Trim.Length > 0 Then
            GetTaskManageGroup().collectionLinkTextBox.Text = TaobaoBrandCatalog(GetTaskManageGroup().collectionLevel1CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel2CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel3CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel4CategoryListBox.SelectedItem.ToString())
            Exit Sub
        End If
        Dim searchUrl As String = "http://search.taobao.com/search?sort=coefp&q="
        Dim leafValue As String = TaobaoBrandCatalog(GetTaskManageGroup().collectionLevel1CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel2CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel3CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel4CategoryListBox.SelectedItem.ToString())
        ' Drops the last "&name=value" segment. Example: the leaf "list?cat=50&s=0" loses "&s=0",
        ' and the next line keeps what follows the first "=", giving "50". If there is no "=",
        ' IndexOf returns -1, so the whole string is kept.
        leafValue = Regex.Replace(leafValue, "(&[^&]+$)", String.Empty)
        ' The trimmed keyword is appended raw after the trailing "&" of the fixed parameters, so
        ' it has to be text that can continue a query string.
        Dim link As String = searchUrl & leafValue.Substring(leafValue.IndexOf("=") + 1) & "&seller_type=taobao&viewFlag=C&app=list&js=1&ssid=s5-e&search_type=mall&sourceId=tb.index&" & GetTaskManageGroup().keywordTextBox.Text.Trim
        link = UrlEncodeText(link, 25)
        GetTaskManageGroup().collectionLinkTextBox.Text = link
    End Sub

    ''' <summary>
    ''' Builds HomePageCatalog as block, then group, then entry, then two URLs keyed "链接" and "id".
    ''' It downloads the home page once for the block list, plus one page per block. All form access
    ''' goes through Invoke or BeginInvoke, which run on the form's thread, so this can run on a
    ''' worker thread.
    ''' </summary>
    Public Sub LoadHomePageCatalog()
        ' Invoke waits until UpdateProgress has run. The per-item messages further down use
        ' BeginInvoke, which only queues them, so parsing carries on without waiting.
        GetMainForm().Invoke(New ProgressCallback(AddressOf UpdateProgress), New Object() {True, "正在分析中..", False, -1, -1})
        Try
            Dim homeUrl As String = "http://www.taobao.com/?style=anony"
            Dim homePage As String = GetHtml(homeUrl, Nothing, Nothing, Encoding.UTF8, True)
            ' None of these patterns use RegexOptions.Singleline, so "." stops at line breaks and
            ' each piece of markup must sit on one line to match. Group 2, the link text, becomes
            ' the block's key at the end of the loop.
            Dim blockMatches As MatchCollection = Regex.Matches(homePage, "<dl class=""category-alink"">.*?<a.*?href=""(.*?)"".*?>(.*?)</a>.*?</em></dt>.*?</dl>")
            ' Replaced before any parsing. Every failure path below sets it back to Nothing, so a
            ' failed load never leaves a partial catalog behind.
            HomePageCatalog = New Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String))))
            For Each block As Match In blockMatches
                Dim groups As New Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String)))
                ' The block's link (group 1) is appended straight onto the home URL, so it must already
                ' be a valid continuation of that URL. The link's text (group 2) names the block.
                Dim blockPage As String = GetHtml(homeUrl & block.Groups(1).Value, Nothing, Nothing, Encoding.UTF8, True)

                ' A block page has one of two layouts: a J_Cat div, or else the J_NavCommonCate
                ' list. An empty match value means the J_Cat div is absent.
                Dim catHtml As String = Regex.Match(blockPage, "<div.*?id=""J_Cat"".*?>.*?</div>").Value
                If catHtml.Length = 0 Then
                    Dim navHtml As String = Regex.Match(blockPage, "<ul.*?id=""J_NavCommonCate"".*?>.*?</ul>").Value
                    Dim navItems As MatchCollection = Regex.Matches(navHtml, "<li[^>]*?>.*?</li>")
                    Dim navLinks As MatchCollection = Regex.Matches(navHtml, "<a[^>]*?>.*?</a>")
                    For t As Integer = 0 To navItems.Count - 1
                        Dim entries As New Dictionary(Of String, Dictionary(Of String, String))
                        ' In this layout a group is named by its li's data-value attribute. Two li
                        ' elements with the same value make groups.Add throw, which ends in the
                        ' Catch.
                        Dim groupName As String = Regex.Match(navItems(t).Value, "<li.*?data-value=""(.*?)"".*?>").Groups(1).Value
                        GetMainForm().BeginInvoke(New ProgressCallback(AddressOf UpdateProgress), New Object() {True, "正在分析：" & groupName, False, -1, -1})
                        Dim entryLinks As MatchCollection = Regex.Matches(navItems(t).Value, "<a.*?data-value=""(.*?)"".*?>(.*?)</a>")
                        For Each entryLink As Match In entryLinks
                            Dim urls As New Dictionary(Of String, String)
                            ' An entry URL is the home URL, a fixed piece from StringTable, and
                            ' the link's href. The cleanup below trims it before the two suffixes
                            ' are added.
                            Dim url As String = homeUrl & StringTable.GetString(305124608) & Regex.Match(entryLink.Value, "href=""(.*?)""").Groups(1).Value
                            ' Order matters. "&amp;" is removed outright, not turned into "&". The
                            ' fragment and everything from "sort=" on are cut, and only then is one
                            ' trailing "&" dropped. Example: "list?cat=50&sort=d#x" becomes
                            ' "list?cat=50".
                            url = Regex.Replace(url, "&amp;", String.Empty)
                            url = Regex.Replace(url, "#.*$", String.Empty)
                            url = Regex.Replace(url, "sort=.*$", String.Empty)
                            url = Regex.Replace(url, "&$", String.Empty)
                            ' The entry name comes from a StringTable pattern. A pattern that does
                            ' not match gives an empty name, and an empty or repeated name within
                            ' one group makes entries.Add throw.
                            Dim entryName As String = Regex.Match(entryLink.Value, StringTable.GetString(305125005)).Groups(1).Value
                            ' Both keys share the cleaned URL. Example: "list?cat=50" is stored
                            ' under "链接" as "list?cat=50&bcoffset=0&", while "id" gets a different
                            ' suffix from StringTable.
                            urls.Add("链接", url & "&bcoffset=0&")
                            urls.Add("id", url & StringTable.GetString(305124989))
                            entries.Add(entryName, urls)
                            GetMainForm().BeginInvoke(New ProgressCallback(AddressOf UpdateProgress), New Object() {True, "正在分析：" & entryName, False, -1, -1})
                        Next
                        groups.Add(groupName, entries)
                    Next
                Else
                    ' In the J_Cat layout, each dl whose id starts with "cat-" is one group, named
                    ' from the first link inside it.
                    Dim headingBlocks As MatchCollection = Regex.Matches(catHtml, "<dl id=""cat-.*?>.*?</dl>")
                    For Each headingBlock As Match In headingBlocks
                        Dim entries As New Dictionary(Of String, Dictionary(Of String, String))
                        Dim headingLink As Match = Regex.Match(headingBlock.Value, "<a.*?href=""(.*?)"".*?>(.*?)</a>")
                        Dim groupName As String = Regex.Match(headingLink.Value, StringTable.GetString(305125005)).Groups(1).Value
                        Dim firstUrls As New Dictionary(Of String, String)
                        Dim listHtml As String = Regex.Match(headingBlock.Value, "<ul.*?>.*?</ul>").Value
                        ' An empty name is tried again with a second StringTable pattern, then
                        ' trimmed, and no extra entry is added. Otherwise the ul's first link is
                        ' added before the loop, its href joined to the home URL without the
                        ' cleanup the loop applies.
                        If groupName.Length = 0 Then
                            groupName = Regex.Match(headingLink.Value, StringTable.GetString(305125341)).Groups(1).Value.Trim()
                        Else
                            Dim firstLink As String = Regex.Match(listHtml, "<a.*?href="".*?"".*?>(.*?)</a>").Value
                            Dim firstUrl As String = homeUrl & Regex.Match(listHtml, "href=""(.*?)""").Groups(1).Value
                            Dim firstName As String = Regex.Match(firstLink, StringTable.GetString(305125005)).Groups(1).Value
                            firstUrls.Add("链接", firstUrl & "&bcoffset=0&")
                            firstUrls.Add("id", firstUrl & StringTable.GetString(305124989))
                            entries.Add(firstName, firstUrls)
                        End If
                        GetMainForm().BeginInvoke(New ProgressCallback(AddressOf UpdateProgress), New Object() {True, "正在分析：" & groupName, False, -1, -1})
                        ' Every link in the ul then gets the same cleanup and suffixes as in the
                        ' nav layout.
                        Dim listLinks As MatchCollection = Regex.Matches(listHtml, "<a.*?href="".*?"".*?>(.*?)</a>")
                        For Each listLink As Match In listLinks
                            Dim urls As New Dictionary(Of String, String)
                            Dim url As String = homeUrl & Regex.Match(listLink.Value, "href=""(.*?)""").Groups(1).Value
                            url = Regex.Replace(url, "&amp;", String.Empty)
                            url = Regex.Replace(url, "#.*$", String.Empty)
                            url = Regex.Replace(url, "sort=.*$", String.Empty)
                            url = Regex.Replace(url, "&$", String.Empty)
                            Dim entryName As String = Regex.Match(listLink.Value, StringTable.GetString(305125005)).Groups(1).Value
                            urls.Add("链接", url & "&bcoffset=0&")
                            urls.Add("id", url & StringTable.GetString(305124989))
                            entries.Add(entryName, urls)
                            GetMainForm().BeginInvoke(New ProgressCallback(AddressOf UpdateProgress), New Object() {True, "正在分析：" & entryName, False, -1, -1})
                        Next
                        groups.Add(groupName, entries)
                    Next
                End If
                ' A block that yields no groups ends the whole load, even if earlier blocks
                ' parsed; they are dropped along with it.
                If groups.Count = 0 Then
                    MessageBox.Show("[TMALL000]分析太猛烈,服务器已将我拒之门外.", "友情提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    HomePageCatalog = Nothing
                    ' True makes FillHomePageCategoryList leave collectionLevel1CategoryListBox empty, because HomePageCatalog is now
                    ' Nothing.
                    GetMainForm().Invoke(New BusyStateCallback(AddressOf FillHomePageCategoryList), New Object() {True})
                    GetMainForm().Invoke(New ProgressCallback(AddressOf UpdateProgress), New Object() {False, "提取天猫分类", False, -1, -1})
                    Exit Sub
                End If

                ' Keyed by the block link's text. Two blocks with the same text make Add throw,
                ' and the load ends in the Catch.
                HomePageCatalog.Add(block.Groups(2).Value, groups)
            Next
            ' Passing False alone works because Invoke takes its arguments as a ParamArray.
            GetMainForm().Invoke(New BusyStateCallback(AddressOf FillHomePageCategoryList), False)
            GetMainForm().Invoke(New ProgressCallback(AddressOf UpdateProgress), New Object() {False, "提取天猫分类", False, -1, -1})
        Catch ex As Exception
            ' A page that fails to load or parse discards the catalog, as a refused request does above,
            ' so the next load starts again.
            HomePageCatalog = Nothing
            GetMainForm().Invoke(New BusyStateCallback(AddressOf FillHomePageCategoryList), New Object() {True})
            GetMainForm().Invoke(New ProgressCallback(AddressOf UpdateProgress), New Object() {False, ex.Message, False, -1, -1})
        End Try
    End Sub

    ''' <summary>
    ''' Called through Invoke, so it runs on the form's thread. Whatever the outcome, it clears the
    ''' root list and enables all four selectors.
    ''' </summary>
    Private Sub FillHomePageCategoryList(ByVal loadFailed As Boolean)
        GetTaskManageGroup().collectionLevel1CategoryListBox.Items.Clear()
        ' False means a successful load: the root list is refilled from HomePageCatalog. True is the
        ' failure path and only re-enables CollectionSiteComboBox.
        If Not loadFailed Then
            For Each d As KeyValuePair(Of String, Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String)))) In HomePageCatalog
                GetTaskManageGroup().collectionLevel1CategoryListBox.Items.Add(d.Key)
            Next
            ' If no block matched, the catalog is empty and setting index 0 throws. Invoke passes
            ' that exception back to LoadHomePageCatalog, where its Catch discards the catalog and
            ' calls back here with True.
            If GetTaskManageGroup().collectionLevel1CategoryListBox.SelectedIndex < 0 Then
                GetTaskManageGroup().collectionLevel1CategoryListBox.SelectedIndex = 0
            End If
        Else
            GetTaskManageGroup().CollectionSiteComboBox.Enabled = True
        End If
        GetTaskManageGroup().collectionLevel2CategoryListBox.Enabled = True
        GetTaskManageGroup().collectionLevel3CategoryListBox.Enabled = True
        GetTaskManageGroup().collectionLevel1CategoryListBox.Enabled = True
        GetTaskManageGroup().collectionLevel2CategoryListBox.Enabled = True
        GetTaskManageGroup().collectionLevel3CategoryListBox.Enabled = True
        GetTaskManageGroup().collectionLevel4CategoryListBox.Enabled = True
    End Sub

    ''' <summary>
    ''' Mirrors OnTaobaoBrandFirstChanged but reads HomePageCatalog. That is Nothing after a failed
    ''' load, so this handler depends on a load having succeeded.
    ''' </summary>
    Private Sub OnHomePageFirstChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If GetTaskManageGroup().collectionLevel2CategoryListBox Is Nothing Then
            Exit Sub
        End If
        GetTaskManageGroup().collectionLevel2CategoryListBox.Items.Clear()
        For Each d As KeyValuePair(Of String, Dictionary(Of String, Dictionary(Of String, String))) In HomePageCatalog(GetTaskManageGroup().collectionLevel1CategoryListBox.SelectedItem.ToString())
            GetTaskManageGroup().collectionLevel2CategoryListBox.Items.Add(d.Key)
        Next
        GetTaskManageGroup().collectionLevel2CategoryListBox.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Lists the entry names of the selected group.
    ''' </summary>
    Private Sub OnHomePageSecondChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If GetTaskManageGroup().collectionLevel3CategoryListBox Is Nothing Then
            Exit Sub
        End If
        GetTaskManageGroup().collectionLevel3CategoryListBox.Items.Clear()
        For Each d As KeyValuePair(Of String, Dictionary(Of String, String) _
            ) In HomePageCatalog(GetTaskManageGroup().collectionLevel1CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel2CategoryListBox.SelectedItem.ToString())
            GetTaskManageGroup().collectionLevel3CategoryListBox.Items.Add(d.Key)
        Next
        GetTaskManageGroup().collectionLevel3CategoryListBox.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' At this level each entry holds just two keys, "链接" and "id", so the last choice picks which
    ''' URL variant is used.
    ''' </summary>
    Private Sub OnHomePageThirdChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If GetTaskManageGroup().collectionLevel4CategoryListBox Is Nothing Then
            Exit Sub
        End If
        GetTaskManageGroup().collectionLevel4CategoryListBox.Items.Clear()
        For Each d As KeyValuePair(Of String, String) In HomePageCatalog(GetTaskManageGroup().collectionLevel1CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel2CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel3CategoryListBox.SelectedItem.ToString())
            GetTaskManageGroup().collectionLevel4CategoryListBox.Items.Add(d.Key)
        Next
        GetTaskManageGroup().collectionLevel4CategoryListBox.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Unlike ShowTaobaoBrandLeafText, there is no keyword search here: the text box gets the
    ''' chosen URL exactly as stored, with its "&amp;bcoffset=0&amp;" or StringTable suffix.
    ''' </summary>
    Private Sub ShowHomePageLeafText(ByVal sender As Object, ByVal e As System.EventArgs)
        If GetTaskManageGroup().collectionLevel3CategoryListBox.SelectedIndex >= 0 Then
            GetTaskManageGroup().collectionLinkTextBox.Text = HomePageCatalog(GetTaskManageGroup().collectionLevel1CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel2CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel3CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel4CategoryListBox.SelectedItem.ToString())
        End If
    End Sub

End Module
