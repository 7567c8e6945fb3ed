' Stand-in for SgmlReader (namespace Sgml): only the members this program calls, written from its callers.
' The HTML is parsed by HtmlAgilityPack into an XmlDocument, which an XmlNodeReader then reads.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports HtmlAgilityPack

Namespace Sgml
    Public Class SgmlReader
        Inherits XmlReader

        Private _r As XmlNodeReader
        Public Property DocType As String
        Public Property InputStream As TextReader

        Private Function R() As XmlReader
            If _r Is Nothing Then
                Dim html As New HtmlDocument()
                html.LoadHtml(InputStream.ReadToEnd())
                Dim doc As New XmlDocument()
                Dim root = doc.AppendChild(doc.CreateElement("html"))
                For Each n In html.DocumentNode.ChildNodes
                    Copy(root, n, n.NodeType = HtmlNodeType.Element AndAlso n.Name.ToLowerInvariant() = "html")
                Next
                _r = New XmlNodeReader(doc)
            End If
            Return _r
        End Function

        Private Shared Sub Copy(parent As XmlNode, n As HtmlNode, merge As Boolean)
            Dim doc = parent.OwnerDocument
            Dim name = n.Name.ToLowerInvariant()
            If n.NodeType = HtmlNodeType.Text Then
                parent.AppendChild(doc.CreateTextNode(Clean(HtmlEntity.DeEntitize(CType(n, HtmlTextNode).Text))))
            ElseIf n.NodeType = HtmlNodeType.Element Then
                Dim el = parent
                If Not merge AndAlso ValidName(name) Then el = parent.AppendChild(doc.CreateElement(name))
                If el IsNot parent OrElse merge Then
                    For Each a In n.Attributes
                        Dim an = a.Name.ToLowerInvariant()
                        If ValidName(an) AndAlso an <> "xmlns" AndAlso el.Attributes.GetNamedItem(an) Is Nothing Then CType(el, XmlElement).SetAttribute(an, Clean(HtmlEntity.DeEntitize(a.Value)))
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
            If _r IsNot Nothing Then _r.Close()
        End Sub
        Public Overrides Function Read() As Boolean
            Return R().Read()
        End Function
        Public Overrides ReadOnly Property NodeType As XmlNodeType
            Get
                Return R().NodeType
            End Get
        End Property
        Public Overrides ReadOnly Property LocalName As String
            Get
                Return R().LocalName
            End Get
        End Property
        Public Overrides ReadOnly Property NamespaceURI As String
            Get
                Return R().NamespaceURI
            End Get
        End Property
        Public Overrides ReadOnly Property Prefix As String
            Get
                Return R().Prefix
            End Get
        End Property
        Public Overrides ReadOnly Property Value As String
            Get
                Return R().Value
            End Get
        End Property
        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return R().Depth
            End Get
        End Property
        Public Overrides ReadOnly Property BaseURI As String
            Get
                Return R().BaseURI
            End Get
        End Property
        Public Overrides ReadOnly Property IsEmptyElement As Boolean
            Get
                Return R().IsEmptyElement
            End Get
        End Property
        Public Overrides ReadOnly Property AttributeCount As Integer
            Get
                Return R().AttributeCount
            End Get
        End Property
        Public Overrides ReadOnly Property EOF As Boolean
            Get
                Return R().EOF
            End Get
        End Property
        Public Overrides ReadOnly Property ReadState As ReadState
            Get
                Return R().ReadState
            End Get
        End Property
        Public Overrides ReadOnly Property NameTable As XmlNameTable
            Get
                Return R().NameTable
            End Get
        End Property
        Public Overrides Function GetAttribute(i As Integer) As String
            Return R().GetAttribute(i)
        End Function
        Public Overrides Function GetAttribute(name As String) As String
            Return R().GetAttribute(name)
        End Function
        Public Overrides Function GetAttribute(name As String, ns As String) As String
            Return R().GetAttribute(name, ns)
        End Function
        Public Overrides Function LookupNamespace(prefix As String) As String
            Return R().LookupNamespace(prefix)
        End Function
        Public Overrides Function MoveToAttribute(name As String) As Boolean
            Return R().MoveToAttribute(name)
        End Function
        Public Overrides Function MoveToAttribute(name As String, ns As String) As Boolean
            Return R().MoveToAttribute(name, ns)
        End Function
        Public Overrides Function MoveToElement() As Boolean
            Return R().MoveToElement()
        End Function
        Public Overrides Function MoveToFirstAttribute() As Boolean
            Return R().MoveToFirstAttribute()
        End Function
        Public Overrides Function MoveToNextAttribute() As Boolean
            Return R().MoveToNextAttribute()
        End Function
        Public Overrides Function ReadAttributeValue() As Boolean
            Return R().ReadAttributeValue()
        End Function
        Public Overrides Sub ResolveEntity()
            R().ResolveEntity()
        End Sub
    End Class
End Namespace
