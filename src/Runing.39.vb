Imports System.IO
Imports System.Xml

Partial Public Module Runing
    Partial Public NotInheritable Class UpRules

        ''' <summary>
        ''' Serializes the current field values of this profile into an UpRules document and writes
        ''' it to Collect\UpRules as "&lt;rulename&gt;.UpRules". Every field added here must also be
        ''' added to BuildRuleNode so both outputs stay identical.
        ''' </summary>
        Public Sub SaveRules()
            Dim xmlDoc As New XmlDocument
            Dim fileName As String
            Dim rootNode As XmlNode
            Dim xmlElem As XmlElement
            Dim declaration As XmlDeclaration
            '创建类型声明节点  
            declaration = xmlDoc.CreateXmlDeclaration("1.0", String.Empty, String.Empty)
            declaration.Encoding = "utf-8"
            '创建根节点  
            rootNode = xmlDoc.CreateNode(XmlNodeType.Element, "UpRules", String.Empty)

            xmlElem = xmlDoc.CreateElement("RuleName")
            xmlElem.InnerText = rulename
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("UpUrls")
            xmlElem.InnerText = upurls
            rootNode.AppendChild(xmlElem)
            xmlElem = xmlDoc.CreateElement("GetUrl")
            xmlElem.InnerText = geturl
            rootNode.AppendChild(xmlElem)
            xmlElem = xmlDoc.CreateElement("DataSource")
            xmlElem.InnerText = datasource
            rootNode.AppendChild(xmlElem)

            ' XmlCode is left out entirely when xpathcode is Nothing, so readers must treat a
            ' missing element as "no XPath". An empty string still writes an empty element.
            If xpathcode IsNot Nothing Then
                xmlElem = xmlDoc.CreateElement("XmlCode")
                xmlElem.InnerText = xpathcode
                rootNode.AppendChild(xmlElem)
            End If


            xmlElem = xmlDoc.CreateElement("UrlEncode")
            ' Stored as the text of its integer value, not as a name, so readers must parse a
            ' number.
            xmlElem.InnerText = CStr(CInt(urlEncode))
            rootNode.AppendChild(xmlElem)
            xmlElem = xmlDoc.CreateElement("CodeType")
            xmlElem.InnerText = CodeType
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("GetTitleRule")
            xmlElem.InnerText = GetTitleRule
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("GetTitleRule1")
            xmlElem.InnerText = GetTitleRule1
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("IsCheckTitle")
            xmlElem.InnerText = IsCheckTitle
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("TitleWords")
            xmlElem.InnerText = TitleWords
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("IfTitleWordsDo")
            xmlElem.InnerText = IfTitleWordsDo
            rootNode.AppendChild(xmlElem)
            xmlElem = xmlDoc.CreateElement("IfTitleWordsReplace")
            xmlElem.InnerText = CStr(CInt(IfTitleWordsReplace))
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("GetContentRule")
            xmlElem.InnerText = CStr(CInt(GetContentRule))
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("GetContentRule1")
            xmlElem.InnerText = GetContentRule1
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("IsRemoveTitleEqualContent")
            xmlElem.InnerText = IsRemoveTitleEqualContent
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("IsReplace")
            xmlElem.InnerText = IsReplace
            rootNode.AppendChild(xmlElem)
            xmlElem = xmlDoc.CreateElement("IsCustomReplace")
            xmlElem.InnerText = IsCustomReplace
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("SoukeyReplaceIds")
            xmlElem.InnerText = SoukeyReplaceIds
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("ContentReplaceIds")
            xmlElem.InnerText = ContentReplaceIds
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("TitleReplaceIds")
            xmlElem.InnerText = TitleReplaceIds
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("PriceReplaceIds")
            xmlElem.InnerText = PriceReplaceIds
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("IsSaveImage")
            xmlElem.InnerText = IsSaveImage
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("IsWatermark")
            xmlElem.InnerText = IsWatermark
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("WatermarkType")
            xmlElem.InnerText = WatermarkType
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("WordContent")
            xmlElem.InnerText = WordContent
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("WordContentStartX")
            xmlElem.InnerText = WordContentStartX
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("WordContentStartY")
            xmlElem.InnerText = WordContentStartY
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("WordFontSize")
            xmlElem.InnerText = CStr(CInt(WordFontSize))
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("WordFontName")
            xmlElem.InnerText = WordFontName
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("ImageUrl")
            xmlElem.InnerText = ImageUrl
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("AdjustImageWidth")
            xmlElem.InnerText = AdjustImageWidth
            rootNode.AppendChild(xmlElem)

            ' The element name is part of the saved format. Renaming it means existing rule files
            ' no longer match.
            xmlElem = xmlDoc.CreateElement("AjustImageHeight")
            xmlElem.InnerText = AjustImageHeight
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("IsRemoveImgRefer")
            xmlElem.InnerText = IsRemoveImgRefer
            rootNode.AppendChild(xmlElem)

            ' PageNumberRule is written only for values above zero. Zero or a negative value
            ' leaves the element out.
            If pageNumberRule > 0 Then
                xmlElem = xmlDoc.CreateElement("PageNumberRule")
                xmlElem.InnerText = pageNumberRule
                rootNode.AppendChild(xmlElem)
            End If


            xmlDoc.AppendChild(rootNode)

            ' The rule name becomes the file name. For example, "abc" gives "abc.UpRules", so two
            ' profiles with the same name share one file.
            fileName = rulename + ".UpRules"
            If File.Exists("Collect\UpRules\" + fileName) Then
                ' Choosing No returns without writing anything, and the built document is
                ' discarded. Yes falls through and overwrites the file.
                If MessageBox.Show("文件名为：" + rulename + "的方案已经存在，是否覆盖保存方案？", "注意", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then
                    Exit Sub
                End If

            End If
            ' A separator is added only when StartupPath does not already end with one. For
            ' example, "C:\App" gives "C:\App\Collect\UpRules" and "C:\" gives
            ' "C:\Collect\UpRules".
            If Not Directory.Exists(Application.StartupPath & IIf(Application.StartupPath.Substring(Application.StartupPath.Length - 1, 1) <> Path.DirectorySeparatorChar, Path.DirectorySeparatorChar, String.Empty) & "Collect\UpRules") Then
                Directory.CreateDirectory(Application.StartupPath & IIf(Application.StartupPath.Substring(Application.StartupPath.Length - 1, 1) <> Path.DirectorySeparatorChar, Path.DirectorySeparatorChar, String.Empty) & "Collect\UpRules")
            End If
            Try
                ' The file holds the XML encrypted with ConfigKey, not plain text, so it can only
                ' be read back with the same key.
                AppUtilities.EncryptToFile(xmlDoc.OuterXml, "Collect\UpRules\" + fileName, AppUtilities.ConfigKey)
            Catch ex As Exception
                ' Errors are shown to the user and not rethrown, so callers get no signal that the
                ' save failed.
                MessageBox.Show(ex.Message, "系统出错", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        End Sub

        ''' <summary>
        ''' Builds the same UpRules element as SaveRules inside the caller's document, with the same
        ''' order and the same optional elements. The node is created by that document but not
        ''' attached, so the caller must append it.
        ''' </summary>
        Public Function BuildRuleNode(ByVal e As XmlDocument) As XmlNode
            Dim xmlDoc As XmlDocument = e
            Dim rootNode As XmlNode

            Dim xmlElem As XmlElement

            '创建根节点  
            rootNode = xmlDoc.CreateNode(XmlNodeType.Element, "UpRules", String.Empty)

            xmlElem = xmlDoc.CreateElement("RuleName")
            xmlElem.InnerText = rulename
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("UpUrls")
            xmlElem.InnerText = upurls
            rootNode.AppendChild(xmlElem)
            xmlElem = xmlDoc.CreateElement("GetUrl")
            xmlElem.InnerText = geturl
            rootNode.AppendChild(xmlElem)
            xmlElem = xmlDoc.CreateElement("DataSource")
            xmlElem.InnerText = datasource
            rootNode.AppendChild(xmlElem)

            ' Same rule as in SaveRules: the element is omitted only for Nothing.
            If xpathcode IsNot Nothing Then
                xmlElem = xmlDoc.CreateElement("XmlCode")
                xmlElem.InnerText = xpathcode
                rootNode.AppendChild(xmlElem)
            End If


            xmlElem = xmlDoc.CreateElement("UrlEncode")
            xmlElem.InnerText = CStr(CInt(urlEncode))
            rootNode.AppendChild(xmlElem)
            xmlElem = xmlDoc.CreateElement("CodeType")
            xmlElem.InnerText = CodeType
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("GetTitleRule")
            xmlElem.InnerText = GetTitleRule
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("GetTitleRule1")
            xmlElem.InnerText = GetTitleRule1
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("IsCheckTitle")
            xmlElem.InnerText = IsCheckTitle
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("TitleWords")
            xmlElem.InnerText = TitleWords
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("IfTitleWordsDo")
            xmlElem.InnerText = IfTitleWordsDo
            rootNode.AppendChild(xmlElem)
            xmlElem = xmlDoc.CreateElement("IfTitleWordsReplace")
            xmlElem.InnerText = CStr(CInt(IfTitleWordsReplace))
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("GetContentRule")
            xmlElem.InnerText = CStr(CInt(GetContentRule))
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("GetContentRule1")
            xmlElem.InnerText = GetContentRule1
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("IsRemoveTitleEqualContent")
            xmlElem.InnerText = IsRemoveTitleEqualContent
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("IsReplace")
            xmlElem.InnerText = IsReplace
            rootNode.AppendChild(xmlElem)
            xmlElem = xmlDoc.CreateElement("IsCustomReplace")
            xmlElem.InnerText = IsCustomReplace
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("SoukeyReplaceIds")
            xmlElem.InnerText = SoukeyReplaceIds
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("ContentReplaceIds")
            xmlElem.InnerText = ContentReplaceIds
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("TitleReplaceIds")
            xmlElem.InnerText = TitleReplaceIds
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("PriceReplaceIds")
            xmlElem.InnerText = PriceReplaceIds
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("IsSaveImage")
            xmlElem.InnerText = IsSaveImage
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("IsWatermark")
            xmlElem.InnerText = IsWatermark
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("WatermarkType")
            xmlElem.InnerText = WatermarkType
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("WordContent")
            xmlElem.InnerText = WordContent
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("WordContentStartX")
            xmlElem.InnerText = WordContentStartX
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("WordContentStartY")
            xmlElem.InnerText = WordContentStartY
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("WordFontSize")
            xmlElem.InnerText = CStr(CInt(WordFontSize))
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("WordFontName")
            xmlElem.InnerText = WordFontName
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("ImageUrl")
            xmlElem.InnerText = ImageUrl
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("AdjustImageWidth")
            xmlElem.InnerText = AdjustImageWidth
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("AjustImageHeight")
            xmlElem.InnerText = AjustImageHeight
            rootNode.AppendChild(xmlElem)

            xmlElem = xmlDoc.CreateElement("IsRemoveImgRefer")
            xmlElem.InnerText = IsRemoveImgRefer
            rootNode.AppendChild(xmlElem)

            ' Same rule as in SaveRules: the element appears only for values above zero.
            If pageNumberRule > 0 Then
                xmlElem = xmlDoc.CreateElement("PageNumberRule")
                xmlElem.InnerText = pageNumberRule
                rootNode.AppendChild(xmlElem)
            End If

            Return rootNode

        End Function

    End Class

    Public Delegate Sub FlagHandler(ByVal flag As Boolean)

    Public Delegate Sub BusyStateCallback(ByVal busy As Boolean)

    Public Delegate Sub FillTablesDelegate(ByVal table1 As DataTable, ByVal table2 As DataTable, ByVal table3 As DataTable, ByVal table4 As DataTable)

    Public Delegate Sub FillTwoTablesDelegate(ByVal table1 As DataTable, ByVal table2 As DataTable)

    Public Delegate Sub RefreshHandler()

    Public Delegate Sub UiCallback(ByVal text As String)

    Public Delegate Sub ProgressCallback(ByVal state As Boolean, ByVal text As String, ByVal flag As Boolean, ByVal value1 As Integer, ByVal value2 As Integer)

    ''' <summary>
    ''' Backed by Byte, so each state is stored as one of the values 0 to 4.
    ''' </summary>
    Public Enum MissionState As Byte
        就绪 = 0
        采集中 = 1
        排队中 = 2
        定时执行 = 3
        忽略 = 4
    End Enum

End Module
