' Builds XML documents from task and application settings, and writes collected IDs and encrypted
' settings to files. In AcquisitionTask, SaveConfigXml reads the task's getters into a root
' element with nested page and price ranges, three optional key/value sections, a timer list and
' an upload-rule node, then hands the finished document to SetXmlDoc instead of writing it.
' WriteResultFile joins the completed result and shop IDs into one text file named after the task
' file. ApplicationData holds name-keyed maps for databases, watermarks, picture sizes, content
' templates, key link tables, tag lists and keyword groups. Its loaders fill the link and tag maps
' from text files under the startup directory, and SaveApplicationData serializes the first five
' maps and passes the XML to AppUtilities.EncryptToFile. Every element name and file-name piece
' comes from StringTable.GetString.
Imports System.IO
Imports System.Xml

Partial Public Module Runing

    Partial Public NotInheritable Class AcquisitionTask

        ''' <summary>
        ''' Callback signatures that take no arguments and return nothing, so any matching handler
        ''' can be attached without adapting its parameters.
        ''' </summary>
        Public Delegate Sub MissionOverHandler()
        Public Delegate Sub MissionStartHandler()

        ''' <summary>
        ''' Builds a new XmlDocument from the task's current getter values on each call and stores
        ''' it through SetXmlDoc, replacing the previous one. Children are appended in statement
        ''' order, so moving a block changes the element order in the stored document.
        ''' </summary>
        Private Sub SaveConfigXml()
            Dim xmlDoc As New XmlDocument
            Dim xmlDec As XmlDeclaration = xmlDoc.CreateXmlDeclaration(StringTable.GetString(305089629), String.Empty, String.Empty)
            xmlDec.Encoding = StringTable.GetString(305089619)

            ' The root is attached to the document only at the end, after every child has been
            ' appended to it.
            Dim xndRoot As XmlNode = xmlDoc.CreateNode(XmlNodeType.Element, StringTable.GetString(305090232), String.Empty)

            Dim xnl As XmlElement

            xnl = xmlDoc.CreateElement(StringTable.GetString(305090166))
            xnl.InnerText = GetCaption()
            xndRoot.AppendChild(xnl)

            xnl = xmlDoc.CreateElement(StringTable.GetString(305087074))
            xnl.InnerText = GetWebsite()
            xndRoot.AppendChild(xnl)

            xnl = xmlDoc.CreateElement(StringTable.GetString(305087121))
            xnl.InnerText = GetCaseName()
            xndRoot.AppendChild(xnl)

            xnl = xmlDoc.CreateElement(StringTable.GetString(305090120))
            xnl.InnerText = GetUrl()
            xndRoot.AppendChild(xnl)

            xnl = xmlDoc.CreateElement(StringTable.GetString(305090142))
            xnl.InnerText = GetKeyword()
            xndRoot.AppendChild(xnl)

            xnl = xmlDoc.CreateElement(StringTable.GetString(305090552))
            xnl.InnerText = GetPicLocation()
            xndRoot.AppendChild(xnl)

            xnl = xmlDoc.CreateElement(StringTable.GetString(305090128))
            xnl.InnerText = GetDataLocation()
            xndRoot.AppendChild(xnl)

            ' The catalog element is left out entirely when GetCatalogName returns Nothing. An
            ' empty string still produces an empty element.
            If (Not GetCatalogName() Is Nothing) Then
                xnl = xmlDoc.CreateElement(StringTable.GetString(305090535))
                xnl.InnerText = GetCatalogName()
                xndRoot.AppendChild(xnl)
            End If

            xnl = xmlDoc.CreateElement(StringTable.GetString(305090063))
            ' CInt of a VB Boolean gives -1 for True and 0 for False, so these flag elements hold
            ' "-1" or "0", not "1" or "True".
            xnl.InnerText = CStr(CInt(GetOnlyShopping()))
            xndRoot.AppendChild(xnl)

            xnl = xmlDoc.CreateElement(StringTable.GetString(305090076))
            xnl.InnerText = CStr(CInt(GetOnlyInformation()))
            xndRoot.AppendChild(xnl)

            xnl = xmlDoc.CreateElement(StringTable.GetString(305090109))
            xnl.InnerText = CStr(CInt(GetExecute()))
            xndRoot.AppendChild(xnl)

            Dim xndPage As XmlNode = xmlDoc.CreateNode(XmlNodeType.Element, StringTable.GetString(305090178), String.Empty)
            xnl = xmlDoc.CreateElement(StringTable.GetString(305090199))
            ' Each page coordinate is clamped at zero: X = -3 writes 0 and X = 5 writes 5. IIf
            ' evaluates both branches and returns Object, which becomes text on assignment.
            ' GetPage is called twice per coordinate.
            xnl.InnerText = IIf(GetPage().X > 0, GetPage().X, 0)
            xndPage.AppendChild(xnl)
            xnl = xmlDoc.CreateElement(StringTable.GetString(305090159))
            xnl.InnerText = IIf(GetPage().Y > 0, GetPage().Y, 0)
            xndPage.AppendChild(xnl)
            xndRoot.AppendChild(xndPage)

            ' The price range uses the same two child element names as the page range, so only the
            ' parent element tells the two pairs apart.
            Dim xndPriceRange As XmlNode = xmlDoc.CreateNode(XmlNodeType.Element, StringTable.GetString(305090151), String.Empty)
            xnl = xmlDoc.CreateElement(StringTable.GetString(305090199))
            xnl.InnerText = IIf(GetPriceRange().X > 0, GetPriceRange().X, 0)
            xndPriceRange.AppendChild(xnl)
            xnl = xmlDoc.CreateElement(StringTable.GetString(305090159))
            xnl.InnerText = IIf(GetPriceRange().Y > 0, GetPriceRange().Y, 0)
            xndPriceRange.AppendChild(xnl)

            xndRoot.AppendChild(xndPriceRange)

            ' Each dictionary key becomes an element name as it stands, so every key must be a
            ' valid XML name or CreateElement throws. The section is skipped when the map is
            ' Nothing, and an empty map still writes an empty section element.
            If (Not ApiAcquisition Is Nothing) Then
                Dim xndApiID As XmlNode = xmlDoc.CreateNode(XmlNodeType.Element, StringTable.GetString(305090519), String.Empty)
                For Each ele In ApiAcquisition
                    xnl = xmlDoc.CreateElement(ele.Key)
                    xnl.InnerText = ele.Value
                    xndApiID.AppendChild(xnl)
                Next
                xndRoot.AppendChild(xndApiID)
            End If

            If (Not PidAcquisition Is Nothing) Then
                Dim xndApiPID As XmlNode = xmlDoc.CreateNode(XmlNodeType.Element, StringTable.GetString(305090466), String.Empty)
                For Each ele In PidAcquisition
                    ' Before a PID key is used as an element name, every occurrence of one
                    ' StringTable string in it is replaced by another. The stored names can
                    ' therefore differ from the dictionary keys.
                    xnl = xmlDoc.CreateElement(ele.Key.Replace(StringTable.GetString(305090434), StringTable.GetString(305090445)))
                    xnl.InnerText = ele.Value
                    xndApiPID.AppendChild(xnl)
                Next
                xndRoot.AppendChild(xndApiPID)
            End If

            If (Not ApiShopAcquisition Is Nothing) Then
                Dim xndApiApiShop As XmlNode = xmlDoc.CreateNode(XmlNodeType.Element, StringTable.GetString(305090458), String.Empty)
                For Each ele In ApiShopAcquisition
                    xnl = xmlDoc.CreateElement(ele.Key)
                    xnl.InnerText = ele.Value
                    xndApiApiShop.AppendChild(xnl)
                Next
                xndRoot.AppendChild(xndApiApiShop)
            End If

            '定时
            Dim xndTimer As XmlNode = xmlDoc.CreateNode(XmlNodeType.Element, StringTable.GetString(305087092), String.Empty)
            ' One child element is written per scheduled time. Only TimeOfDay is kept and the date
            ' part is dropped, so a DateTime at 08:30 on any day writes "08:30:00".
            For i As Integer = 0 To GetAcqTimes().Count - 1
                xnl = xmlDoc.CreateElement(StringTable.GetString(305090800))
                xnl.InnerText = GetAcqTimes().Item(i).TimeOfDay.ToString()
                xndTimer.AppendChild(xnl)
            Next
            xndRoot.AppendChild(xndTimer)

            xnl = xmlDoc.CreateElement(StringTable.GetString(305090502))
            ' This flag follows the same -1/0 encoding as the other Boolean flags.
            xnl.InnerText = CStr(CInt(GetEveryDay()))
            xndRoot.AppendChild(xnl)

            xnl = xmlDoc.CreateElement(StringTable.GetString(305090401))
            xnl.InnerText = CStr(GetRatePage())
            xndRoot.AppendChild(xnl)

            xnl = xmlDoc.CreateElement(StringTable.GetString(305090418))
            xnl.InnerText = CStr(CInt(GetRateRandom()))
            xndRoot.AppendChild(xnl)

            xnl = xmlDoc.CreateElement(StringTable.GetString(305090372))
            xnl.InnerText = CStr(CInt(GetAcqShop()))
            xndRoot.AppendChild(xnl)

            ' The upload rules build their node against this same xmlDoc. A node created by a
            ' different XmlDocument could not be appended here and would make AppendChild throw.
            Dim xndUpRules As XmlNode = GetUploadRules().BuildRuleNode(xmlDoc)
            xndRoot.AppendChild(xndUpRules)

            xmlDoc.AppendChild(xndRoot)

            ' Only the in-memory document is updated. Nothing is written to disk by this method.
            SetXmlDoc(xmlDoc)

        End Sub


        ''' <summary>
        ''' Writes one text file listing the IDs of completed results, then completed shops. Result
        ''' IDs are joined by one separator. Shop IDs follow a second separator, which is added only
        ''' when result IDs exist. For example, results {a, b} and shops {c} give a, sep1, b, sep2,
        ''' c, while no results and shops {c} give just c.
        ''' </summary>
        Public Sub WriteResultFile()

            Dim idText As String = String.Empty
            If GetCompleteResultIds().Count > 0 Then
                idText = Join(GetCompleteResultIds().ToArray(), StringTable.GetString(305088658))
            End If
            If GetCompleteShopIds().Count > 0 Then
                ' IIf evaluates both of its branches, and the second separator is chosen only when
                ' idText already holds result IDs.
                idText &= IIf(idText.Length > 0, StringTable.GetString(305088618), String.Empty) & Join(GetCompleteShopIds().ToArray(), StringTable.GetString(305088658))
            End If

            ' When both lists are empty, no file is written, and any existing file from an earlier
            ' run is left untouched. Otherwise WriteAllText replaces the whole file.
            If idText.Length > 0 Then
                ' The file name is a fixed prefix, the task file's name without its extension, and
                ' a fixed suffix. Tasks whose file names differ only by extension therefore write
                ' to the same file.
                System.IO.File.WriteAllText(StringTable.GetString(305088610) & Path.GetFileNameWithoutExtension(GetTaskFileName()) & StringTable.GetString(305093687), idText)
            End If

        End Sub

    End Class

    Partial Public NotInheritable Class ApplicationData

        ''' <summary>
        ''' Maps keyed by entry name. The first five are created empty in the constructor. The key
        ''' link, tag list and keyword group maps start as Nothing.
        ''' </summary>
        Private _dataBaseInfos As Dictionary(Of String, DataBaseInfo)
        Private _watermarks As Dictionary(Of String, Watermark)
        Private _thumbnailSizes As Dictionary(Of String, PictureSize)
        Private _smallPictureSizes As Dictionary(Of String, PictureSize)
        Private _contentTemplates As Dictionary(Of String, ContentTemplate)
        ''' <summary>
        ''' Each table name maps to its own dictionary of trimmed key to trimmed link text, filled
        ''' by LoadKeyLinkTable.
        ''' </summary>
        Private _keyLinkTables As Dictionary(Of String, Dictionary(Of String, String))
        ''' <summary>
        ''' Each list name maps to the comma-separated entries read by LoadTagList.
        ''' </summary>
        Private _tagLists As Dictionary(Of String, List(Of String))
        Private _keywordGroups As Dictionary(Of String, KeywordGroup)
        Private _segmenter As WordSegmenter

        ''' <summary>
        ''' Creates the database, watermark, picture size and content template maps. Key link tables,
        ''' tag lists and keyword groups stay Nothing until a loader or setter assigns them, so
        ''' GetKeywordGroups can return Nothing.
        ''' </summary>
        Public Sub New()
            SetDataBaseInfos(New Dictionary(Of String, DataBaseInfo))
            SetWatermarks(New Dictionary(Of String, Watermark))
            SetThumbnailSizes(New Dictionary(Of String, PictureSize))
            SetSmallPictureSizes(New Dictionary(Of String, PictureSize))
            SetContentTemplates(New Dictionary(Of String, ContentTemplate))
        End Sub

#Region "数据库连接"

        ''' <summary>
        ''' 数据库连接
        ''' </summary>
        Public Function GetDataBaseInfos() As Dictionary(Of String, DataBaseInfo)
            Return _dataBaseInfos
        End Function

        Public Sub SetDataBaseInfos(ByVal value As Dictionary(Of String, DataBaseInfo))
            _dataBaseInfos = value
        End Sub

