Imports System.Reflection
Imports System.Text
Imports System.IO
Imports MySql.Data.MySqlClient
Imports System.Management
Imports System.Net
Imports Microsoft.Win32
Imports System.Web
Imports System.Security.Cryptography

Module AppUtilities
    Public ConfigKey As String = StringTable.GetString(305090215)

#Region "大师公用"
    ''' <summary>
    ''' Module-level Public fields act as process-wide globals, shared and writable by every caller
    ''' of the module.
    ''' </summary>
    Public HostAssembly As System.Reflection.Assembly
    Public BaseDirectory As String
    Public IsInitialized As Boolean
    Public ServerName As String
    Public UserName As String
    Public LastUpdated As Date
    Public LastChecked As Date
    Public RetryCount As Integer
    Public ApplicationTitle As String
    Public ApplicationPath As String


    '描述：连接数据库，执行（多）SQL。
    ''' <summary>
    ''' Takes the quotes off each @vN that Runing.SqlValue put in the command's text and binds
    ''' values(N) to it, so quotes in a value are never read as SQL.
    ''' </summary>
    Public Sub BindValues(ByVal command As MySqlCommand, ByVal values As List(Of String))
        ' A Nothing list leaves the command text as written, so any quoted placeholders stay in it
        ' unchanged.
        If values Is Nothing Then Exit Sub
        ' Regex.Escape makes the quote string match literally even if it holds regex
        ' metacharacters.
        Dim quote As String = RegularExpressions.Regex.Escape(StringTable.GetString(305089244))
        ' Matches are taken from the text as it stands before the loop, each capturing the digits
        ' of N; N must be a valid index into values or the indexer throws. Example: a quoted @v2
        ' becomes bare @v2 bound to values(2).
        For Each m As RegularExpressions.Match In RegularExpressions.Regex.Matches(command.CommandText, quote & "@v(\d+)" & quote)
            ' String.Replace removes the quotes from every copy of this placeholder at once, not
            ' just this match.
            command.CommandText = command.CommandText.Replace(m.Value, "@v" & m.Groups(1).Value)
            command.Parameters.AddWithValue("@v" & m.Groups(1).Value, values(CInt(m.Groups(1).Value)))
        Next
    End Sub

    ''' <summary>
    ''' Runs each statement of a script on one connection and returns True only when no non-empty
    ''' statement failed; errorMessage holds the message of the last statement that failed.
    ''' </summary>
    Public Function ExecuteScript(ByVal connectionString As String, ByVal script As String, ByRef errorMessage As String, Optional ByVal values As List(Of String) = Nothing) As Boolean
        errorMessage = String.Empty
        Dim connection As MySqlConnection = New MySqlConnection(connectionString)
        Dim reader As MySqlDataReader = Nothing
        Dim command As MySqlCommand = Nothing


        ' Splits on a separator from StringTable; empty pieces, such as one after a trailing
        ' separator, are skipped below.
        Dim statements() As String = Split(script, StringTable.GetString(305089400))

        If statements Is Nothing = False Then
            Try
                ' If the connection cannot open, the function returns False while errorMessage
                ' stays empty.
                connection.Open()
            Catch ex As Exception : connection.Dispose()
                Return False
            End Try

            Try
                Dim index As Integer
                For index = 0 To statements.Length - 1
                    ' Each statement has its own handler, so one failure does not stop later
                    ' statements, and a later failure overwrites the earlier message.
                    Try
                        If statements(index) = String.Empty Then
                        Else
                            command = New MySqlCommand(statements(index), connection)
                            ' The same values list serves every statement, so @vN indexes refer
                            ' into one list across the whole script.
                            BindValues(command, values)
                            reader = command.ExecuteReader()
                            ' The reader is closed before the next command because a MySQL
                            ' connection allows only one open reader at a time.
                            reader.Close() : command.Dispose()
                        End If
                    Catch ex As Exception
                        errorMessage = ex.Message
                    End Try
                Next
                connection.Close() : connection.Dispose()
                ' Example: of three statements, if the second fails the result is False with its
                ' message, though the first and third still ran.
                Return errorMessage.Length = 0
            Catch ex As MySql.Data.MySqlClient.MySqlException
                connection.Close() : connection.Dispose()
                command.Dispose()
                errorMessage = ex.Message
                Return False
            End Try

        Else
            Return False
        End If
    End Function


    '描述：连接数据库，返回DataTable。
    Public Function QueryTable(ByVal connectionString As String, ByVal sql As String, ByRef errorMessage As String, Optional ByVal values As List(Of String) = Nothing) As DataTable
        ' Returns Nothing when the connection fails to open; a failure during Fill leaves an empty
        ' or partly filled table, so callers should test errorMessage rather than Nothing.
        errorMessage = String.Empty
        Dim connection As MySqlConnection = New MySqlConnection(connectionString)
        Dim adapter As MySqlDataAdapter = Nothing
        Dim builder As MySqlCommandBuilder = Nothing
        Dim table As DataTable = Nothing

        Try
            connection.Open()
            adapter = New MySqlDataAdapter(sql, connection)
            ' Placeholders are bound on the adapter's SelectCommand, the command Fill runs.
            BindValues(adapter.SelectCommand, values)
            builder = New MySqlCommandBuilder(adapter)
            table = New DataTable() : adapter.Fill(table)
        Catch ex As MySql.Data.MySqlClient.MySqlException
            errorMessage = ex.Message
        Finally
            connection.Close() : connection.Dispose() : If adapter Is Nothing = False Then : adapter.Dispose() : End If : If builder Is Nothing = False Then : builder.Dispose() : End If
        End Try
        Return table
    End Function


    '描述：读取txt文件.
    Public Function ReadTextFile(ByVal path As String) As String
        ' Reads the whole file and decodes it with an encoding chosen from its byte-order mark,
        ' falling back to Encoding.Default when none is recognised.
        Dim detectedEncoding As Text.Encoding
        Dim stream As New FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read)
        If (stream.CanSeek) Then
            ' Files shorter than four bytes leave the unread header bytes at zero, which match
            ' none of the marks.
            Dim header(3) As Byte : stream.Read(header, 0, 4)
            ' 255 254 is the UTF-16 little-endian mark, 239 187 191 the UTF-8 mark and 254 255 the
            ' UTF-16 big-endian mark.
            If header(0) = 255 AndAlso header(1) = 254 Then
                detectedEncoding = System.Text.Encoding.Unicode
            ElseIf header(0) = 239 AndAlso header(1) = 187 AndAlso header(2) = 191 Then
                detectedEncoding = System.Text.Encoding.UTF8
            ElseIf header(0) = 254 AndAlso header(1) = 255 Then
                detectedEncoding = System.Text.Encoding.BigEndianUnicode
            Else
                detectedEncoding = System.Text.Encoding.Default
            End If
            ' Rewinds so the buffer below holds the whole file, mark included.
            stream.Seek(0, SeekOrigin.Begin)
        Else
            detectedEncoding = System.Text.Encoding.Default
        End If
        ' CInt(stream.Length) overflows for files longer than Int32.MaxValue bytes.
        Dim buffer(CInt(stream.Length) - 1) As Byte
        stream.Read(buffer, 0, CInt(stream.Length))
        stream.Close() : stream = Nothing
        ' StreamReader's own byte-order-mark detection consumes the mark, so it does not appear in
        ' the returned text.
        Return New StreamReader(New MemoryStream(buffer), detectedEncoding).ReadToEnd()
    End Function


    '描述：创建一个txt文件。
    Public Function WriteTextFile(ByRef content As String, ByVal path As String, ByVal fileEncoding As Text.Encoding) As Boolean
        ' Returns False for an empty path or any I/O failure, True otherwise; File.Create replaces
        ' an existing file.
        If path = String.Empty Then : Return False : End If
        Try
            Dim stream As FileStream = File.Create(path)
            If (fileEncoding Is Nothing) Then : fileEncoding = System.Text.Encoding.Default : End If
            ' Encoding.GetBytes writes no byte-order mark, so text saved here as UTF-8 is read
            ' back by ReadTextFile with Encoding.Default rather than UTF-8.
            Dim bytes() As Byte = fileEncoding.GetBytes(content.ToCharArray)
            stream.Write(bytes, 0, bytes.Length) : stream.Close() : stream = Nothing
        Catch ex As Exception : Return False : End Try
        Return True
    End Function


    '描述：判断WMI对象的属性值是否与给定值相符.
    Public Function MatchesWmiProperty(ByVal expected As String) As Boolean
        ' Scans every instance of a WMI class named in StringTable and returns True at the first
        ' whose property value, as a string, equals expected; no match or any WMI error gives
        ' False.
        Try
            Dim wmiClass As New ManagementClass(StringTable.GetString(305024889))
            Dim instances As ManagementObjectCollection = wmiClass.GetInstances
            Dim matched As Boolean
            For Each item As ManagementObject In instances
                matched = CStr(item.Properties(StringTable.GetString(305024835)).Value) = expected
                If (matched) Then
                    Return True
                End If
            Next
        Catch ex As Exception : Return False : End Try
        Return False
    End Function


    '描述：获取符合条件的WMI属性值
    Public Function FindWmiEntry() As String
        ' Returns the property MatchesWmiProperty compares, taken from the first instance of the
        ' same WMI class whose other property converts to an integer above 1; empty when none
        ' qualifies or on any error.
        Try
            Dim wmiClass As New ManagementClass(StringTable.GetString(305024889))
            Dim instances As ManagementObjectCollection = wmiClass.GetInstances
            Dim found As Boolean

            For Each item As ManagementObject In instances
                ' A missing value converts to 0 and never qualifies; a non-numeric one throws and
                ' ends the scan with an empty result.
                found = CInt(item.Properties(StringTable.GetString(305024851)).Value) > 1
                If found Then
                    Dim value As String
                    ' ToString throws on a null value, which the outer handler turns into an empty
                    ' result.
                    value = item.Properties(StringTable.GetString(305024835)).Value.ToString()
                    Return value
                End If
            Next
        Catch ex As Exception : Return String.Empty : End Try
        Return String.Empty
    End Function


    '描述：加密文件
    Public Function EncryptToFile(ByVal content As String, ByVal path As String, ByVal key As String) As Boolean
        ' Encrypts content as UTF-8 with DES and writes the ciphertext to path, replacing any
        ' existing file; any error gives False.
        Try
            Dim textEncoding As Text.Encoding = System.Text.Encoding.UTF8
            Dim des As New DESCryptoServiceProvider()

            ' DES needs an 8-byte key and IV, so key must be 8 ASCII characters; another length
            ' makes the setter throw and the function return False. The decrypt routines derive
            ' key and IV the same way, which lets them reverse this.
            des.Key = System.Text.Encoding.ASCII.GetBytes(key)
            des.IV = System.Text.Encoding.ASCII.GetBytes(key)

            Dim encryptor As ICryptoTransform = des.CreateEncryptor()
            Dim bytes() As Byte = textEncoding.GetBytes(content)
            Dim fileStream As New FileStream(path, FileMode.Create, FileAccess.Write)
            Dim cryptoStream As New CryptoStream(fileStream, encryptor, CryptoStreamMode.Write)
            cryptoStream.Write(bytes, 0, bytes.Length)
            ' Closing the CryptoStream writes the final padded block and closes the file stream;
            ' with the default PKCS7 padding, 10 bytes of text become 16 bytes of ciphertext.
            cryptoStream.Close()

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    '描述: 解密文件流
    Public Function DecryptStream(ByVal input As FileStream, ByVal key As String) As String
        ' Decrypts from the caller's stream at its current position; nothing here closes that
        ' stream, so the caller keeps ownership of it.
        Dim des As New DESCryptoServiceProvider()
        Try
            des.Key = System.Text.Encoding.ASCII.GetBytes(key)
            des.IV = System.Text.Encoding.ASCII.GetBytes(key)
        Catch ex As Exception
            Return String.Empty
        End Try

        Dim decryptor As ICryptoTransform = des.CreateDecryptor()
        Dim cryptoStream As New CryptoStream(input, decryptor, CryptoStreamMode.Read)
        Dim result As String
        Try
            ' A wrong key usually fails the padding check and lands here as an empty result.
            result = New StreamReader(cryptoStream, System.Text.Encoding.UTF8).ReadToEnd()
        Catch ex As Exception
            result = String.Empty
        End Try
        Return result
    End Function


    '描述：解密文件。
    Public Function DecryptFile(ByVal path As String, ByVal key As String) As String
        ' Same decryption as DecryptStream but opens path itself; a key of the wrong length
        ' returns empty before the file is touched, while a missing or locked file throws from the
        ' FileStream constructor.
        Dim des As New DESCryptoServiceProvider()
        Try
            des.Key = System.Text.Encoding.ASCII.GetBytes(key)
            des.IV = System.Text.Encoding.ASCII.GetBytes(key)
        Catch ex As Exception
            Return String.Empty
        End Try

        Dim fileStream As New FileStream(path, FileMode.Open, FileAccess.Read)
        Dim decryptor As ICryptoTransform = des.CreateDecryptor()
        Dim cryptoStream As New CryptoStream(fileStream, decryptor, CryptoStreamMode.Read)
        Dim result As String
        Try
            result = New StreamReader(cryptoStream, System.Text.Encoding.UTF8).ReadToEnd()
        Catch ex As Exception
            result = String.Empty
        End Try
        fileStream.Close()
        Return result
    End Function


    '描述：过滤网页标签.利用XPath根据网页源代码获取某区域内容。
    Public Function QueryWebPageXPath(ByVal url As String, ByVal expression As String) As String
        ' Downloads a page, converts its HTML to well-formed XML with SgmlReader, and returns
        ' either that XML or the string values of the nodes an XPath expression selects.
        Dim reader As System.IO.StreamReader = Nothing
        Dim writer As System.IO.StringWriter = Nothing
        Dim sgmlReader As Sgml.SgmlReader = Nothing
        Dim xmlWriter As System.Xml.XmlTextWriter = Nothing

        Try
            ' An empty url falls back to a default from StringTable.
            If url = String.Empty Then
                url = StringTable.GetString(305023210)
            End If
            Dim request As System.Net.HttpWebRequest = System.Net.WebRequest.Create(url)
            Dim response As System.Net.HttpWebResponse = request.GetResponse()
            ' No encoding is given, so the reader decodes as UTF-8 unless the response starts with
            ' a byte-order mark.
            reader = New System.IO.StreamReader(response.GetResponseStream())
            sgmlReader = New Sgml.SgmlReader()
            sgmlReader.DocType = StringTable.GetString(305023179)
            sgmlReader.InputStream = New System.IO.StringReader(reader.ReadToEnd)
            writer = New System.IO.StringWriter()
            xmlWriter = New System.Xml.XmlTextWriter(writer)
            xmlWriter.Formatting = System.Xml.Formatting.Indented
            ' Copying node by node through XmlTextWriter re-serialises SgmlReader's output;
            ' whitespace-only nodes are dropped and the writer's indentation lays the result out
            ' instead.
            While sgmlReader.Read()
                If sgmlReader.NodeType <> System.Xml.XmlNodeType.Whitespace Then
                    xmlWriter.WriteNode(sgmlReader, True)
                End If
            End While
            ' Only Nothing returns the whole XML; an empty string still goes to XPath.
            If expression Is Nothing Then
                Return writer.ToString()
            Else
                Dim builder As New Text.StringBuilder
                Dim settings As New System.Xml.XmlReaderSettings()
                settings.DtdProcessing = System.Xml.DtdProcessing.Parse
                ' With no resolver, DTD parsing cannot fetch external resources.
                settings.XmlResolver = Nothing
                Dim document As New System.Xml.XPath.XPathDocument(System.Xml.XmlReader.Create(New System.IO.StringReader(writer.ToString), settings))
                Dim navigator As System.Xml.XPath.XPathNavigator = document.CreateNavigator
                Dim iterator As System.Xml.XPath.XPathNodeIterator
                iterator = navigator.Select(expression)
                While iterator.MoveNext
                    ' Each selected node adds its string value followed by a separator from
                    ' StringTable; two matched nodes with values A and B give A, separator, B,
                    ' separator.
                    builder.Append(iterator.Current.Value & StringTable.GetString(305097010))
                End While
                Return builder.ToString
            End If
        Catch ex As Exception
            ' Errors come back as the exception message in place of a result, so the return value
            ' alone does not show whether the call failed.
            Return ex.Message
        Finally
            If xmlWriter Is Nothing = False Then : xmlWriter.Close() : End If : If sgmlReader Is Nothing = False Then : sgmlReader.Close() : End If : If writer Is Nothing = False Then : writer.Close() : End If : If reader Is Nothing = False Then : reader.Close() : End If
        End Try
    End Function


    '描述: 获取页面的源代码, 并转换成xml格式.
    Public Function FetchWebPageAsXml(ByVal url As String, ByVal pageEncoding As System.Text.Encoding, ByVal cookies As CookieContainer, ByVal proxy As System.Net.WebProxy) As Xml.XmlDocument
        ' Same HTML-to-XML conversion as QueryWebPageXPath, but decodes with the caller's
        ' encoding, can use cookies and a proxy, and returns a loaded XmlDocument, or Nothing for
        ' an empty url or any failure.
        Dim reader As System.IO.StreamReader = Nothing
        Dim writer As System.IO.StringWriter = Nothing
        Dim sgmlReader As Sgml.SgmlReader = Nothing
        Dim xmlWriter As Xml.XmlTextWriter = Nothing
        Try
            If url = String.Empty Then
                Return Nothing
            End If
            Dim request As System.Net.HttpWebRequest = System.Net.WebRequest.Create(url)
            ' The container also collects cookies the response sets, so reusing one container
            ' across calls carries them forward.
            request.CookieContainer = cookies
            If proxy IsNot Nothing Then request.Proxy = proxy
            Dim response As System.Net.HttpWebResponse = request.GetResponse()
            ' A Nothing pageEncoding makes the StreamReader constructor throw, which ends in
            ' Nothing.
            reader = New System.IO.StreamReader(response.GetResponseStream, pageEncoding)
            sgmlReader = New Sgml.SgmlReader()
            sgmlReader.DocType = StringTable.GetString(305023179)
            sgmlReader.InputStream = New System.IO.StringReader(reader.ReadToEnd)
            writer = New System.IO.StringWriter()
            xmlWriter = New Xml.XmlTextWriter(writer)
            xmlWriter.Formatting = Xml.Formatting.Indented
            While sgmlReader.Read()
                If sgmlReader.NodeType <> System.Xml.XmlNodeType.Whitespace Then
                    xmlWriter.WriteNode(sgmlReader, True)
                End If
            End While

            Dim document As New Xml.XmlDocument
            ' Clearing the resolver stops LoadXml from fetching any DTD or entity the converted
            ' document references.
            document.XmlResolver = Nothing
            document.LoadXml(writer.ToString)
            Return document
        Catch ex As Exception
            Return Nothing
        Finally
            If xmlWriter Is Nothing = False Then : xmlWriter.Close() : End If : If sgmlReader Is Nothing = False Then : sgmlReader.Close() : End If : If writer Is Nothing = False Then : writer.Close() : End If : If reader Is Nothing = False Then : reader.Close() : End If
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Declares three private fields hidden from debugger variable windows by
    ''' DebuggerBrowsable(Never).
    ''' </summary>
    Public NotInheritable Class ParameterHolder
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Private _label As String
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Private _text As String
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Private _payload As Object

        Public Sub New(ByVal label As Object, ByVal text As Object, ByVal payload As Object, ByVal tag As Object)
        End Sub
    End Class
End Module
