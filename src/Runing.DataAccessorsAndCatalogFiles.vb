Imports System.IO
Imports System.Xml

Partial Public Module Runing

    ''' <summary>
    ''' SQL the table browser runs on the chosen MySQL database; the first column of each row is a
    ''' table name.
    ''' </summary>
    Public NotInheritable Class 定义常量
        Public Const ShowTablesSql As String = "SHOW TABLES"
    End Class

    ''' <summary>
    ''' The Get/Set pairs the collectors, the uploaders and the task editor use for the fields read
    ''' in New(XmlElement). Each only reads or writes its field.
    ''' </summary>
    Partial Public NotInheritable Class UpRules

        ''' <summary>
        ''' Table of the custom data when the task stores into it (Nothing: template mode, see the
        ''' task editor); IsValid goes with it.
        ''' </summary>
        Public Property ItemTable As String
        Public Property IsValid As Boolean

        ' Settings shown by BuildUpRuleEditors; nothing in the program fills them.
        Public Property DataType As String
        Public Property UploadUrl As String
        Public Property SaveName As String
        Public Property ImageType As String
        Public Property Watermark As Boolean
        Public Property WaterText As String
        Public Property WaterFileName As String
        Public Property WaterPass As String
        Public Property WaterPath As String

        ' Database
        Public Function GetDatabase() As String
            Return Database
        End Function
        Public Sub SetDatabase(ByVal value As String)
            Database = value
        End Sub

        ' Caption
        Public Sub SetCaption(ByVal value As String)
            Caption = value
        End Sub

        ' Appkey, AppSecret
        Public Function GetAppKey() As String
            Return Appkey
        End Function
        Public Sub SetAppKey(ByVal value As String)
            Appkey = value
        End Sub
        Public Function GetAppSecret() As String
            Return AppSecret
        End Function
        Public Sub SetAppSecret(ByVal value As String)
            AppSecret = value
        End Sub

        ' Pid, IsTDJPid
        Public Function GetPid() As String
            Return Pid
        End Function
        Public Function GetIsTDJPid() As Boolean
            Return IsTDJPid
        End Function

        ' Typeid, TypeName, SecondTypeid, SecondTypeName
        Public Function GetTypeId() As String
            Return Typeid
        End Function
        Public Sub SetTypeId(ByVal value As String)
            Typeid = value
        End Sub
        Public Function GetTypeName() As String
            Return TypeName
        End Function
        Public Sub SetTypeName(ByVal value As String)
            TypeName = value
        End Sub
        Public Function GetSecondTypeId() As String
            Return SecondTypeid
        End Function
        Public Sub SetSecondTypeId(ByVal value As String)
            SecondTypeid = value
        End Sub
        Public Sub SetSecondTypeName(ByVal value As String)
            SecondTypeName = value
        End Sub

        ' ChannelTypeid, SecondChannelTypeid, AddonTable, SecondAddonTable
        Public Function GetChannelTypeId() As String
            Return ChannelTypeid
        End Function
        Public Sub SetChannelTypeId(ByVal value As String)
            ChannelTypeid = value
        End Sub
        Public Function GetSecondChannelTypeId() As String
            Return SecondChannelTypeid
        End Function
        Public Sub SetSecondChannelTypeId(ByVal value As String)
            SecondChannelTypeid = value
        End Sub
        Public Function GetAddonTable() As String
            Return AddonTable
        End Function
        Public Sub SetAddonTable(ByVal value As String)
            AddonTable = value
        End Sub
        Public Function GetSecondAddonTable() As String
            Return SecondAddonTable
        End Function
        Public Sub SetSecondAddonTable(ByVal value As String)
            SecondAddonTable = value
        End Sub

        ' Arcrank (review status), Source (article source)
        Public Function GetArcrank() As String
            Return Arcrank
        End Function
        Public Sub SetArcrank(ByVal value As String)
            Arcrank = value
        End Sub
        Public Function GetSource() As String
            Return Source
        End Function
        Public Sub SetSource(ByVal value As String)
            Source = value
        End Sub

        ' ClickCountRange, FavoriteCountRange ("a-b" ranges)
        Public Function GetClickCountRange() As String
            Return ClickCountRange
        End Function
        Public Sub SetClickCountRange(ByVal value As String)
            ClickCountRange = value
        End Sub
        Public Function GetFavoriteCountRange() As String
            Return FavoriteCountRange
        End Function
        Public Sub SetFavoriteCountRange(ByVal value As String)
            FavoriteCountRange = value
        End Sub

        ' ThumbnailPreset, SmallPicturePreset, WatermarkPreset (names of the picture presets)
        Public Function GetThumbnailPreset() As String
            Return ThumbnailPreset
        End Function
        Public Sub SetThumbnailPreset(ByVal value As String)
            ThumbnailPreset = value
        End Sub
        Public Function GetSmallPicturePreset() As String
            Return SmallPicturePreset
        End Function
        Public Sub SetSmallPicturePreset(ByVal value As String)
            SmallPicturePreset = value
        End Sub
        Public Function GetWatermarkPreset() As String
            Return WatermarkPreset
        End Function
        Public Sub SetWatermarkPreset(ByVal value As String)
            WatermarkPreset = value
        End Sub

        ' BodyTemplate (content template), KeyLinkTable (key link table), TagList (tag list)
        Public Function GetBodyTemplate() As String
            Return BodyTemplate
        End Function
        Public Sub SetBodyTemplate(ByVal value As String)
            BodyTemplate = value
        End Sub
        Public Function GetKeyLinkTable() As String
            Return KeyLinkTable
        End Function
        Public Sub SetKeyLinkTable(ByVal value As String)
            KeyLinkTable = value
        End Sub
        Public Function GetTagList() As String
            Return TagList
        End Function
        Public Sub SetTagList(ByVal value As String)
            TagList = value
        End Sub

        ' RewriteTitle, RewriteContent
        Public Function GetRewriteTitle() As Boolean
            Return RewriteTitle
        End Function
        Public Sub SetRewriteTitle(ByVal value As Boolean)
            RewriteTitle = value
        End Sub
        Public Function GetRewriteContent() As Boolean
            Return RewriteContent
        End Function
        Public Sub SetRewriteContent(ByVal value As Boolean)
            RewriteContent = value
        End Sub

        ' UploadToFtp and the FTP account
        Public Function GetUploadToFtp() As Boolean
            Return UploadToFtp
        End Function
        Public Sub SetUploadToFtp(ByVal value As Boolean)
            UploadToFtp = value
        End Sub
        Public Function GetFtpServer() As String
            Return FtpServer
        End Function
        Public Sub SetFtpServer(ByVal value As String)
            FtpServer = value
        End Sub
        Public Function GetFtpUser() As String
            Return FtpUser
        End Function
        Public Sub SetFtpUser(ByVal value As String)
            FtpUser = value
        End Sub
        Public Function GetFtpPassword() As String
            Return FtpPassword
        End Function
        Public Sub SetFtpPassword(ByVal value As String)
            FtpPassword = value
        End Sub
        Public Function GetFtpPort() As String
            Return FtpPort
        End Function
        Public Sub SetFtpPort(ByVal value As String)
            FtpPort = value
        End Sub
        Public Function GetFtpDirectory() As String
            Return FtpDirectory
        End Function
        Public Sub SetFtpDirectory(ByVal value As String)
            FtpDirectory = value
        End Sub

        ' MediasDir, DateFolderFormat, SpecialVersionNum
        Public Function GetMediasDir() As String
            Return MediasDir
        End Function
        Public Sub SetMediasDir(ByVal value As String)
            MediasDir = value
        End Sub
        Public Function GetDateFolderFormat() As String
            Return DateFolderFormat
        End Function
        Public Function GetSpecialVersionNum() As Integer
            Return SpecialVersionNum
        End Function
        Public Sub SetSpecialVersionNum(ByVal value As Integer)
            SpecialVersionNum = value
        End Sub

        ' ItemTable, IsValid
        Public Function GetItemTable() As String
            Return ItemTable
        End Function
        Public Sub SetItemTable(ByVal value As String)
            ItemTable = value
        End Sub
        Public Function GetIsValid() As Boolean
            Return IsValid
        End Function
        Public Sub SetIsValid(ByVal value As Boolean)
            IsValid = value
        End Sub

        ''' <summary>
        ''' These rules hold no mobile publishing rule, so the mobile branch of the processing never
        ''' runs.
        ''' </summary>
        Public Function GetUploadWap() As UpRules
            Return Nothing
        End Function

        ''' <summary>
        ''' These rules hold no switch for taking tags from the synopsis, so tags come from the
        ''' title.
        ''' </summary>
        Public Function GetTagFromSynopsis() As Integer
            Return 0
        End Function
    End Class

    Partial Public NotInheritable Class ApplicationData

        ''' <summary>
        ''' A content template: its name and the text the uploads fill in.
        ''' </summary>
        Partial Public NotInheritable Class ContentTemplate
            Public Property Name As String
                Get
                    Return _name
                End Get
                Set(ByVal value As String)
                    _name = value
                End Set
            End Property
            Public Property Content As String
                Get
                    Return _content
                End Get
                Set(ByVal value As String)
                    _content = value
                End Set
            End Property
            Public Function GetName() As String
                Return _name
            End Function
            Public Function GetContent() As String
                Return _content
            End Function
        End Class

        ''' <summary>
        ''' A picture size preset: Size holds the width in X and the height in Y.
        ''' </summary>
        Partial Public NotInheritable Class PictureSize
            Public Property Name As String
                Get
                    Return _name
                End Get
                Set(ByVal value As String)
                    _name = value
                End Set
            End Property
            Public Property Size As Point
                Get
                    Return _size
                End Get
                Set(ByVal value As Point)
                    _size = value
                End Set
            End Property
            Public Function GetName() As String
                Return _name
            End Function
            Public Function GetSize() As Point
                Return _size
            End Function
        End Class

        ''' <summary>
        ''' A watermark preset: image file, anchor position and offset from the anchored edges.
        ''' </summary>
        Partial Public NotInheritable Class Watermark
            Public Property Name As String
                Get
                    Return _name
                End Get
                Set(ByVal value As String)
                    _name = value
                End Set
            End Property
            Public Property ImagePath As String
                Get
                    Return _imagePath
                End Get
                Set(ByVal value As String)
                    _imagePath = value
                End Set
            End Property
            Public Property Position As WatermarkPosition
                Get
                    Return _position
                End Get
                Set(ByVal value As WatermarkPosition)
                    _position = value
                End Set
            End Property
            Public Property Offset As Point
                Get
                    Return _offset
                End Get
                Set(ByVal value As Point)
                    _offset = value
                End Set
            End Property
            Public Property Style As WatermarkStyle
                Get
                    Return _style
                End Get
                Set(ByVal value As WatermarkStyle)
                    _style = value
                End Set
            End Property
            Public Function GetName() As String
                Return _name
            End Function
            Public Function GetImagePath() As String
                Return _imagePath
            End Function
            Public Function GetPosition() As WatermarkPosition
                Return _position
            End Function
            Public Function GetOffset() As Point
                Return _offset
            End Function
            Public Function GetStyle() As WatermarkStyle
                Return _style
            End Function
        End Class
    End Class

    Partial Public NotInheritable Class SourceCatalog

        ''' <summary>
        ''' Index into Records of the record the fields read.
        ''' </summary>
        Public Function GetRecordIndex() As Integer
            Return _recordIndex
        End Function

        ''' <summary>
        ''' Moves to another record and tells the index handlers its page number (index + 1).
        ''' </summary>
        Public Sub SetRecordIndex(ByVal value As Integer)
            ' The index is stored before either handler runs, so a handler that calls
            ' GetRecordIndex or reads the fields already sees the new record. Nothing checks the
            ' range. For example, value 2 stores 2 and sends page 3 to both handler lists, while
            ' -1 would store -1 and send 0.
            _recordIndex = value
            ' The IndexChangedHandler list runs before the IndexHandler list. Each list is skipped
            ' while it has no subscriber, which is also the state after Delegate.Remove takes out
            ' its last handler.
            If _indexChangedHandler IsNot Nothing Then _indexChangedHandler.Invoke(value + 1)
            If _indexHandler IsNot Nothing Then _indexHandler.Invoke(value + 1)
        End Sub

        ''' <summary>
        ''' A record picked by hand: the user tags are worked out again for it.
        ''' </summary>
        Public Sub SelectRecord(ByVal index As Integer)
            ' Values are cleared before SetRecordIndex, so no handler it raises sees a tag value
            ' left from the previous record. Only ExtraFields are reset; PrimaryFields and
            ' SecondaryFields are not touched here.
            For Each field As CatalogField In ExtraFields.Values
                field.ResetValue()
            Next
            SetRecordIndex(index)
        End Sub

        ''' <summary>
        ''' Index of the rate the rate fields read within the current record.
        ''' </summary>
        Public Function GetRateIndex() As Integer
            ' Like the record index, this is returned as stored; GetCurrentRate gives Nothing when
            ' it lies outside the current record's Rates.
            Return _rateIndex
        End Function

        ''' <summary>
        ''' Nothing means there is no current record: Records is not loaded, or the index is below 0
        ''' or at or past Count. For example, with 3 records, indexes 0 to 2 return a record and 3
        ''' returns Nothing.
        ''' </summary>
        Private Function GetCurrentRecord() As AcquisitionResult.Record
            If Records Is Nothing OrElse _recordIndex < 0 OrElse _recordIndex >= Records.Count Then Return Nothing
            Return Records(_recordIndex)
        End Function

        ''' <summary>
        ''' Any missing level gives Nothing: no record, no Rates list, or a rate index out of range.
        ''' SetRecordIndex leaves _rateIndex as it is, so after a move the same number indexes the
        ''' new record's Rates, and it yields Nothing if that record has fewer rates.
        ''' </summary>
        Private Function GetCurrentRate() As AcquisitionResult.Rate
            Dim record As AcquisitionResult.Record = GetCurrentRecord()
            If record Is Nothing OrElse record.Rates Is Nothing OrElse _rateIndex < 0 OrElse _rateIndex >= record.Rates.Count Then Return Nothing
            Return record.Rates(_rateIndex)
        End Function

        ''' <summary>
        ''' MethodImplOptions.Synchronized locks the instance for the whole call. Two threads adding
        ''' or removing at once therefore cannot overwrite each other's combined delegate, and all
        ''' four subscribe methods share that one lock.
        ''' </summary>
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
        Public Sub AddIndexHandler(ByVal handler As IndexChangedHandler)
            ' Delegate.Combine treats a Nothing list as empty, so the first subscriber becomes the
            ' whole list. Adding the same handler twice makes it run twice per record change.
            _indexChangedHandler = CType([Delegate].Combine(_indexChangedHandler, handler), IndexChangedHandler)
        End Sub

        ''' <summary>
        ''' This is the overload for the second delegate type. SetRecordIndex invokes this list
        ''' after the IndexChangedHandler list.
        ''' </summary>
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
        Public Sub AddIndexHandler(ByVal handler As IndexHandler)
            _indexHandler = CType([Delegate].Combine(_indexHandler, handler), IndexHandler)
        End Sub

        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
        Public Sub RemoveIndexHandler(ByVal handler As IndexChangedHandler)
            ' Delegate.Remove takes out the last occurrence of the handler. A handler that was
            ' never added leaves the list unchanged, and removing the only one leaves Nothing.
            _indexChangedHandler = CType([Delegate].Remove(_indexChangedHandler, handler), IndexChangedHandler)
        End Sub

        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
        Public Sub RemoveIndexHandler(ByVal handler As IndexHandler)
            _indexHandler = CType([Delegate].Remove(_indexHandler, handler), IndexHandler)
        End Sub

        ''' <summary>
        ''' Deletes a user tag and the catalog entry made for it.
        ''' </summary>
        Public Sub RemoveTag(ByVal name As String)
            ' Removing a name that is not a user tag is harmless, because Dictionary.Remove then
            ' just returns False.
            ExtraFields.Remove(name)
            ' The entry is looked up by the tag's name. When there is none, the method ends with
            ' only the field dropped.
            Dim entry As CatalogNode = FindEntry(Nodes, name)
            If entry Is Nothing Then Return
            ' Top-level entries are kept in Nodes itself and nested ones in their parent's
            ' Children, so the removal has to go to whichever dictionary holds the entry. The
            ' remaining entries keep the Parent and sibling links SetParents last gave them until
            ' it runs again.
            If entry.Parent Is Nothing Then
                Nodes.Remove(name)
            Else
                entry.Parent.Children.Remove(name)
            End If
        End Sub

        ''' <summary>
        ''' Back to a new catalog: the default system fields, no user tags and no entries.
        ''' </summary>
        Public Sub ResetToDefault()
            ' A temporary catalog built with the same template name supplies the default system
            ' fields, so the defaults come from the constructor alone. TemplateName, Description
            ' and DatabaseName of this catalog are kept.
            Dim defaults As New SourceCatalog(TemplateName)
            PrimaryFields = defaults.PrimaryFields
            SecondaryFields = defaults.SecondaryFields
            ExtraFields = New Dictionary(Of String, CatalogField)
            Nodes = New Dictionary(Of String, CatalogNode)
            ' Owner is set to this catalog on every borrowed field, so none of them still points
            ' at the temporary instance.
            For Each field As CatalogField In PrimaryFields.Values.Concat(SecondaryFields.Values)
                field.Owner = Me
            Next
        End Sub

        ''' <summary>
        ''' Links the entries of a level and below: Parent, Depth, the sibling chain in dictionary
        ''' order, FirstChild, LastChild and IsLeaf, which CatalogBinding walks.
        ''' </summary>
        Public Sub SetParents(ByVal entries As Dictionary(Of String, CatalogNode), ByVal parent As CatalogNode)
            ' This walks the tree depth-first. For example, top-level entries A and B, where A has
            ' one child C, give: A.Depth 0, A.NextSibling B, B.PreviousSibling A, C.Depth 1 with
            ' its Parent set to A, and A.FirstChild and A.LastChild both C.
            Dim previous As CatalogNode = Nothing
            For Each entry As CatalogNode In entries.Values
                entry.Parent = parent
                entry.Depth = If(parent Is Nothing, 0, parent.Depth + 1)
                entry.PreviousSibling = previous
                ' The link is cleared on every entry so the last one keeps no stale NextSibling
                ' from an earlier call. Each earlier entry gets its link at the next pass through
                ' the loop.
                entry.NextSibling = Nothing
                If previous Is Nothing Then
                    If parent IsNot Nothing Then parent.FirstChild = entry
                Else
                    previous.NextSibling = entry
                End If
                ' Only leaves get FirstChild and LastChild cleared here. An entry with children
                ' gets them from its own recursive call below, which sets FirstChild on the first
                ' pass and LastChild after its loop.
                entry.IsLeaf = entry.Children.Count = 0
                If entry.IsLeaf Then
                    entry.FirstChild = Nothing
                    entry.LastChild = Nothing
                End If
                ' The recursion runs before previous moves on, so the whole subtree is linked
                ' before the next sibling is handled.
                SetParents(entry.Children, entry)
                previous = entry
            Next
            ' Top-level entries have no parent to record first and last, so the walk over Nodes
            ' sets neither; it starts from the Nodes dictionary order instead.
            If parent IsNot Nothing Then parent.LastChild = previous
        End Sub

        ''' <summary>
        ''' Reads a project written by Save. False when the file cannot be read or decrypted or
        ''' is not a project; the catalog may then be partly replaced.
        ''' </summary>
        Public Function LoadFromFile(ByVal fileName As String) As Boolean
            Try
                Dim doc As New XmlDocument
                ' The file is decrypted with the same ConfigKey Save uses and then parsed as XML.
                ' A wrong key, a missing file or text that is not XML throws, and the Catch below
                ' turns that into False.
                doc.LoadXml(AppUtilities.DecryptFile(fileName, AppUtilities.ConfigKey))
                Dim root As XmlElement = doc.DocumentElement
                ' The check is on the root element name only; the content is trusted to follow the
                ' layout Save writes.
                If root.Name <> "Catalog" Then Return False
                ' The XML attribute names are the file format. Category fills DatabaseName, so
                ' renaming either side breaks files already saved. A missing attribute reads as an
                ' empty string.
                TemplateName = root.GetAttribute("Name")
                Description = root.GetAttribute("Description")
                DatabaseName = root.GetAttribute("Category")
                ' A missing list element makes root(...) Nothing and ReadFields throws. By then
                ' the earlier properties have already been replaced, which is the partial state
                ' the summary warns about.
                PrimaryFields = ReadFields(root("PrimaryFields"))
                SecondaryFields = ReadFields(root("SecondaryFields"))
                ExtraFields = ReadFields(root("ExtraFields"))
                ' Links are read once every field exists, since a tag may refer to one read later.
                For Each list As XmlElement In New XmlElement() {root("PrimaryFields"), root("SecondaryFields"), root("ExtraFields")}
                    For Each item As XmlElement In list.SelectNodes("Field")
                        For Each link As XmlElement In item.SelectNodes("Link")
                            ' The link's Set attribute picks the dictionary through GetFieldSet,
                            ' so an unknown set name falls to ExtraFields. A Key or Name not in
                            ' the chosen set throws KeyNotFoundException, and the load returns
                            ' False.
                            GetFieldSet(list.Name)(item.GetAttribute("Key")).AddLink(link.GetAttribute("Key"), GetFieldSet(link.GetAttribute("Set"))(link.GetAttribute("Name")))
                        Next
                    Next
                Next
                ' Entries are read last because their Field and Link elements name fields that
                ' must already sit in the three sets.
                Nodes = ReadNodes(root("Nodes"))
                ' ReadNodes only fills Children; Parent, Depth, siblings and IsLeaf exist only
                ' after this pass.
                SetParents(Nodes, Nothing)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Writes the project (fields with their options and links, entries with their columns)
        ''' as XML, encrypted with ConfigKey like the task files, to StartupPath + project folder +
        ''' TemplateName + extension, where tasks load it from.
        ''' </summary>
        Public Sub Save()
            Dim doc As New XmlDocument
            Dim root As XmlElement = doc.CreateElement("Catalog")
            root.SetAttribute("Name", TemplateName)
            root.SetAttribute("Description", Description)
            root.SetAttribute("Category", DatabaseName)
            root.AppendChild(WriteFields(doc, "PrimaryFields", PrimaryFields))
            root.AppendChild(WriteFields(doc, "SecondaryFields", SecondaryFields))
            root.AppendChild(WriteFields(doc, "ExtraFields", ExtraFields))
            ' WriteNodes fills the new Nodes element and hands it back, nesting each entry's
            ' children inside its own Node element.
            root.AppendChild(WriteNodes(doc, doc.CreateElement("Nodes"), Nodes))
            doc.AppendChild(root)
            ' The path is plain concatenation with no separator inserted, so whatever separates
            ' StartupPath, folder and file name has to come from the two StringTable strings. A
            ' TemplateName holding characters a path cannot take makes the IO calls throw.
            Dim fileName As String = Application.StartupPath & StringTable.GetString(305089906) & TemplateName & StringTable.GetString(305089860)
            ' CreateDirectory does nothing when the folder exists, so the first save of a project
            ' also creates the folder.
            Directory.CreateDirectory(Path.GetDirectoryName(fileName))
            ' Unlike LoadFromFile, Save catches nothing, so IO or encryption errors reach the
            ' caller.
            AppUtilities.EncryptToFile(doc.OuterXml, fileName, AppUtilities.ConfigKey)
        End Sub

        ''' <summary>
        ''' Any name other than the two primary names, including an empty or misspelled one, selects
        ''' ExtraFields. The links written by WriteLink only ever hold the three real set names.
        ''' </summary>
        Private Function GetFieldSet(ByVal name As String) As Dictionary(Of String, CatalogField)
            Select Case name
                Case "PrimaryFields" : Return PrimaryFields
                Case "SecondaryFields" : Return SecondaryFields
                Case Else : Return ExtraFields
            End Select
        End Function

        ''' <summary>
        ''' The field set and key a field is kept under, or Nothing for a field of no set.
        ''' </summary>
        Private Function FindField(ByVal field As CatalogField) As String()
            ' Matching is by reference, not by name, and sets are searched in this order with the
            ' first hit returned. Each call scans every field, so writing many links costs one
            ' full scan per link.
            For Each setName As String In New String() {"PrimaryFields", "SecondaryFields", "ExtraFields"}
                For Each pair As KeyValuePair(Of String, CatalogField) In GetFieldSet(setName)
                    If pair.Value Is field Then Return New String() {setName, pair.Key}
                Next
            Next
            Return Nothing
        End Function

        Private Sub WriteLink(ByVal parent As XmlElement, ByVal elementName As String, ByVal key As String, ByVal field As CatalogField)
            Dim place() As String = FindField(field)
            ' A field in none of the three sets is skipped without a trace, so its link is absent
            ' from the saved file and does not come back on load.
            If place Is Nothing Then Return
            Dim link As XmlElement = parent.OwnerDocument.CreateElement(elementName)
            link.SetAttribute("Key", key)
            link.SetAttribute("Set", place(0))
            link.SetAttribute("Name", place(1))
            parent.AppendChild(link)
        End Sub

        Private Function WriteFields(ByVal doc As XmlDocument, ByVal name As String, ByVal fields As Dictionary(Of String, CatalogField)) As XmlElement
            Dim list As XmlElement = doc.CreateElement(name)
            For Each pair As KeyValuePair(Of String, CatalogField) In fields
                Dim f As CatalogField = pair.Value
                Dim item As XmlElement = doc.CreateElement("Field")
                ' These names pair with the values on the next line by position, so both arrays
                ' must keep the same length and order. ReadFields reads each of these attributes
                ' except Key and Name by the same names.
                Dim names() As String = {"Key", "Name", "Caption", "Kind", "IsKey", "MinLength", "MaxLength", "IsHidden", "IsReadOnly", "IsUnique", "DefaultValue", "Hint", "IsNullable"}
                ' Kind is stored as its number, and the booleans as the text CStr gives. CBool in
                ' ReadFields reads that text back, so changing the enum's numbering changes what
                ' old files mean.
                Dim values() As Object = {pair.Key, f.Name, f.Caption, CInt(f.Kind), f.IsKey, f.MinLength, f.MaxLength, f.IsHidden, f.IsReadOnly, f.IsUnique, f.DefaultValue, f.Hint, f.IsNullable}
                For i As Integer = 0 To names.Length - 1
                    item.SetAttribute(names(i), CStr(values(i)))
                Next
                ' Options are written as child Option elements in list order, and ReadFields adds
                ' them back in the same order.
                For Each fieldOption As CatalogField.FieldOption In f.Options
                    Dim optionItem As XmlElement = doc.CreateElement("Option")
                    optionItem.SetAttribute("Key", fieldOption.Key)
                    optionItem.SetAttribute("Text", fieldOption.Text)
                    item.AppendChild(optionItem)
                Next
                ' Links are written here but read only in LoadFromFile, after all three sets
                ' exist. ReadFields alone would lose them.
                If f.Children IsNot Nothing Then
                    For Each link As KeyValuePair(Of String, CatalogField) In f.Children
                        WriteLink(item, "Link", link.Key, link.Value)
                    Next
                End If
                list.AppendChild(item)
            Next
            Return list
        End Function

        Private Function ReadFields(ByVal list As XmlElement) As Dictionary(Of String, CatalogField)
            Dim fields As New Dictionary(Of String, CatalogField)
            For Each item As XmlElement In list.SelectNodes("Field")
                ' CInt and CBool throw on an empty or malformed attribute, and LoadFromFile's
                ' Catch turns that into False. CType on the Kind number does not check it, so an
                ' undefined number is kept as an unnamed ValueKind value.
                Dim f As New CatalogField(item.GetAttribute("Name"), item.GetAttribute("Caption"), CType(CInt(item.GetAttribute("Kind")), ValueKind), Me, CBool(item.GetAttribute("IsKey")))
                f.MinLength = CInt(item.GetAttribute("MinLength"))
                f.MaxLength = CInt(item.GetAttribute("MaxLength"))
                f.IsHidden = CBool(item.GetAttribute("IsHidden"))
                f.IsReadOnly = CBool(item.GetAttribute("IsReadOnly"))
                f.IsUnique = CBool(item.GetAttribute("IsUnique"))
                f.DefaultValue = item.GetAttribute("DefaultValue")
                f.Hint = item.GetAttribute("Hint")
                f.IsNullable = CBool(item.GetAttribute("IsNullable"))
                For Each optionItem As XmlElement In item.SelectNodes("Option")
                    f.Options.Add(New CatalogField.FieldOption(optionItem.GetAttribute("Key"), optionItem.GetAttribute("Text")))
                Next
                ' A Key seen twice makes Dictionary.Add throw, failing the whole load; dictionary
                ' order follows file order.
                fields.Add(item.GetAttribute("Key"), f)
            Next
            Return fields
        End Function

        ''' <summary>
        ''' Url and Label are written only when set, since an entry without Url takes drops as a
        ''' container.
        ''' </summary>
        Private Function WriteNodes(ByVal doc As XmlDocument, ByVal list As XmlElement, ByVal entries As Dictionary(Of String, CatalogNode)) As XmlElement
            ' The method returns the element it was given. The recursive call below therefore
            ' returns the entry's own Node element, now holding its children, and that element is
            ' appended to the list.
            For Each pair As KeyValuePair(Of String, CatalogNode) In entries
                Dim entry As CatalogNode = pair.Value
                Dim item As XmlElement = doc.CreateElement("Node")
                item.SetAttribute("Key", pair.Key)
                item.SetAttribute("Name", entry.Name)
                item.SetAttribute("Kind", CStr(CInt(entry.Kind)))
                If entry.Url IsNot Nothing Then item.SetAttribute("Url", entry.Url)
                If entry.Label IsNot Nothing Then item.SetAttribute("Label", entry.Label)
                ' The single Field link is written as an element named Field with an empty Key;
                ' ReadNodes reads it by Set and Name only.
                If entry.Field IsNot Nothing Then WriteLink(item, "Field", String.Empty, entry.Field)
                If entry.Fields IsNot Nothing Then
                    For Each link As KeyValuePair(Of String, CatalogField) In entry.Fields
                        WriteLink(item, "Link", link.Key, link.Value)
                    Next
                End If
                ' OpenTags and CloseTags are paired by index, so CloseTags needs at least as many
                ' items as OpenTags. For example, with two open tags, items 0 and 1 of each list
                ' form the two Tag elements.
                For i As Integer = 0 To entry.OpenTags.Count - 1
                    Dim tag As XmlElement = doc.CreateElement("Tag")
                    tag.SetAttribute("Open", entry.OpenTags(i))
                    tag.SetAttribute("Close", entry.CloseTags(i))
                    item.AppendChild(tag)
                Next
                list.AppendChild(WriteNodes(doc, item, entry.Children))
            Next
            Return list
        End Function

        ''' <summary>
        ''' SelectNodes("Node") is relative to the element, so it finds only the direct Node
        ''' children. The recursion below then reads each deeper level from its parent's element.
        ''' </summary>
        Private Function ReadNodes(ByVal list As XmlElement) As Dictionary(Of String, CatalogNode)
            Dim entries As New Dictionary(Of String, CatalogNode)
            For Each item As XmlElement In list.SelectNodes("Node")
                Dim entry As New CatalogNode(Me, item.GetAttribute("Name"))
                entry.Kind = CType(CInt(item.GetAttribute("Kind")), CatalogNode.EntryKind)
                If item.HasAttribute("Url") Then entry.Url = item.GetAttribute("Url")
                If item.HasAttribute("Label") Then entry.Label = item.GetAttribute("Label")
                ' The named field must already exist in its set, which is why LoadFromFile reads
                ' the fields first. A missing one throws and fails the load.
                If item("Field") IsNot Nothing Then entry.Field = GetFieldSet(item("Field").GetAttribute("Set"))(item("Field").GetAttribute("Name"))
                For Each link As XmlElement In item.SelectNodes("Link")
                    ' Each Link is handed to AddTag with its key and the field it names, rather
                    ' than being stored directly.
                    entry.AddTag(link.GetAttribute("Key"), GetFieldSet(link.GetAttribute("Set"))(link.GetAttribute("Name")))
                Next
                For Each tag As XmlElement In item.SelectNodes("Tag")
                    entry.OpenTags.Add(tag.GetAttribute("Open"))
                    entry.CloseTags.Add(tag.GetAttribute("Close"))
                Next
                ' Children are read before the entry is added, so a whole subtree is built before
                ' its next sibling is read.
                entry.Children = ReadNodes(item)
                ' A duplicate Key at the same level makes Dictionary.Add throw and the load return
                ' False.
                entries.Add(item.GetAttribute("Key"), entry)
            Next
            Return entries
        End Function
    End Class

    Partial Public NotInheritable Class AcquisitionTask
        ''' <summary>
        ''' This returns the task's own Windows Forms timer, not a new one, so a caller that stops
        ''' it or changes its interval changes the task's timing. Its Tick events arrive on the UI
        ''' thread's message loop.
        ''' </summary>
        Public Function GetTimeRun() As System.Windows.Forms.Timer
            Return TimeRun
        End Function
    End Class

    Partial Public NotInheritable Class AcquisitionResult
        ''' <summary>
        ''' The item ids are the ids of the uploaded records that carry this tag.
        ''' </summary>
        Partial Public NotInheritable Class AcquisitionTag
            ''' <summary>
            ''' The list itself is returned, so a caller's Add or Remove changes this tag's ids
            ''' directly.
            ''' </summary>
            Public Function GetItemIds() As List(Of Integer)
                Return _itemIds
            End Function
            ''' <summary>
            ''' The caller's list is stored as given, so later changes the caller makes to it show
            ''' up here, and a Nothing value is kept as Nothing.
            ''' </summary>
            Public Sub SetItemIds(ByVal value As List(Of Integer))
                _itemIds = value
            End Sub
        End Class
    End Class

End Module
