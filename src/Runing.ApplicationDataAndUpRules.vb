' Loads the program's saved settings and keyword rules into shared collections, and wraps a word
' segmenter. LoadConfig decrypts one XML file and fills five collections through the Get
' accessors: database connections, watermarks, two picture-size lists and PID entries.
' LoadKeywords replaces the keyword-group dictionary from a comma-separated text file, and
' GetReplacement later draws a random word from a group. Segment builds the segmenter on its first
' call and returns the inner words of the segmenter's first result. UpRules reads one publishing
' rule from an XML element, turning element text into booleans and integers by implicit
' conversion.
Imports System.IO
Imports System.Xml

Partial Public Module Runing

    Partial Public NotInheritable Class ApplicationData

        ''' <summary>
        ''' Saved settings hold these as numbers, and Choose takes value + 1: keep the values stable.
        ''' </summary>
        Public Enum DataType As Byte
            MySql = 0
            MsSql = 1
        End Enum

        ''' <summary>
        ''' Nine cells of a 3×3 grid numbered row by row, value = row × 3 + column, so 右下 = 2 × 3 +
        ''' 2 = 8. The second set of names are aliases with the same values, so a stored number maps
        ''' to either spelling.
        ''' </summary>
        Public Enum WatermarkPosition As Byte
            左上 = 0
            中上 = 1
            右上 = 2
            左中 = 3
            中中 = 4
            右中 = 5
            左下 = 6
            中下 = 7
            右下 = 8
            ' The names the picture processing uses for the same positions.
            左上角 = 左上
            上方居中 = 中上
            右上角 = 右上
            左边居中 = 左中
            正中央 = 中中
            右边居中 = 右中
            左下角 = 左下
            下方居中 = 中下
            右下角 = 右下
        End Enum

        ''' <summary>
        ''' Watermark's constructor always sets Image, and nothing in this file sets Text.
        ''' </summary>
        Public Enum WatermarkStyle As Byte
            Image = 0
            Text = 1
        End Enum

        ''' <summary>
        ''' One saved database connection. ConnStr is built once in the constructor, so later
        ''' changes to Address, Port or the other parts do not update it.
        ''' </summary>
        Public Class DataBaseInfo
            Public Property Caption As String
            Public Property DataBaseType As DataType
            Public Property Address As String
            ''' <summary>
            ''' The constructor always overwrites this default, so "3306" only reaches an instance
            ''' when LoadConfig passes it for an entry that has no 端口 element.
            ''' </summary>
            Public Property Port As String = "3306"
            Public Property DataBase As String
            Public Property User As String
            Public Property Password As String
            Public Property TablePrefix As String
            Public Property ConnStr As String

            Public Sub New(captionText As String, addressText As String, portText As String, databaseName As String, userText As String, passwordText As String, prefixText As String, typeValue As DataType)
                Caption = captionText
                DataBaseType = typeValue
                Address = addressText
                Port = portText
                DataBase = databaseName
                User = userText
                Password = passwordText
                TablePrefix = prefixText
                Dim connectionStrings() = {"Server=" & Address & ";Database=" & DataBase & ";Port=" & Port & ";User Id=" & User & ";Password=" & Password & ";charset=gbk"}
                ' Choose returns the element at the 1-based position typeValue + 1, so MySql (0)
                ' picks position 1, the only string in the array. Choose returns Object, which is
                ' converted to String on assignment.
                ConnStr = Choose(typeValue + 1, connectionStrings)
            End Sub
        End Class

        Partial Public NotInheritable Class ContentTemplate
            Private _name As String
            Private _content As String

            Public Sub New(nameText As String, contentText As String)
                Name = nameText
                Content = contentText
            End Sub
        End Class

        Partial Public NotInheritable Class PictureSize
            Private _name As String
            Private _size As Point

            Public Sub New(nameText As String, sizePoint As Point)
                Name = nameText
                Size = sizePoint
            End Sub
        End Class

        Partial Public NotInheritable Class Watermark
            Private _name As String
            Private _style As WatermarkStyle
            Private _imagePath As String
            Private _position As WatermarkPosition
            Private _offset As Point

            ''' <summary>
            ''' Every watermark built here is an image watermark, placed at a grid position and
            ''' shifted by offsetPoint.
            ''' </summary>
            Public Sub New(nameText As String, imagePathText As String, positionValue As WatermarkPosition, offsetPoint As Point)
                Name = nameText
                ImagePath = imagePathText
                Position = positionValue
                Offset = offsetPoint
                Style = WatermarkStyle.Image
            End Sub
        End Class

        ''' <summary>
        ''' Returns False when the file is missing, when it decrypts to nothing, when it lacks a
        ''' Data root, or when any step throws. Entries added before a failure stay in the
        ''' collections, and nothing here clears those collections before loading, so entries
        ''' accumulate across calls.
        ''' </summary>
        Public Function LoadConfig() As Boolean
            ' The name is relative, so it resolves against the current working directory rather
            ' than the executable's folder.
            If System.IO.File.Exists("存储信息.xml") Then
                Try
                    Dim doc As New XmlDocument()
                    Dim configText = AppUtilities.DecryptFile("存储信息.xml", AppUtilities.ConfigKey)
                    If configText.Length = 0 Then Return False
                    doc.LoadXml(configText)
                    ' If any section below is missing, it is Nothing, and reading its ChildNodes
                    ' throws; the Catch turns that into False.
                    If doc("Data") Is Nothing Then Return False
                    Dim databaseSection = doc("Data")("数据库连接信息")
                    Dim watermarkSection = doc("Data")("高级图片采集设置")
                    Dim thumbnailSection = doc("Data")("时尚搭配采集设置")
                    Dim smallPictureSection = doc("Data")("图片关键词分割设置")
                    Dim templateSection = doc("Data")("淘宝PID保存信息")
                    For i = 0 To databaseSection.ChildNodes.Count - 1
                        ' Entries without 端口 fall back to the MySQL default port.
                        Dim port = "3306"
                        If Not databaseSection.ChildNodes(i)("端口") Is Nothing Then
                            port = databaseSection.ChildNodes(i)("端口").InnerText()
                        End If
                        ' 类型 must parse as a byte. CByte("0") gives MySql, while text such as
                        ' "abc" throws and ends the whole load.
                        Dim connection As New DataBaseInfo(databaseSection.ChildNodes(i)("名称").InnerText(),
                                                    databaseSection.ChildNodes(i)("地址").InnerText(),
                                                    port,
                                                    databaseSection.ChildNodes(i)("数据库").InnerText(),
                                                    databaseSection.ChildNodes(i)("用户名").InnerText(),
                                                    databaseSection.ChildNodes(i)("密码").InnerText(),
                                                    databaseSection.ChildNodes(i)("前缀").InnerText(),
                                                    CByte(databaseSection.ChildNodes(i)("类型").InnerText()))
                        GetDataBaseInfos().Add(connection.Caption, connection)
                    Next
                    For i = 0 To watermarkSection.ChildNodes.Count - 1
                        ' The 角色 element supplies the image path, and 位置 holds the
                        ' WatermarkPosition number, for example 8 for the bottom-right cell.
                        Dim watermarkPreset = New Watermark(watermarkSection.ChildNodes(i)("名称").InnerText(),
                                                       watermarkSection.ChildNodes(i)("角色").InnerText(),
                                                       CByte(watermarkSection.ChildNodes(i)("位置").InnerText()),
                                                       New Point(CInt(watermarkSection.ChildNodes(i)("偏移")("X").InnerText()),
                                                                 CInt(watermarkSection.ChildNodes(i)("偏移")("Y").InnerText()))
                                                       )
                        GetWatermarks().Add(watermarkPreset.Name, watermarkPreset)
                    Next
                    For i = 0 To thumbnailSection.ChildNodes.Count - 1
                        ' Both picture-size lists store their size point under 偏移 X and Y, so X
                        ' "200" and Y "150" give Point (200, 150).
                        Dim thumbnailSize = New PictureSize(thumbnailSection.ChildNodes(i)("名称").InnerText(),
                                                       New Point(CInt(thumbnailSection.ChildNodes(i)("偏移")("X").InnerText()),
                                                                 CInt(thumbnailSection.ChildNodes(i)("偏移")("Y").InnerText()))
                                                    )
                        GetThumbnailSizes().Add(thumbnailSize.Name, thumbnailSize)
                    Next
                    For i = 0 To smallPictureSection.ChildNodes.Count - 1
                        Dim smallPictureSize = New PictureSize(smallPictureSection.ChildNodes(i)("名称").InnerText(),
                                                       New Point(CInt(smallPictureSection.ChildNodes(i)("偏移")("X").InnerText()),
                                                                 CInt(smallPictureSection.ChildNodes(i)("偏移")("Y").InnerText()))
                                                    )
                        GetSmallPictureSizes().Add(smallPictureSize.Name, smallPictureSize)
                    Next
                    For i = 0 To templateSection.ChildNodes.Count - 1
                        ' Name holds 名称 and Content holds the PID, keyed by the name.
                        Dim templateEntry = New ContentTemplate(templateSection.ChildNodes(i)("名称").InnerText(), templateSection.ChildNodes(i)("PID").InnerText())
                        GetContentTemplates().Add(templateEntry.Name, templateEntry)
                    Next
                    Return True
                Catch ex As Exception
                    Return False
                End Try
            Else
                Return False
            End If

            Return False
        End Function

        ''' <summary>
        ''' A set of interchangeable words. The keyword dictionary indexes the group under each of
        ''' its member words.
        ''' </summary>
        Public NotInheritable Class KeywordGroup
            Public Keyword As String

            ''' <summary>
            ''' 关键字列表
            ''' </summary>
            Public Variants As List(Of String)

            Public Sub New(keywordText As String, variantList As List(Of String))
                Keyword = keywordText
                Variants = variantList
            End Sub

            ''' <summary>
            ''' A random non-empty word of the group (the keyword itself included); callers seed Rnd
            ''' with Randomize first.
            ''' </summary>
            Public Function GetReplacement() As String
                ' Empty entries come from blank comma slots such as "a,,b". They stay in the
                ' shared list but are skipped here.
                Dim words As List(Of String) = Variants.FindAll(Function(w) w.Length > 0)
                ' Rnd is below 1, so Int(Count * Rnd()) lies in 0..Count-1. With 3 words and Rnd
                ' 0.7, 3 × 0.7 = 2.1, which floors to index 2. An empty list would give index 0
                ' and throw, but every group made by LoadKeywords holds at least its own non-empty
                ' keyword.
                Return words(CInt(Int(words.Count * Rnd())))
            End Function
        End Class

        ''' <summary>
        ''' 读取分词规则
        ''' </summary>
        Public Function LoadKeywords(path As String) As Boolean
            ' Returns False without touching the current groups when the file is missing.
            ' Otherwise it returns True, even for an empty file.
            If System.IO.File.Exists(path) Then
                Dim fileText = System.IO.File.ReadAllText(path)
                ' Only CRLF separates lines. A file with bare LF endings is read as one line, so
                ' all of its words land in a single group.
                Dim lines = fileText.Split({vbCrLf}, StringSplitOptions.None)
                ' The dictionary is replaced, not cleared, so earlier groups are gone before the
                ' new ones load.
                SetKeywordGroups(New Dictionary(Of String, KeywordGroup))
                For index = 0 To UBound(lines)
                    Dim words As New List(Of String)
                    ' A line " 好, 棒 ,赞" becomes the list ["好", " 棒 ", "赞"], and the loop below
                    ' then trims each entry in place.
                    words.AddRange(lines(index).Trim.Split(","))

                    For t = 0 To words.Count - 1
                        words(t) = words(t).Trim()

                        ' A word grouped earlier, on a previous line or earlier on this one, keeps
                        ' that first group. A repeat gets no second group, though it still sits in
                        ' this line's list.
                        If GetKeywordGroups().ContainsKey(words(t)) = False AndAlso words(t).Length > 0 Then
                            ' Every word on the line shares this same list, words. Later trims in this
                            ' loop still reach groups already added, and changing Variants through
                            ' one group changes it for all of them.
                            Dim group As New KeywordGroup(words(t), words)

                            GetKeywordGroups().Add(words(t), group)
                        End If
                    Next
                Next

                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Any exception while building the segmenter returns False and leaves _segmenter as it
        ''' was.
        ''' </summary>
        Function InitSegmenter() As Boolean
            Try
                Dim startupPath = Application.StartupPath()
                ' Adds a separator only when the startup path does not already end with one, so
                ' "C:\App" becomes "C:\App\Data".
                _segmenter = New WordSegmenter(startupPath & IIf(startupPath.Substring(startupPath.Length - 1, 1) <> IO.Path.DirectorySeparatorChar, IO.Path.DirectorySeparatorChar, String.Empty) & "Data", 2)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Returns Nothing when the segmenter cannot be built, when there are no results, when the
        ''' first result is empty, or on any exception. Callers must tell Nothing apart from an
        ''' empty array.
        ''' </summary>
        Public Function Segment(ByVal sentence As String) As String()
            Try
                ' The segmenter is built lazily on the first call and reused afterwards.
                If _segmenter Is Nothing Then
                    If Not InitSegmenter() Then
                        Return Nothing
                    End If
                End If
                Dim results = _segmenter.Segment(sentence)
                Dim words As New List(Of String)
                If results.Count > 0 Then
                    If results(0).Length > 0 Then
                        ' Only the first result is used, and its first and last elements are
                        ' skipped. With five elements, indices 1 to 3 are returned; with one or
                        ' two elements the loop runs zero times and an empty array comes back.
                        For i = 1 To results(0).Length - 2
                            words.Add(results(0)(i).sWord)
                        Next
                        Return words.ToArray()
                    Else
                        Return Nothing
                    End If
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
    End Class

    <Serializable>
    Partial Public NotInheritable Class UpRules
        Public Property Caption As String

        Public Property Database As String


        Public Property Appkey As String
        Public Property AppSecret As String
        Public Property Pid As String
        Public Property IsTDJPid As Boolean

        Public Property ThumbnailPreset As String

        Public Property KeyLinkTable As String
        Public Property TagList As String
        Public Property SmallPicturePreset As String
        Public Property WatermarkPreset As String

        Public Property FavoriteCountRange As String

        Public Property RewriteTitle As Boolean

        Public Property RewriteContent As Boolean
        Public Property BodyTemplate As String

        Public Property ClickCountRange As String

        Public Property Source As String

        Public Property Arcrank As String

        Public Property MediasDir As String

        Public Property DateFolderFormat As String

        ''' <summary>
        ''' Stored as text, but the XML constructor passes it through CInt, so "012" is kept as "12"
        ''' and non-numeric text throws.
        ''' </summary>
        Public Property Typeid As String
        Public Property TypeName As String

        Public Property SecondTypeid As String
        Public Property SecondTypeName As String

        ''' <summary>
        ''' These defaults hold when the XML element has no ChannelTypeid, ChannelTypeid2 or
        ''' AddTable. SecondAddonTable has no default and stays Nothing.
        ''' </summary>
        Public Property ChannelTypeid As String = "1"
        Public Property AddonTable As String = "article"


        Public Property SecondChannelTypeid As String = "1"
        Public Property SecondAddonTable As String

        Public Property UploadToFtp As Boolean
        Public Property FtpServer As String
        Public Property FtpUser As String
        Public Property FtpPassword As String
        Public Property FtpPort As String
        Public Property FtpDirectory As String

        ''' <summary>
        ''' Builds a rule with only its caption set; every other property keeps its default.
        ''' </summary>
        Public Sub New(s As String)
            Caption = s
        End Sub

        ''' <summary>
        ''' Elements read without an Is Nothing check are required, and a missing one throws
        ''' NullReferenceException. Optional ones keep the property defaults, e.g. ChannelTypeid "1"
        ''' and AddonTable "article".
        ''' </summary>
        Public Sub New(s As XmlElement)
            Caption = s("名称").InnerText()
            Database = s("dedecms").InnerText()
            Appkey = s("淘宝Appkey").InnerText()
            AppSecret = s("淘宝AppSecret").InnerText()
            If Not s("PID") Is Nothing Then
                Pid = s("PID").InnerText()
            End If

            If Not s("IsTDJPid") Is Nothing Then
                ' Boolean properties take element text by implicit conversion, so the text must
                ' read as True or False in any case, or as a number. Any other text throws
                ' InvalidCastException.
                IsTDJPid = s("IsTDJPid").InnerText()
            End If

            ThumbnailPreset = s("LitPicName").InnerText()

            KeyLinkTable = s("KeyLinkName").InnerText()

            TagList = s("TagName").InnerText()

            SmallPicturePreset = s("PicZoomName").InnerText()

            WatermarkPreset = s("WaterMarkName").InnerText()

            FavoriteCountRange = s("LikeNum").InnerText()

            ' RewriteTitle, RewriteContent and UploadToFtp use the same string-to-Boolean
            ' conversion, so each of these required elements must hold such text.
            RewriteTitle = s("PseTitle").InnerText()

            RewriteContent = s("PseBody").InnerText()

            BodyTemplate = s("BodyName").InnerText()

            ClickCountRange = s("Click").InnerText()

            Source = s("Source").InnerText()

            Arcrank = s("Arcrank").InnerText()

            MediasDir = s("MediasDir").InnerText()

            DateFolderFormat = s("AddonSavetype").InnerText()

            ' Typeid is stored back as a string after CInt, so "012" becomes 12 and then "12".
            Typeid = CInt(s("Typeid").InnerText())

            If Not s("TypeName") Is Nothing Then
                TypeName = s("TypeName").InnerText()
            Else
                ' Without TypeName, the type id text stands in as the display name.
                TypeName = Typeid
            End If

            If Not s("TypeName2") Is Nothing Then
                SecondTypeName = s("TypeName2").InnerText()
            End If

            If Not s("Typeid2") Is Nothing Then
                SecondTypeid = s("Typeid2").InnerText()
            End If

            If Not s("ChannelTypeid") Is Nothing Then
                ChannelTypeid = s("ChannelTypeid").InnerText()
            End If

            If Not s("ChannelTypeid2") Is Nothing Then
                SecondChannelTypeid = s("ChannelTypeid2").InnerText()
            End If

            If Not s("AddTable") Is Nothing Then
                AddonTable = s("AddTable").InnerText()
            End If

            If Not s("AddTable2") Is Nothing Then
                SecondAddonTable = s("AddTable2").InnerText()
            End If

            ' UploadToFtp and the four Ftp elements after it are required even when upload is off.
            ' Only FtpAddress is optional.
            UploadToFtp = s("UpToFtp").InnerText()

            FtpServer = s("FtpServer").InnerText()

            FtpUser = s("FtpUser").InnerText()

            FtpPassword = s("FtpPwd").InnerText()

            FtpPort = s("FtpPoint").InnerText()

            If Not s("FtpAddress") Is Nothing Then
                FtpDirectory = s("FtpAddress").InnerText()
            End If

            If Not s("SpecialVersionNum") Is Nothing Then
                ' When the element is absent, SpecialVersionNum stays at 0.
                SpecialVersionNum = CInt(s("SpecialVersionNum").InnerText())
            End If

            If Not s("ItemTable") Is Nothing Then
                ItemTable = s("ItemTable").InnerText()
            End If

            If Not s("IsValid") Is Nothing Then
                IsValid = s("IsValid").InnerText()
            End If
        End Sub

        Public Property SpecialVersionNum As Integer

    End Class
End Module
