' Stand-in for the vendor's sign-in and licence server, which is not rebuilt. It speaks MyClient's
' framing on 127.0.0.1, accepts the accounts of a local file (one "account<TAB>password" a line),
' answers the unpaid level "0" with no licensed database, takes password changes and refuses every
' database registration. Started as a program it always answers level "0".
Imports System.IO
Imports System.Net
Imports System.Net.Sockets

Public Class SignInServer
    ' Under the string-table stand-in the program's registration command, and the info command and
    ' separator of the reply it shows, are these ids' digits.
    Private Const RegisterCommand As String = "305073313"
    Private Const InfoCommand As String = "305080711"
    Private Const Separator As String = "305094351"

    Private ReadOnly _accountsFile As String
    Private ReadOnly _level As String
    Private ReadOnly _codec As New MyClient("127.0.0.1", 0, String.Empty, Nothing)
    Private _listener As TcpListener

    Public Sub New(ByVal accountsFile As String, ByVal level As String)
        _accountsFile = accountsFile
        _level = level
    End Sub

    Public Shared Sub Main(ByVal args() As String)
        Dim port As Integer = If(args.Length > 0, CInt(args(0)), 8700)
        Dim file As String = If(args.Length > 1, args(1), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "accounts.txt"))
        Call New SignInServer(file, "0").Start(port)
        Console.WriteLine("sign-in stand-in listening on 127.0.0.1:" & port)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    Public Sub Start(ByVal port As Integer)
        _listener = New TcpListener(IPAddress.Loopback, port)
        _listener.Start()
        Call New Threading.Thread(AddressOf AcceptLoop) With {.IsBackground = True}.Start()
    End Sub

    Public Sub [Stop]()
        _listener.Stop()
    End Sub

    Private Sub AcceptLoop()
        Try
            Do
                Dim client As TcpClient = _listener.AcceptTcpClient()
                Call New Threading.Thread(AddressOf Serve) With {.IsBackground = True}.Start(client)
            Loop
        Catch ex As SocketException
        Catch ex As ObjectDisposedException
        End Try
    End Sub

    Private Sub Serve(ByVal state As Object)
        Using client As TcpClient = CType(state, TcpClient)
            Dim stream As NetworkStream = client.GetStream()
            Dim reader As New BinaryReader(stream), writer As New BinaryWriter(stream)
            Dim account As String = Nothing
            Try
                reader.ReadInt32()
                Do
                    Dim reply As String = Answer(_codec.DeConvertString(reader.ReadString()), account)
                    If reply IsNot Nothing Then
                        writer.Write(_codec.ConvertString(reply))
                        writer.Flush()
                    End If
                Loop
            Catch ex As IOException
            End Try
        End Using
    End Sub

    Private Function Answer(ByVal msg As String, ByRef account As String) As String
        If msg.StartsWith("[登录]") Then
            Dim fields() As String = Split(msg.Substring(4), vbTab)
            Dim accounts As Dictionary(Of String, String) = ReadAccounts()
            If fields.Length = 2 AndAlso accounts.ContainsKey(fields(0)) AndAlso accounts(fields(0)) = fields(1) Then
                account = fields(0)
                Return "[登录成功]" & _level & vbTab & String.Empty & vbTab & "0"
            End If
            Return "[登录失败]用户名或密码错误！"
        ElseIf msg.StartsWith("[修改密码]") Then
            If account Is Nothing OrElse msg.Length = 6 Then Return "[修改密码失败]"
            SyncLock Me
                Dim accounts As Dictionary(Of String, String) = ReadAccounts()
                accounts(account) = msg.Substring(6)
                File.WriteAllLines(_accountsFile, accounts.Select(Function(a) a.Key & vbTab & a.Value))
            End SyncLock
            Return "[修改密码成功]"
        ElseIf msg.StartsWith(RegisterCommand) Then
            Return InfoCommand & Separator & "数据库授权申请被拒绝。"
        End If
        Return Nothing
    End Function

    Private Function ReadAccounts() As Dictionary(Of String, String)
        SyncLock Me
            Return File.ReadAllLines(_accountsFile).Select(Function(l) Split(l, vbTab)).Where(Function(f) f.Length = 2).ToDictionary(Function(f) f(0), Function(f) f(1))
        End SyncLock
    End Function
End Class
