Imports System.Text

Public Class WebPageTests
    <Fact>
    Public Sub APageIsReadAsXml()
        ' The markup is not well-formed XML: the li tags are never closed and the src value is
        ' unquoted, so the fetch must repair it.
        Dim url As String = ServeOnce(Encoding.UTF8.GetBytes("<html><head><title>宝贝</title></head><body><ul><li>一<li>二</ul><img src=a.jpg></body></html>"), "text/html; charset=utf-8")
        Dim document As Xml.XmlDocument = AppUtilities.FetchWebPageAsXml(url, Encoding.UTF8, Nothing, Nothing)
        Assert.Equal("宝贝", document.SelectSingleNode("//title").InnerText)
        ' Each unclosed li still becomes its own element, giving two.
        Assert.Equal(2, document.SelectNodes("//li").Count)
        Assert.Equal("a.jpg", document.SelectSingleNode("//img/@src").Value)
    End Sub
End Class
