' Stand-in for Microsoft SQL Server (see Program.vb): the TDS side. PRELOGIN with TLS inside it,
' LOGIN7 against one configured login, SQL batches and RPC sp_executesql, attention; the SQL
' itself goes to SqliteBackend.
Imports System.Collections.Concurrent
Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Cryptography.X509Certificates
Imports System.Threading

Public Class TdsServer
    Private ReadOnly c_listener As TcpListener
    Private ReadOnly c_connections As New List(Of TdsConnection)
    Public ReadOnly Property DataFolder As String
    Friend ReadOnly Property Login As String
    Friend ReadOnly Property Password As String
    Friend ReadOnly Property Certificate As X509Certificate2
    ''' <summary>A frozen server accepts nothing and answers nothing, as a server that went away.</summary>
    Public Property Frozen As Boolean

    Public Sub New(ByVal port As Integer, ByVal dataFolder As String, ByVal login As String, ByVal password As String, ByVal pfx As String)
        c_listener = New TcpListener(IPAddress.Loopback, port)
        Me.DataFolder = dataFolder
        Me.Login = login
        Me.Password = password
        Certificate = New X509Certificate2(pfx, "")
        Directory.CreateDirectory(dataFolder)
        If Not File.Exists(DatabaseFile("master")) Then CreateDatabase("master", "")
    End Sub

    Public ReadOnly Property Port As Integer
        Get
            Return CType(c_listener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    Friend Function DatabaseFile(ByVal name As String) As String
        Return Path.Combine(DataFolder, name & ".db")
    End Function

    Public Function Databases() As List(Of String)
        Return Directory.GetFiles(DataFolder, "*.db").Select(Function(f) Path.GetFileNameWithoutExtension(f)).OrderBy(Function(n) n).ToList
    End Function

    ''' <summary>Makes a database from a schema script when it does not exist yet.</summary>
    Public Sub CreateDatabase(ByVal name As String, ByVal schema As String)
        If File.Exists(DatabaseFile(name)) Then Exit Sub
        Using b As New SqliteBackend(Me, name)
            If schema.Trim <> "" Then b.Run(schema)
        End Using
    End Sub

    Public Sub Start()
        ' Mono's TLS streams wait on pool threads: connections that hang must not starve the others.
        ThreadPool.SetMinThreads(64, 64)
        c_listener.Start()
        Dim t As New Thread(Sub()
                                Do
                                    Dim client As TcpClient
                                    Try
                                        client = c_listener.AcceptTcpClient()
                                    Catch ex As Exception
                                        Exit Do
                                    End Try
                                    Dim c As New TdsConnection(Me, client)
                                    SyncLock c_connections
                                        c_connections.Add(c)
                                    End SyncLock
                                    c.Start()
                                Loop
                            End Sub) With {.IsBackground = True}
        t.Start()
    End Sub

    Public Sub Freeze()
        Frozen = True
        c_listener.Stop()
    End Sub

    Public Sub [Stop]()
        c_listener.Stop()
        SyncLock c_connections
            For Each c In c_connections
                c.Close()
            Next
            c_connections.Clear()
        End SyncLock
    End Sub
End Class

