' Turns the current field values of an UpRules profile into an XML element, saves that element
' encrypted under the name of its Caption, and declares module-level delegate types and a
' Byte-backed enumeration. SaveRules creates the XmlDocument and takes the element from
' BuildRuleNode, which it appends as the document's only child. It then asks before overwriting a
' file with the same caption, creates the Collect\UpRules folder under the startup path if needed,
' and passes the serialized text to AppUtilities.EncryptToFile. BuildRuleNode only reads the
' instance's properties and changes no state, so any caller can use it to build the same element
' inside its own document.
Imports System.IO
Imports System.Xml

Partial Public Module Runing
    Partial Public NotInheritable Class UpRules

        ''' <summary>
        ''' Serializes the current field values of this profile into an UpRules document and writes
        ''' it to Collect\UpRules as "&lt;Caption&gt;.UpRules". The document's element is the one
        ''' BuildRuleNode builds.
        ''' </summary>
        Public Sub SaveRules()
            ' The element from BuildRuleNode must be created by this same document, because
            ' XmlDocument only appends nodes it owns.
            Dim xmlDoc As New XmlDocument
            Dim fileName As String
            Dim declaration As XmlDeclaration
            '创建类型声明节点  
            declaration = xmlDoc.CreateXmlDeclaration("1.0", String.Empty, String.Empty)
            declaration.Encoding = "utf-8"
            '创建根节点  
            xmlDoc.AppendChild(BuildRuleNode(xmlDoc))

            ' The file name comes straight from Caption; for example, Caption "Demo" is checked
            ' and written as Collect\UpRules\Demo.UpRules.
            fileName = Caption + ".UpRules"
            If File.Exists("Collect\UpRules\" + fileName) Then
                ' Choosing No leaves the existing file untouched and returns with nothing written;
                ' Yes goes on and overwrites it.
                If MessageBox.Show("文件名为：" + Caption + "的方案已经存在，是否覆盖保存方案？", "注意", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then
                    Exit Sub
                End If

            End If
            ' The IIf adds a separator only when StartupPath lacks a trailing one, so "C:\App" and
            ' "C:\App\" both give "C:\App\Collect\UpRules". IIf evaluates both branches, which is
            ' harmless here because both are plain values.
            If Not Directory.Exists(Application.StartupPath & IIf(Application.StartupPath.Substring(Application.StartupPath.Length - 1, 1) <> Path.DirectorySeparatorChar, Path.DirectorySeparatorChar, String.Empty) & "Collect\UpRules") Then
                Directory.CreateDirectory(Application.StartupPath & IIf(Application.StartupPath.Substring(Application.StartupPath.Length - 1, 1) <> Path.DirectorySeparatorChar, Path.DirectorySeparatorChar, String.Empty) & "Collect\UpRules")
            End If
            Try
                ' OuterXml turns the whole document into one string, the UpRules element with all
                ' its children. That string is written through EncryptToFile with
                ' AppUtilities.ConfigKey to the same relative path that was checked for an
                ' existing file.
                AppUtilities.EncryptToFile(xmlDoc.OuterXml, "Collect\UpRules\" + fileName, AppUtilities.ConfigKey)
            Catch ex As Exception
                ' A failure is only shown to the user and not rethrown, so SaveRules returns
                ' normally whether or not the file was written.
                MessageBox.Show(ex.Message, "系统出错", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        End Sub

        ''' <summary>
        ''' Builds the UpRules element that SaveRules, the task files and the result files hold,
        ''' inside the caller's document. The node is created by that document but not attached, so
        ''' the caller must append it.
        ''' </summary>
        Public Function BuildRuleNode(ByVal xmlDoc As XmlDocument) As XmlNode
            ' CreateNode with an empty namespace yields a plain UpRules element. Its children are
            ' added in a fixed order, one element per property.
            Dim rootNode As XmlNode

            Dim xmlElem As XmlElement

            '创建根节点  
            rootNode = xmlDoc.CreateNode(XmlNodeType.Element, "UpRules", String.Empty)

            xmlElem = xmlDoc.CreateElement("名称")
            xmlElem.InnerText = Caption
            rootNode.AppendChild(xmlElem)

            ' The element names are the keys stored in the file and often differ from the property
            ' names; dedecms holds Database and LitPicName holds ThumbnailPreset. A property can
            ' be renamed without changing the format, but changing an element string changes what
            ' existing files contain.
            xmlElem = xmlDoc.CreateElement("dedecms")
            xmlElem.InnerText = Database
            rootNode.AppendChild(xmlElem)
            xmlElem = xmlDoc.CreateElement("淘宝Appkey")
            xmlElem.InnerText = Appkey
            rootNode.AppendChild(xmlElem)
            xmlElem = xmlDoc.CreateElement("淘宝AppSecret")
            xmlElem.InnerText = AppSecret
            rootNode.AppendChild(xmlElem)

            ' The element is omitted only for Nothing, and the reader then leaves Pid unset.
            If Pid IsNot Nothing Then
                xmlElem = xmlDoc.CreateElement("PID")
                xmlElem.InnerText = Pid
                rootNode.AppendChild(xmlElem)
            End If


            ' The element is written for every value of IsTDJPid, unlike the optional Pid just
            ' above it.
            xmlElem = xmlDoc.CreateElement("IsTDJPid")
            xmlElem.InnerText = IsTDJPid
            rootNode.AppendChild(xmlElem)
            xmlElem = xmlDoc.CreateElement("LitPicName")
            xmlElem.InnerText = ThumbnailPreset
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("KeyLinkName")
            xmlElem.InnerText = KeyLinkTable
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("TagName")
            xmlElem.InnerText = TagList
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("PicZoomName")
            xmlElem.InnerText = SmallPicturePreset
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("WaterMarkName")
            xmlElem.InnerText = WatermarkPreset
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("LikeNum")
            xmlElem.InnerText = FavoriteCountRange
            rootNode.AppendChild(xmlElem)
            xmlElem = xmlDoc.CreateElement("PseTitle")
            xmlElem.InnerText = RewriteTitle
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("PseBody")
            xmlElem.InnerText = RewriteContent
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("BodyName")
            xmlElem.InnerText = BodyTemplate
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("Click")
            xmlElem.InnerText = ClickCountRange
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("Source")
            xmlElem.InnerText = Source
            rootNode.AppendChild(xmlElem)
            xmlElem = xmlDoc.CreateElement("Arcrank")
            xmlElem.InnerText = Arcrank
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("MediasDir")
            xmlElem.InnerText = MediasDir
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("AddonSavetype")
            xmlElem.InnerText = DateFolderFormat
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("Typeid")
            xmlElem.InnerText = Typeid
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("TypeName")
            xmlElem.InnerText = TypeName
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("TypeName2")
            xmlElem.InnerText = SecondTypeName
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("Typeid2")
            xmlElem.InnerText = SecondTypeid
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("ChannelTypeid")
            xmlElem.InnerText = ChannelTypeid
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("ChannelTypeid2")
            xmlElem.InnerText = SecondChannelTypeid
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("AddTable")
            xmlElem.InnerText = AddonTable
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("AddTable2")
            xmlElem.InnerText = SecondAddonTable
            rootNode.AppendChild(xmlElem)

            ' The FTP connection elements below are written whatever UploadToFtp holds, so a
            ' profile keeps its server, user, password, port and directory when uploading is
            ' switched off.
            xmlElem = xmlDoc.CreateElement("UpToFtp")
            xmlElem.InnerText = UploadToFtp
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("FtpServer")
            xmlElem.InnerText = FtpServer
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("FtpUser")
            xmlElem.InnerText = FtpUser
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("FtpPwd")
            xmlElem.InnerText = FtpPassword
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("FtpPoint")
            xmlElem.InnerText = FtpPort
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("FtpAddress")
            xmlElem.InnerText = FtpDirectory
            rootNode.AppendChild(xmlElem)

            ' The element appears only for values above zero; without it the reader keeps 0.
            If SpecialVersionNum > 0 Then
                xmlElem = xmlDoc.CreateElement("SpecialVersionNum")
                ' SpecialVersionNum is numeric, since it is compared with 0 above, and the
                ' assignment turns it into text; for example, 3 is stored as "3".
                xmlElem.InnerText = SpecialVersionNum
                rootNode.AppendChild(xmlElem)
            End If

            ' ItemTable is left out while it is Nothing, which the task editor reads as template mode.
            If ItemTable IsNot Nothing Then
                xmlElem = xmlDoc.CreateElement("ItemTable")
                xmlElem.InnerText = ItemTable
                rootNode.AppendChild(xmlElem)
            End If

            ' IsValid is always the last child. Nothing about the other fields is checked before
            ' it is written.
            xmlElem = xmlDoc.CreateElement("IsValid")
            xmlElem.InnerText = IsValid
            rootNode.AppendChild(xmlElem)

            ' The element always has 34 children, and up to 37 when Pid, a positive
            ' SpecialVersionNum and ItemTable are all present.
            Return rootNode

        End Function

    End Class

    ''' <summary>
    ''' These delegate types fix only the signatures, a single Boolean here. Because they are
    ''' declared in a module, code in the same namespace can name them without the Runing prefix.
    ''' </summary>
    Public Delegate Sub FlagHandler(ByVal flag As Boolean)

    Public Delegate Sub BusyStateCallback(ByVal busy As Boolean)

    Public Delegate Sub FillTablesDelegate(ByVal table1 As DataTable, ByVal table2 As DataTable, ByVal table3 As DataTable, ByVal table4 As DataTable)

    Public Delegate Sub FillTwoTablesDelegate(ByVal table1 As DataTable, ByVal table2 As DataTable)

    Public Delegate Sub RefreshHandler()

    Public Delegate Sub UiCallback(ByVal text As String)

    ''' <summary>
    ''' ProgressCallback passes two Booleans, one string and two Integers in that order. Any target
    ''' method must match this order exactly, because delegate binding is by position and type.
    ''' </summary>
    Public Delegate Sub ProgressCallback(ByVal state As Boolean, ByVal text As String, ByVal flag As Boolean, ByVal value1 As Integer, ByVal value2 As Integer)

    ''' <summary>
    ''' Backed by Byte, so each state is stored as one of the values 0 to 10.
    ''' </summary>
    Public Enum MissionState As Byte
        就绪 = 0
        采集中 = 1
        排队中 = 2
        定时执行 = 3
        忽略 = 4
        采集出错 = 5
        停止 = 6
        停止采集 = 7
        执行中 = 8
        休眠中 = 9
        数据库未设置 = 10
    End Enum

End Module
