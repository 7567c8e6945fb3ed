' Stand-in for SgmlReader (namespace Sgml): only the members this program calls, written from its callers.
' The HTML is parsed by HtmlAgilityPack into an XmlDocument, which an XmlNodeReader then reads.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports HtmlAgilityPack

Namespace Sgml
    Public Class SgmlReader
        Inherits XmlReader

        Private _inner As XmlNodeReader
        ''' <summary>
        ''' DocType is stored but never read in this stub, so every value parses the same way; the
        ''' Sgml library's SgmlReader uses it to choose the DTD that guides parsing, and HTML
        ''' selects its built-in HTML DTD.
        ''' </summary>
        Public Property DocType As String
        Public Property InputStream As TextReader

        Private Function Inner() As XmlReader
            If _inner Is Nothing Then
                Dim html As New HtmlDocument()
                html.LoadHtml(InputStream.ReadToEnd())
                Dim doc As New XmlDocument()
                Dim root = doc.AppendChild(doc.CreateElement("html"))
                For Each n In html.DocumentNode.ChildNodes
                    Copy(root, n, n.NodeType = HtmlNodeType.Element AndAlso n.Name.ToLowerInvariant() = "html")
                Next
                _inner = New XmlNodeReader(doc)
            End If
            Return _inner
        End Function

        Private Shared Sub Copy(parent As XmlNode, n As HtmlNode, merge As Boolean)
            Dim doc = parent.OwnerDocument
            ' Element and attribute names are lowercased here, unlike the library's SgmlReader,
            ' whose CaseFolding defaults to None and keeps names as written.
            Dim name = n.Name.ToLowerInvariant()
            If n.NodeType = HtmlNodeType.Text Then
                parent.AppendChild(doc.CreateTextNode(Clean(HtmlEntity.DeEntitize(CType(n, HtmlTextNode).Text))))
            ElseIf n.NodeType = HtmlNodeType.Element Then
                Dim el = parent
                If Not merge AndAlso ValidName(name) Then el = parent.AppendChild(doc.CreateElement(name))
                If el IsNot parent OrElse merge Then
                    For Each a In n.Attributes
                        Dim attributeName = a.Name.ToLowerInvariant()
                        If ValidName(attributeName) AndAlso attributeName <> "xmlns" AndAlso el.Attributes.GetNamedItem(attributeName) Is Nothing Then CType(el, XmlElement).SetAttribute(attributeName, Clean(HtmlEntity.DeEntitize(a.Value)))
                    Next
                End If
                For Each c In n.ChildNodes
                    Copy(el, c, False)
                Next
            End If
        End Sub

        Private Shared Function ValidName(name As String) As Boolean
            Try
                XmlConvert.VerifyNCName(name)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Private Shared Function Clean(s As String) As String
            Dim sb As New StringBuilder()
            Dim i = 0
            While i < If(s, "").Length
                If Char.IsSurrogatePair(s, i) Then
                    sb.Append(s, i, 2) : i += 1
                ElseIf XmlConvert.IsXmlChar(s(i)) Then
                    sb.Append(s(i))
                End If
                i += 1
            End While
            Return sb.ToString()
        End Function

        Public Overrides Sub Close()
            If _inner IsNot Nothing Then _inner.Close()
        End Sub
        Public Overrides Function Read() As Boolean
            Return Inner().Read()
        End Function
        Public Overrides ReadOnly Property NodeType As XmlNodeType
            Get
                Return Inner().NodeType
            End Get
        End Property
        Public Overrides ReadOnly Property LocalName As String
            Get
                Return Inner().LocalName
            End Get
        End Property
        Public Overrides ReadOnly Property NamespaceURI As String
            Get
                Return Inner().NamespaceURI
            End Get
        End Property
        Public Overrides ReadOnly Property Prefix As String
            Get
                Return Inner().Prefix
            End Get
        End Property
        Public Overrides ReadOnly Property Value As String
            Get
                Return Inner().Value
            End Get
        End Property
        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return Inner().Depth
            End Get
        End Property
        Public Overrides ReadOnly Property BaseURI As String
            Get
                Return Inner().BaseURI
            End Get
        End Property
        Public Overrides ReadOnly Property IsEmptyElement As Boolean
            Get
                Return Inner().IsEmptyElement
            End Get
        End Property
        Public Overrides ReadOnly Property AttributeCount As Integer
            Get
                Return Inner().AttributeCount
            End Get
        End Property
        Public Overrides ReadOnly Property EOF As Boolean
            Get
                Return Inner().EOF
            End Get
        End Property
        Public Overrides ReadOnly Property ReadState As ReadState
            Get
                Return Inner().ReadState
            End Get
        End Property
        Public Overrides ReadOnly Property NameTable As XmlNameTable
            Get
                Return Inner().NameTable
            End Get
        End Property
        Public Overrides Function GetAttribute(i As Integer) As String
            Return Inner().GetAttribute(i)
        End Function
        Public Overrides Function GetAttribute(name As String) As String
            Return Inner().GetAttribute(name)
        End Function
        Public Overrides Function GetAttribute(name As String, ns As String) As String
            Return Inner().GetAttribute(name, ns)
        End Function
        Public Overrides Function LookupNamespace(prefix As String) As String
            Return Inner().LookupNamespace(prefix)
        End Function
        Public Overrides Function MoveToAttribute(name As String) As Boolean
            Return Inner().MoveToAttribute(name)
        End Function
        Public Overrides Function MoveToAttribute(name As String, ns As String) As Boolean
            Return Inner().MoveToAttribute(name, ns)
        End Function
        Public Overrides Function MoveToElement() As Boolean
            Return Inner().MoveToElement()
        End Function
        Public Overrides Function MoveToFirstAttribute() As Boolean
            Return Inner().MoveToFirstAttribute()
        End Function
        Public Overrides Function MoveToNextAttribute() As Boolean
            Return Inner().MoveToNextAttribute()
        End Function
        Public Overrides Function ReadAttributeValue() As Boolean
            Return Inner().ReadAttributeValue()
        End Function
        Public Overrides Sub ResolveEntity()
            Inner().ResolveEntity()
        End Sub
    End Class
End Namespace