''' <summary>During the TLS handshake, TLS records travel inside PRELOGIN packets; after it, bare.</summary>
Friend Class TdsTlsStream
    Inherits Stream
    Private ReadOnly c_inner As Stream
    Private c_left As Integer = 0
    Public Handshaken As Boolean = False

    Public Sub New(ByVal inner As Stream)
        c_inner = inner
    End Sub

    Public Overrides Function Read(ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer) As Integer
        If Handshaken Then Return c_inner.Read(buffer, offset, count)
        If c_left = 0 Then
            Dim h = Tds.ReadExactly(c_inner, 8)
            c_left = (CInt(h(2)) << 8 Or h(3)) - 8
        End If
        Dim n = c_inner.Read(buffer, offset, Math.Min(count, c_left))
        c_left -= n
        Return n
    End Function

    Public Overrides Sub Write(ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer)
        If Handshaken Then
            c_inner.Write(buffer, offset, count)
        Else
            Dim p(count + 7) As Byte
            p(0) = &H12 : p(1) = 1 : p(2) = CByte((count + 8) >> 8) : p(3) = CByte((count + 8) And &HFF)
            Array.Copy(buffer, offset, p, 8, count)
            c_inner.Write(p, 0, p.Length)
        End If
    End Sub

    Public Overrides Sub Flush()
        c_inner.Flush()
    End Sub
    Public Overrides ReadOnly Property CanRead As Boolean = True
    Public Overrides ReadOnly Property CanSeek As Boolean = False
    Public Overrides ReadOnly Property CanWrite As Boolean = True
    Public Overrides ReadOnly Property Length As Long
        Get
            Throw New NotSupportedException
        End Get
    End Property
    Public Overrides Property Position As Long
        Get
            Throw New NotSupportedException
        End Get
        Set(value As Long)
            Throw New NotSupportedException
        End Set
    End Property
    Public Overrides Function Seek(ByVal offset As Long, ByVal origin As SeekOrigin) As Long
        Throw New NotSupportedException
    End Function
    Public Overrides Sub SetLength(ByVal value As Long)
        Throw New NotSupportedException
    End Sub
End Class

Friend Class TdsConnection
    Private ReadOnly c_server As TdsServer
    Private ReadOnly c_tcp As TcpClient
    Private c_stream As Stream
    Private c_backend As SqliteBackend
    Private ReadOnly c_requests As New BlockingCollection(Of KeyValuePair(Of Byte, Byte()))
    Private c_attention As Integer = 0
    Private c_packetSize As Integer = 4096

    Public Sub New(ByVal server As TdsServer, ByVal tcp As TcpClient)
        c_server = server
        c_tcp = tcp
    End Sub

    Public ReadOnly Property Cancelled As Boolean
        Get
            Return c_attention > 0 OrElse c_server.Frozen
        End Get
    End Property

    Public Sub Start()
        Dim t As New Thread(AddressOf Run) With {.IsBackground = True}
        t.Start()
    End Sub

    Public Sub Close()
        Try
            c_tcp.Close()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Run()
        Try
            Dim raw = c_tcp.GetStream()
            Dim pre = Tds.ReadMessage(raw)
            If pre.Key <> &H12 Then Throw New IOException("PRELOGIN expected")
            Tds.WriteMessage(raw, &H4, PreloginResponse(), c_packetSize)
            Dim tls As New TdsTlsStream(raw)
            Dim ssl As New SslStream(tls, False)
            ' Only TLS 1.2 is accepted and no client certificate is requested, whereas SQL Server
            ' takes the TLS versions its host enables.
            ssl.AuthenticateAsServer(c_server.Certificate, False, System.Security.Authentication.SslProtocols.Tls12, False)
            tls.Handshaken = True
            c_stream = ssl

            Dim login = Tds.ReadMessage(c_stream)
            If Not DoLogin(login.Value) Then
                Close()
                Exit Sub
            End If
            Dim reader As New Thread(AddressOf ReadRequests) With {.IsBackground = True}
            reader.Start()
            For Each req In c_requests.GetConsumingEnumerable()
                If c_server.Frozen Then Hang()
                If req.Key = &H6 Then
                    If Interlocked.Exchange(c_attention, 0) > 0 Then Send(Tds.Done(&H20, 0, 0))
                    Continue For
                End If
                Dim tokens = Execute(req.Key, req.Value)
                If c_server.Frozen Then Hang()
                If Interlocked.Exchange(c_attention, 0) > 0 Then tokens = Tds.Done(&H20, 0, 0)
                Send(tokens)
            Next
        Catch ex As Exception
            Console.Error.WriteLine("connection: " & ex.Message)
        Finally
            If c_backend IsNot Nothing Then c_backend.Dispose()
            Close()
        End Try
    End Sub

    ''' <summary>
    ''' A frozen server answers nothing more: it only sends empty INFO messages in packets that never
    ''' end the reply. Mono's client fails its TLS read outright on a socket timeout, so it is kept
    ''' reading until its own command timeout (-2) passes, as a client does against a server that hangs.
    ''' </summary>
    Private Sub Hang()
        Dim info = Tds.Error(0, 0, "")
        info(0) = &HAB
        Dim packet = Tds.Concat(New Byte() {4, 0, 0, CByte(8 + info.Length), 0, 0, 1, 0}, info)
        ' Written a hundred at a time, so that the client always has one waiting and the writes stay few.
        Dim packets = Tds.Concat(Enumerable.Repeat(packet, 100).ToArray)
        Do
            c_stream.Write(packets, 0, packets.Length)
        Loop
    End Sub

    Private Sub ReadRequests()
        Try
            Do
                Dim m = Tds.ReadMessage(c_stream)
                If m.Key = &H6 Then Interlocked.Increment(c_attention)
                c_requests.Add(m)
            Loop
        Catch ex As Exception
            c_requests.CompleteAdding()
        End Try
    End Sub

    Private Sub Send(ByVal tokens As Byte())
        Tds.WriteMessage(c_stream, &H4, tokens, c_packetSize)
    End Sub

    Private Shared Function PreloginResponse() As Byte()
        ' VERSION 15.0.2000, ENCRYPTION required (a client that asks for none encrypts all too), INSTOPT, MARS off.
        Dim data As Byte()() = {New Byte() {15, 0, 7, &HD0, 0, 0}, New Byte() {3}, New Byte() {0}, New Byte() {0}}
        Dim ids As Byte() = {0, 1, 2, 4}
        Dim ms As New MemoryStream
        Dim offset = ids.Length * 5 + 1
        For i = 0 To ids.Length - 1
            ms.WriteByte(ids(i))
            ms.WriteByte(CByte(offset >> 8)) : ms.WriteByte(CByte(offset And &HFF))
            ms.WriteByte(0) : ms.WriteByte(CByte(data(i).Length))
            offset += data(i).Length
        Next
        ms.WriteByte(&HFF)
        For Each d In data
            ms.Write(d, 0, d.Length)
        Next
        Return ms.ToArray
    End Function

    ''' <summary>
    ''' Only the one configured login is checked. An empty database name means master here, where
    ''' SQL Server would use the login's default database.
    ''' </summary>
    Private Function DoLogin(ByVal d As Byte()) As Boolean
        Dim field = Function(off As Integer) Encoding.Unicode.GetString(d, BitConverter.ToUInt16(d, off), BitConverter.ToUInt16(d, off + 2) * 2)
        Dim user = field(40)
        Dim pwd(BitConverter.ToUInt16(d, 46) * 2 - 1) As Byte
        For i = 0 To pwd.Length - 1
            Dim b = d(BitConverter.ToUInt16(d, 44) + i) Xor &HA5
            pwd(i) = CByte(((b And &HF) << 4) Or (b >> 4))
        Next
        Dim database = field(68)
        If database = "" Then database = "master"
        c_packetSize = Math.Max(512, Math.Min(32767, BitConverter.ToInt32(d, 8)))
        If user <> c_server.Login OrElse Encoding.Unicode.GetString(pwd) <> c_server.Password Then
            Send(Tds.Concat(Tds.[Error](18456, 14, "Login failed for user '" & user & "'."), Tds.Done(2, 0, 0)))
            Return False
        End If
        If Not File.Exists(c_server.DatabaseFile(database)) Then
            Send(Tds.Concat(Tds.[Error](4060, 11, "Cannot open database """ & database & """ requested by the login. The login failed."), Tds.Done(2, 0, 0)))
            Return False
        End If
        c_backend = New SqliteBackend(c_server, database) With {.Connection = Me}
        Send(Tds.Concat(Tds.EnvChange(1, database, "master"), Tds.CollationChange(), Tds.EnvChange(2, field(64), ""),
                        Tds.LoginAck(), Tds.EnvChange(4, c_packetSize.ToString, "4096"), Tds.Done(0, 0, 0)))
        Return True
    End Function

    ''' <summary>
    ''' Only SQL batches and RPCs run, and any other message gets a bare DONE. Every RPC is treated
    ''' as sp_executesql whatever procedure it names: the first parameter is the statement, the
    ''' second is skipped, and the rest become named values. Only the first RPC of a request runs.
    ''' SQL Server runs each procedure named and every RPC in the request, and it does not skip the
    ''' ALL_HEADERS block unread as this does.
    ''' </summary>
    Private Function Execute(ByVal type As Byte, ByVal d As Byte()) As Byte()
        Dim pos = If(d.Length >= 4, BitConverter.ToInt32(d, 0), 0)
        If type = &H1 Then Return c_backend.Batch(Encoding.Unicode.GetString(d, pos, d.Length - pos), Nothing)
        If type <> &H3 Then Return Tds.Done(0, 0, 0)
        ' RPC: sp_executesql (id 10) with the statement, the declarations and the values.
        Dim nameLen = BitConverter.ToUInt16(d, pos) : pos += 2
        If nameLen = &HFFFF Then pos += 2 Else pos += nameLen * 2
        pos += 2
        Dim values As New List(Of KeyValuePair(Of String, Object))
        While pos < d.Length AndAlso d(pos) <> &H80 AndAlso d(pos) <> &HFF
            Dim n = d(pos) : pos += 1
            Dim name = Encoding.Unicode.GetString(d, pos, n * 2) : pos += n * 2 + 1
            values.Add(New KeyValuePair(Of String, Object)(name, Tds.ReadValue(d, pos)))
        End While
        Dim params As New Dictionary(Of String, Object)
        For Each v In values.Skip(2)
            params(v.Key) = v.Value
        Next
        Return c_backend.Batch(CStr(values(0).Value), params)
    End Function
End Class
