Imports System.Text.RegularExpressions
Imports System.Text

Partial Public Module Runing

    Private Sub PopulateRootCategories()
        GetTaskManageGroup().collectionLevel1CategoryListBox.Items.Clear()
        For Each d As KeyValuePair(Of String, Dictionary(Of String, Dictionary(Of String, String))) In CachedCatalogA
            GetTaskManageGroup().collectionLevel1CategoryListBox.Items.Add(d.Key)
        Next
        GetTaskManageGroup().collectionLevel2CategoryListBox.Enabled = True
        GetTaskManageGroup().collectionLevel3CategoryListBox.Enabled = True
        ' Items.Clear resets the selection to -1, so this always runs here. It throws
        ' ArgumentOutOfRangeException if the catalog is empty.
        If GetTaskManageGroup().collectionLevel1CategoryListBox.SelectedIndex < 0 Then
            GetTaskManageGroup().collectionLevel1CategoryListBox.SelectedIndex = 0
        End If
        GetTaskManageGroup().collectionLevel1CategoryListBox.Enabled = True
        GetTaskManageGroup().collectionLevel2CategoryListBox.Enabled = True
        GetTaskManageGroup().collectionLevel3CategoryListBox.Enabled = True
    End Sub

    Private Sub PopulateCachedRoots()
        GetTaskManageGroup().collectionLevel1CategoryListBox.Items.Clear()
        For Each d As KeyValuePair(Of String, Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String)))) In CachedCatalog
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

    Private Sub OnCachedFirstChanged(ByVal e As Object, ByVal ev As System.EventArgs)
        If GetTaskManageGroup().collectionLevel2CategoryListBox Is Nothing Then
            Exit Sub
        End If
        GetTaskManageGroup().collectionLevel2CategoryListBox.Items.Clear()
        For Each d As KeyValuePair(Of String, Dictionary(Of String, Dictionary(Of String, String))) In CachedCatalog(GetTaskManageGroup().collectionLevel1CategoryListBox.SelectedItem.ToString())
            GetTaskManageGroup().collectionLevel2CategoryListBox.Items.Add(d.Key)
        Next
        ' Index 0 throws ArgumentOutOfRangeException when the chosen branch has no children. After
        ' Clear the index is -1, so this is always a change of selection.
        GetTaskManageGroup().collectionLevel2CategoryListBox.SelectedIndex = 0
    End Sub

    Private Sub OnCachedSecondChanged(ByVal e As Object, ByVal ev As System.EventArgs)
        If GetTaskManageGroup().collectionLevel3CategoryListBox Is Nothing Then
            Exit Sub
        End If
        GetTaskManageGroup().collectionLevel3CategoryListBox.Items.Clear()
        For Each d As KeyValuePair(Of String, Dictionary(Of String, String) _
            ) In CachedCatalog(GetTaskManageGroup().collectionLevel1CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel2CategoryListBox.SelectedItem.ToString())
            GetTaskManageGroup().collectionLevel3CategoryListBox.Items.Add(d.Key)
        Next
        GetTaskManageGroup().collectionLevel3CategoryListBox.SelectedIndex = 0
    End Sub

    Private Sub OnCachedThirdChanged(ByVal e As Object, ByVal ev As System.EventArgs)
        If GetTaskManageGroup().collectionLevel4CategoryListBox Is Nothing Then
            Exit Sub
        End If
        GetTaskManageGroup().collectionLevel4CategoryListBox.Items.Clear()
        For Each d As KeyValuePair(Of String, String) In CachedCatalog(GetTaskManageGroup().collectionLevel1CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel2CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel3CategoryListBox.SelectedItem.ToString())
            GetTaskManageGroup().collectionLevel4CategoryListBox.Items.Add(d.Key)
        Next
        GetTaskManageGroup().collectionLevel4CategoryListBox.SelectedIndex = 0
    End Sub

    Private Sub BuildCachedLeafText(ByVal e As Object, ByVal ev As System.EventArgs)
        ' Only the third list is checked. The first, second and fourth lists must also have a
        ' selection, or SelectedItem is Nothing and ToString fails.
        If GetTaskManageGroup().collectionLevel3CategoryListBox.SelectedIndex < 0 Then
            Exit Sub
        End If
        ' With no filter text the stored leaf value is shown unchanged and no search link is
        ' built.
        If Not GetTaskManageGroup().keywordTextBox.Text.Trim.Length > 0 Then
            GetTaskManageGroup().collectionLinkTextBox.Text = CachedCatalog(GetTaskManageGroup().collectionLevel1CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel2CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel3CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel4CategoryListBox.SelectedItem.ToString())
            Exit Sub
        End If
        Dim str1 As String = "http://search.taobao.com/search?sort=coefp&q="
        Dim str2 As String = CachedCatalog(GetTaskManageGroup().collectionLevel1CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel2CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel3CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel4CategoryListBox.SelectedItem.ToString())
        ' Drops the last "&name=value" pair through the end, then keeps only what follows the
        ' first "=". Example: "list?cat=50&x=1" becomes "list?cat=50", then "50". With no "=",
        ' IndexOf gives -1, so the whole string is kept.
        str2 = Regex.Replace(str2, "(&[^&]+$)", String.Empty)
        ' The filter text goes in trimmed and as typed, after the fixed parameters and their
        ' trailing "&".
        Dim str3 As String = str1 & str2.Substring(str2.IndexOf("=") + 1) & "&seller_type=taobao&viewFlag=C&app=list&js=1&ssid=s5-e&search_type=mall&sourceId=tb.index&" & GetTaskManageGroup().keywordTextBox.Text.Trim
        str3 = UrlEncodeText(str3, 25)
        GetTaskManageGroup().collectionLinkTextBox.Text = str3
    End Sub

    Public Sub LoadHomePageCatalog()
        ' This method runs off the UI thread, so every control update goes through the main form.
        ' Invoke waits for the update, while BeginInvoke only posts the progress text.
        GetMainForm().Invoke(New ProgressCallback(AddressOf UpdateProgress), New Object() {True, "正在分析中..", False, -1, -1})
        Try
            Dim flaginfo As String = "http://www.taobao.com/?style=anony"
            Dim homecode As String = GetHtml(flaginfo, Nothing, Nothing, Encoding.UTF8, True)
            ' Without RegexOptions.Singleline "." does not match a newline, so each block must sit on
            ' one line of the page to be found. This applies to every pattern in this method.
            Dim flaginfo_regex As MatchCollection = Regex.Matches(homecode, "<dl class=""category-alink"">.*?<a.*?href=""(.*?)"".*?>(.*?)</a>.*?</em></dt>.*?</dl>")
            LoadedCatalog = New Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String))))
            For Each flaginfo_reg As Match In flaginfo_regex
                Dim dic_p1 As New Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String)))
                ' The block's link (group 1) is appended straight onto the home URL, so it must already
                ' be a valid continuation of that URL. The link's text (group 2) names the block.
                Dim flaginfo_html As String = GetHtml(flaginfo & flaginfo_reg.Groups(1).Value, Nothing, Nothing, Encoding.UTF8, True)

                ' Pages come in two layouts. If there is no J_Cat block, the J_NavCommonCate list is
                ' parsed instead.
                Dim flaginfo_uttltxt As String = Regex.Match(flaginfo_html, "<div.*?id=""J_Cat"".*?>.*?</div>").Value
                If flaginfo_uttltxt.Length = 0 Then
                    Dim regex_first As String = Regex.Match(flaginfo_html, "<ul.*?id=""J_NavCommonCate"".*?>.*?</ul>").Value
                    Dim flaginfo_li As MatchCollection = Regex.Matches(regex_first, "<li[^>]*?>.*?</li>")
                    Dim flaginfo_href As MatchCollection = Regex.Matches(regex_first, "<a[^>]*?>.*?</a>")
                    For t As Integer = 0 To flaginfo_li.Count - 1
                        Dim dic_p2 As New Dictionary(Of String, Dictionary(Of String, String))
                        Dim li1 As String = Regex.Match(flaginfo_li(t).Value, "<li.*?data-value=""(.*?)"".*?>").Groups(1).Value
                        GetMainForm().BeginInvoke(New ProgressCallback(AddressOf UpdateProgress), New Object() {True, "正在分析：" & li1, False, -1, -1})
                        Dim p2_li_meta As MatchCollection = Regex.Matches(flaginfo_li(t).Value, "<a.*?data-value=""(.*?)"".*?>(.*?)</a>")
                        For Each p2_li As Match In p2_li_meta
                            Dim dic_p3 As New Dictionary(Of String, String)
                            Dim p2_href As String = flaginfo & StringTable.GetString(305124608) & Regex.Match(p2_li.Value, "href=""(.*?)""").Groups(1).Value
                            ' Order matters. "&amp;" is removed outright, not turned into "&". The
                            ' fragment and everything from "sort=" on are cut, and only then is one
                            ' trailing "&" dropped. Example: "list?cat=50&sort=d#x" becomes
                            ' "list?cat=50".
                            p2_href = Regex.Replace(p2_href, "&amp;", String.Empty)
                            p2_href = Regex.Replace(p2_href, "#.*$", String.Empty)
                            p2_href = Regex.Replace(p2_href, "sort=.*$", String.Empty)
                            p2_href = Regex.Replace(p2_href, "&$", String.Empty)
                            Dim p1 As String = Regex.Match(p2_li.Value, StringTable.GetString(305125005)).Groups(1).Value
                            ' Each leaf holds two entries, "链接" and "id", so the fourth list offers
                            ' those two keys and the text box shows the chosen URL.
                            dic_p3.Add("链接", p2_href & "&bcoffset=0&")
                            dic_p3.Add("id", p2_href & StringTable.GetString(305124989))
                            ' Dictionary.Add throws ArgumentException on a repeated name, so a
                            ' duplicate category on the page ends the whole load.
                            dic_p2.Add(p1, dic_p3)
                            GetMainForm().BeginInvoke(New ProgressCallback(AddressOf UpdateProgress), New Object() {True, "正在分析：" & p1, False, -1, -1})
                        Next
                        dic_p1.Add(li1, dic_p2)
                    Next
                Else
                    Dim p1_flaginfo_regex As MatchCollection = Regex.Matches(flaginfo_uttltxt, "<dl id=""cat-.*?>.*?</dl>")
                    For Each p1_flaginfo_reg As Match In p1_flaginfo_regex
                        Dim dic_p2 As New Dictionary(Of String, Dictionary(Of String, String))
                        Dim p3_tt As Match = Regex.Match(p1_flaginfo_reg.Value, "<a.*?href=""(.*?)"".*?>(.*?)</a>")
                        Dim p1 As String = Regex.Match(p3_tt.Value, StringTable.GetString(305125005)).Groups(1).Value
                        Dim dic_p3 As New Dictionary(Of String, String)
                        Dim p2_uttltxt As String = Regex.Match(p1_flaginfo_reg.Value, "<ul.*?>.*?</ul>").Value
                        ' When the heading name is not found, the alternate pattern names it and no
                        ' entry for the heading link itself is added.
                        If p1.Length = 0 Then
                            p1 = Regex.Match(p3_tt.Value, StringTable.GetString(305125341)).Groups(1).Value.Trim()
                        Else
                            Dim p1_href As String = Regex.Match(p2_uttltxt, "<a.*?href="".*?"".*?>(.*?)</a>").Value
                            Dim p3_request_cc As String = flaginfo & Regex.Match(p2_uttltxt, "href=""(.*?)""").Groups(1).Value
                            Dim p3 As String = Regex.Match(p1_href, StringTable.GetString(305125005)).Groups(1).Value
                            dic_p3.Add("链接", p3_request_cc & "&bcoffset=0&")
                            dic_p3.Add("id", p3_request_cc & StringTable.GetString(305124989))
                            dic_p2.Add(p3, dic_p3)
                        End If
                        GetMainForm().BeginInvoke(New ProgressCallback(AddressOf UpdateProgress), New Object() {True, "正在分析：" & p1, False, -1, -1})
                        Dim p2_uttlregex As MatchCollection = Regex.Matches(p2_uttltxt, "<a.*?href="".*?"".*?>(.*?)</a>")
                        For Each p1_uttlreg As Match In p2_uttlregex
                            Dim dic_p4 As New Dictionary(Of String, String)
                            Dim p4_tt As String = flaginfo & Regex.Match(p1_uttlreg.Value, "href=""(.*?)""").Groups(1).Value
                            p4_tt = Regex.Replace(p4_tt, "&amp;", String.Empty)
                            p4_tt = Regex.Replace(p4_tt, "#.*$", String.Empty)
                            p4_tt = Regex.Replace(p4_tt, "sort=.*$", String.Empty)
                            p4_tt = Regex.Replace(p4_tt, "&$", String.Empty)
                            Dim p4 As String = Regex.Match(p1_uttlreg.Value, StringTable.GetString(305125005)).Groups(1).Value
                            dic_p4.Add("链接", p4_tt & "&bcoffset=0&")
                            dic_p4.Add("id", p4_tt & StringTable.GetString(305124989))
                            dic_p2.Add(p4, dic_p4)
                            GetMainForm().BeginInvoke(New ProgressCallback(AddressOf UpdateProgress), New Object() {True, "正在分析：" & p4, False, -1, -1})
                        Next
                        dic_p1.Add(p1, dic_p2)
                    Next
                End If
                ' An empty second level is taken to mean the server refused the requests. All roots
                ' read so far are discarded, not just this one.
                If dic_p1.Count = 0 Then
                    MessageBox.Show("[TMALL000]分析太猛烈,服务器已将我拒之门外.", "友情提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    LoadedCatalog = Nothing
                    ' True makes RefreshList leave collectionLevel1CategoryListBox empty, because LoadedCatalog is now
                    ' Nothing.
                    GetMainForm().Invoke(New BusyStateCallback(AddressOf RefreshList), New Object() {True})
                    GetMainForm().Invoke(New ProgressCallback(AddressOf UpdateProgress), New Object() {False, "提取天猫分类", False, -1, -1})
                    Exit Sub
                End If

                LoadedCatalog.Add(flaginfo_reg.Groups(2).Value, dic_p1)
            Next
            GetMainForm().Invoke(New BusyStateCallback(AddressOf RefreshList), False)
            GetMainForm().Invoke(New ProgressCallback(AddressOf UpdateProgress), New Object() {False, "提取天猫分类", False, -1, -1})
        Catch ex As Exception
            ' A page that fails to load or parse discards the catalog, as a refused request does above,
            ' so the next load starts again.
            LoadedCatalog = Nothing
            GetMainForm().Invoke(New BusyStateCallback(AddressOf RefreshList), New Object() {True})
            GetMainForm().Invoke(New ProgressCallback(AddressOf UpdateProgress), New Object() {False, ex.Message, False, -1, -1})
        End Try
    End Sub

    Private Sub RefreshList(ByVal val As Boolean)
        GetTaskManageGroup().collectionLevel1CategoryListBox.Items.Clear()
        ' False means a successful load: the root list is refilled from LoadedCatalog. True is the
        ' failure path and only re-enables CollectionSiteComboBox.
        If Not val Then
            For Each d As KeyValuePair(Of String, Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String)))) In LoadedCatalog
                GetTaskManageGroup().collectionLevel1CategoryListBox.Items.Add(d.Key)
            Next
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

    Private Sub OnLoadedFirstChanged(ByVal e As Object, ByVal ev As System.EventArgs)
        If GetTaskManageGroup().collectionLevel2CategoryListBox Is Nothing Then
            Exit Sub
        End If
        GetTaskManageGroup().collectionLevel2CategoryListBox.Items.Clear()
        For Each d As KeyValuePair(Of String, Dictionary(Of String, Dictionary(Of String, String))) In LoadedCatalog(GetTaskManageGroup().collectionLevel1CategoryListBox.SelectedItem.ToString())
            GetTaskManageGroup().collectionLevel2CategoryListBox.Items.Add(d.Key)
        Next
        GetTaskManageGroup().collectionLevel2CategoryListBox.SelectedIndex = 0
    End Sub

    Private Sub OnLoadedSecondChanged(ByVal e As Object, ByVal ev As System.EventArgs)
        If GetTaskManageGroup().collectionLevel3CategoryListBox Is Nothing Then
            Exit Sub
        End If
        GetTaskManageGroup().collectionLevel3CategoryListBox.Items.Clear()
        For Each d As KeyValuePair(Of String, Dictionary(Of String, String) _
            ) In LoadedCatalog(GetTaskManageGroup().collectionLevel1CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel2CategoryListBox.SelectedItem.ToString())
            GetTaskManageGroup().collectionLevel3CategoryListBox.Items.Add(d.Key)
        Next
        GetTaskManageGroup().collectionLevel3CategoryListBox.SelectedIndex = 0
    End Sub

    Private Sub OnLoadedThirdChanged(ByVal e As Object, ByVal ev As System.EventArgs)
        If GetTaskManageGroup().collectionLevel4CategoryListBox Is Nothing Then
            Exit Sub
        End If
        GetTaskManageGroup().collectionLevel4CategoryListBox.Items.Clear()
        For Each d As KeyValuePair(Of String, String) In LoadedCatalog(GetTaskManageGroup().collectionLevel1CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel2CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel3CategoryListBox.SelectedItem.ToString())
            GetTaskManageGroup().collectionLevel4CategoryListBox.Items.Add(d.Key)
        Next
        GetTaskManageGroup().collectionLevel4CategoryListBox.SelectedIndex = 0
    End Sub

    Private Sub ShowLoadedLeafText(ByVal e As Object, ByVal ev As System.EventArgs)
        ' Only the third list is checked, and unlike the cached path the filter text is not used
        ' here.
        If GetTaskManageGroup().collectionLevel3CategoryListBox.SelectedIndex >= 0 Then
            GetTaskManageGroup().collectionLinkTextBox.Text = LoadedCatalog(GetTaskManageGroup().collectionLevel1CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel2CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel3CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel4CategoryListBox.SelectedItem.ToString())
        End If
    End Sub

End Module