#End Region

        Public Function GetWatermarks() As Dictionary(Of String, Watermark)
            Return _watermarks
        End Function

        Public Sub SetWatermarks(ByVal value As Dictionary(Of String, Watermark))
            _watermarks = value
        End Sub

        Public Function GetThumbnailSizes() As Dictionary(Of String, PictureSize)
            Return _thumbnailSizes
        End Function

        Public Sub SetThumbnailSizes(ByVal value As Dictionary(Of String, PictureSize))
            _thumbnailSizes = value
        End Sub

        Public Function GetSmallPictureSizes() As Dictionary(Of String, PictureSize)
            Return _smallPictureSizes
        End Function

        Public Sub SetSmallPictureSizes(ByVal value As Dictionary(Of String, PictureSize))
            _smallPictureSizes = value
        End Sub

        Public Function GetContentTemplates() As Dictionary(Of String, ContentTemplate)
            Return _contentTemplates
        End Function

        Public Sub SetContentTemplates(ByVal value As Dictionary(Of String, ContentTemplate))
            _contentTemplates = value
        End Sub

        Public Function GetKeyLinkTables() As Dictionary(Of String, Dictionary(Of String, String))
            Return _keyLinkTables
        End Function

        Public Sub SetKeyLinkTables(ByVal value As Dictionary(Of String, Dictionary(Of String, String)))
            _keyLinkTables = value
        End Sub

        Public Function GetTagLists() As Dictionary(Of String, List(Of String))
            Return _tagLists
        End Function

        Public Sub SetTagLists(ByVal value As Dictionary(Of String, List(Of String)))
            _tagLists = value
        End Sub

        Public Function GetKeywordGroups() As Dictionary(Of String, KeywordGroup)
            Return _keywordGroups
        End Function

        Public Sub SetKeywordGroups(ByVal value As Dictionary(Of String, KeywordGroup))
            _keywordGroups = value
        End Sub

        ''' <summary>
        ''' Reads the table file under the startup directory and stores its entries under tableName.
        ''' Returns False without changing any state when the file does not exist. The file name is
        ''' the startup path, a folder piece, tableName and a suffix.
        ''' </summary>
        Public Function LoadKeyLinkTable(ByVal tableName As String) As Boolean
            Dim myPath As String = Application.StartupPath
            ' Only a startup path that does not already end in the directory separator gets the
            ' extra StringTable piece appended.
            If Not myPath.Substring(myPath.Length - 1, 1) = Path.DirectorySeparatorChar Then
                myPath &= StringTable.GetString(305093644)
            End If
            If File.Exists(myPath & StringTable.GetString(305088535) & tableName & StringTable.GetString(305093687)) Then
                ' The outer map is created lazily on the first successful load, so
                ' GetKeyLinkTables stays Nothing until a file is found.
                If GetKeyLinkTables() Is Nothing Then
                    SetKeyLinkTables(New Dictionary(Of String, Dictionary(Of String, String)))
                End If
                Dim tableText As String = File.ReadAllText(myPath & StringTable.GetString(305088535) & tableName & StringTable.GetString(305093687))
                ' Lines are split on carriage return only. With CRLF endings, each later line
                ' begins with a line feed, which the Trim on the key removes.
                Dim lines() As String = tableText.Split(New Char() {Chr(13)})
                Dim links As New Dictionary(Of String, String)
                For i As Integer = 0 To UBound(lines)
                    Dim fields() As String = lines(i).Split(New Char() {"|"c})
                    ' A line needs at least one "|" to count. Fields after the second are ignored,
                    ' and the first occurrence of a key wins. For example, "a | b | c" stores a
                    ' mapped to b, and a later "a|x" line is skipped.
                    If fields.Length > 1 AndAlso Not links.ContainsKey(fields(0).Trim) Then
                        links.Add(fields(0).Trim, fields(1).Trim)
                    End If
                Next
                ' Add throws when the same tableName is loaded twice, so each table can be
                ' loaded only once per instance.
                GetKeyLinkTables().Add(tableName, links)
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Reads the list file under the startup directory and returns False without changing any
        ''' state when it is missing. The outer map is created on the first successful load, as with
        ''' key link tables.
        ''' </summary>
        Public Function LoadTagList(ByVal listName As String) As Boolean
            Dim myPath As String = Application.StartupPath
            If Not myPath.Substring(myPath.Length - 1, 1) = Path.DirectorySeparatorChar Then
                myPath &= StringTable.GetString(305093644)
            End If
            If File.Exists(myPath & StringTable.GetString(305088997) & listName & StringTable.GetString(305093687)) Then
                If GetTagLists() Is Nothing Then
                    SetTagLists(New Dictionary(Of String, List(Of String)))
                End If
                Dim tags As New List(Of String)
                Dim listText As String = File.ReadAllText(myPath & StringTable.GetString(305088997) & listName & StringTable.GetString(305093687))
                ' Entries are split on commas only and kept untrimmed, and empty entries stay in
                ' the list. For example, "x, y," yields "x", " y" and "", and a trailing newline
                ' in the file stays attached to the last entry.
                Dim entries() As String = listText.Split(New Char() {","c})
                tags.AddRange(entries)
                ' As with key link tables, loading the same listName twice throws.
                GetTagLists().Add(listName, tags)
                Return True
            Else
                Return False
            End If
        End Function

