' Fills the task editor's controls from the task selected in the management grid, so that a stored
' acquisition task can be shown and edited again. ShowSelectedTask is an event handler. It reads
' the row's Tag into the shared CurrentTask and picks a collection mode by which acquisition
' dictionary is set. It then applies each stored key to its control and restores the review,
' storage, schedule and upload-rule settings that every mode shares. Upload rules with no catalog
' name lead to database queries: these walk chains of category ids, which BuildRadioRows turns
' into rows, and they bind the channel model lists. With a catalog name, a project file is handed
' to LoadProject instead. FormStep records how far the load got, and any exception ends it through
' SendToForm with that step attached.
Partial Module Runing

    ''' <summary>
    ''' The sender and event arguments are not read; everything comes from CurrentTask and from the
    ''' control group that GetTaskManageGroup returns.
    ''' </summary>
    Private Sub ShowSelectedTask(ByVal sender As Object, ByVal e As System.EventArgs)

        ' This progress marker is raised as each section completes. Only the Catch at the end
        ' reads it, so its value shows roughly where an exception happened.
        Dim FormStep As Integer = 0
        Try

            ' With no current row there is nothing to load, so the user is told and no control is
            ' touched.
            If GetTaskManageGroup()._taskManagementGridView.CurrentRow Is Nothing Then
                MessageBox.Show("请先选择一条要编辑的任务!", "提示")
                Return
            End If
            FormStep = 1
            ' The row's Tag carries the task object itself. CurrentTask is shared module state and
            ' is overwritten here before any check, so even the early return below leaves it set
            ' to this row's task, or to Nothing when the Tag is empty. A Tag of another type
            ' throws and is reported by the Catch.
            CurrentTask = CType(GetTaskManageGroup()._taskManagementGridView.CurrentRow.Tag, AcquisitionTask)
            If CurrentTask Is Nothing Then Return
            FormStep = 2
            ' Every control written below belongs to this one group, which the With block fetches
            ' once.
            With GetTaskManageGroup()
                ' The mode comes from which acquisition dictionary is set, and a task with none of
                ' them is a custom off-site one. Otherwise ApiAcquisition is tested first, then
                ' PidAcquisition, then ApiShopAcquisition, so a task holding more than one loads
                ' as the first match only.
                If CurrentTask.ApiAcquisition Is Nothing AndAlso CurrentTask.ApiShopAcquisition Is Nothing AndAlso CurrentTask.PidAcquisition Is Nothing Then
                    '自定义采集
                    .taobaoOffSiteRadioButton.Checked = True
                    .CollectionSiteComboBox.SelectedItem = CurrentTask.GetWebsite()
                    ' Two sites need a catalog collected first. When it is missing the user may
                    ' open the loader, but either way the method returns here, before any later
                    ' control is filled.
                    Select Case CurrentTask.GetWebsite()
                        Case "一淘"
                            If TaobaoBrandCatalog Is Nothing Then
                                If MessageBox.Show("必要条件缺失(一淘信息未采集),无法完成后续操作,是否跳转到一淘信息采集页面?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes Then
                                    StartSelectedLoad(Nothing, Nothing)
                                    MessageBox.Show("操作完成后,请关闭右上角的窗口,打开此页面继续后续工作.")
                                End If
                                Return
                            End If
                        ' The same guard as above, for HomePageCatalog. In this case the reminder
                        ' box is shown before StartSelectedLoad rather than after it.
                        Case "一号店"
                            If HomePageCatalog Is Nothing Then
                                If MessageBox.Show("必要条件缺失(一号店信息未采集),无法完成后续操作,是否跳转到一号店信息采集页面?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes Then
                                    MessageBox.Show("操作完成后,请关闭右上角的窗口,打开此页面继续后续工作.")
                                    StartSelectedLoad(Nothing, Nothing)
                                End If
                                Return
                            End If
                    End Select

                    Try
                        ' The case name holds up to four category levels joined by hyphens. Each
                        ' level has its own Try, so a short name fills only what it has: "A-B"
                        ' selects A and B, then indexes 2 and 3 throw and are swallowed, and the
                        ' third and fourth list boxes keep their old selection.
                        .collectionLevel1CategoryListBox.SelectedItem = CurrentTask.GetCaseName().Split("-"c)(0)
                    Catch ex As Exception
                    End Try
                    Try
                        .collectionLevel2CategoryListBox.SelectedItem = CurrentTask.GetCaseName().Split("-"c)(1)
                    Catch ex As Exception

                    End Try

                    Try
                        .collectionLevel3CategoryListBox.SelectedItem = CurrentTask.GetCaseName().Split("-"c)(2)
                    Catch ex As Exception

                    End Try

                    Try
                        .collectionLevel4CategoryListBox.SelectedItem = CurrentTask.GetCaseName().Split("-"c)(3)
                    Catch ex As Exception

                    End Try
                    FormStep = 3
                    ' The URL is copied as stored.
                    .collectionLinkTextBox.Text = CurrentTask.GetUrl()

                    ' A page Point of (0,0) means every page. Otherwise X is the first page and Y
                    ' the last, so (2,5) selects the range option with start 2 and end 5. A value
                    ' outside a NumericUpDown's Minimum and Maximum throws and ends the load
                    ' through the Catch.
                    If CurrentTask.GetPage() = Point.Empty Then
                        .allPagesRadioButton.Checked = True
                        .startPageNumericUpDown.Value = 0
                        .endPageNumericUpDown.Value = 0
                    Else
                        .pageRangeRadioButton.Checked = True
                        .startPageNumericUpDown.Value = CurrentTask.GetPage().X
                        .endPageNumericUpDown.Value = CurrentTask.GetPage().Y
                    End If

                    FormStep = 4
                    ' These two flags are copied independently of each other.
                    .onlyGuideProductsCheckBox.Checked = CurrentTask.GetOnlyShopping()
                    .articlesOnlyCheckBox.Checked = CurrentTask.GetOnlyInformation()

                    ' The keyword checkbox is checked only for a non-empty keyword, while the text
                    ' is copied either way.
                    .keywordCheckBox.Checked = CurrentTask.GetKeyword().Length > 0
                    .keywordTextBox.Text = CurrentTask.GetKeyword()

                    ' PointF.Empty, that is (0,0), marks no price filter. Both bounds are still
                    ' copied, so an empty range writes 0 to each box.
                    .priceRangeCheckBox.Checked = CurrentTask.GetPriceRange() <> PointF.Empty
                    .priceLowerLimitNumericUpDown.Value = CurrentTask.GetPriceRange().X
                    .PriceUpperLimitNumericUpDown.Value = CurrentTask.GetPriceRange().Y

                    ' In this mode the shop flag goes to the off-site checkbox. The API branch
                    ' writes the same getter to its own on-site checkbox.
                    .offSiteCollectShopCheckBox.Checked = CurrentTask.GetAcqShop()

                Else
                    If Not CurrentTask.ApiAcquisition Is Nothing Then

                        ' Both radio buttons are set before ResetTaobaoSiteOptions, and the stored
                        ' settings are applied only after that reset. Any option missing from
                        ' ApiAcquisition therefore keeps its reset value, and keys not listed in
                        ' the Select Case are ignored.
                        .taobaoSiteRadioButton.Checked = True
                        .TaobaoSiteApiCollectionRadioButton.Checked = True
                        .ResetTaobaoSiteOptions()
                        For Each setting As KeyValuePair(Of String, String) In CurrentTask.ApiAcquisition
                            Select Case setting.Key
                                Case "信息模板名称"
                                    ' The stored template name is shown in the keyword text box.
                                    .taobaoSiteKeywordTextBox.Text = setting.Value
                                Case "Api接口.主分类"
                                    ' The tree is rebuilt from two parallel comma lists, paired by
                                    ' position: display text comes from the case name and the node
                                    ' Name from the setting value. A case name "A,B" with the
                                    ' value "10,20" gives node A named 10 and node B named 20. A
                                    ' value with fewer parts than the name throws.
                                    .taobaoSiteCategoryTreeView.Nodes.Clear()
                                    Dim name() As String = CurrentTask.GetCaseName().Split(","c)
                                    Dim v() As String = setting.Value.Split(","c)
                                    For i As Integer = 0 To name.Length - 1
                                        Dim t As New TreeNode(name(i))
                                        t.Name = v(i)
                                        t.Checked = True
                                        .taobaoSiteCategoryTreeView.Nodes.Add(t)
                                    Next
                                Case "Api接口.排序方式"
                                    ' The checkbox is cleared, the bound is written, and then the
                                    ' box is checked. So it always ends checked when this key is
                                    ' present, and a CheckedChanged handler sees it turn on after
                                    ' the value is in place. CDbl needs numeric text.
                                    .taobaoSitePriceRangeCheckBox.Checked = False
                                    .taobaoSitePriceLowerNumericUpDown.Value = CDbl(setting.Value)
                                    .taobaoSitePriceRangeCheckBox.Checked = True

                                Case "Api接口.降序"
                                    .taobaoSitePriceRangeCheckBox.Checked = False
                                    .taobaoSitePriceUpperNumericUpDown.Value = CDbl(setting.Value)
                                    .taobaoSitePriceRangeCheckBox.Checked = True
                                ' Only the key's presence matters here, and its value is never
                                ' read. The same holds for every later key that just checks a box.
                                Case "Api接口.类型"
                                    .autoShipCheckBox.Checked = True
                                Case StringTable.GetString(305095216)
                                    ' Region nodes get display text only, with no Name, unlike the
                                    ' category nodes above.
                                    .taobaoSiteRegionTreeView.Nodes.Clear()
                                    Dim name() As String = setting.Value.Split(","c)
                                    For i As Integer = 0 To name.Length - 1
                                        Dim t As New TreeNode(name(i))
                                        t.Checked = True
                                        .taobaoSiteRegionTreeView.Nodes.Add(t)
                                    Next
                                Case "Api接口.获取邮费"
                                    .creditRangeCheckBox.Checked = True
                                    ' CreditLevels.IndexOf turns the stored label into a level
                                    ' index, kept in the Tag. Choose(index + 1, ...) maps that
                                    ' index onto the twenty images _0 to _19, so a label at
                                    ' position 3 gives Choose(4) and image _3. A label not in the
                                    ' list gives -1, Choose(0) returns Nothing, and the box shows
                                    ' no image.
                                    .taobaoSiteCreditLowerPictureBox.Tag = .CreditLevels.IndexOf(setting.Value)
                                    .taobaoSiteCreditLowerPictureBox.Image = Choose(CInt(.taobaoSiteCreditLowerPictureBox.Tag) + 1, My.Resources._0, My.Resources._1, My.Resources._2, My.Resources._3, My.Resources._4, My.Resources._5, My.Resources._6, My.Resources._7, My.Resources._8, My.Resources._9, My.Resources._10, My.Resources._11, My.Resources._12, My.Resources._13, My.Resources._14, My.Resources._15, My.Resources._16, My.Resources._17, My.Resources._18, My.Resources._19)
                                    ' Both credit images are redrawn from their Tags. The upper
                                    ' Tag may not be set yet, and since CInt of Nothing is 0 it
                                    ' would then show _0.
                                    .taobaoSiteCreditUpperPictureBox.Image = Choose(CInt(.taobaoSiteCreditUpperPictureBox.Tag) + 1, My.Resources._0, My.Resources._1, My.Resources._2, My.Resources._3, My.Resources._4, My.Resources._5, My.Resources._6, My.Resources._7, My.Resources._8, My.Resources._9, My.Resources._10, My.Resources._11, My.Resources._12, My.Resources._13, My.Resources._14, My.Resources._15, My.Resources._16, My.Resources._17, My.Resources._18, My.Resources._19)
                                ' This key mirrors the one before: it stores the upper level in
                                ' its Tag and redraws both images the same way.
                                Case StringTable.GetString(305095186)
                                    .creditRangeCheckBox.Checked = True
                                    .taobaoSiteCreditUpperPictureBox.Tag = .CreditLevels.IndexOf(setting.Value)
                                    .taobaoSiteCreditLowerPictureBox.Image = Choose(CInt(.taobaoSiteCreditLowerPictureBox.Tag) + 1, My.Resources._0, My.Resources._1, My.Resources._2, My.Resources._3, My.Resources._4, My.Resources._5, My.Resources._6, My.Resources._7, My.Resources._8, My.Resources._9, My.Resources._10, My.Resources._11, My.Resources._12, My.Resources._13, My.Resources._14, My.Resources._15, My.Resources._16, My.Resources._17, My.Resources._18, My.Resources._19)
                                    .taobaoSiteCreditUpperPictureBox.Image = Choose(CInt(.taobaoSiteCreditUpperPictureBox.Tag) + 1, My.Resources._0, My.Resources._1, My.Resources._2, My.Resources._3, My.Resources._4, My.Resources._5, My.Resources._6, My.Resources._7, My.Resources._8, My.Resources._9, My.Resources._10, My.Resources._11, My.Resources._12, My.Resources._13, My.Resources._14, My.Resources._15, My.Resources._16, My.Resources._17, My.Resources._18, My.Resources._19)

                                ' The sort value is matched by its full stored label, not by the
                                ' number inside it.
                                Case "Api接口.是否白名单"
                                    Select Case setting.Value
                                        ' The stored text must match exactly; each label maps to a
                                        ' fixed position in taobaoSiteSortComboBox's item list, and
                                        ' anything unrecognised selects index 0.
                                        Case "1(彩色钻石店)"
                                            .taobaoSiteSortComboBox.SelectedIndex = 1
                                        Case "2(黄金店铺)"
                                            .taobaoSiteSortComboBox.SelectedIndex = 2
                                        Case "3(旺铺专业版)"
                                            .taobaoSiteSortComboBox.SelectedIndex = 3
                                        Case "78(C店)"
                                            .taobaoSiteSortComboBox.SelectedIndex = 4
                                        Case "7(三皇冠账户)"
                                            .taobaoSiteSortComboBox.SelectedIndex = 5
                                        Case "9(四皇冠账户)"
                                            .taobaoSiteSortComboBox.SelectedIndex = 6
                                        Case "11(五皇冠账户)"
                                            .taobaoSiteSortComboBox.SelectedIndex = 7
                                        Case "14(一钻账户)"
                                            .taobaoSiteSortComboBox.SelectedIndex = 8
                                        Case "16(二钻账户)"
                                            .taobaoSiteSortComboBox.SelectedIndex = 9
                                        Case "18(三钻账户)"
                                            .taobaoSiteSortComboBox.SelectedIndex = 10
                                        Case "20五钻账户以及以上所有月币月捷豹客户"
                                            .taobaoSiteSortComboBox.SelectedIndex = 11
                                        Case Else
                                            .taobaoSiteSortComboBox.SelectedIndex = 0
                                    End Select
                                ' This is a flag key, so presence alone checks the box.
                                Case "Api接口.是否添加人气"
                                    .consumerProtectionSellerCheckBox.Checked = True

                                ' The stored number is a scaled integer: CType gives an Integer
                                ' and dividing by 100 gives a Double, so "350" shows as 3.5.
                                ' Non-numeric text throws InvalidCastException.
                                Case "Api接口.添加人气基数最小"
                                    .commissionRateCheckBox.Checked = False
                                    .taobaoSiteCommissionLowerNumericUpDown.Value = CType(setting.Value, Integer) / 100
                                    .commissionRateCheckBox.Checked = True
                                Case "Api接口.添加人气基数最大"
                                    .commissionRateCheckBox.Checked = False
                                    .taobaoSiteCommissionUpperNumericUpDown.Value = CType(setting.Value, Integer) / 100
                                    .commissionRateCheckBox.Checked = True
                                Case StringTable.GetString(305095602)
                                    .thirtyDayPromotionCheckBox.Checked = False
                                    ' Unlike the commission bounds, the promotion and deal bounds
                                    ' are stored unscaled and copied as whole numbers.
                                    .taobaoSitePromotionLowerNumericUpDown.Value = CType(setting.Value, Integer)
                                    .thirtyDayPromotionCheckBox.Checked = True
                                Case StringTable.GetString(305095576)
                                    .thirtyDayPromotionCheckBox.Checked = False
                                    .taobaoSitePromotionUpperNumericUpDown.Value = CType(setting.Value, Integer)
                                    .thirtyDayPromotionCheckBox.Checked = True
                                Case StringTable.GetString(305095520)
                                    .totalDealCheckBox.Checked = False
                                    .taobaoSiteDealLowerNumericUpDown.Value = CType(setting.Value, Integer)
                                    .totalDealCheckBox.Checked = True
                                Case StringTable.GetString(305095499)
                                    .totalDealCheckBox.Checked = False
                                    .taobaoSiteDealUpperNumericUpDown.Value = CType(setting.Value, Integer)
                                    .totalDealCheckBox.Checked = True
                                ' The flag keys from here on only check their box.
                                Case StringTable.GetString(305095512)
                                    .couponCheckBox.Checked = True
                                Case StringTable.GetString(305095462)
                                    .vipCardCheckBox.Checked = True
                                Case StringTable.GetString(305095479)
                                    .overseasProductCheckBox.Checked = True
                                Case StringTable.GetString(305095427)
                                    .sevenDayReturnCheckBox.Checked = True
                                Case StringTable.GetString(305097964)
                                    .advancePaymentCheckBox.Checked = True
                                Case StringTable.GetString(305097976)
                                    .thirtyDayRepairCheckBox.Checked = True
                                Case StringTable.GetString(305097922)
                                    .tmallProductCheckBox.Checked = True
                                Case StringTable.GetString(305097900)
                                    .cashOnDeliveryCheckBox.Checked = True
                                ' The page limit is read from GetPage, not from the setting's
                                ' value. A Y of 10 counts as no limit and leaves the box
                                ' unchecked. Any other Y uses X as the page count, so a Page of
                                ' (3,5) checks the box with 3.
                                Case StringTable.GetString(305097916)
                                    If CurrentTask.GetPage().Y = 10 Then
                                        .collectPageCountCheckBox.Checked = False
                                    Else
                                        .collectPageCountCheckBox.Checked = True
                                        .taobaoSitePageCountNumericUpDown.Value = CurrentTask.GetPage().X
                                    End If

                            End Select

                        Next
                        ' This runs after the loop, so it is written whichever keys were present.
                        .onSiteCollectShopCheckBox.Checked = CurrentTask.GetAcqShop()
                    ElseIf Not CurrentTask.PidAcquisition Is Nothing Then
                        ' This branch makes no reset call. It clears both trees, the
                        ' other-conditions list and the price checkbox, and every other control
                        ' keeps its earlier value unless a key below writes it.
                        .taobaoSiteRadioButton.Checked = True
                        .TaobaoSitePidCollectionRadioButton.Checked = True
                        .taobaoSiteCategoryTreeView.Nodes.Clear()
                        .taobaoSiteRegionTreeView.Nodes.Clear()
                        .TaobaoSitePidOtherConditionsCheckedListBox.Items.Clear()
                        .TaobaoSitePidPriceRangeCheckBox.Checked = False
                        ' logBrands gathers the raw values of keys not listed below. It is created
                        ' only when the first such key appears, so the list's Tag is left alone
                        ' for tasks that have none.
                        Dim logBrands As List(Of String) = Nothing

                        For Each setting As KeyValuePair(Of String, String) In CurrentTask.PidAcquisition
                            Select Case setting.Key
                                Case "采集模式"
                                    ' CInt turns the stored text into the page number, and
                                    ' non-numeric text throws.
                                    .TaobaoSitePidPageNumericUpDown.Value = CInt(setting.Value)
                                Case "模版名称"
                                    .TaobaoSitePidKeywordTextBox.Text = setting.Value
                                ' The bounds come from GetPriceRange, so this key's value is not
                                ' read and it only turns the filter on.
                                Case StringTable.GetString(305097735)
                                    .TaobaoSitePidPriceRangeCheckBox.Checked = True
                                    .TaobaoSitePidPriceLowerNumericUpDown.Value = CurrentTask.GetPriceRange().X
                                    .TaobaoSitePidPriceUpperNumericUpDown.Value = CurrentTask.GetPriceRange().Y
                                Case "Api接口.是否白名单"
                                    ' There is no Case Else here, so an unmatched value leaves the
                                    ' sort selection where it was. The API branch falls back to
                                    ' index 0 instead.
                                    Select Case setting.Value
                                        Case StringTable.GetString(305071167)
                                            .TaobaoSitePidSortComboBox.SelectedIndex = 0
                                        Case StringTable.GetString(305071153)
                                            .TaobaoSitePidSortComboBox.SelectedIndex = 1
                                        Case StringTable.GetString(305071104)
                                            .TaobaoSitePidSortComboBox.SelectedIndex = 2
                                        Case StringTable.GetString(305071120)
                                            .TaobaoSitePidSortComboBox.SelectedIndex = 3
                                        Case StringTable.GetString(305071614)
                                            .TaobaoSitePidSortComboBox.SelectedIndex = 4
                                        Case StringTable.GetString(305071565)
                                            .TaobaoSitePidSortComboBox.SelectedIndex = 5
                                        Case StringTable.GetString(305071580)
                                            .TaobaoSitePidSortComboBox.SelectedIndex = 6
                                    End Select
                                Case "淘客类型"
                                    ' The value has the form "id-name", so "50-Shoes" gives a node
                                    ' with text Shoes and Name 50. Only the second segment becomes
                                    ' the text, so "7-A-B" shows A. A value with no hyphen throws.
                                    Dim parts() As String = setting.Value.Split("-"c)
                                    Dim t As New TreeNode(parts(1))
                                    t.Name = parts(0)
                                    t.Checked = True
                                    .taobaoSiteCategoryTreeView.Nodes.Add(t)
                                Case "类目"
                                    ' Each comma-separated part becomes a checked node in the
                                    ' region tree, with text only.
                                    Dim parts() As String = setting.Value.Split(","c)
                                    For i As Integer = 0 To parts.Length - 1
                                        Dim t As New TreeNode(parts(i))
                                        t.Checked = True
                                        .taobaoSiteRegionTreeView.Nodes.Add(t)
                                    Next
                                Case Else
                                    ' Any other key is treated as a condition of the form
                                    ' "key|label". The raw value goes into logBrands, and only the
                                    ' part after the first bar is listed, so "k|Label" shows
                                    ' Label. Items and logBrands are appended together after the
                                    ' list was cleared, so item n matches logBrands(n). A value
                                    ' with no bar throws.
                                    If logBrands Is Nothing Then logBrands = New List(Of String)
                                    logBrands.Add(setting.Value)
                                    .TaobaoSitePidOtherConditionsCheckedListBox.Items.Add(setting.Value.Split("|"c)(1))
                                    ' Each new item is checked. The Tag is given the same list
                                    ' each time, so it holds every entry once the loop ends.
                                    .TaobaoSitePidOtherConditionsCheckedListBox.SetItemChecked(.TaobaoSitePidOtherConditionsCheckedListBox.Items.Count - 1, True)
                                    .TaobaoSitePidOtherConditionsCheckedListBox.Tag = logBrands
                            End Select
                        Next
                    ElseIf Not CurrentTask.ApiShopAcquisition Is Nothing Then
                        ' ResetTaobaoShopOptions runs before the settings loop, so options the
                        ' task does not store keep their reset values.
                        .taobaoShopRadioButton.Checked = True
                        .ResetTaobaoShopOptions()

                        For Each setting As KeyValuePair(Of String, String) In CurrentTask.ApiShopAcquisition
                            Select Case setting.Key
                                Case "信息模板名称"
                                    ' The shop template name goes to the shop keyword box.
                                    .shopCollectionKeywordTextBox.Text = setting.Value
                                Case "Api接口.主分类"
                                    ' The shop category tree is loaded only when it is still
                                    ' empty, using the upload rules' app key and secret. Keys
                                    ' are looked up by node Name; a key with no node returns
                                    ' Nothing and the Checked assignment throws.
                                    If .shopCategoryTreeView.Nodes.Count = 0 Then LoadShopCats(CurrentTask.GetUploadRules().GetAppKey, CurrentTask.GetUploadRules().GetAppSecret)
                                    Dim keys() As String = setting.Value.Split(","c)
                                    For i As Integer = 0 To keys.Length - 1
                                        .shopCategoryTreeView.Nodes(keys(i)).Checked = True
                                    Next

                                ' This uses the same label-to-image mapping as the API branch, but
                                ' here each bound redraws only its own picture box.
                                Case "Api接口.获取邮费"
                                    .shopCreditRangeCheckBox.Checked = True
                                    .taobaoShopCreditLowerPictureBox.Tag = .CreditLevels.IndexOf(setting.Value)
                                    .taobaoShopCreditLowerPictureBox.Image = Choose(CInt(.taobaoShopCreditLowerPictureBox.Tag) + 1, My.Resources._0, My.Resources._1, My.Resources._2, My.Resources._3, My.Resources._4, My.Resources._5, My.Resources._6, My.Resources._7, My.Resources._8, My.Resources._9, My.Resources._10, My.Resources._11, My.Resources._12, My.Resources._13, My.Resources._14, My.Resources._15, My.Resources._16, My.Resources._17, My.Resources._18, My.Resources._19)

                                ' The upper credit bound uses the same key as in the API branch.
                                Case StringTable.GetString(305095186)
                                    .shopCreditRangeCheckBox.Checked = True
                                    .taobaoShopCreditUpperPictureBox.Tag = .CreditLevels.IndexOf(setting.Value)
                                    .taobaoShopCreditUpperPictureBox.Image = Choose(CInt(.taobaoShopCreditUpperPictureBox.Tag) + 1, My.Resources._0, My.Resources._1, My.Resources._2, My.Resources._3, My.Resources._4, My.Resources._5, My.Resources._6, My.Resources._7, My.Resources._8, My.Resources._9, My.Resources._10, My.Resources._11, My.Resources._12, My.Resources._13, My.Resources._14, My.Resources._15, My.Resources._16, My.Resources._17, My.Resources._18, My.Resources._19)

                                Case StringTable.GetString(305071532)
                                    ' An unknown sort value falls back to index 0.
                                    Select Case setting.Value
                                        Case StringTable.GetString(305071547)
                                            .shopCollectionSortComboBox.SelectedIndex = 1
                                        Case StringTable.GetString(305071493)
                                            .shopCollectionSortComboBox.SelectedIndex = 2
                                        Case StringTable.GetString(305071505)
                                            .shopCollectionSortComboBox.SelectedIndex = 3
                                        Case Else
                                            .shopCollectionSortComboBox.SelectedIndex = 0
                                    End Select

                                Case StringTable.GetString(305071485)
                                    ' Only this one value selects shopSortDescendingRadioButton; every other
                                    ' value selects shopSortAscendingRadioButton.
                                    If setting.Value = StringTable.GetString(305071437) Then
                                        .shopSortDescendingRadioButton.Checked = True
                                    Else
                                        .shopSortAscendingRadioButton.Checked = True
                                    End If

                                Case StringTable.GetString(305071426)
                                    .shopCommissionRateCheckBox.Checked = False
                                    ' Shop commission bounds use the same divide-by-100 scaling,
                                    ' so "1250" becomes 12.5.
                                    .shopCommissionLowerNumericUpDown.Value = CType(setting.Value, Integer) / 100
                                    .shopCommissionRateCheckBox.Checked = True
                                Case StringTable.GetString(305071399)
                                    .shopCommissionRateCheckBox.Checked = False
                                    .shopCommissionUpperNumericUpDown.Value = CType(setting.Value, Integer) / 100
                                    .shopCommissionRateCheckBox.Checked = True
                                Case StringTable.GetString(305096890)
                                    .shopCumulativePromotionCheckBox.Checked = False
                                    .shopCumulativePromotionLowerNumericUpDown.Value = CType(setting.Value, Integer)
                                    .shopCumulativePromotionCheckBox.Checked = True
                                Case StringTable.GetString(305096834)
                                    .shopCumulativePromotionCheckBox.Checked = False
                                    .shopCumulativePromotionUpperNumericUpDown.Value = CType(setting.Value, Integer)
                                    .shopCumulativePromotionCheckBox.Checked = True
                                Case StringTable.GetString(305096906)
                                    .shopProductCountCheckBox.Checked = False
                                    .shopProductCountLowerNumericUpDown.Value = CType(setting.Value, Integer)
                                    .shopProductCountCheckBox.Checked = True
                                Case StringTable.GetString(305096913)
                                    .shopProductCountCheckBox.Checked = False
                                    .shopProductCountUpperNumericUpDown.Value = CType(setting.Value, Integer)
                                    .shopProductCountCheckBox.Checked = True
                                Case StringTable.GetString(305096812)
                                    .tmallShopCheckBox.Checked = True
                                Case StringTable.GetString(305097916)
                                    ' This branch treats a Y of 99 as no limit, where the API
                                    ' branch uses 10. Any other Y checks the box and copies X.
                                    If CurrentTask.GetPage().Y = 99 Then
                                        .shopPageCountCheckBox.Checked = False
                                    Else
                                        .shopPageCountCheckBox.Checked = True
                                        .shopPageCountNumericUpDown.Value = CurrentTask.GetPage().X
                                    End If

                            End Select

                        Next
                    End If

                End If

                ' Everything from here on runs for every mode, including the off-site one.
                FormStep = 5
                ' A RatePage of 0 or less means no review collection. 999 means all pages and
                ' resets the count box to 1. Any other positive value is the page count, so 4
                ' selects specified pages with a count of 4.
                .reviewCollectionCheckBox.Checked = CurrentTask.GetRatePage() > 0
                If CurrentTask.GetRatePage() > 0 Then
                    If CurrentTask.GetRatePage() = 999 Then
                        .reviewCollectionAllPagesRadioButton.Checked = True
                        .reviewCollectionPageCountNumericUpDown.Value = 1
                    Else
                        .reviewCollectionSpecifiedPagesRadioButton.Checked = True
                        .reviewCollectionPageCountNumericUpDown.Value = CurrentTask.GetRatePage()
                    End If
                End If
                ' The shuffle flag is copied whether or not review collection is on.
                .deduplicateShuffleCheckBox.Checked = CurrentTask.GetRateRandom()
                ' A non-empty picture path is what marks image downloading. Both paths are copied
                ' even when empty.
                .downloadImagesCheckBox.Checked = CurrentTask.GetPicLocation().Length > 0

                .imageSaveTextBox.Text = CurrentTask.GetPicLocation()
                .dataSaveTextBox.Text = CurrentTask.GetDataLocation()
                ' Scheduling counts as on whenever at least one time is stored, and the
                ' daily-repeat flag is restored separately.
                .scheduledCollectionCheckBox.Checked = CurrentTask.GetAcqTimes().Count > 0
                .DailyRepeatCheckBox.Checked = CurrentTask.GetEveryDay()


                FormStep = 6
                ' The list is cleared first so that an earlier task's times do not stay. Only
                ' TimeOfDay is added, so each stored date-time shows as a time span and its date
                ' part is dropped.
                .specifiedTimesListBox.Items.Clear()
                If CurrentTask.GetAcqTimes().Count > 0 Then
                    For i As Integer = 0 To CurrentTask.GetAcqTimes().Count - 1
                        .specifiedTimesListBox.Items.Add(CurrentTask.GetAcqTimes()(i).TimeOfDay)
                    Next
                End If


                FormStep = 7
                ' Without a catalog name the task uploads to the database GetDatabase names; with one,
                ' a project file is loaded at step 17 instead.
                If CurrentTask.GetCatalogName() Is Nothing Then
                    ' Selection needs the database name to be known to AppData and present among
                    ' the combo items, which are cast to KeyValuePair. If no item matches, the
                    ' previous selection stays. StartBackgroundLoad is detached while
                    ' SelectedIndex changes, so this load does not trigger it, and attached again
                    ' afterwards.
                    If AppData.GetDataBaseInfos().ContainsKey(CurrentTask.GetUploadRules().GetDatabase) Then
                        For i As Integer = 0 To .DatabaseComboBox.Items.Count - 1
                            If CurrentTask.GetUploadRules().GetDatabase = CType(.DatabaseComboBox.Items(i), KeyValuePair(Of String, ApplicationData.DataBaseInfo)).Key Then
                                RemoveHandler .DatabaseComboBox.SelectedIndexChanged, AddressOf StartBackgroundLoad
                                .DatabaseComboBox.SelectedIndex = i
                                AddHandler .DatabaseComboBox.SelectedIndexChanged, AddressOf StartBackgroundLoad
                                Exit For
                            End If
                        Next
                    End If
                End If

                FormStep = 8
                ' The source text is copied as stored.
                .ArticleSourceTextBox.Text = CurrentTask.GetUploadRules().GetSource
                ' GetArcrank goes through CInt and is used directly as the combo index, so it must
                ' be below the item count or the setter throws.
                .ReviewStatusComboBox.SelectedIndex = CInt(CurrentTask.GetUploadRules().GetArcrank)
                ' The click count range is stored as "a-b", so "3-10" puts 3 in ClickCountLowerNumericUpDown and 10 in
                ' ClickCountUpperNumericUpDown. Fewer than two parts throws.
                .ClickCountLowerNumericUpDown.Value = CInt(CurrentTask.GetUploadRules().GetClickCountRange.Split("-"c)(0))
                .ClickCountUpperNumericUpDown.Value = CInt(CurrentTask.GetUploadRules().GetClickCountRange.Split("-"c)(1))
                ' An ItemTable of Nothing means template mode driven by the app key and secret;
                ' otherwise category mode is used. This runs for every acquisition type, so it
                ' decides the final radio state.
                If CurrentTask.GetUploadRules().GetItemTable Is Nothing Then
                    .UploadApiConversionRadioButton.Checked = True
                    .AppKeyTextBox.Text = CurrentTask.GetUploadRules().GetAppKey
                    .AppSecretTextBox.Text = CurrentTask.GetUploadRules().GetAppSecret
                Else
                    .UploadPidConversionRadioButton.Checked = True
                    .tableNameTextBox.Text = CurrentTask.GetUploadRules().GetItemTable
                    .taoDianJinUserPidCheckBox.Checked = CurrentTask.GetUploadRules().GetIsValid
                End If

                FormStep = 9
                ' The favorite count range uses the same "a-b" form.
                .favoriteCountLowerNumericUpDown.Value = CInt(CurrentTask.GetUploadRules().GetFavoriteCountRange.Split("-"c)(0))
                .FavoriteCountUpperNumericUpDown.Value = CInt(CurrentTask.GetUploadRules().GetFavoriteCountRange.Split("-"c)(1))
                ' The internal-link box is checked for any non-empty link table name; the matching
                ' list entry is selected further down.
                .AddInternalLinkCheckBox.Checked = CurrentTask.GetUploadRules().GetKeyLinkTable.Length > 0
                .PseudoOriginalTitleCheckBox.Checked = CurrentTask.GetUploadRules().GetRewriteTitle
                .PseudoOriginalBodyCheckBox.Checked = CurrentTask.GetUploadRules().GetRewriteContent
                ' Special-version settings apply only to database uploads. For a positive count,
                ' Tag is True only during the Checked assignment and is set back to Nothing right
                ' after, so only handlers run by that assignment can see it.
                If CurrentTask.GetCatalogName() Is Nothing Then
                    If CurrentTask.GetUploadRules().GetSpecialVersionNum > 0 Then
                        ' The gallery article count takes the special version number as it is;
                        ' zero or less unchecks the box and leaves the count unchanged.
                        .galleryArticleCountNumericUpDown.Value = CurrentTask.GetUploadRules().GetSpecialVersionNum
                        .enableSpecialUploadCheckBox.Tag = True
                        .enableSpecialUploadCheckBox.Checked = True
                        .enableSpecialUploadCheckBox.Tag = Nothing
                    Else
                        .enableSpecialUploadCheckBox.Checked = False
                    End If
                End If

                FormStep = 10
                ' The entry is selected only when the list already holds that exact name.
                ' Otherwise the previous selection stays, while the checkbox above is still
                ' checked.
                If CurrentTask.GetUploadRules().GetKeyLinkTable.Length > 0 Then
                    If .AddInternalLinkComboBox.Items.Contains(CurrentTask.GetUploadRules().GetKeyLinkTable) Then
                        .AddInternalLinkComboBox.SelectedItem = CurrentTask.GetUploadRules().GetKeyLinkTable
                    End If
                End If

                FormStep = 11
                ' Tag lists follow the same rule: the box follows a non-empty name, and the list
                ' entry is selected only on an exact match.
                .AddTagCheckBox.Checked = CurrentTask.GetUploadRules().GetTagList.Length > 0
                If CurrentTask.GetUploadRules().GetTagList.Length > 0 Then
                    If .AddTagComboBox.Items.Contains(CurrentTask.GetUploadRules().GetTagList) Then
                        .AddTagComboBox.SelectedItem = CurrentTask.GetUploadRules().GetTagList
                    End If
                End If

                FormStep = 12
                ' Presets are matched by key. The checkbox follows a non-empty preset name, and
                ' when AppData knows that preset, the combo index moves to the first item whose
                ' key matches.
                .ThumbnailCheckBox.Checked = CurrentTask.GetUploadRules().GetThumbnailPreset.Length > 0
                If CurrentTask.GetUploadRules().GetThumbnailPreset.Length > 0 Then
                    If AppData.GetThumbnailSizes().ContainsKey(CurrentTask.GetUploadRules().GetThumbnailPreset) Then
                        For i As Integer = 0 To .ThumbnailComboBox.Items.Count - 1
                            Dim t As KeyValuePair(Of String, ApplicationData.PictureSize) = CType(.ThumbnailComboBox.Items(i), KeyValuePair(Of String, ApplicationData.PictureSize))
                            If CurrentTask.GetUploadRules().GetThumbnailPreset = t.Key Then
                                .ThumbnailComboBox.SelectedIndex = i
                                Exit For
                            End If
                        Next
                        .ThumbnailComboBox.SelectedItem = AppData.GetThumbnailSizes()(CurrentTask.GetUploadRules().GetThumbnailPreset)
                    End If
                End If

                FormStep = 13
                ' Watermark presets follow the same pattern, checked against GetWatermarks and the
                ' watermark combo items.
                .ImageWatermarkCheckBox.Checked = CurrentTask.GetUploadRules().GetWatermarkPreset.Length > 0
                If CurrentTask.GetUploadRules().GetWatermarkPreset.Length > 0 Then
                    If AppData.GetWatermarks().ContainsKey(CurrentTask.GetUploadRules().GetWatermarkPreset) Then
                        For i As Integer = 0 To .ImageWatermarkComboBox.Items.Count - 1
                            Dim t As KeyValuePair(Of String, ApplicationData.Watermark) = CType(.ImageWatermarkComboBox.Items(i), KeyValuePair(Of String, ApplicationData.Watermark))
                            If CurrentTask.GetUploadRules().GetWatermarkPreset = t.Key Then
                                .ImageWatermarkComboBox.SelectedIndex = i
                                Exit For
                            End If
                        Next
                    End If
                End If

                FormStep = 14
                ' Resize presets follow it as well, checked against GetSmallPictureSizes.
                .ResizeImageCheckBox.Checked = CurrentTask.GetUploadRules().GetSmallPicturePreset.Length > 0
                If CurrentTask.GetUploadRules().GetSmallPicturePreset.Length > 0 Then
                    If AppData.GetSmallPictureSizes().ContainsKey(CurrentTask.GetUploadRules().GetSmallPicturePreset) Then
                        For i As Integer = 0 To .ResizeImageComboBox.Items.Count - 1
                            Dim t As KeyValuePair(Of String, ApplicationData.PictureSize) = CType(.ResizeImageComboBox.Items(i), KeyValuePair(Of String, ApplicationData.PictureSize))
                            If CurrentTask.GetUploadRules().GetSmallPicturePreset = t.Key Then
                                .ResizeImageComboBox.SelectedIndex = i
                                Exit For
                            End If
                        Next
                    End If
                End If


                FormStep = 15
                ' Unlike the rules above, BodyTemplate has no checkbox; it is selected only when it
                ' is a key in GetContentTemplates.
                If AppData.GetContentTemplates().ContainsKey(CurrentTask.GetUploadRules().GetBodyTemplate) Then
                    ' The items are pairs of template name and template, and the first one whose
                    ' key matches is selected.
                    For i As Integer = 0 To .ExistingTemplateComboBox.Items.Count - 1
                        Dim t As KeyValuePair(Of String, ApplicationData.ContentTemplate) = CType(.ExistingTemplateComboBox.Items(i), KeyValuePair(Of String, ApplicationData.ContentTemplate))
                        If t.Key = CurrentTask.GetUploadRules().GetBodyTemplate Then
                            .ExistingTemplateComboBox.SelectedIndex = i
                            Exit For
                        End If
                    Next
                End If


                FormStep = 16
                .EnableFtpUploadCheckBox.Checked = CurrentTask.GetUploadRules().GetUploadToFtp
                ' These fields are restored only when UploadToFtp is on; otherwise the text boxes
                ' keep whatever they already hold.
                If CurrentTask.GetUploadRules().GetUploadToFtp Then
                    ' GetFtpPort goes through CInt, so it must hold a number within the port box's
                    ' range.
                    .FtpServerTextBox.Text = CurrentTask.GetUploadRules().GetFtpServer
                    .FtpPortNumericUpDown.Value = CInt(CurrentTask.GetUploadRules().GetFtpPort)
                    .ftpServerFolderTextBox.Text = CurrentTask.GetUploadRules().GetFtpDirectory
                    .FtpUsernameTextBox.Text = CurrentTask.GetUploadRules().GetFtpUser
                    .FtpPasswordTextBox.Text = CurrentTask.GetUploadRules().GetFtpPassword
                End If


                FormStep = 17
                ' The caption is restored in both upload modes.
                ._taskNameTextBox.Text = CurrentTask.GetCaption()
                If CurrentTask.GetCatalogName() Is Nothing Then
                    ' classIds and classTables are filled side by side by the chain walks below
                    ' and are handed to BuildRadioRows together.
                    Dim classIds As New List(Of String)
                    Dim classTables As New List(Of DataTable)
                    Dim classId As String = CurrentTask.GetUploadRules().GetTypeId
                    Dim DbInfo As ApplicationData.DataBaseInfo
                    ' A task's own TaskDatabase takes precedence. Otherwise GetDatabase must be a key in
                    ' GetDataBaseInfos or the lookup throws.
                    If Not CurrentTask.TaskDatabase Is Nothing Then
                        DbInfo = CurrentTask.TaskDatabase
                    Else
                        DbInfo = AppData.GetDataBaseInfos()(CurrentTask.GetUploadRules().GetDatabase)
                    End If
                    ' errorText starts empty, so the first test sees no error unless QueryTable
                    ' reports one. It is checked again after each channel-model query.
                    Dim errorText As String = String.Empty

                    FormStep = 18
                    '先转到最小的记录
                    If CurrentTask.GetUploadRules().GetSpecialVersionNum > 0 Then
                        ' A positive SpecialVersionNum uses the second tab and fills the
                        ' description panels; otherwise the first tab is used.
                        .specialUploadTabControl.SelectTab(1)
                        ' The first chain starts at the TypeId read above.
                        Do

                            ' This walks a chain of ids starting at Typeid: each query that
                            ' returns rows records the current id and its table, then the second
                            ' column of the first row becomes the next id. The walk stops at the
                            ' first error or empty result, so an id with no rows yields an empty
                            ' chain.
                            Dim sql As String = StringTable.GetString(305071374) & DbInfo.TablePrefix & StringTable.GetString(305071817) & DbInfo.TablePrefix & StringTable.GetString(305071805) & classId & StringTable.GetString(305071748)

                            Dim classTable As DataTable = AppUtilities.QueryTable(DbInfo.ConnStr, sql, errorText)
                            FormStep = 19

                            ' errorText is tested before Rows is touched, so a query that reported an
                            ' error never has its table read.
                            If errorText.Length = 0 AndAlso classTable.Rows.Count > 0 Then
                                FormStep = 20
                                classIds.Add(classId)
                                classTables.Add(classTable)
                                ' The next id is read from the second column. A DBNull there fails
                                ' the CType to String and ends the load through the Catch.
                                classId = CType(classTable.Rows(0).Item(1), String)
                            Else
                                Exit Do
                            End If
                        Loop
                        FormStep = 21
                        If classIds.Count > 0 Then
                            ' The ids were collected from Typeid outward, so both lists are
                            ' reversed together to keep each id paired with its own table. For
                            ' example, a walk of 12, then 5, then an empty result gives [12, 5],
                            ' which is passed on as [5, 12].
                            classIds.Reverse()
                            classTables.Reverse()
                            ' The reversed lists put the chain's far end first, and BuildRadioRows
                            ' uses them to build the gallery column rows.
                            BuildRadioRows(classIds, classTables, .galleryColumnPanel, .galleryColumnRadioButton, .galleryColumnComboBox)
                        Else
                            ' An empty first chain stops the load here, skipping the channel
                            ' models, the second chain and FormStep 22. The second chain and the
                            ' single-chain branch below only warn and carry on.
                            MessageBox.Show("区域范围内没有类目记录!!!")
                            Return
                        End If

                        ' A single query fills the channel models. errorText is tested straight
                        ' after, so a failure stops the load before the list is bound.
                        Dim sampleTable As DataTable = AppUtilities.QueryTable(DbInfo.ConnStr, StringTable.GetString(305071704) & DbInfo.TablePrefix & StringTable.GetString(305071664), errorText)
                        If errorText.Length > 0 Then
                            MessageBox.Show("采集描述遇到未知错误!!")
                            Return
                        End If

                        ' The list is bound to the table, so the stored ChannelTypeid is matched
                        ' against the id column and selected through the binding's Position rather
                        ' than by display text.
                        .galleryChannelModelComboBox.DataSource = sampleTable
                        .galleryChannelModelComboBox.DisplayMember = "TitleName"
                        For i As Integer = 0 To sampleTable.Rows.Count - 1
                            If sampleTable.Rows(i)("id") = CurrentTask.GetUploadRules().GetChannelTypeId Then
                                ' Setting Position on the table's binding manager moves the bound
                                ' combo box to row i.
                                .galleryChannelModelComboBox.BindingContext(sampleTable).Position = i
                                Exit For
                            End If
                        Next

                        ' A negative SecondTypeid skips the second chain. A non-numeric value throws
                        ' on CInt.
                        If CInt(CurrentTask.GetUploadRules().GetSecondTypeId) >= 0 Then
                            classId = CurrentTask.GetUploadRules().GetSecondTypeId
                            ' The lists are emptied so the second chain starts fresh. FormStep
                            ' reuses 19 to 21 here, so a reported step does not say which chain
                            ' was running.
                            classIds.Clear()
                            classTables.Clear()
                            Do

                                ' This query is built the same way as before, with SecondTypeId as
                                ' the starting id.
                                Dim sql As String = StringTable.GetString(305071374) & DbInfo.TablePrefix & StringTable.GetString(305071817) & DbInfo.TablePrefix & StringTable.GetString(305071805) & classId & StringTable.GetString(305071748)

                                Dim classTable As DataTable = AppUtilities.QueryTable(DbInfo.ConnStr, sql, errorText)
                                FormStep = 19

                                If errorText.Length = 0 AndAlso classTable.Rows.Count > 0 Then
                                    FormStep = 20
                                    classIds.Add(classId)
                                    classTables.Add(classTable)
                                    classId = CType(classTable.Rows(0).Item(1), String)
                                Else
                                    Exit Do
                                End If
                            Loop
                            FormStep = 21
                            If classIds.Count > 0 Then
                                classIds.Reverse()
                                classTables.Reverse()
                                ' The second chain fills the article column controls, and an empty
                                ' result only shows a warning.
                                BuildRadioRows(classIds, classTables, .articleColumnPanel, .articleColumnRadioButton, .articleColumnComboBox)
                            Else
                                MessageBox.Show("区域范围内没有类目记录!!!")
                            End If

                            ' The same channel-model query runs again, so the article list gets
                            ' its own table.
                            sampleTable = AppUtilities.QueryTable(DbInfo.ConnStr, StringTable.GetString(305071704) & DbInfo.TablePrefix & StringTable.GetString(305071664), errorText)
                            If errorText.Length > 0 Then
                                MessageBox.Show(StringTable.GetString(305072086))
                                Return
                            End If

                            .articleChannelModelComboBox.DataSource = sampleTable
                            .articleChannelModelComboBox.DisplayMember = "TitleName"
                            For i As Integer = 0 To sampleTable.Rows.Count - 1
                                ' This list is matched on SecondChannelTypeid, not ChannelTypeid.
                                If sampleTable.Rows(i)("id") = CurrentTask.GetUploadRules().GetSecondChannelTypeId Then
                                    .articleChannelModelComboBox.BindingContext(sampleTable).Position = i
                                    Exit For
                                End If
                            Next
                        End If

                    Else
                        ' Without a description count there is only one chain, starting at
                        ' Typeid, and its result goes to the first panel.
                        .specialUploadTabControl.SelectTab(0)

                        ' This loop does not set FormStep 20, so a failure while reading a row
                        ' reports step 19.
                        Do

                            Dim sql As String = StringTable.GetString(305071374) & DbInfo.TablePrefix & StringTable.GetString(305071817) & DbInfo.TablePrefix & StringTable.GetString(305071805) & classId & StringTable.GetString(305071748)

                            Dim classTable As DataTable = AppUtilities.QueryTable(DbInfo.ConnStr, sql, errorText)
                            FormStep = 19

                            If errorText.Length = 0 AndAlso classTable.Rows.Count > 0 Then
                                classIds.Add(classId)
                                classTables.Add(classTable)
                                classId = CType(classTable.Rows(0).Item(1), String)
                            Else
                                Exit Do
                            End If
                        Loop
                        If classIds.Count > 0 Then
                            classIds.Reverse()
                            classTables.Reverse()
                            ' The result goes to the upload column group box instead of the
                            ' gallery or article panels.
                            BuildRadioRows(classIds, classTables, ._uploadColumnGroupBox, ._uploadColumnRadioButton, ._uploadColumnComboBox)
                        Else
                            MessageBox.Show("区域范围内没有类目记录!!!")
                        End If
                        ' Channel models are fetched even when the chain above came back empty.
                        Dim sampleTable As DataTable = AppUtilities.QueryTable(DbInfo.ConnStr, StringTable.GetString(305071704) & DbInfo.TablePrefix & StringTable.GetString(305071664), errorText)

                        If errorText.Length > 0 Then
                            MessageBox.Show("采集描述遇到未知错误!!")
                            Return
                        End If

                        ' This list is bound like the others and matched on ChannelTypeid.
                        .channelModelComboBox.DataSource = sampleTable
                        .channelModelComboBox.DisplayMember = "TitleName"
                        For i As Integer = 0 To sampleTable.Rows.Count - 1
                            If sampleTable.Rows(i)("id") = CurrentTask.GetUploadRules().GetChannelTypeId Then
                                .channelModelComboBox.BindingContext(sampleTable).Position = i
                                Exit For
                            End If
                        Next

                    End If

                Else
                    ' The project path is built from the startup folder and the catalog name. If the file
                    ' is missing, the user is warned and the project is not loaded.
                    Dim ProjectPath As String = Application.StartupPath & StringTable.GetString(305089906) & CurrentTask.GetCatalogName() & StringTable.GetString(305089860)
                    ' LoadProject runs only for a file that exists. After it loads, the advanced
                    ' upload checkbox is turned on, and a missing file leaves that checkbox
                    ' unchanged.
                    If System.IO.File.Exists(ProjectPath) Then
                        LoadProject(ProjectPath)
                        .enableAdvancedUploadCheckBox.Checked = True
                    Else
                        MessageBox.Show(StringTable.GetString(305071944), "提示", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                End If

            End With
            ' This is reached only when the whole With block completes; every Return above leaves
            ' FormStep lower.
            FormStep = 22
        Catch ex As Exception
            ' Any exception from any step ends the load here. SendToForm gets the exception text
            ' and FormStep, appended directly after a fixed label, while controls already written
            ' keep their new values.
            SendToForm(StringTable.GetString(305101337) & ex.Message & "步骤10" & CStr(FormStep))
        End Try

    End Sub

End Module
