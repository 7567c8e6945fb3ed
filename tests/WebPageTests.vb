Imports System.Net
Imports System.Text

Public Class WebPageTests
    ''' <summary>Serves one page on 127.0.0.1 and answers its address.</summary>
    Private Shared Function ServeOnce(ByVal html As String) As String
        Dim listener As New HttpListener
        Dim port As Integer = New Random().Next(20000, 40000)
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        listener.BeginGetContext(Sub(ar)
                                     Dim context As HttpListenerContext = listener.EndGetContext(ar)
                                     Dim body() As Byte = Encoding.UTF8.GetBytes(html)
                                     context.Response.ContentType = "text/html; charset=utf-8"
                                     context.Response.ContentLength64 = body.Length
                                     context.Response.OutputStream.Write(body, 0, body.Length)
                                     context.Response.Close()
                                 End Sub, Nothing)
        Return "http://127.0.0.1:" & port & "/"
    End Function

    <Fact>
    Public Sub APageIsReadAsXml()
        Dim url As String = ServeOnce("<html><head><title>宝贝</title></head><body><ul><li>一<li>二</ul><img src=a.jpg></body></html>")
        Dim document As Xml.XmlDocument = AppUtilities.FetchWebPageAsXml(url, Encoding.UTF8, Nothing, Nothing)
        Assert.Equal("宝贝", document.SelectSingleNode("//title").InnerText)
        Assert.Equal(2, document.SelectNodes("//li").Count)
        Assert.Equal("a.jpg", document.SelectSingleNode("//img/@src").Value)
    End Sub
End Class