#Region "生成XML配置数据"

        ''' <summary>
        ''' Serializes databases, watermarks, picture sizes and content templates into one document.
        ''' Any exception, including one thrown by a getter that returns Nothing, makes it return
        ''' False.
        ''' </summary>
        Public Function SaveApplicationData() As Boolean
            ' Everything below runs inside one Try, so a failure at any step returns False.
            Try
                Dim xmlDoc As New XmlDocument
                Dim xmlDec As XmlDeclaration = xmlDoc.CreateXmlDeclaration(StringTable.GetString(305089629), String.Empty, String.Empty)
                xmlDec.Encoding = StringTable.GetString(305089619)
                Dim xndRoot As XmlNode = xmlDoc.CreateNode(XmlNodeType.Element, StringTable.GetString(305089015), String.Empty)
                Dim xndDataBase As XmlNode = xmlDoc.CreateNode(XmlNodeType.Element, StringTable.GetString(305088961), String.Empty)
                Dim xndWatermarks As XmlNode = xmlDoc.CreateNode(XmlNodeType.Element, StringTable.GetString(305088977), String.Empty)
                Dim xndThumbnailSizes As XmlNode = xmlDoc.CreateNode(XmlNodeType.Element, StringTable.GetString(305088956), String.Empty)
                Dim xndSmallPictureSizes As XmlNode = xmlDoc.CreateNode(XmlNodeType.Element, StringTable.GetString(305088905), String.Empty)
                Dim xndContentTemplates As XmlNode = xmlDoc.CreateNode(XmlNodeType.Element, StringTable.GetString(305088916), String.Empty)
                Dim xnl, xndItem As XmlElement
                ' Each database entry is written as an item with eight child fields taken from the
                ' value. The dictionary key itself is not written, only the value's fields.
                For Each ele In GetDataBaseInfos()
                    xndItem = xmlDoc.CreateElement(StringTable.GetString(305090390))
                    xnl = xmlDoc.CreateElement(StringTable.GetString(305090166))
                    xnl.InnerText = ele.Value.Caption
                    xndItem.AppendChild(xnl)
                    xnl = xmlDoc.CreateElement(StringTable.GetString(305088719))
                    xnl.InnerText = ele.Value.DataBaseType
                    xndItem.AppendChild(xnl)
                    xnl = xmlDoc.CreateElement(StringTable.GetString(305090317))
                    xnl.InnerText = ele.Value.Address
                    xndItem.AppendChild(xnl)
                    xnl = xmlDoc.CreateElement(StringTable.GetString(305090335))
                    xnl.InnerText = ele.Value.DataBase
                    xndItem.AppendChild(xnl)
                    xnl = xmlDoc.CreateElement(StringTable.GetString(305090360))
                    xnl.InnerText = ele.Value.Port
                    xndItem.AppendChild(xnl)
                    xnl = xmlDoc.CreateElement(StringTable.GetString(305086727))
                    xnl.InnerText = ele.Value.User
                    xndItem.AppendChild(xnl)
                    xnl = xmlDoc.CreateElement(StringTable.GetString(305090320))
                    xnl.InnerText = ele.Value.Password
                    xndItem.AppendChild(xnl)
                    xnl = xmlDoc.CreateElement(StringTable.GetString(305088737))
                    xnl.InnerText = ele.Value.TablePrefix
                    xndItem.AppendChild(xnl)
                    xndDataBase.AppendChild(xndItem)
                Next
                ' Each watermark entry holds its name, style, image path and position, plus a
                ' nested group with the offset's X and Y under the same child names used for
                ' picture sizes.
                For Each ele In GetWatermarks()
                    Dim xndDes As XmlNode = xmlDoc.CreateElement(StringTable.GetString(305088868))
                    xnl = xmlDoc.CreateElement(StringTable.GetString(305090166))
                    xnl.InnerText = ele.Value.GetName()
                    xndDes.AppendChild(xnl)
                    xnl = xmlDoc.CreateElement(StringTable.GetString(305088884))
                    xnl.InnerText = ele.Value.GetStyle()
                    xndDes.AppendChild(xnl)
                    xnl = xmlDoc.CreateElement(StringTable.GetString(305087019))
                    xnl.InnerText = ele.Value.GetImagePath()
                    xndDes.AppendChild(xnl)
                    xnl = xmlDoc.CreateElement(StringTable.GetString(305088835))
                    xnl.InnerText = ele.Value.GetPosition()
                    xndDes.AppendChild(xnl)
                    Dim xndLoadError As XmlElement = xmlDoc.CreateElement(StringTable.GetString(305088855))
                    xnl = xmlDoc.CreateElement(StringTable.GetString(305088810))
                    xnl.InnerText = ele.Value.GetOffset().X
                    xndLoadError.AppendChild(xnl)
                    xnl = xmlDoc.CreateElement(StringTable.GetString(305088802))
                    xnl.InnerText = ele.Value.GetOffset().Y
                    xndLoadError.AppendChild(xnl)
                    xndDes.AppendChild(xndLoadError)
                    xndWatermarks.AppendChild(xndDes)
                Next
                ' Both picture size maps use the same element names. Only their parent
                ' section tells them apart when the file is read.
                For Each ele In GetThumbnailSizes()
                    Dim xndDes As XmlNode = xmlDoc.CreateElement(StringTable.GetString(305088826))
                    xnl = xmlDoc.CreateElement(StringTable.GetString(305090166))
                    xnl.InnerText = ele.Value.GetName()
                    xndDes.AppendChild(xnl)
                    Dim xndPosition As XmlNode = xmlDoc.CreateElement(StringTable.GetString(305088780))
                    xnl = xmlDoc.CreateElement(StringTable.GetString(305088810))
                    xnl.InnerText = ele.Value.GetSize().X
                    xndPosition.AppendChild(xnl)
                    xnl = xmlDoc.CreateElement(StringTable.GetString(305088802))
                    xnl.InnerText = ele.Value.GetSize().Y
                    xndPosition.AppendChild(xnl)
                    xndDes.AppendChild(xndPosition)
                    xndThumbnailSizes.AppendChild(xndDes)
                Next

                For Each ele In GetSmallPictureSizes()
                    Dim xndDes As XmlNode = xmlDoc.CreateElement(StringTable.GetString(305088826))
                    xnl = xmlDoc.CreateElement(StringTable.GetString(305090166))
                    xnl.InnerText = ele.Value.GetName()
                    xndDes.AppendChild(xnl)
                    Dim xndPosition As XmlNode = xmlDoc.CreateElement(StringTable.GetString(305088780))
                    xnl = xmlDoc.CreateElement(StringTable.GetString(305088810))
                    xnl.InnerText = ele.Value.GetSize().X
                    xndPosition.AppendChild(xnl)
                    xnl = xmlDoc.CreateElement(StringTable.GetString(305088802))
                    xnl.InnerText = ele.Value.GetSize().Y
                    xndPosition.AppendChild(xnl)
                    xndDes.AppendChild(xndPosition)
                    xndSmallPictureSizes.AppendChild(xndDes)
                Next

                ' Each template is stored as its name and its full content text. The dictionary
                ' key is not written.
                For Each template As KeyValuePair(Of String, ContentTemplate) In GetContentTemplates()
                    Dim xndContentTemplate As XmlNode = xmlDoc.CreateElement(StringTable.GetString(305088796))
                    xnl = xmlDoc.CreateElement(StringTable.GetString(305090166))
                    xnl.InnerText = template.Value.GetName()
                    xndContentTemplate.AppendChild(xnl)
                    xnl = xmlDoc.CreateElement(StringTable.GetString(305089261))
                    xnl.InnerText = template.Value.GetContent()
                    xndContentTemplate.AppendChild(xnl)
                    xndContentTemplates.AppendChild(xndContentTemplate)
                Next

                ' Sections are appended in a fixed order: databases, watermarks, thumbnail sizes, small
                ' picture sizes, then content templates.
                xndRoot.AppendChild(xndDataBase)
                xndRoot.AppendChild(xndWatermarks)
                xndRoot.AppendChild(xndThumbnailSizes)
                xndRoot.AppendChild(xndSmallPictureSizes)
                xndRoot.AppendChild(xndContentTemplates)
                xmlDoc.AppendChild(xndRoot)
                ' The serialized XML goes to AppUtilities.EncryptToFile with a fixed target name
                ' and AppUtilities.ConfigKey. An exception thrown while encrypting or writing is
                ' also caught and turns into False.
                AppUtilities.EncryptToFile(xmlDoc.OuterXml, StringTable.GetString(305089250), AppUtilities.ConfigKey)
            Catch ex As Exception
                ' The caller learns only whether saving succeeded. The exception and its message
                ' are dropped.
                Return False
            End Try
            Return True
        End Function

#End Region

    End Class

End Module
