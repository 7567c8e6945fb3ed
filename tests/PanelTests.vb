''' <summary>The settings panel's rules that the task editor rests on.</summary>
Public Class PanelTests
    Implements IDisposable

    ''' <summary>
    ''' This is set only when OpenPanelAtLevel runs, which is why Dispose checks it for Nothing.
    ''' </summary>
    Private _server As SignInServer

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseWindows()
        If _server IsNot Nothing Then _server.Stop()
    End Sub

    ''' <summary>Signs in at the level the sign-in stand-in answers and opens 参数设置.</summary>
    Private Function OpenPanelAtLevel(ByVal level As String) As OptionsPanel
        ' The sign-in server answers with the given level, so "0" opens the panel at the free
        ' level and "1" at a paid one.
        _server = StartSignInServer(level)
        SignIn("demo", "demo")
        ' Sign-in completes asynchronously, so the test pumps until Form1 is open.
        Assert.True(PumpUntil(Function() OpenForm(Of Form1)() IsNot Nothing))
        ' The stored group is cleared, so the panel returned below is the one this click opens.
        Runing.SetTaskManageGroup(Nothing)
        Runing.GetTaskManageButton().PerformClick()
        Return Runing.GetTaskManageGroup()
    End Function

    ''' <summary>
    ''' Replaces the tree's nodes with a fixed set: 女装 (name 16) with children 1601 and 1602, and 男装
    ''' (name 30) alone. The names are the keys used to look the nodes up.
    ''' </summary>
    Private Shared Function CategoryTree(ByVal panel As OptionsPanel) As TreeView
        Dim tree As TreeView = panel.taobaoSiteCategoryTreeView
        tree.Nodes.Clear()
        Dim clothes As TreeNode = tree.Nodes.Add("16", "女装")
        clothes.Nodes.Add("1601", "连衣裙")
        clothes.Nodes.Add("1602", "半身裙")
        tree.Nodes.Add("30", "男装")
        Return tree
    End Function

    <Fact>
    Public Sub ARangesUpperValueNeverStaysBelowItsLower()
        Dim panel As OptionsPanel = OpenPanelAtLevel("0")
        ' The commission range is enabled first. A lower value of 10 above the upper 5 raises the
        ' upper to 10, and an upper value of 4 below the lower 10 pulls the lower down to 4.
        panel.commissionRateCheckBox.Checked = True
        panel.taobaoSiteCommissionUpperNumericUpDown.Value = 5
        panel.taobaoSiteCommissionLowerNumericUpDown.Value = 10
        Assert.Equal(10D, panel.taobaoSiteCommissionUpperNumericUpDown.Value)
        panel.taobaoSiteCommissionUpperNumericUpDown.Value = 4
        Assert.Equal(4D, panel.taobaoSiteCommissionLowerNumericUpDown.Value)
    End Sub

    <Fact>
    Public Sub AtTheFreeLevelOnlyOneCategoryStaysChecked()
        Dim tree As TreeView = CategoryTree(OpenPanelAtLevel("0"))
        ' A child of 16 is checked first and then 30, and only the later check may remain.
        tree.Nodes("16").Nodes("1601").Checked = True
        tree.Nodes("30").Checked = True
        Dim checkedNodes As New List(Of String)
        ' Checked names are gathered at both levels, so a check that survived on 1601 would also
        ' show.
        For Each node As TreeNode In tree.Nodes
            If node.Checked Then checkedNodes.Add(node.Name)
            checkedNodes.AddRange(node.Nodes.Cast(Of TreeNode)().Where(Function(n) n.Checked).Select(Function(n) n.Name))
        Next
        Assert.Equal({"30"}, checkedNodes)
    End Sub

    <Fact>
    Public Sub AtAPaidLevelCheckingCascadesThroughTheCategoryTree()
        Dim tree As TreeView = CategoryTree(OpenPanelAtLevel("1"))
        Dim clothes As TreeNode = tree.Nodes("16")
        ' Checking 女装 checks both its children. Unchecking 1602 unchecks the parent but leaves
        ' 1601 checked. Checking 1602 again re-checks the parent once both children are checked.
        clothes.Checked = True
        Assert.True(clothes.Nodes.Cast(Of TreeNode)().All(Function(n) n.Checked))
        clothes.Nodes("1602").Checked = False
        Assert.False(clothes.Checked)
        Assert.True(clothes.Nodes("1601").Checked)
        clothes.Nodes("1602").Checked = True
        Assert.True(clothes.Checked)
    End Sub

    <Fact>
    Public Sub WordsSavedIn分词字库AreInTheBoxAfterARestart()
        ' The program's output ships this file; the test runner's folder is given it.
        Dim wordFile As String = IO.Path.Combine(Application.StartupPath, "config", "辅助词库.ini")
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(wordFile))
        ' The test starts from an empty word file, so only the words it saves are present.
        IO.File.WriteAllText(wordFile, String.Empty)
        Try
            Dim panel As OptionsPanel = OpenPanelAtLevel("0")
            DismissMessageBoxes()
            panel.specialCharacterFilterTextBox.Text = "的了"
            ClickOnItsTab(panel.saveSpecialFilterButton)
            ' Closing every window, stopping the server and signing in again acts as a restart.
            ' The text must then come back from what was saved.
            CloseWindows()
            _server.Stop()
            Assert.Equal("的了", OpenPanelAtLevel("0").specialCharacterFilterTextBox.Text)
            ' The saved text is also split into characters in the shared list, so "的了" gives two
            ' characters.
            Assert.Equal("的了".ToCharArray(), Runing._unsafeChars)
        Finally
            ' The Finally block removes the whole config folder even when an assertion fails.
            IO.Directory.Delete(IO.Path.GetDirectoryName(wordFile), True)
        End Try
    End Sub

    <Fact>
    Public Sub 价格区间EnablesThePriceSpinnersAnd指定页ThePageSpinners()
        Dim panel As OptionsPanel = OpenPanelAtLevel("1")
        ' The price box enables only the two price spinners, and the page radio enables only the
        ' two page spinners.
        panel.priceRangeCheckBox.Checked = True
        Assert.Equal({True, True, False, False}, {panel.priceLowerLimitNumericUpDown.Enabled, panel.PriceUpperLimitNumericUpDown.Enabled, panel.startPageNumericUpDown.Enabled, panel.endPageNumericUpDown.Enabled})
        panel.priceRangeCheckBox.Checked = False
        panel.pageRangeRadioButton.Checked = True
        Assert.Equal({False, False, True, True}, {panel.priceLowerLimitNumericUpDown.Enabled, panel.PriceUpperLimitNumericUpDown.Enabled, panel.startPageNumericUpDown.Enabled, panel.endPageNumericUpDown.Enabled})
    End Sub

    <Fact>
    Public Sub Each设置ButtonOpensItsPageOf其它设置()
        Dim panel As OptionsPanel = OpenPanelAtLevel("1")
        For Each jump In {Tuple.Create(panel.ResizeImageSettingsButton, panel._mainTabControl, panel._resizeImageTabPage),
                          Tuple.Create(panel.ThumbnailSettingsButton, panel._mainTabControl, panel._resizeImageTabPage),
                          Tuple.Create(panel.ImageWatermarkSettingsButton, panel._mainTabControl, panel._imageWatermarkTabPage),
                          Tuple.Create(panel.PseudoOriginalSettingsButton, panel.secondaryTabControl, panel.pseudoOriginalTabPage),
                          Tuple.Create(panel.AddTagSettingsButton, panel.secondaryTabControl, panel.tagAndInternalLinkTabPage),
                          Tuple.Create(panel.AddInternalLinkSettingsButton, panel.secondaryTabControl, panel.tagAndInternalLinkTabPage)}
            ' Before each click, the target tab control is moved off the expected page: to index 1
            ' if the target is page 0, otherwise to 0. The assertion then proves the click
            ' selected that page.
            jump.Item2.SelectedIndex = If(jump.Item3 Is jump.Item2.TabPages(0), 1, 0)
            ClickOnItsTab(jump.Item1)
            ' Each button also switches the outer tab control to 其它设置. Two of the buttons lead to
            ' the same resize page.
            Assert.Same(panel._otherSettingsTabPage, panel.taskManagementTabControl.SelectedTab)
            Assert.Same(jump.Item3, jump.Item2.SelectedTab)
        Next
    End Sub

    <Fact>
    Public Sub TheFtpBoxLeaves提取规则AloneAnd过滤SwitchesThem()
        Dim panel As OptionsPanel = OpenPanelAtLevel("1")
        panel.EnableFtpUploadCheckBox.Checked = True
        ' Enabling FTP enables its own group and leaves the rules group as it was.
        Assert.True(panel.FtpSettingsGroupBox.Enabled)
        Assert.True(panel.RulesGroupBox.Enabled)
        ' With a filter value entered, unchecking UseRules disables the rules group and checking
        ' it enables the group again.
        panel.FilterValueTextBox.Text = "1"
        panel.UseRules.Checked = True
        panel.UseRules.Checked = False
        Assert.False(panel.RulesGroupBox.Enabled)
        panel.UseRules.Checked = True
        Assert.True(panel.RulesGroupBox.Enabled)
    End Sub

    <Fact>
    Public Sub AnIpBindingShowsAndSavesItsOwnPattern()
        Dim panel As OptionsPanel = OpenPanelAtLevel("1")
        ' The names are listed afresh on each call, so indexes are looked up after the save has
        ' added an entry.
        Dim entries = Function() panel.ExistingTemplateComboBox.Items.Cast(Of KeyValuePair(Of String, Runing.ApplicationData.ContentTemplate))().Select(Function(k) k.Key).ToList()
        panel.ExistingTemplateComboBox.SelectedIndex = entries().IndexOf("默认")
        Assert.Equal("何*", panel.IP.Text)
        panel._contentTemplateNameTextBox.Text = "绑定甲"
        panel.IP.Text = "[甲]*"
        ' Saving under the new name adds a template. Switching to 默认 and back proves the pattern
        ' comes from the saved template and was not simply left in the box.
        ClickOnItsTab(panel.ContentSaveButton)
        panel.ExistingTemplateComboBox.SelectedIndex = entries().IndexOf("默认")
        panel.ExistingTemplateComboBox.SelectedIndex = entries().IndexOf("绑定甲")
        Assert.Equal("[甲]*", panel.IP.Text)
        ' The saved template is removed from the shared data so later tests do not see it.
        Runing.AppData.GetContentTemplates().Remove("绑定甲")
    End Sub

    <Fact>
    Public Sub ChoosingContentPicturesOrThumbnailsRefillsTheSchemeList()
        Dim panel As OptionsPanel = OpenPanelAtLevel("1")
        ' Any message box shown while the panel opens is closed.
        DismissMessageBoxes()
        ' A thumbnail scheme by width and a content-picture scheme by height, alone in their lists.
        Runing.AppData.GetThumbnailSizes().Clear()
        Runing.AppData.GetSmallPictureSizes().Clear()
        Runing.AppData.GetThumbnailSizes()("缩略图甲") = New Runing.ApplicationData.PictureSize("缩略图甲", New Drawing.Point(100, 0))
        Runing.AppData.GetSmallPictureSizes()("缩放甲") = New Runing.ApplicationData.PictureSize("缩放甲", New Drawing.Point(0, 300))
        Dim schemes = Function() panel._resizeSchemeListComboBox.Items.Cast(Of KeyValuePair(Of String, Runing.ApplicationData.PictureSize))().Select(Function(k) k.Key).ToList()
        ' The content radio fills the list from the small-picture sizes, and the thumbnail radio
        ' fills it from the thumbnail sizes.
        panel._resizeContentImageRadioButton.Checked = True
        Assert.Contains("缩放甲", schemes())
        Assert.DoesNotContain("缩略图甲", schemes())
        panel._resizeThumbnailRadioButton.Checked = True
        Assert.Contains("缩略图甲", schemes())
        Assert.DoesNotContain("缩放甲", schemes())
    End Sub
End Class
