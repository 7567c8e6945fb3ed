Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.IO
Imports System.Security.Cryptography
''' <summary>
''' Keeps one TCP connection to a server and exchanges length-prefixed strings over it, firing its
''' events on the thread of the owner control. Connet tears down any earlier link, connects, writes
''' a four-byte zero, and starts a background thread running Listen. Listen reads strings until a
''' read fails. Each string passes through DeConvertString before ReceivMessage fires, and
''' SetMessage sends ConvertString output. Status changes go through Raise_StateChangeed by
''' Control.Invoke, so the owner must have a live window handle whenever a connect, receive, send or
''' failure is reported.
''' </summary>
Public Class MyClient
    Implements IDisposable
    ''' <summary>
    ''' Ip
    ''' </summary>
    ''' <remarks></remarks>
    Dim mSerIP As IPAddress
    ''' <summary>
    ''' 端口号
    ''' </summary>
    ''' <remarks></remarks>
    Dim mPort As Integer = 0
    ''' <summary>
    ''' 读
    ''' </summary>
    ''' <remarks></remarks>
    Dim mNetStream As NetworkStream
    ''' <summary>
    ''' 写
    ''' </summary>
    ''' <remarks></remarks>
    Dim mBinaryWriter As BinaryWriter
    ''' <summary>
    ''' Listen replaces this reader with its own reader over the current stream and clears it when
    ''' the stream fails.
    ''' </summary>
    Dim mBinaryReader As BinaryReader
    ''' <summary>
    ''' 客户端句柄
    ''' </summary>
    ''' <remarks></remarks>
    Dim mTcpClient As TcpClient
    ''' <summary>
    ''' 身份证书
    ''' </summary>
    ''' <remarks></remarks>
    Dim mCapCode As String
    ''' <summary>
    ''' 接收线程
    ''' </summary>
    ''' <remarks></remarks>
    Dim mGetThread As Threading.Thread
    ''' <summary>
    ''' 连接状态
    ''' </summary>
    ''' <remarks></remarks>
    Public IsConnected As Boolean
    ''' <summary>
    ''' 有回调请求的控件
    ''' </summary>
    ''' <remarks></remarks>
    Dim mControl As Control
    ''' <summary>
    ''' 接收到消息事件
    ''' </summary>
    ''' <remarks></remarks>
    Public Event ReceivMessage As MessageReceivedHandler
    ''' <summary>
    ''' 状态改变事件
    ''' </summary>
    ''' <remarks></remarks>
    Public Event StateChangeed As StateChangedHandler
    ''' <summary>
    ''' Used with Control.Invoke to carry a raw received string to Raise_ReceivMessage on the
    ''' owner's thread.
    ''' </summary>
    Public Delegate Sub ReceivedDataHandler(ByVal msg As String)
    Public Delegate Sub MessageReceivedHandler(ByVal msg As String)
    ''' <summary>
    ''' These values are passed to Raise_StateChangeed and handed to the string-typed StateChangeed
    ''' event as its state argument.
    ''' </summary>
    Public Enum ClientStatus As Byte
        ''' <summary>
        ''' 连接成功状态
        ''' </summary>
        ''' <remarks></remarks>
        连接成功 = 0
        ''' <summary>
        ''' 连接断开状态
        ''' </summary>
        ''' <remarks></remarks>
        连接断开 = 1
        ''' <summary>
        ''' 连接失败
        ''' </summary>
        ''' <remarks></remarks>
        连接失败 = 2
        ''' <summary>
        ''' 发送数据错误
        ''' </summary>
        ''' <remarks></remarks>
        发送数据错误 = 3
        ''' <summary>
        ''' 接收数据错误
        ''' </summary>
        ''' <remarks></remarks>
        接收数据错误 = 4
    End Enum
    ''' <summary>
    ''' Matches Raise_StateChangeed so status reports can be marshalled through Control.Invoke.
    ''' </summary>
    Public Delegate Sub ClientStatusHandler(ByVal state As ClientStatus, ByVal addinfo As String)
    Public Delegate Sub StateChangedHandler(ByVal state As String, ByVal addinfo As String)
    ''' <summary>
    ''' 采用默认身份鉴权信息 构造客户端
    ''' </summary>
    ''' <param name="SerIP">需要连接的服务器IP</param>
    ''' <param name="Port">需要连接的服务器端口号</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal SerIP As IPAddress, ByVal Port As Integer, ByVal cap As String, ByVal owner As Control)
        mSerIP = SerIP
        mPort = Port
        mCapCode = cap
        mControl = owner
    End Sub
    ''' <summary>
    ''' 采用默认身份鉴权信息 构造客户端
    ''' </summary>
    ''' <param name="SerIP">需要连接的服务器IP</param>
    ''' <param name="Port">需要连接的服务器端口号</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal SerIP As String, ByVal Port As Integer, ByVal cap As String, ByVal owner As Control)
        ' IPAddress.Parse throws on a malformed address, so a bad string fails here rather than in
        ' Connet.
        mSerIP = IPAddress.Parse(SerIP)
        mPort = Port
        mCapCode = cap
        mControl = owner
    End Sub
    ''' <summary>
    ''' 连接服务器
    ''' </summary>
    ''' <remarks></remarks>
    Public Function Connet() As Boolean
        ' Closing the old stream first makes any earlier Listen thread's read fail; that thread
        ' then finds mNetStream replaced and exits without reporting.
        Call DisConnect()
        mTcpClient = New TcpClient
        Try
            mTcpClient.Connect(mSerIP, mPort)
            mNetStream = mTcpClient.GetStream
            mBinaryReader = New BinaryReader(mNetStream)
            mBinaryWriter = New BinaryWriter(mNetStream)
            ' Sets a 1 MiB socket receive buffer.
            mTcpClient.ReceiveBufferSize = 1024 * 1024
            Threading.Thread.Sleep(50)
            ' Writing an Integer 0 puts four zero bytes on the wire before any message.
            mBinaryWriter.Write(0)
            mBinaryWriter.Flush()
            IsConnected = True
            mControl.Invoke(New ClientStatusHandler(AddressOf Raise_StateChangeed), ClientStatus.连接成功, String.Empty)
            ' The listener starts only after IsConnected is set and the success status is raised,
            ' so Listen sees a live stream.
            mGetThread = New Threading.Thread(AddressOf Listen)
            mGetThread.Start()
            Return True
        Catch ex As Exception
            IsConnected = False
            ' A connect failure leaves any half-built client in place, and the next Connet or
            ' Dispose closes it.
            mControl.Invoke(New ClientStatusHandler(AddressOf Raise_StateChangeed), ClientStatus.连接失败, ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' 断开与服务器的连接
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DisConnect()
        ' Clearing the flag first lets Listen tell a deliberate disconnect from a receive error
        ' when its pending read throws.
        IsConnected = False
        If Not mTcpClient Is Nothing Then
            mTcpClient.Close()
        End If
        If Not mBinaryWriter Is Nothing Then
            mBinaryWriter.Close()
        End If
        If Not mNetStream Is Nothing Then
            mNetStream.Close()
        End If
    End Sub
    ''' <summary>
    ''' 监听数据
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Listen()
        ' Captures the stream this thread owns, so the catch block can see whether Connet has
        ' since replaced it.
        Dim stream As NetworkStream = mNetStream
        If stream Is Nothing Then
            IsConnected = False
            mControl.Invoke(New ClientStatusHandler(AddressOf Raise_StateChangeed), ClientStatus.连接断开, String.Empty)
            Exit Sub
        End If
        Dim reader As New BinaryReader(stream)
        mBinaryReader = reader
        Dim Message As String
        While True
            Try
                ' ReadString expects a 7-bit-encoded length prefix followed by UTF-8 bytes, the
                ' same framing BinaryWriter.Write(String) produces in SetMessage.
                Message = reader.ReadString
                mControl.Invoke(New ReceivedDataHandler(AddressOf Raise_ReceivMessage), Message)
            Catch ex As Exception
                Threading.Thread.Sleep(50)
                ' Connet has since put a new connection in place (or Dispose dropped it): this
                ' thread leaves it alone.
                If mNetStream IsNot stream Then Exit While
                mNetStream = Nothing
                mBinaryReader = Nothing
                ' A receive error is reported only if nobody called DisConnect; a deliberate close
                ' yields only the disconnect status below.
                If IsConnected Then
                    mControl.Invoke(New ClientStatusHandler(AddressOf Raise_StateChangeed), ClientStatus.接收数据错误, ex.Message)
                End If
                IsConnected = False
                ' Invoke can throw if the owner control's handle is gone, and this guard stops
                ' that exception from escaping the background thread.
                Try
                    mControl.Invoke(New ClientStatusHandler(AddressOf Raise_StateChangeed), ClientStatus.连接断开, ex.Message)
                Catch ex2 As Exception
                End Try
                Exit While
            End Try
        End While
    End Sub

    Private Sub Raise_ReceivMessage(ByVal msg As String)
        ' The text is decrypted before subscribers see it. A string that can't be decoded arrives
        ' as an empty string.
        RaiseEvent ReceivMessage(Me.DeConvertString(msg))
    End Sub

    Private Sub Raise_StateChangeed(ByVal [state] As ClientStatus, ByVal addinfo As String)
        RaiseEvent StateChangeed([state], addinfo)
    End Sub
    ''' <summary>
    ''' 发送消息
    ''' </summary>
    ''' <param name="msg">需要发送的消息</param>
    ''' <returns>消息是否发送成功</returns>
    ''' <remarks></remarks>
    Public Function SetMessage(ByVal msg As String) As Boolean
        ' A Nothing stream means Listen has already dropped the connection or none was made, so
        ' the call reports a disconnect instead of writing.
        If Not mNetStream Is Nothing Then
            Try
                ' Write(String) length-prefixes the Base64 text, so the receiving side can read it
                ' with ReadString.
                mBinaryWriter.Write(Me.ConvertString(msg))
                mBinaryWriter.Flush()
                Return True
            Catch ex As Exception
                mControl.Invoke(New ClientStatusHandler(AddressOf Raise_StateChangeed), ClientStatus.发送数据错误, ex.Message)
                Return False
            End Try
        Else
            IsConnected = False
            mControl.Invoke(New ClientStatusHandler(AddressOf Raise_StateChangeed), ClientStatus.连接断开, String.Empty)
            Return False
        End If
    End Function
    Private disposedValue As Boolean ' 检测冗余的调用
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
            ' 释放非托管资源(非用户自定义对象的对象)，并且将大型字段设置为空。
            If Not mTcpClient Is Nothing Then
                mTcpClient.Close()
            End If
            If Not mBinaryWriter Is Nothing Then
                mBinaryWriter.Close()
            End If
            If Not mNetStream Is Nothing Then
                mNetStream.Close()
            End If
            mTcpClient = Nothing
            mBinaryWriter = Nothing
            mBinaryReader = Nothing
            mNetStream = Nothing
        End If
        Me.disposedValue = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        ' 不要更改此代码。请将清理代码放入上面的 Dispose(ByVal disposing As Boolean) 中。
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' Uses a random 8-character key as both DES key and IV. The output is Base64 of [key length,
    ''' E0, K0, E1, K1, … E7, K7, E8 …], where E is the ciphertext and K the key bytes. Any
    ''' exception gives an empty string.
    ''' </summary>
    Public Function ConvertString(ByVal SourceStr As String) As String
        Try
            Dim keyAlphabet As String = "abcdefghijklmnopqrstuvwxyABCDEFGHIJKLMNOPQRSTUVWXY1234567890"
            Dim sourceBytes() As Byte, keyBytes() As Byte, encrypted() As Byte, charIndex As Byte, insertAt As Integer
            Dim encodeCollect As New List(Of Byte)
            Dim rnd As Random
            Randomize()
            rnd = New Random()
            Dim keyChars As New List(Of String)
            Dim byteIndex As Integer
            Dim ms As IO.MemoryStream, cs As CryptoStream, des As DESCryptoServiceProvider, sw As StreamWriter

            For charIndex = 0 To 7
                ' Eight ASCII characters give exactly the 8 bytes a DES key needs once encoded as
                ' UTF-8.
                keyChars.Add(keyAlphabet(rnd.Next(0, keyAlphabet.Length - 1)))
            Next
            des = New DESCryptoServiceProvider
            sourceBytes = System.Text.Encoding.Default.GetBytes(SourceStr)
            des.Key = System.Text.Encoding.UTF8.GetBytes(Join(keyChars.ToArray, String.Empty))
            des.IV = System.Text.Encoding.UTF8.GetBytes(Join(keyChars.ToArray, String.Empty))
            ms = New MemoryStream
            cs = New CryptoStream(ms, des.CreateEncryptor, CryptoStreamMode.Write)
            sw = New StreamWriter(cs)
            ' The StreamWriter encodes the text as UTF-8 before it is encrypted.
            sw.Write(SourceStr)
            sw.Flush()
            cs.FlushFinalBlock()
            ms.Flush()
            ' GetBuffer can be longer than the data, so only ms.Length bytes are copied.
            ReDim encrypted(ms.Length - 1)
            Array.Copy(ms.GetBuffer, encrypted, ms.Length)
            encodeCollect.AddRange(encrypted)
            keyBytes = des.Key
            ' Key length 8 goes in front. With ciphertext E0..E7 the list becomes [8, E0, E1, …].
            encodeCollect.Insert(0, keyBytes.Length)
            insertAt = 2
            ' Each key byte is inserted at index 2, 4, … 16, giving [8, E0, K0, E1, K1, …]. DES
            ' always yields at least 8 bytes, so index 16 stays within range.
            For byteIndex = 0 To UBound(keyBytes)
                encodeCollect.Insert(insertAt, keyBytes(byteIndex))
                insertAt += 2
            Next
            Return Convert.ToBase64String(encodeCollect.ToArray, 0, encodeCollect.Count)
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function
    ''' <summary>
    ''' Reverses ConvertString: byte 0 gives the key length, the key is read from the even indices,
    ''' and the rest is decrypted. Any malformed input gives an empty string.
    ''' </summary>
    Public Function DeConvertString(ByVal SourceStr As String) As String
        Try
            Dim bytes() As Byte, keyEnd As Integer, keyBytes As New List(Of Byte), payload As New List(Of Byte)
            Dim des As DESCryptoServiceProvider, Ms As IO.MemoryStream, Cs As CryptoStream, sr As StreamReader
            Dim index As Integer
            Dim r As Integer
            bytes = Convert.FromBase64String(SourceStr)
            payload.AddRange(bytes)
            ' For a key length of 8, keyEnd is 16, so the key comes from indices 2, 4, … 16.
            keyEnd = bytes(0) * 2
            payload.RemoveAt(0)
            For index = 2 To keyEnd Step 2 '获取密钥 
                keyBytes.Add(bytes(index))
            Next
            ' After byte 0 is removed, payload is [E0, K0, E1, K1, …]. RemoveAt(1) drops K0, and
            ' each later removal shifts the list, so RemoveAt(r) drops Kr-1 and leaves only
            ' ciphertext.
            For r = 1 To bytes(0)
                payload.RemoveAt(r)
            Next
            des = New DESCryptoServiceProvider
            des.Key = keyBytes.ToArray
            des.IV = keyBytes.ToArray
            Ms = New IO.MemoryStream(payload.ToArray)
            Cs = New CryptoStream(Ms, des.CreateDecryptor, CryptoStreamMode.Read)
            sr = New StreamReader(Cs)
            ' The StreamReader decodes the decrypted bytes as UTF-8, matching the encoding of the
            ' StreamWriter in ConvertString.
            Return sr.ReadToEnd
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function
End Class
