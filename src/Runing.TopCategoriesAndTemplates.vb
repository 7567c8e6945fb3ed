' Handles events of the task-management panel and loads data for it from the web, from Top API
' responses and from a database. The combo-point fetch scrapes a page for a seller nickname and
' keeps its parsed (item id, seller id) pairs in PointListComboBox.Tag, in the same order as the
' list items. Region and item-category trees store each API id in the node Name. Parent nodes are
' then found by key. Categories load one level at a time through an "Add" placeholder node unless
' allCategoriesCheckBox is checked. QueryTable and TryLoadSettings find template tables through a
' shared template listing query, and OnSaveSettingsClick hands the connection settings and flags
' to RunExportJob on a new thread.
Imports System.Text
Imports System.Text.RegularExpressions
Imports Top.Api
Imports Top.Api.Request
Imports Top.Api.Response
Imports Top.Api.Domain
Imports System.Threading
Imports MySql.Data.MySqlClient
Imports Ahx
Imports System.Web
Imports System.Security.Cryptography

Partial Public Module Runing

    ''' <summary>
    ''' 获取选中货源的第N页的搭配购列表
    ''' </summary>
    Private Sub OnFetchPointsClick(ByVal sender As Object, ByVal e As System.EventArgs)

        ' The With block evaluates GetTaskManageGroup once, and every dotted member below refers
        ' to that same group.
        With GetTaskManageGroup()
            ' An empty nickname stops here before any network call is made.
            If .sellerNickComboBox.Text.Trim.Length = 0 Then
                MessageBox.Show("没有与该货源匹配的记录", "提示", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                .sellerNickComboBox.Focus()
            Else
                Dim sellerNick As String = .sellerNickComboBox.Text.Trim
                Dim comboUrl As String = "http://gw.alimama.com/tkapi/queryTaoCanPage.htm?type=taocanpage&sellerNickName=" & sellerNick

                Try
                    ' Invoke runs UpdateProgress on the main form's thread; the matching call with
                    ' False sits after the Try block, so it also runs after a caught failure.
                    GetMainForm().Invoke(New ProgressCallback(AddressOf UpdateProgress), True, "获取搭配信息中", False, -1, -1) '调用修改状态栏的执行状况的代理
                    Dim content As String = GetHtml(comboUrl, CreateCookies(), Nothing, Nothing, True)
                    ' Takes only the first match of either alternative, from the marker to the
                    ' next ">"; Singleline lets "." cross line breaks, and no match gives an empty
                    ' Value, which leads to the warning in the Else branch.
                    Dim feedData As String = Regex.Match(content, "total_results.+?>|FEED_DATAS.+?>", RegexOptions.Singleline).Value
                    If feedData.Length > 0 Then
                        Dim pids As New List(Of Integer)
                        Dim itemPoints As New List(Of Point)
                        ' Each match must contain, in order, the leading quoted marker, itemnum,
                        ' item_id followed by digits and nid followed by digits, and it ends at
                        ' the next "}"; the greedy ".+" after itemnum runs to the last item_id
                        ' that still allows the rest to match.
                        Dim comboMatches As MatchCollection = Regex.Matches(feedData, """详细\\u641c\\u7d22\\u4e86\\u7528\\u6237.+?itemnum.+item_id.+?(\d+).+?nid.+?(\d+).+?\}", RegexOptions.Singleline)

                        Dim swap As Integer
                        For Each comboMatch As Match In comboMatches
                            ' The group text is converted implicitly to Integer; a missing "pid"
                            ' gives an empty string and a number beyond Integer range overflows,
                            ' and both throw into the outer Catch.
                            Dim pid As Integer = Regex.Match(comboMatch.Value, """pid.+?(\d+)").Groups(1).Value
                            Dim itemId As Integer = Regex.Match(comboMatch.Value, """item_id.+?(\d+)").Groups(1).Value 'itemId
                            Dim sellerId As Integer = Regex.Match(comboMatch.Value, """nid.+?(\d+)").Groups(1).Value 'sellerId
                            ' pids and itemPoints are filled in step, so index i in one list
                            ' always belongs to index i in the other.
                            pids.Add(pid)
                            ' Point is used only as a pair here: X is the item id and Y is the
                            ' seller id.
                            itemPoints.Add(New Point(itemId, sellerId))
                        Next
                        ' This is one pass of adjacent swaps, not a full sort: it moves the
                        ' smallest pid to the end and leaves the rest partly ordered; for example
                        ' 1,2,3 becomes 2,3,1.
                        For i = 1 To pids.Count - 1
                            If pids(i - 1) < pids(i) Then
                                swap = pids(i - 1)
                                pids(i - 1) = pids(i)
                                pids(i) = swap
                                ' The Point is swapped along with its pid so the two lists stay
                                ' paired.
                                Dim swapPoint As Point = itemPoints(i - 1)
                                itemPoints(i - 1) = itemPoints(i)
                                itemPoints(i) = swapPoint
                            End If
                        Next
                        .PointListComboBox.Items.Clear()
                        For i = 0 To pids.Count - 1
                            ' An item id of 0 gives "pid-sellerId(未授权)", a seller id of 0 gives
                            ' "pid-itemId(未添加)", and otherwise, for pid 5, item 100 and seller 7,
                            ' the entry is "5-100-7".
                            If itemPoints(i).X = 0 Then
                                .PointListComboBox.Items.Add(pids(i) & "-" & itemPoints(i).Y & "(未授权)")
                            Else
                                If itemPoints(i).Y = 0 Then
                                    .PointListComboBox.Items.Add(pids(i) & "-" & itemPoints(i).X & "(未添加)")
                                Else
                                    .PointListComboBox.Items.Add(pids(i) & "-" & itemPoints(i).X & "-" & itemPoints(i).Y)
                                End If
                            End If
                        Next
                        ' If the feed block matched but held no combos, the list is empty and this
                        ' assignment throws, so control goes to the Catch message.
                        .PointListComboBox.SelectedIndex = 0
                        ' Tag holds itemPoints in the same order as the combo items, so SelectedIndex can
                        ' be used directly as an index into it.
                        .PointListComboBox.Tag = itemPoints
                    Else
                        MessageBox.Show(StringTable.GetString(305078502), "提示", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If

                Catch ex As Exception
                    ' Any exception from the download, the parsing or the list update ends up
                    ' here.
                    MessageBox.Show("网络异常,请。。无宝贝", "提示", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End Try

                GetMainForm().Invoke(New ProgressCallback(AddressOf UpdateProgress), False, "搭配信息获取完毕", False, -1, -1)
            End If
        End With
    End Sub

    ''' <summary>
    ''' 获取所有地区信息
    ''' </summary>
    Private Sub OnLoadAreasClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Both the key and the secret must be non-blank before the API is called.
        If GetTaskManageGroup.taobaoSiteAppKeyTextBox.Text.Trim.Length = 0 OrElse GetTaskManageGroup.taobaoSiteAppSecretTextBox.Text.Trim.Length = 0 Then
            MessageBox.Show("请将KEY和PASS填写完整", "提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If


        Dim res As AreasGetResponse = GetAreas(GetTaskManageGroup.taobaoSiteAppKeyTextBox.Text.Trim, GetTaskManageGroup.taobaoSiteAppSecretTextBox.Text.Trim)
        If res.IsError Then
            MessageBox.Show("获取子类目信息时发生错误", "提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        Else
            '删除所有节点
            GetTaskManageGroup.taobaoSiteRegionTreeView.Nodes.Clear()
            '添加顶级节点
            Dim noneNode As New TreeNode("【无】")
            ' Name is a String, so the "none" node gets the key "0".
            noneNode.Name = 0
            GetTaskManageGroup.taobaoSiteRegionTreeView.Nodes.Add(noneNode)
            '确定省、市节点信息
            For i As Integer = 0 To res.Areas.Count - 1
                ' Type "10" areas go at the top level with Name set to their Id, so the second
                ' pass can find them by key.
                If res.Areas(i).Type = "10" Then
                    Dim areaNode As New TreeNode(res.Areas(i).Name)
                    areaNode.Name = res.Areas(i).Id
                    GetTaskManageGroup.taobaoSiteRegionTreeView.Nodes.Add(areaNode)
                End If
            Next
            '确定区节点信息

            For i As Integer = 0 To res.Areas.Count - 1
                ' A second pass is used so that every parent already exists whatever order the API
                ' returns. Type "20" areas hang under the top-level node whose Name equals their
                ' ParentId, and areas of any other type are skipped.
                If res.Areas(i).Type = "20" Then
                    ' The string indexer searches only the top-level nodes and gives Nothing when
                    ' no key matches, so an area whose parent is missing is dropped.
                    Dim parentNode As TreeNode = GetTaskManageGroup.taobaoSiteRegionTreeView.Nodes(res.Areas(i).ParentId.ToString())
                    If Not parentNode Is Nothing Then
                        Dim areaNode As New TreeNode(res.Areas(i).Name)
                        areaNode.Name = res.Areas(i).Id
                        parentNode.Nodes.Add(areaNode)
                    End If
                End If
            Next

        End If
    End Sub

    ''' <summary>
    ''' 获取所有子类目
    ''' </summary>
    Private Sub OnLoadItemCatsClick(ByVal sender As Object, ByVal e As System.EventArgs)
        If GetTaskManageGroup.taobaoSiteAppKeyTextBox.Text.Trim.Length = 0 OrElse GetTaskManageGroup.taobaoSiteAppSecretTextBox.Text.Trim.Length = 0 Then
            MessageBox.Show("请将KEY和PASS填写完整", "提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        ' Clearing first keeps repeated clicks from duplicating nodes.
        GetTaskManageGroup.taobaoSiteCategoryTreeView.Nodes.Clear()
        ' The "none" node is added only when UserName converts to a positive number; text that is
        ' not numeric throws here, since there is no Try.
        If CInt(AppUtilities.UserName) > 0 Then
            Dim noneNode As New TreeNode("【无】")
            noneNode.Name = "0"
            GetTaskManageGroup.taobaoSiteCategoryTreeView.Nodes.Add(noneNode)
        End If
        ' A parent cid of 0 requests the top-level categories.
        Dim nodes() As TreeNode = BuildItemCatNodes(GetTaskManageGroup.taobaoSiteAppKeyTextBox.Text.Trim, GetTaskManageGroup.taobaoSiteAppSecretTextBox.Text.Trim, 0)
        ' Nothing means the API reported an error and BuildItemCatNodes has already shown a
        ' message.
        If Not nodes Is Nothing Then
            GetTaskManageGroup.taobaoSiteCategoryTreeView.Nodes.AddRange(nodes)
        End If
    End Sub

    ''' <summary>
    ''' 获取商品的子类目
    ''' </summary>
    Private Sub OnTreeNodeExpanded(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)
        If GetTaskManageGroup.taobaoSiteAppKeyTextBox.Text.Trim.Length = 0 OrElse GetTaskManageGroup.taobaoSiteAppSecretTextBox.Text.Trim.Length = 0 Then
            MessageBox.Show("请将KEY和PASS填写完整", "提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        '获取当前展开的节点
        Dim currentNode As TreeNode = e.Node
        ' With all categories selected, expanding any node below the top level does nothing.
        If GetTaskManageGroup.allCategoriesCheckBox.Checked = True AndAlso e.Node.Parent IsNot Nothing Then
            '获取所有子节点时，非一级节点直接退出
            Return
        End If

        ' The placeholder is removed before loading, so children are fetched only on the first
        ' expand; later expands find no "Add" node and do nothing.
        If currentNode.Nodes("Add") Is Nothing = False Then
            currentNode.Nodes("Add").Remove()
            '获取子类目
            Dim nodes() As TreeNode = BuildItemCatNodes(GetTaskManageGroup.taobaoSiteAppKeyTextBox.Text.Trim, GetTaskManageGroup.taobaoSiteAppSecretTextBox.Text.Trim, CLng(currentNode.Name))
            If Not nodes Is Nothing Then
                currentNode.Nodes.AddRange(nodes)
            End If
        End If
    End Sub

    ''' <summary>
    ''' 获取商品的子类目
    ''' </summary>
    Public Function BuildItemCatNodes(ByVal appKey As String, ByVal appSecret As String, ByVal parentCid As Long) As TreeNode()
        '获取商品子类目
        Dim res As ItemcatsGetResponse = GetItemCategories(appKey, appSecret, parentCid)
        ' On an API error a message is shown and Nothing is returned; both callers then add
        ' nothing.
        If res.IsError = True Then
            MessageBox.Show("获取子类目信息时发生错误", "提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        Else
            Dim nodes As New List(Of TreeNode)
            For i As Integer = 0 To res.ItemCats.Count - 1
                Dim catNode As New TreeNode(res.ItemCats(i).Name)
                ' Name holds the cid, which OnTreeNodeExpanded converts back with CLng, and Tag
                ' keeps the whole category object.
                catNode.Name = res.ItemCats(i).Cid
                catNode.Tag = res.ItemCats(i)
                ' The empty "Add" child gives a parent category an expand glyph and is the key
                ' OnTreeNodeExpanded looks for; with all categories checked, no placeholder is
                ' added.
                If GetTaskManageGroup.allCategoriesCheckBox.Checked = False AndAlso res.ItemCats(i).IsParent Then
                    '只需要下一级时，判断当前节点是否有子节点
                    '添加一个空节点，只用于展开
                    Dim expandMarker As New TreeNode(String.Empty)
                    expandMarker.Name = "Add"
                    catNode.Nodes.Add(expandMarker)
                End If
                nodes.Add(catNode)
            Next

            ' The array can be empty when the category has no children.
            Return nodes.ToArray()
        End If
    End Function

    ''' <summary>
    ''' 获取所有卖家类目
    ''' </summary>
    Private Sub OnLoadShopCatsClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Loading happens only while the tree is empty, so later clicks neither reload nor
        ' duplicate nodes.
        If GetTaskManageGroup.shopCategoryTreeView.Nodes.Count = 0 Then
            If GetTaskManageGroup.shopCollectionAppKeyTextBox.Text.Trim.Length = 0 OrElse GetTaskManageGroup.shopCollectionAppSecretTextBox.Text.Trim.Length = 0 Then
                MessageBox.Show("请将KEY和PASS填写完整", "提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If
            LoadShopCats(GetTaskManageGroup.shopCollectionAppKeyTextBox.Text.Trim, GetTaskManageGroup.shopCollectionAppSecretTextBox.Text.Trim)
        End If

    End Sub

    ''' <summary>
    ''' 获取所有卖家类目
    ''' </summary>
    Public Sub LoadShopCats(ByVal appKey As String, ByVal appSecret As String)
        Dim res As ShopcatsListGetResponse = GetShopCategories(appKey, appSecret)
        If res.IsError = False Then
            ' Nodes are appended without clearing; in this file the only caller runs when the tree
            ' is empty.
            Dim nodes As TreeNodeCollection = GetTaskManageGroup.shopCategoryTreeView.Nodes
            For Each shopCat As Top.Api.Domain.ShopCat In res.ShopCats
                Dim catNode As New TreeNode(shopCat.Name)
                ' The cid becomes the node key and Tag keeps the ShopCat object.
                catNode.Name = shopCat.Cid
                catNode.Tag = shopCat
                nodes.Add(catNode)
            Next
        Else
            MessageBox.Show("获取卖家自定义类目时发生错误", "提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    ''' <summary>
    ''' 获取可用的样例数据
    ''' </summary>
    Public Function QueryTable(ByVal database As String, ByVal connectionString As String, ByVal keyValue As String, ByVal tableName As String) As DataTable
        Try
            Dim msg As String = String.Empty
            ' When a table name is given, the function returns inside this block either way, and the
            ' template lookup below is skipped.
            If tableName IsNot Nothing Then

                ' The query text is built by placing tableName and keyValue between fixed
                ' string-table pieces.
                Dim tableSql As String = StringTable.GetString(305071374) & tableName & StringTable.GetString(305078650) & keyValue & StringTable.GetString(305078598)
                Dim table As DataTable = AppUtilities.QueryTable(connectionString, tableSql, msg)
                ' A null table shows the authorization message and returns Nothing; a table that
                ' is returned is named after tableName.
                If Not table Is Nothing Then
                    table.TableName = tableName
                    Return table
                Else
                    MessageBox.Show("未能获取业务参数数据,请检查应用授权情况!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return Nothing
                End If

            End If

            ' The template listing query is shared with TryLoadSettings; success is judged only by
            ' msg staying empty.
            Dim templatesSql As String = StringTable.GetString(305079022)
            Dim templates As DataTable = AppUtilities.QueryTable(connectionString, templatesSql, msg)
            If msg.Length = 0 Then
                ' Rows are filtered on tb_id equal to database. With no matching row, the index
                ' below throws and the Catch returns Nothing.
                Dim templateRows As DataRow() = templates.Select("tb_id='" & database & "'")
                Dim templateName As String = templateRows(0)(0)
                ' The prefix is stripped, so "get_template_x" becomes "x"; this is stored before
                ' the second query and stays set even when that query fails.
                LastTemplateName = templateName.Replace("get_template_", String.Empty)

                Dim templateSql As String = StringTable.GetString(305078995) & templateName & StringTable.GetString(305078931)
                Dim templateTable As DataTable = AppUtilities.QueryTable(connectionString, templateSql, msg)
                If Not templateTable Is Nothing Then
                    ' The table is named after the full template name, prefix included.
                    templateTable.TableName = templateName
                    Return templateTable
                Else
                    MessageBox.Show("未能获取业务参数数据,请检查应用授权情况!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return Nothing
                End If
            Else
                MessageBox.Show("未能获取业务参数数据,请检查应用授权情况!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return Nothing
            End If

        Catch ex As Exception
            ' Exceptions are reported through SendToForm rather than a message box, and the caller
            ' gets Nothing.
            SendToForm("获取可用的样例数据异常：" & ex.Message & StringTable.GetString(305078861))
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' 获取模板所需参数，已采集的数据
    ''' </summary>
    Public Function TryLoadSettings(ByVal database As String, ByVal connectionString As String, ByRef errmsg As String, _
                                 ByRef bBaoyou As Boolean, ByRef bYouhei As Boolean, ByRef bHuodao As Boolean, ByRef bXiaoliang As Boolean, ByRef bMaizhang As Boolean, ByRef bPaimai As Boolean) As Boolean
        Try
            Dim msg As String = String.Empty
            Dim sql As String = StringTable.GetString(305079022)
            ' connectionString is used as in QueryTable above, and database
            ' is used only as the tb_id prefix.
            Dim table As DataTable = AppUtilities.QueryTable(connectionString, sql, msg)
            If msg.Length = 0 Then
                ' Two row sets come from appending two different string-table suffixes to
                ' database; the first row of each names a template.
                Dim firstRows As DataRow() = table.Select("tb_id='" & database & StringTable.GetString(305078874))
                Dim secondRows As DataRow() = table.Select("tb_id='" & database & StringTable.GetString(305078845))
                Dim templateName As String
                Try
                    ' A missing first template sets the error text and returns False before any
                    ' flag is set.
                    templateName = firstRows(0)(0)
                Catch ex As Exception
                    errmsg = StringTable.GetString(305078788)
                    Return False
                End Try
                ' On the success path errmsg carries the template name without its prefix, not an
                ' error.
                errmsg = templateName.Replace("get_template_", String.Empty)

                ' Each probe counts as found when msg stays empty; the returned table itself is
                ' not examined.
                sql = StringTable.GetString(305079240) & templateName & StringTable.GetString(305084526)
                table = AppUtilities.QueryTable(connectionString, sql, msg)
                If msg.Length = 0 Then
                    ' Flags are only ever set to True here, so the caller must pass them in as
                    ' False. A missing second template returns False with the first three set.
                    bBaoyou = True
                End If

                sql = StringTable.GetString(305079210) & templateName & StringTable.GetString(305084526)
                table = AppUtilities.QueryTable(connectionString, sql, msg)
                If msg.Length = 0 Then
                    bYouhei = True
                End If

                sql = StringTable.GetString(305079182) & templateName & StringTable.GetString(305084526)
                table = AppUtilities.QueryTable(connectionString, sql, msg)
                If msg.Length = 0 Then
                    bHuodao = True
                End If

                Try
                    ' The last three probes use the second template's name.
                    templateName = secondRows(0)(0)
                Catch ex As Exception
                    errmsg = StringTable.GetString(305078788)
                    Return False
                End Try

                sql = StringTable.GetString(305079187) & templateName & StringTable.GetString(305084526)
                table = AppUtilities.QueryTable(connectionString, sql, msg)
                If msg.Length = 0 Then
                    bXiaoliang = True
                End If

                sql = StringTable.GetString(305079160) & templateName & StringTable.GetString(305084526)
                table = AppUtilities.QueryTable(connectionString, sql, msg)
                If msg.Length = 0 Then
                    bMaizhang = True
                End If

                sql = StringTable.GetString(305079134) & templateName & StringTable.GetString(305084526)
                table = AppUtilities.QueryTable(connectionString, sql, msg)
                If msg.Length = 0 Then
                    bPaimai = True
                End If

                ' True is returned even if some probes failed; those flags simply stay as passed
                ' in.
                Return True
            Else
                ' A failed template listing returns its message as errmsg.
                errmsg = msg
                Return False
            End If

        Catch ex As Exception
            ' Any other exception returns False with the exception text.
            errmsg = ex.Message
            Return False
        End Try
    End Function

    '采集数据，发布淘宝,多线程
    Private Sub OnSaveSettingsClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' DatabaseUserTextBox.Tag must be a Boolean array with at least 7 elements, or the cast or the indexing
        ' below throws. Element 0 is not used.
        Dim flags As Boolean() = CType(GetTaskManageGroup.DatabaseUserTextBox.Tag, Boolean())
        ' In VB, CInt(True) is -1, so each flag is sent as "-1" or "0". The flags fill positions 5
        ' to 10, and websiteProgramComboBox.Text is the only text value not trimmed.
        Dim infos() As String = {GetTaskManageGroup.databaseAddressTextBox.Text.Trim, GetTaskManageGroup.databaseNameTextBox.Text.Trim, GetTaskManageGroup.DatabaseUserTextBox.Text.Trim, GetTaskManageGroup.databasePasswordTextBox.Text, CStr(GetTaskManageGroup.websiteProgramComboBox.Tag), CStr(CInt(flags(1))), CStr(CInt(flags(2))), CStr(CInt(flags(3))), CStr(CInt(flags(4))), CStr(CInt(flags(5))), CStr(CInt(flags(6)))}

        ' RunExportJob receives infos as its Object argument on a new thread, so the click handler
        ' returns at once.
        Dim worker As New Threading.Thread(New Threading.ParameterizedThreadStart(AddressOf RunExportJob))

        worker.Start(infos)
    End Sub
End Module
