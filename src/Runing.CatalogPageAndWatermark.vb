' Builds a four-level catalog of page links from a fetched XML page, lets the user browse it
' through four linked list boxes, and draws a watermark placement preview. LoadCatalogPage fetches
' and parses the page, sends progress and list-filling calls to the main form through Invoke, and
' stores the result in the shared PageCatalog. The selection handlers then index PageCatalog with
' the selected text of each list box in turn. OnEntrySelected can replace a level-3 entry with a
' second fetched list, so PageCatalog still changes after loading. RenderPreview fades a
' background image, places the watermark with ComputePosition and hands the finished bitmap to the
' PictureBox.
Imports System.IO
Imports System.Xml
Imports System.Drawing.Drawing2D

Partial Module Runing

    ''' <summary>
    ''' Rebuilds PageCatalog as category name, then child name, then entry name, then a dictionary
    ''' of key to URL. Form calls go through Invoke, which runs the delegate on the form's thread
    ''' and waits for it, so each progress message is shown before parsing continues. Any exception
    ''' while parsing discards the whole catalog, for example a missing node or attribute, or a
    ''' repeated name that makes Dictionary.Add throw.
    ''' </summary>
    Public Sub LoadCatalogPage()
        GetMainForm().Invoke(New ProgressCallback(AddressOf UpdateProgress), True, StringTable.GetString(305080616), False, -1, -1)
        Dim url As String = StringTable.GetString(305125244)

        Dim doc As XmlDocument = AppUtilities.FetchWebPageAsXml(url, System.Text.Encoding.UTF8, Nothing, Nothing)
        ' A new dictionary is assigned before parsing, and both failure paths replace it with
        ' Nothing, so callers never keep a partial catalog after this returns.
        PageCatalog = New Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String))))
        If Not doc Is Nothing Then
            Try
                Dim nodes As XmlNodeList = doc.SelectNodes(StringTable.GetString(305125215))
                For categoryIndex As Int32 = 0 To nodes.Count - 1
                    ' The matched node's first grandchild holds the category name and link. Going
                    ' three ParentNode steps up from that grandchild reaches the matched node's
                    ' own parent, whose attribute gives the id used to find the group list.
                    Dim categoryNode As XmlNode = nodes(categoryIndex).ChildNodes(0).ChildNodes(0)
                    Dim attributes As XmlAttributeCollection = categoryNode.ParentNode.ParentNode.ParentNode.Attributes
                    Dim catId As String = attributes(StringTable.GetString(305125177)).Value
                    ' The group container is found by an XPath built from two fixed parts around
                    ' the category id. If nothing matches, groupsNode is Nothing and the group
                    ' loop throws into the Catch.
                    Dim groupsNode As XmlNode = doc.SelectSingleNode(StringTable.GetString(305125134) + catId + StringTable.GetString(305125136))

                    Dim children As New Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String)))
                    Dim link As String = categoryNode.ChildNodes(0).Attributes(StringTable.GetString(305124539)).Value
                    ' Links containing this string get no combined three-URL entry. Every other
                    ' link gets one under key StringTable.GetString(305124518).
                    If Not link.Contains(StringTable.GetString(305123558)) Then
                        Dim urls As New Dictionary(Of String, String)
                        ' Split on "?" keeps only the part before the first query mark, so
                        ' "list/a.html?p=2" becomes "list/a.html" before the suffix is appended. A
                        ' link with no "?" is used whole.
                        urls.Add(StringTable.GetString(305123578), link.Split("?"c)(0) + StringTable.GetString(305123535))
                        urls.Add(StringTable.GetString(305081151), link.Split("?"c)(0) + StringTable.GetString(305123545))
                        urls.Add(StringTable.GetString(305124968), link.Split("?"c)(0) + StringTable.GetString(305123491))
                        Dim allGroup As New Dictionary(Of String, Dictionary(Of String, String))
                        allGroup.Add(StringTable.GetString(305124518), urls)
                        children.Add(StringTable.GetString(305124518), allGroup)
                    End If

                    For groupIndex As Int32 = 0 To groupsNode.ChildNodes.Count - 1
                        ' Group nodes whose attribute equals the fixed value are skipped. A group
                        ' node without that attribute makes Attributes return Nothing, and .Value
                        ' throws into the Catch.
                        If groupsNode.ChildNodes(groupIndex).Attributes(StringTable.GetString(305123464)).Value = StringTable.GetString(305123484) Then
                            Continue For
                        End If
                        Dim titleNode As XmlNode = groupsNode.ChildNodes(groupIndex).ChildNodes(0)
                        Dim listNode As XmlNode = groupsNode.ChildNodes(groupIndex).ChildNodes(1)

                        ' Entries are the children of the first child of the group's second node.
                        ' The first node carries the group title and link.
                        Dim fieldNodes As XmlNodeList = listNode.ChildNodes(0).ChildNodes '字段列表
                        Dim group As New Dictionary(Of String, Dictionary(Of String, String))
                        If Not link.Contains(StringTable.GetString(305123558)) Then
                            Dim groupUrls As New Dictionary(Of String, String)
                            ' Group-level URLs use the same three suffixes as the field entries
                            ' below, not the category-level suffixes used above.
                            groupUrls.Add(StringTable.GetString(305123578), titleNode.ChildNodes(0).Attributes(StringTable.GetString(305124539)).Value.Split("?"c)(0) + StringTable.GetString(305123439))
                            groupUrls.Add(StringTable.GetString(305081151), titleNode.ChildNodes(0).Attributes(StringTable.GetString(305124539)).Value.Split("?"c)(0) + StringTable.GetString(305123450))
                            groupUrls.Add(StringTable.GetString(305124968), titleNode.ChildNodes(0).Attributes(StringTable.GetString(305124539)).Value.Split("?"c)(0) + StringTable.GetString(305123397))
                            group.Add(StringTable.GetString(305124518), groupUrls)
                        End If

                        For fieldIndex As Int32 = 0 To fieldNodes.Count - 1
                            Dim fieldLink As String = fieldNodes(fieldIndex).Attributes(StringTable.GetString(305124539)).Value

                            Dim fieldUrls As New Dictionary(Of String, String)
                            ' A field link containing the marker string is stored unchanged under
                            ' the single key 305124518. Any other link is expanded into the same
                            ' three keyed variants as its group.
                            If fieldLink.Contains(StringTable.GetString(305123558)) Then
                                fieldUrls.Add(StringTable.GetString(305124518), fieldLink)
                            Else
                                fieldUrls.Add(StringTable.GetString(305123578), fieldLink.Split("?"c)(0) + StringTable.GetString(305123439))
                                fieldUrls.Add(StringTable.GetString(305081151), fieldLink.Split("?"c)(0) + StringTable.GetString(305123450))
                                fieldUrls.Add(StringTable.GetString(305124968), fieldLink.Split("?"c)(0) + StringTable.GetString(305123397))
                            End If
                            ' The display name has the fixed substring removed and is trimmed. Two
                            ' fields that differ only in that substring or in surrounding spaces
                            ' therefore collide, Add throws, and the whole load fails.
                            group.Add(fieldNodes(fieldIndex).InnerText.Replace(StringTable.GetString(305090717), String.Empty).Trim(), fieldUrls)
                            GetMainForm().Invoke(New ProgressCallback(AddressOf UpdateProgress), True, StringTable.GetString(305123371) + fieldNodes(fieldIndex).InnerText.Replace(StringTable.GetString(305090717), String.Empty).Trim(), False, -1, -1)
                        Next

                        children.Add(titleNode.InnerText.Replace(StringTable.GetString(305090717), String.Empty).Trim(), group)
                    Next

                    ' A repeated category name also throws here and abandons the whole catalog.
                    PageCatalog.Add(categoryNode.InnerText.Replace(StringTable.GetString(305090717), String.Empty).Trim(), children)
                Next
            Catch ex As Exception
                ' This message box is shown directly from the loading thread, not through Invoke.
                MessageBox.Show(StringTable.GetString(305124949), StringTable.GetString(305078557), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                PageCatalog = Nothing
                ' Passing True makes FillCategoryList leave the category list empty and take its
                ' failure-only branch.
                GetMainForm().Invoke(New BusyStateCallback(AddressOf FillCategoryList), True)
                GetMainForm().Invoke(New ProgressCallback(AddressOf UpdateProgress), False, StringTable.GetString(305092415), False, -1, -1)
                Return
            End Try
        Else
            MessageBox.Show(StringTable.GetString(305124949), StringTable.GetString(305078557), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            PageCatalog = Nothing
            GetMainForm().Invoke(New BusyStateCallback(AddressOf FillCategoryList), True)
            GetMainForm().Invoke(New ProgressCallback(AddressOf UpdateProgress), False, StringTable.GetString(305092415), False, -1, -1)
            Return
        End If
        ' Only a fully parsed catalog reaches this point.
        GetMainForm().Invoke(New RefreshHandler(AddressOf FillLoadedCategoryList))
        GetMainForm().Invoke(New ProgressCallback(AddressOf UpdateProgress), False, StringTable.GetString(305092415), False, -1, -1)
    End Sub

    ''' <summary>
    ''' loadFailed is True only when PageCatalog is Nothing, so the For Each runs only on a loaded
    ''' catalog. The edit controls are enabled in both cases.
    ''' </summary>
    Private Sub FillCategoryList(loadFailed As Boolean)
        GetTaskManageGroup().collectionLevel1CategoryListBox.Items.Clear()
        If Not loadFailed Then
            For Each item In PageCatalog
                GetTaskManageGroup().collectionLevel1CategoryListBox.Items.Add(item.Key)
            Next
            ' Clear always leaves the index at -1, so this selects the first category. It needs at
            ' least one category, since setting index 0 on an empty list throws.
            If GetTaskManageGroup().collectionLevel1CategoryListBox.SelectedIndex < 0 Then GetTaskManageGroup().collectionLevel1CategoryListBox.SelectedIndex = 0
        Else
            ' This control is enabled only on the failure path. A successful load leaves its state
            ' as it was.
            GetTaskManageGroup().添加采集列表.Enabled = True
        End If
        GetTaskManageGroup().CollectionSiteComboBox.Enabled = True
        GetTaskManageGroup().来源确认.Enabled = True
        GetTaskManageGroup().collectionLevel1CategoryListBox.Enabled = True
        GetTaskManageGroup().collectionLevel2CategoryListBox.Enabled = True
        GetTaskManageGroup().collectionLevel3CategoryListBox.Enabled = True
        GetTaskManageGroup().collectionLevel4CategoryListBox.Enabled = True

    End Sub

    ''' <summary>
    ''' Runs on the UI thread once LoadCatalogPage has read the whole catalog: fills the category list
    ''' and enables the edit controls.
    ''' </summary>
    Private Sub FillLoadedCategoryList()
        FillCategoryList(False)
    End Sub

    ''' <summary>
    ''' The selected text is used directly as a dictionary key, so the list box items must match the
    ''' catalog keys exactly.
    ''' </summary>
    Private Sub OnCategorySelected(sender As Object, e As EventArgs)
        If GetTaskManageGroup().collectionLevel2CategoryListBox Is Nothing Then Return
        GetTaskManageGroup().collectionLevel2CategoryListBox.Items.Clear()
        For Each item In PageCatalog(GetTaskManageGroup().collectionLevel1CategoryListBox.SelectedItem.ToString())
            GetTaskManageGroup().collectionLevel2CategoryListBox.Items.Add(item.Key)
        Next
        ' Setting SelectedIndex to 0 after Clear raises the second box's SelectedIndexChanged
        ' event, which carries the selection on to whatever handler listens there.
        GetTaskManageGroup().collectionLevel2CategoryListBox.SelectedIndex = 0
    End Sub

    Private Sub OnSubcategorySelected(sender As Object, e As EventArgs)
        If GetTaskManageGroup().collectionLevel3CategoryListBox Is Nothing Then Return
        GetTaskManageGroup().collectionLevel3CategoryListBox.Items.Clear()
        ' Indexes two levels deep with the texts selected in the first and second boxes.
        For Each item In PageCatalog(GetTaskManageGroup().collectionLevel1CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel2CategoryListBox.SelectedItem.ToString())
            GetTaskManageGroup().collectionLevel3CategoryListBox.Items.Add(item.Key)
        Next
        GetTaskManageGroup().collectionLevel3CategoryListBox.SelectedIndex = 0
    End Sub

    Private Sub OnGroupSelected(sender As Object, e As EventArgs)
        If GetTaskManageGroup().collectionLevel4CategoryListBox Is Nothing Then Return
        GetTaskManageGroup().collectionLevel4CategoryListBox.Items.Clear()
        ' The fourth list shows the keys of the selected entry's dictionary, such as the three
        ' URL-variant keys or the single link key.
        For Each item In PageCatalog(GetTaskManageGroup().collectionLevel1CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel2CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel3CategoryListBox.SelectedItem.ToString())
            GetTaskManageGroup().collectionLevel4CategoryListBox.Items.Add(item.Key)
        Next
        GetTaskManageGroup().collectionLevel4CategoryListBox.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Expands a level-3 entry on demand when its dictionary starts with the lazy-entry key;
    ''' otherwise it shows the selected link.
    ''' </summary>
    Private Sub OnEntrySelected(sender As Object, e As EventArgs)
        If GetTaskManageGroup().collectionLevel3CategoryListBox.SelectedIndex < 0 Then Return
        ' The keys are copied into an array sized to the key count so that keys(0), the first key
        ' the dictionary enumerates, can be tested.
        Dim keys(PageCatalog(GetTaskManageGroup().collectionLevel1CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel2CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel3CategoryListBox.SelectedItem.ToString()).Keys.Count - 1) As String
        PageCatalog(GetTaskManageGroup().collectionLevel1CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel2CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel3CategoryListBox.SelectedItem.ToString()).Keys.CopyTo(keys, 0)
        ' When the first key is this string, the stored value is a page URL still to be expanded
        ' rather than a final link.
        If keys(0) = StringTable.GetString(305123384) Then
            GetTaskManageGroup().collectionLevel4CategoryListBox.Items.Clear()
            Dim pageUrl As String = PageCatalog(GetTaskManageGroup().collectionLevel1CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel2CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel3CategoryListBox.SelectedItem.ToString())(StringTable.GetString(305123384))
            Dim page As XmlDocument = AppUtilities.FetchWebPageAsXml(pageUrl, System.Text.Encoding.UTF8, Nothing, Nothing)
            ' A fetch that fails keeps the marker, so the next selection fetches again.
            If page Is Nothing Then Return
            Dim listNode As XmlNode = page.SelectSingleNode(StringTable.GetString(305123341))
            If listNode Is Nothing Then
                ' A fetched page without the list node removes this level-3 entry.
                ' OnSubcategorySelected is then called directly to rebuild the third list without
                ' it.
                PageCatalog(GetTaskManageGroup().collectionLevel1CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel2CategoryListBox.SelectedItem.ToString()).Remove(GetTaskManageGroup().collectionLevel3CategoryListBox.SelectedItem.ToString())
                OnSubcategorySelected(Nothing, Nothing)
                Return
            End If
            ' The entry nodes sit three first-child steps below the list node.
            Dim itemsNode As XmlNode = listNode.ChildNodes(0).ChildNodes(0).ChildNodes(0)
            Dim entries As New Dictionary(Of String, String)
            For index As Int32 = 0 To itemsNode.ChildNodes.Count - 1
                Dim entryNode As XmlNode = itemsNode.ChildNodes(index)
                ' The href is joined to the same base URL that LoadCatalogPage fetches. A repeated
                ' entry name makes Add throw.
                entries.Add(entryNode.InnerText.Trim(), StringTable.GetString(305125244) + entryNode.ChildNodes(0).Attributes(StringTable.GetString(305124539)).Value)
            Next
            ' Replacing the dictionary drops the lazy-entry key, so later selections take the Else
            ' branch and read links directly.
            PageCatalog(GetTaskManageGroup().collectionLevel1CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel2CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel3CategoryListBox.SelectedItem.ToString()) = entries
            For Each item In entries
                GetTaskManageGroup().collectionLevel4CategoryListBox.Items.Add(item.Key)
            Next
            GetTaskManageGroup().collectionLevel4CategoryListBox.SelectedIndex = 0
        Else
            ' The fourth box's selected text is a key of the level-3 dictionary, and its URL is
            ' put into the link box.
            GetTaskManageGroup().collectionLinkTextBox.Text = PageCatalog(GetTaskManageGroup().collectionLevel1CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel2CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel3CategoryListBox.SelectedItem.ToString())(GetTaskManageGroup().collectionLevel4CategoryListBox.SelectedItem.ToString())
        End If

    End Sub

    ''' <summary>
    ''' Any change prompts the user, optionally starts a process with a fixed string, and forces the
    ''' value back to 1. The flag is raised around the assignment so that a re-entrant call caused
    ''' by that change returns at once instead of prompting again.
    ''' </summary>
    Private Sub OnLimitChanged(sender As Object, e As EventArgs)
        If _resettingLimit Then Return
        If MessageBox.Show(StringTable.GetString(305123809), StringTable.GetString(305087969), MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.Yes Then
            System.Diagnostics.Process.Start(StringTable.GetString(305092902))
        End If
        _resettingLimit = True
        CType(sender, NumericUpDown).Value = 1
        _resettingLimit = False
    End Sub

    Private Sub OnPreviewClick(sender As Object, e As EventArgs)
        ' The preview is always drawn into the watermark picture box.
        RenderPreview(GetTaskManageGroup()._imageWatermarkPictureBox)
    End Sub

    ''' <summary>
    ''' Disposes the previous preview first. The PictureBox keeps the bitmap from the last call
    ''' until this call replaces it.
    ''' </summary>
    Private Sub RenderPreview(box As PictureBox)
        If Not box.Image Is Nothing Then box.Image.Dispose()
        Dim canvas As New Bitmap(box.Width, box.Height)
        Dim background As Bitmap
        ' Without this file, a blank bitmap the size of the box with a red outline inset 1 pixel
        ' is used as the background.
        If File.Exists(StringTable.GetString(305070166)) Then
            ' FileShare.ReadWrite lets the image be read while another process holds the file open
            ' for writing. The decoded image is cast to Bitmap.
            background = CType(Image.FromStream(New FileStream(StringTable.GetString(305070166), FileMode.Open, FileAccess.Read, FileShare.ReadWrite), False, False), Bitmap)
        Else
            background = New Bitmap(box.Width, box.Height)
            Dim g As Graphics = Graphics.FromImage(background)
            g.SmoothingMode = SmoothingMode.AntiAlias
            g.DrawRectangle(New Pen(Brushes.Red), New Rectangle(1, 1, background.Width - 2, background.Height - 2))
            g.Dispose()
        End If

        Dim watermark As Bitmap
        ' The watermark comes from the path in the text box when that path is non-blank and
        ' exists. Otherwise a 128×64 outlined bitmap is drawn in its place.
        If GetTaskManageGroup()._watermarkFileTextBox.Text.Trim().Length > 0 AndAlso File.Exists(GetTaskManageGroup()._watermarkFileTextBox.Text.Trim()) Then
            watermark = CType(Image.FromStream(New FileStream(GetTaskManageGroup()._watermarkFileTextBox.Text.Trim(), FileMode.Open, FileAccess.Read, FileShare.ReadWrite), False, False), Bitmap)
        Else
            watermark = New Bitmap(128, 64)
            Dim g As Graphics = Graphics.FromImage(watermark)
            g.SmoothingMode = SmoothingMode.AntiAlias
            g.DrawRectangle(New Pen(Brushes.Red), New Rectangle(1, 1, watermark.Width - 2, watermark.Height - 2))
            g.Dispose()

        End If

        Dim canvasGraphics As Graphics = Graphics.FromImage(canvas)
        canvasGraphics.SmoothingMode = SmoothingMode.AntiAlias
        canvasGraphics.Clear(Color.White)
        ' The background is stretched to the box size whatever its own dimensions are.
        canvasGraphics.DrawImage(background, New Rectangle(0, 0, box.Width, box.Height), New Rectangle(0, 0, background.Width, background.Height), GraphicsUnit.Pixel)
        ' An alpha of 190 out of 255 lays white at about 75% opacity over the background, so the
        ' watermark stands out against it.
        canvasGraphics.FillRectangle(New SolidBrush(Color.FromArgb(190, 255, 255, 255)), New Rectangle(0, 0, box.Width, box.Height))


        ' Switch returns the value paired with the first checked radio button. If none is checked
        ' it returns Nothing, CByte turns that into 0, and enum value 0 is used.
        Dim position As ApplicationData.WatermarkPosition = CType(CByte(Microsoft.VisualBasic.Switch(GetTaskManageGroup()._basePointTopLeftRadioButton.Checked, ApplicationData.WatermarkPosition.左上, GetTaskManageGroup()._basePointTopCenterRadioButton.Checked, ApplicationData.WatermarkPosition.中上, GetTaskManageGroup()._basePointTopRightRadioButton.Checked, ApplicationData.WatermarkPosition.右上,
            GetTaskManageGroup()._basePointMiddleLeftRadioButton.Checked, ApplicationData.WatermarkPosition.左中, GetTaskManageGroup()._basePointMiddleCenterRadioButton.Checked, ApplicationData.WatermarkPosition.中中, GetTaskManageGroup()._basePointMiddleRightRadioButton.Checked, ApplicationData.WatermarkPosition.右中,
            GetTaskManageGroup()._basePointBottomLeftRadioButton.Checked, ApplicationData.WatermarkPosition.左下, GetTaskManageGroup()._basePointBottomCenterRadioButton.Checked, ApplicationData.WatermarkPosition.中下, GetTaskManageGroup()._basePointBottomRightRadioButton.Checked, ApplicationData.WatermarkPosition.右下)), ApplicationData.WatermarkPosition)

        ' The offset comes from the two numeric controls. Convert.ToInt32 rounds a Decimal to the
        ' nearest integer, with halves going to even.
        Dim site As New ApplicationData.Watermark(StringTable.GetString(305123719), String.Empty, position, New Point(Convert.ToInt32(GetTaskManageGroup()._xOffsetNumericUpDown.Value), Convert.ToInt32(GetTaskManageGroup()._yOffsetNumericUpDown.Value)))
        ' ComputePosition uses only the area's width and height, so its result is relative to a
        ' box inset 10 pixels on every side. Offset shifts it back into box coordinates. Example:
        ' a 300×200 box, a 128×64 watermark, 中中 and zero offsets give an area of 280×180, x =
        ' (280−128)/2 = 76 and y = (180−64)/2 = 58, and a final point of (86, 68), centring the
        ' image on (150, 100).
        Dim location As Point = ComputePosition(site, New Rectangle(10, 10, box.Width - 20, box.Height - 20), watermark.Size)
        location.Offset(New Point(10, 10))
        canvasGraphics.DrawImage(watermark, New Rectangle(location, watermark.Size), New Rectangle(0, 0, watermark.Width, watermark.Height), GraphicsUnit.Pixel)

        ' The canvas now belongs to the box and is disposed at the next call. The other bitmaps
        ' and the Graphics are released here.
        box.Image = canvas
        background.Dispose()
        watermark.Dispose()
        canvasGraphics.Dispose()
    End Sub

    ''' <summary>
    ''' Returns the watermark's top-left corner within an area starting at (0,0) with the area's
    ''' width and height. Offsets are added on the left and top anchors and subtracted from the far
    ''' edge on the right and bottom ones. On centred axes they are added to the centred coordinate.
    ''' A position matching no Case returns (0,0).
    ''' </summary>
    Private Function ComputePosition(site As ApplicationData.Watermark, area As Rectangle, imageSize As Size) As Point

        Dim location As Point
        Select Case site.Position
            Case ApplicationData.WatermarkPosition.左上
                ' 左上 uses the offset itself as the corner.
                Return site.GetOffset
            Case ApplicationData.WatermarkPosition.中上
                ' Halving uses floating division, and CInt rounds halves to even. With an area
                ' width of 281 and an image width of 128, (281−128)/2 = 76.5 becomes 76.
                location = New Point(CInt((area.Width - imageSize.Width) / 2 + site.GetOffset.X), site.GetOffset.Y)
            Case ApplicationData.WatermarkPosition.右上
                ' With an area width of 280, an image width of 128 and an X offset of 5, x = 147,
                ' so the image ends 5 pixels short of the right edge.
                location = New Point(area.Width - imageSize.Width - site.GetOffset.X, site.GetOffset.Y)
            Case ApplicationData.WatermarkPosition.左中
                location = New Point(site.GetOffset.X, CInt((area.Height - imageSize.Height) / 2 + site.GetOffset.Y))
            Case ApplicationData.WatermarkPosition.中中
                location = New Point(CInt((area.Width - imageSize.Width) / 2 + site.GetOffset.X), CInt((area.Height - imageSize.Height) / 2 + site.GetOffset.Y))
            Case ApplicationData.WatermarkPosition.右中
                location = New Point(area.Width - imageSize.Width - site.GetOffset.X, CInt((area.Height - imageSize.Height) / 2 + site.GetOffset.Y))
            Case ApplicationData.WatermarkPosition.左下
                ' The Y offset is measured upward from the bottom edge. An area height of 180, an
                ' image height of 64 and an offset of 4 give y = 112.
                location = New Point(site.GetOffset.X, area.Height - imageSize.Height - site.GetOffset.Y)
            Case ApplicationData.WatermarkPosition.中下
                location = New Point(CInt((area.Width - imageSize.Width) / 2 + site.GetOffset.X), area.Height - imageSize.Height - site.GetOffset.Y)
            Case ApplicationData.WatermarkPosition.右下
                location = New Point(area.Width - imageSize.Width - site.GetOffset.X, area.Height - imageSize.Height - site.GetOffset.Y)
        End Select
        Return location
    End Function


End Module
