' Stand-in for SQL Server (not on this machine): the network side. It listens on this machine
' only: TCP for TDS, and UDP 1434 for the SQL Browser, which answers for instance SQLEXPRESS with
' the TCP port. A connection may switch to MARS (SMP sessions), each session its own TDS stream.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Public Class Server
    Public Const DefaultPort As Integer = 1433
    Public Const InstanceName As String = "SQLEXPRESS"
    Private Const BrowserPort As Integer = 1434
    Private ReadOnly _dataFolder As String
    Private _listener As TcpListener
    Private _browser As UdpClient
    Private _running As Boolean

    Public ReadOnly Property Port As Integer

    Public Sub New(ByVal dataFolder As String, ByVal intPort As Integer)
        _dataFolder = dataFolder
        Port = intPort
    End Sub

    Public Sub Start()
        Directory.CreateDirectory(_dataFolder)
        _listener = New TcpListener(IPAddress.Loopback, Port)
        _listener.Start()
        _browser = New UdpClient(New IPEndPoint(IPAddress.Loopback, BrowserPort))
        _running = True
        StartThread(AddressOf AcceptLoop)
        StartThread(AddressOf BrowserLoop)
    End Sub

    Public Sub [Stop]()
        _running = False
        _listener.Stop()
        _browser.Close()
    End Sub

    Private Shared Sub StartThread(ByVal work As ThreadStart)
        Dim thread As New Thread(work) With {.IsBackground = True}
        thread.Start()
    End Sub

    Private Sub AcceptLoop()
        Do While _running
            Dim client As TcpClient
            Try
                client = _listener.AcceptTcpClient()
            Catch ex As Exception When Not _running OrElse TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException
                Continue Do
            End Try
            StartThread(Sub() Serve(client))
        Loop
    End Sub

    ''' <summary>SSRP: a request for one instance (0x04 + name) or for all (0x03) gets its port.</summary>
    Private Sub BrowserLoop()
        Do While _running
            Try
                Dim remote As New IPEndPoint(IPAddress.Any, 0)
                Dim request As Byte() = _browser.Receive(remote)
                ' Only the unicast requests 0x03 and 0x04 are answered. SQL Browser also answers
                ' broadcasts (0x02) and dedicated admin connection requests.
                If request.Length = 0 OrElse (request(0) <> 3 AndAlso request(0) <> 4) Then Continue Do
                Dim strAsked As String = Encoding.ASCII.GetString(request, 1, request.Length - 1).TrimEnd(ChrW(0))
                If request(0) = 4 AndAlso Not String.Equals(strAsked, InstanceName, StringComparison.OrdinalIgnoreCase) Then Continue Do
                ' The same version string is sent every time, and only TCP is offered, not named
                ' pipes.
                Dim answer As Byte() = Encoding.ASCII.GetBytes("ServerName;" & Environment.MachineName & ";InstanceName;" & InstanceName & ";IsClustered;No;Version;11.0.3000.0;tcp;" & Port & ";;")
                Dim packet As New List(Of Byte) From {5, CByte(answer.Length And &HFF), CByte(answer.Length >> 8)}
                packet.AddRange(answer)
                _browser.Send(packet.ToArray(), packet.Count, remote)
            Catch ex As Exception When Not _running OrElse TypeOf ex Is SocketException
            End Try
        Loop
    End Sub

    Private Sub Serve(ByVal client As TcpClient)
        Using client
            Dim stream As NetworkStream = client.GetStream()
            Dim connection As New Connection(stream, _dataFolder)
            Try
                connection.Run()
            Catch ex As IOException
            Catch ex As ObjectDisposedException
            Finally
                connection.Dispose()
            End Try
        End Using
    End Sub
End Class

''' <summary>
''' One client connection: reads TDS packets, plain or inside SMP sessions, into whole messages
''' and hands each to its session's TDS handler.
''' </summary>
Friend Class Connection
    Implements IDisposable
    Private Const SmpId As Byte = &H53
    Private ReadOnly _stream As Stream
    Private ReadOnly _engine As Engine
    Private ReadOnly _sessions As New Dictionary(Of Integer, Session)
    Private ReadOnly _plain As Session

    Public Sub New(ByVal stream As Stream, ByVal dataFolder As String)
        _stream = stream
        _engine = New Engine(dataFolder)
        _plain = New Session(Me, -1)
    End Sub

    Public Sub Run()
        Do
            Dim first As Integer = _stream.ReadByte()
            If first < 0 Then Return
            If first = SmpId Then
                ReceiveSmp()
            Else
                Dim header As Byte() = ReadExactly(7)
                Dim packet As Byte() = ReadExactly(((CInt(header(1)) << 8) Or header(2)) - 8)
                _plain.Receive(CByte(first), header(0), packet)
            End If
        Loop
    End Sub

    ''' <summary>SMP: SYN opens a session, DATA carries one TDS packet, FIN closes; every DATA is acknowledged.</summary>
    Private Sub ReceiveSmp()
        Dim header As Byte() = ReadExactly(15)
        Dim flags As Byte = header(0)
        Dim sid As Integer = BitConverter.ToUInt16(header, 1)
        Dim payload As Byte() = ReadExactly(BitConverter.ToInt32(header, 3) - 16)
        Dim seq As Integer = BitConverter.ToInt32(header, 7)
        SyncLock _sessions
            If (flags And 1) <> 0 Then _sessions(sid) = New Session(Me, sid)
            If (flags And 4) <> 0 Then _sessions.Remove(sid)
        End SyncLock
        ' An SMP packet without DATA, such as a client's ACK, is not read for its window. Replies
        ' are therefore sent without checking the client's window, which SMP requires of a sender.
        If (flags And 8) = 0 Then Return
        Dim session As Session = _sessions(sid)
        session.ReceivedSeq = seq
        WriteSmp(session, 2, Nothing)
        session.Receive(payload(0), payload(1), payload.Skip(8).ToArray())
    End Sub

    Friend ReadOnly Property Engine As Engine
        Get
            Return _engine
        End Get
    End Property

    ''' <summary>Sends a TDS packet on a session, wrapped in SMP DATA where the session is one.</summary>
    Friend Sub Send(ByVal session As Session, ByVal packet As Byte())
        If session.Id < 0 Then
            SyncLock _stream
                _stream.Write(packet, 0, packet.Length)
            End SyncLock
        Else
            WriteSmp(session, 8, packet)
        End If
    End Sub

    Private Sub WriteSmp(ByVal session As Session, ByVal flags As Byte, ByVal payload As Byte())
        Dim header As New List(Of Byte) From {SmpId, flags}
        header.AddRange(BitConverter.GetBytes(CUShort(session.Id)))
        header.AddRange(BitConverter.GetBytes(16 + If(payload Is Nothing, 0, payload.Length)))
        If payload IsNot Nothing Then session.SentSeq += 1
        header.AddRange(BitConverter.GetBytes(session.SentSeq))
        header.AddRange(BitConverter.GetBytes(session.ReceivedSeq + 16))
        If payload IsNot Nothing Then header.AddRange(payload)
        SyncLock _stream
            _stream.Write(header.ToArray(), 0, header.Count)
        End SyncLock
    End Sub

    Private Function ReadExactly(ByVal intCount As Integer) As Byte()
        Dim buffer(intCount - 1) As Byte
        Dim intRead As Integer = 0
        Do While intRead < intCount
            Dim n As Integer = _stream.Read(buffer, intRead, intCount - intRead)
            If n = 0 Then Throw New EndOfStreamException()
            intRead += n
        Loop
        Return buffer
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _engine.Dispose()
    End Sub
End Class
