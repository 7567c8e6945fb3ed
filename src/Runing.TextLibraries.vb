' Event handlers that edit three kinds of text data on the task-management form: keyword groups
' held in AppData, tag libraries, and internal-link libraries of keyword and URL pairs. Each
' handler reaches the form's controls through GetTaskManageGroup(). Some handlers only switch the
' nested tab controls to a page and focus an input. Others read or change the shared keyword-group
' dictionary, or read and write text files, most of them beneath the application startup folder.
' AddWordPair gives each word it adds its own dictionary key for the group, and ExportWordGroups
' and FilterWordList read groups through those keys.
Imports System.IO

Partial Module Runing

    '  编辑关联词
    Private Sub ShowWordGroupTab(ByVal sender As Object, ByVal e As System.EventArgs)

        ' The outer tab is selected before the inner one so that the inner page is on screen when
        ' the text box takes focus.
        GetTaskManageGroup().taskManagementTabControl.SelectedTab = GetTaskManageGroup()._otherSettingsTabPage
        GetTaskManageGroup().secondaryTabControl.SelectedTab = GetTaskManageGroup().pseudoOriginalTabPage
        GetTaskManageGroup().pseudoOriginalWordTextBox.Focus()

    End Sub

    '  导出关联词
    Private Sub ExportWordGroups(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            Dim list As New List(Of String)
            ' A group can sit under several keys, one per word, so the same group comes up once
            ' for each of its words. Sorting the variants makes those copies give the same line,
            ' and the Contains check keeps only one. Example: keys "a" and "b" both holding
            ' variants {b, a} each give "a" + separator + "b", and that line is stored once.
            For Each pair As KeyValuePair(Of String, ApplicationData.KeywordGroup) In AppData.GetKeywordGroups()
                Dim words As List(Of String) = pair.Value.Variants
                words.Sort()
                Dim line As String = Join(words.ToArray, StringTable.GetString(305089496))
                If Not list.Contains(line) Then list.Add(line)
            Next
            ' The lines are sorted so the file's order does not depend on the dictionary's order.
            ' Any exception here, including a failed write, goes to the warning in the Catch.
            list.Sort()
            File.WriteAllText(StringTable.GetString(305076325), Join(list.ToArray, StringTable.GetString(305088171)))

            System.Windows.Forms.MessageBox.Show(StringTable.GetString(305076303))
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(StringTable.GetString(305076316), StringTable.GetString(305076263), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Links two trimmed words as variants of one group. The cases are: the first word already has
    ''' an entry, only the second word has one, or neither has one.
    ''' </summary>
    Private Sub AddWordPair(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim mainWord As String = GetTaskManageGroup().pseudoOriginalWordTextBox.Text.Trim()
            Dim otherWord As String = GetTaskManageGroup().pseudoOriginalAddWordTextBox.Text.Trim()
            ' An empty word after trimming is refused with the warning at the end of the method.
            ' Nothing in the dictionary changes in that case.
            If mainWord.Length > 0 AndAlso otherWord.Length > 0 Then
                If AppData.GetKeywordGroups().ContainsKey(mainWord) Then
                    If Not AppData.GetKeywordGroups()(mainWord).Variants.Contains(otherWord) AndAlso Not AppData.GetKeywordGroups().ContainsKey(otherWord) Then
                        ' The second word joins the first word's group. Then it gets its own entry
                        ' built from that same variant list, so either word looks up the group. A
                        ' second word that already heads another group gets the warning instead.
                        AppData.GetKeywordGroups()(mainWord).Variants.Add(otherWord)
                        Dim words As List(Of String) = AppData.GetKeywordGroups()(mainWord).Variants
                        Dim wordGroup As ApplicationData.KeywordGroup = New ApplicationData.KeywordGroup(otherWord, words)
                        AppData.GetKeywordGroups().Add(otherWord, wordGroup)
                    Else
                        System.Windows.Forms.MessageBox.Show(StringTable.GetString(305076280), StringTable.GetString(305076249), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                Else
                    If AppData.GetKeywordGroups().ContainsKey(otherWord) Then
                        AppData.GetKeywordGroups()(otherWord).Variants.Add(mainWord)
                        Dim words As List(Of String) = AppData.GetKeywordGroups()(otherWord).Variants
                        Dim wordGroup As ApplicationData.KeywordGroup = New ApplicationData.KeywordGroup(mainWord, words)
                        AppData.GetKeywordGroups().Add(mainWord, wordGroup)
                    Else
                        ' Both entries are built from the same list object, words, which holds the
                        ' two words. If both words are the same, the first Add succeeds and the
                        ' second Add throws on the duplicate key, which the Catch shows as a
                        ' warning.
                        Dim words As New List(Of String)
                        words.Add(mainWord)
                        words.Add(otherWord)
                        Dim wordGroup As ApplicationData.KeywordGroup = New ApplicationData.KeywordGroup(mainWord, words)
                        AppData.GetKeywordGroups().Add(mainWord, wordGroup)
                        wordGroup = New ApplicationData.KeywordGroup(otherWord, words)
                        AppData.GetKeywordGroups().Add(otherWord, wordGroup)
                    End If
                End If
                ' The add box is cleared so the next word can be typed.
                GetTaskManageGroup().pseudoOriginalAddWordTextBox.Text = String.Empty
                GetTaskManageGroup().pseudoOriginalSynonymListBox.Items.Clear()
                ' mainWord always has an entry by this point in each branch, so the list shows its
                ' whole group.
                GetTaskManageGroup().pseudoOriginalSynonymListBox.Items.AddRange(AppData.GetKeywordGroups()(mainWord).Variants.ToArray)
            Else
                System.Windows.Forms.MessageBox.Show(StringTable.GetString(305076714), StringTable.GetString(305076249), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As Exception

            System.Windows.Forms.MessageBox.Show(StringTable.GetString(305076667), StringTable.GetString(305076249), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub FilterWordList(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The sender is cast to TextBox, so this handler only works when attached to a text box.
        ' Only an exact key match after trimming fills the list.
        Dim key As String = CType(sender, TextBox).Text.Trim
        ' The list is cleared first, so a word with no entry leaves it empty.
        GetTaskManageGroup().pseudoOriginalSynonymListBox.Items.Clear()
        If AppData.GetKeywordGroups() IsNot Nothing AndAlso AppData.GetKeywordGroups().ContainsKey(key) Then
            GetTaskManageGroup().pseudoOriginalSynonymListBox.Items.AddRange(AppData.GetKeywordGroups()(key).Variants.ToArray)
        End If
    End Sub

    '  打开关联词文件
    Private Sub OpenWordGroupsFile(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The file is opened with the shell's default program for it. It uses the same path that
        ' ExportWordGroups writes to.
        If (File.Exists(StringTable.GetString(305076325))) Then
            System.Diagnostics.Process.Start(StringTable.GetString(305076325))
        Else
            System.Windows.Forms.MessageBox.Show(StringTable.GetString(305076620), StringTable.GetString(305076629), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Private Sub LoadWordGroups(ByVal sender As Object, ByVal e As System.EventArgs)
        ' LoadKeywords reports success as a Boolean. The file name is appended directly to
        ' StartupPath, with no separator added here.
        If AppData.LoadKeywords(System.Windows.Forms.Application.StartupPath & StringTable.GetString(305089970)) Then
            System.Windows.Forms.MessageBox.Show(StringTable.GetString(305076584))
        Else
            System.Windows.Forms.MessageBox.Show(StringTable.GetString(305076593), StringTable.GetString(305076629), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    '  添加
    Private Sub ShowTagLibraryTab(ByVal sender As Object, ByVal e As System.EventArgs)
        GetTaskManageGroup().taskManagementTabControl.SelectedTab = GetTaskManageGroup()._otherSettingsTabPage
        GetTaskManageGroup().secondaryTabControl.SelectedTab = GetTaskManageGroup().tagAndInternalLinkTabPage
        GetTaskManageGroup()._tagLabelSettingsTextBox.Focus()
    End Sub

    '  导入采集文件

    Private Sub OpenTagFile(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The file name is reset so that the dialog does not offer the previous choice.
        GetTaskManageGroup().openFileDialog.Filter = StringTable.GetString(305076568)
        GetTaskManageGroup().openFileDialog.FileName = String.Empty
        If GetTaskManageGroup().openFileDialog.ShowDialog = DialogResult.OK Then
            Dim content As String = File.ReadAllText(GetTaskManageGroup().openFileDialog.FileName)
            GetTaskManageGroup()._tagLabelSettingsTextBox.Text = content
            ' The library name comes from the chosen file's name without its extension, so saving
            ' writes it back under that name.
            GetTaskManageGroup()._tagLibraryNameTextBox.Text = Path.GetFileNameWithoutExtension(GetTaskManageGroup().openFileDialog.FileName)
        End If
    End Sub

    '  添加采集完成
    Private Sub SaveTagFile(ByVal sender As Object, ByVal e As System.EventArgs)

        ' The content check uses the untrimmed text, while the name must be nonempty after
        ' trimming. Content longer than 100000 characters needs a Yes before it is saved, and No
        ' ends the method without writing.
        If GetTaskManageGroup()._tagLabelSettingsTextBox.Text.Length > 0 Then
            If GetTaskManageGroup()._tagLibraryNameTextBox.Text.Trim.Length > 0 Then
                If GetTaskManageGroup()._tagLabelSettingsTextBox.Text.Length > 100000 Then
                    If System.Windows.Forms.MessageBox.Show(StringTable.GetString(305076541), StringTable.GetString(305076912), MessageBoxButtons.YesNo) = DialogResult.No Then
                        Exit Sub
                    End If
                End If
                Dim folder As String = System.Windows.Forms.Application.StartupPath
                ' A separator is added only when the startup path does not already end with one,
                ' so the subfolder name is not joined onto the last folder name.
                If Not folder.Substring(folder.Length - 1, 1) = Path.DirectorySeparatorChar Then
                    folder = folder & Path.DirectorySeparatorChar
                End If
                folder = folder & StringTable.GetString(305088997)
                ' The subfolder is created on first use, so the write below does not fail for a
                ' missing directory.
                If Not Directory.Exists(folder) Then
                    Directory.CreateDirectory(folder)
                End If
                Dim content As String = GetTaskManageGroup()._tagLabelSettingsTextBox.Text
                ' The file name uses the trimmed name, but the combo box check and add below use
                ' the untrimmed text.
                File.WriteAllText(folder & GetTaskManageGroup()._tagLibraryNameTextBox.Text.Trim & StringTable.GetString(305093687), content)
                If Not GetTaskManageGroup().AddTagComboBox.Items.Contains(GetTaskManageGroup()._tagLibraryNameTextBox.Text) Then
                    GetTaskManageGroup().AddTagComboBox.Items.Add(GetTaskManageGroup()._tagLibraryNameTextBox.Text)
                End If
                System.Windows.Forms.MessageBox.Show(StringTable.GetString(305076895))
            Else
                System.Windows.Forms.MessageBox.Show(StringTable.GetString(305076846))
                GetTaskManageGroup()._tagLibraryNameTextBox.Focus()
            End If
        Else
            System.Windows.Forms.MessageBox.Show(StringTable.GetString(305076857))
            GetTaskManageGroup()._tagLabelSettingsTextBox.Focus()
        End If
    End Sub

    '  删除采集链接
    Private Sub DeleteSelectedItemsOnKey(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Delete Then
            Dim lv As ListView = CType(sender, ListView)
            ' Each pass removes the first selected item until none are left. The selection shrinks
            ' with each removal, so removing by a fixed index or walking the collection would not
            ' work.
            Do Until lv.SelectedItems.Count = 0
                lv.Items.Remove(lv.SelectedItems(0))
            Loop
        End If
    End Sub

    '  添加采集列表数据
    Private Sub ShowInternalLinkTab(ByVal sender As Object, ByVal e As System.EventArgs)

        GetTaskManageGroup().taskManagementTabControl.SelectedTab = GetTaskManageGroup()._otherSettingsTabPage
        GetTaskManageGroup().secondaryTabControl.SelectedTab = GetTaskManageGroup().tagAndInternalLinkTabPage
        GetTaskManageGroup().internalLinkKeywordTextBox.Focus()
    End Sub

    '  导入采集列表
    Private Sub OpenInternalLinkFile(ByVal sender As Object, ByVal e As System.EventArgs)
        GetTaskManageGroup().openFileDialog.Filter = StringTable.GetString(305076568)
        If GetTaskManageGroup().openFileDialog.ShowDialog = DialogResult.OK Then
            Dim content As String = File.ReadAllText(GetTaskManageGroup().openFileDialog.FileName)
            ' The string vbCrLf passed as a Char becomes its first character, the carriage return.
            ' Each piece after the first therefore still starts with a line feed, and TrimStart
            ' removes it.
            Dim lines() As String = content.Split(vbCrLf)
            Dim fields() As String
            Dim item As ListViewItem
            ' The list is replaced, not appended to.
            GetTaskManageGroup()._internalLinkListView.Items.Clear()

            For i As Integer = 0 To UBound(lines)
                fields = lines(i).TrimStart(ControlChars.Lf).Split("|"c)
                ' Lines with fewer than two "|" fields are skipped, and any fields after the
                ' second are ignored. Example: "kw|url|extra" adds keyword kw with URL url.
                If fields.Length > 1 Then
                    item = New ListViewItem(fields(0))
                    item.SubItems.Add(fields(1))
                    GetTaskManageGroup()._internalLinkListView.Items.Add(item)
                End If
            Next
            GetTaskManageGroup().internalLinkLibraryNameTextBox.Text = Path.GetFileNameWithoutExtension(GetTaskManageGroup().openFileDialog.FileName)
        End If
    End Sub

    Private Sub BrowseFile(ByVal sender As Object, ByVal e As System.EventArgs)
        GetTaskManageGroup().openFileDialog.Filter = StringTable.GetString(305076568)
        If GetTaskManageGroup().openFileDialog.ShowDialog = DialogResult.OK Then

        End If
    End Sub
    '  创建采集列表数据
    Private Sub SaveInternalLinkFile(ByVal sender As Object, ByVal e As System.EventArgs)

        ' An empty list shows a message and writes nothing.
        If GetTaskManageGroup()._internalLinkListView.Items.Count > 0 Then
            If GetTaskManageGroup().internalLinkLibraryNameTextBox.Text.Trim.Length > 0 Then
                Dim folder As String = System.Windows.Forms.Application.StartupPath
                If Not folder.Substring(folder.Length - 1, 1) = Path.DirectorySeparatorChar Then
                    folder = folder & Path.DirectorySeparatorChar
                End If
                folder = folder & StringTable.GetString(305088535)
                If Not Directory.Exists(folder) Then
                    Directory.CreateDirectory(folder)
                End If
                Dim content As String = String.Empty
                For i As Integer = 0 To GetTaskManageGroup()._internalLinkListView.Items.Count - 1
                    ' A separator goes before every item except the first, so there is no trailing
                    ' separator. Each item becomes the keyword, then a field separator, then the
                    ' URL from sub-item 1. Example: three items give k1 S u1, N, k2 S u2, N, k3 S
                    ' u3, where S is the field separator and N is the item separator.
                    content = content & IIf(i > 0, StringTable.GetString(305088171), String.Empty) & GetTaskManageGroup()._internalLinkListView.Items(i).Text & StringTable.GetString(305088618) & GetTaskManageGroup()._internalLinkListView.Items(i).SubItems(1).Text
                Next
                File.WriteAllText(folder & GetTaskManageGroup().internalLinkLibraryNameTextBox.Text.Trim & StringTable.GetString(305093687), content)
                If Not GetTaskManageGroup().AddInternalLinkComboBox.Items.Contains(GetTaskManageGroup().internalLinkLibraryNameTextBox.Text) Then
                    GetTaskManageGroup().AddInternalLinkComboBox.Items.Add(GetTaskManageGroup().internalLinkLibraryNameTextBox.Text)
                End If
                System.Windows.Forms.MessageBox.Show(StringTable.GetString(305076895))
            Else
                System.Windows.Forms.MessageBox.Show(StringTable.GetString(305076846))
                GetTaskManageGroup().internalLinkLibraryNameTextBox.Focus()
            End If
        Else
            System.Windows.Forms.MessageBox.Show(StringTable.GetString(305076857))
        End If

    End Sub

    '  添加采集列表数据
    Private Sub AddInternalLink(ByVal sender As Object, ByVal e As System.EventArgs)
        If GetTaskManageGroup().internalLinkKeywordTextBox.Text.Trim.Length > 0 Then
            If GetTaskManageGroup().internalLinkUrlTextBox.Text.Trim.Length > 0 Then
                Dim item As ListViewItem
                item = New ListViewItem(GetTaskManageGroup().internalLinkKeywordTextBox.Text.Trim)
                Dim link As String = GetTaskManageGroup().internalLinkUrlTextBox.Text.Trim
                ' The prefix is added unless the link already contains both strings. A link that
                ' contains only one of them still gets the prefix.
                If Not (link.Contains(StringTable.GetString(305076804)) AndAlso link.Contains(StringTable.GetString(305076822))) Then
                    link = StringTable.GetString(305076804) & link
                End If
                item.SubItems.Add(link)
                GetTaskManageGroup()._internalLinkListView.Items.Add(item)
                ' Both boxes are cleared and the keyword box takes focus, so the next pair can be
                ' typed at once.
                GetTaskManageGroup().internalLinkKeywordTextBox.Text = String.Empty
                GetTaskManageGroup().internalLinkUrlTextBox.Text = String.Empty
                GetTaskManageGroup().internalLinkKeywordTextBox.Focus()
            Else
                System.Windows.Forms.MessageBox.Show(StringTable.GetString(305076775))
            End If
        Else
            System.Windows.Forms.MessageBox.Show(StringTable.GetString(305076790))
        End If
    End Sub
    ''' <summary>
    ''' Pressing Enter in an input adds the pair, just like the add button.
    ''' </summary>
    Private Sub AddInternalLinkOnEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ' AddInternalLink does not use its arguments, so Nothing is passed for both.
        If e.KeyCode = Keys.Enter Then : AddInternalLink(Nothing, Nothing) : End If
    End Sub

End Module
