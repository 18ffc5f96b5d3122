' Stand-in for the maker's socket library LorroZo.Sockets (not available): called members only, a plain TCP client for the stand-in server.
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Namespace Global.LorroZo.Sockets

    Public Class TELTANORDataPacketBase
        Public Enum TELTANORPacketTypes
            Command
            ServerCommand
        End Enum

        Public Property PacketType As TELTANORPacketTypes
    End Class

    ''' <summary>Size information of a reply: Num_Recs records of Rec_Size characters each.</summary>
    Public Class TELTANORCommandInfo
        Public Property Rec_Size As String = "0"
        Public Property Num_Recs As String = "0"
    End Class

    ''' <summary>
    ''' One packet. On the wire (both ends are stand-ins): the text "LZP1", then each field as a
    ''' length-prefixed UTF-8 string (BinaryWriter.Write(String)): type, App, Module, Task, Cmd,
    ''' Opt, Status, Database, RecordName, Rec_Size, Num_Recs, Flag1, Flag2, Message.
    ''' </summary>
    Public Class TELTANORCommandPacket
        Inherits TELTANORDataPacketBase

        Private Const MAGIC As String = "LZP1"

        Public Property App As String = ""
        Public Property Module_ As String = ""
        Public Property Task As String = ""
        Public Property Cmd As String = ""
        Public Property Opt As String = ""
        Public Property Status As String = ""
        Public Property Message As String = ""
        Public Property Database As String = ""
        Public Property RecordName As String = ""
        ''' <summary>The two Booleans of the constructor; their meaning is not known.</summary>
        Public Property Flag1 As Boolean
        Public Property Flag2 As Boolean
        Public Property CommandInfo As New TELTANORCommandInfo

        Public Sub New()
        End Sub

        Public Sub New(type As TELTANORPacketTypes, message As String)
            PacketType = type
            Me.Message = If(message, "")
        End Sub

        Public Sub New(type As TELTANORPacketTypes, app As String, [module] As String, task As String, cmd As String, opt As String, status As String, message As String, flag1 As Boolean, flag2 As Boolean)
            PacketType = type
            Me.App = If(app, "") : Module_ = If([module], "") : Me.Task = If(task, "")
            Me.Cmd = If(cmd, "") : Me.Opt = If(opt, "") : Me.Status = If(status, "")
            Me.Message = If(message, "")
            Me.Flag1 = flag1 : Me.Flag2 = flag2
        End Sub

        Public Sub New(type As TELTANORPacketTypes, app As String, [module] As String, task As String, cmd As String, opt As String, status As String, message As String, flag1 As Boolean, flag2 As Boolean, database As String, record_name As String)
            Me.New(type, app, [module], task, cmd, opt, status, message, flag1, flag2)
            Me.Database = If(database, "")
            RecordName = If(record_name, "")
        End Sub

        Public Function Encode() As Byte()
            Using ms As New MemoryStream()
                Dim w As New BinaryWriter(ms, New UTF8Encoding(False))
                For Each s In New String() {MAGIC, CStr(CInt(PacketType)), App, Module_, Task, Cmd, Opt, Status, Database, RecordName,
                                            CommandInfo.Rec_Size, CommandInfo.Num_Recs, If(Flag1, "Y", "N"), If(Flag2, "Y", "N"), Message}
                    w.Write(If(s, ""))
                Next
                w.Flush()
                Return ms.ToArray()
            End Using
        End Function

        ''' <summary>Reads one packet from the stream; throws EndOfStreamException/IOException when the stream ends.</summary>
        Public Shared Function Decode(stream As Stream) As TELTANORCommandPacket
            Dim r As New BinaryReader(stream, New UTF8Encoding(False))
            If r.ReadString() <> MAGIC Then Throw New IOException("Not a LorroZo.Sockets stand-in packet")
            Dim p As New TELTANORCommandPacket()
            p.PacketType = CType(CInt(r.ReadString()), TELTANORPacketTypes)
            p.App = r.ReadString() : p.Module_ = r.ReadString() : p.Task = r.ReadString()
            p.Cmd = r.ReadString() : p.Opt = r.ReadString() : p.Status = r.ReadString()
            p.Database = r.ReadString() : p.RecordName = r.ReadString()
            p.CommandInfo.Rec_Size = r.ReadString() : p.CommandInfo.Num_Recs = r.ReadString()
            p.Flag1 = (r.ReadString() = "Y") : p.Flag2 = (r.ReadString() = "Y")
            p.Message = r.ReadString()
            Return p
        End Function

        Public Overrides Function ToString() As String
            Dim s As String = "[" & PacketType.ToString() & "] " & App & "/" & Module_ & "/" & Task &
                " Cmd=" & Cmd & " Opt=" & Opt & " Status=" & Status
            If Database <> "" OrElse RecordName <> "" Then s &= " DB=" & Database & "." & RecordName
            Return s & " Recs=" & CommandInfo.Num_Recs & "x" & CommandInfo.Rec_Size & " Msg=" & Message
        End Function
    End Class

    Public Class GlobalObjects
        Public Class TCPSocketKeys
            Public Property ConnectionWaitTime As Long
            Public Property EndSentinel As String = ""
            Public Property StartSentinel As String = ""
            Public Property KeyIndex1 As Integer
            Public Property KeyIndex2 As Integer
            Public Property KeyString1 As String = ""
            Public Property KeyString2 As String = ""
            Public Property KeyVersion As String = ""
            Public Property NumKeys As Integer
            Public Property TELTANORMode As String = ""
            Public Property SERVER_VERSION As String = ""
            Public Property SERVER_VERSION_INFO As String = ""
            Public Property SessionID As String = ""
            Public Property KeepAliveTime As Integer
            Public Property EnableLogging As Boolean
            Public Property ServerDataType As String = ""
            Public Property TELTANORPathDataRoot As String = ""
            Public Property TELTANORPathDataQCCUser As String = ""
            Public Property Username As String = ""
            Public Property ServerUsername As String = ""
            Public Property UserDiNo As String = ""
            Public Property UserYear As String = ""
            Public Property UserSite As String = ""

            Public Function Copy() As TCPSocketKeys
                Return CType(MemberwiseClone(), TCPSocketKeys)
            End Function

            Public Overrides Function ToString() As String
                Return "SessionID=" & SessionID & "; Server=" & SERVER_VERSION_INFO & "; User=" & Username &
                    "; District=" & UserDiNo & "; Year=" & UserYear & "; Site=" & UserSite
            End Function
        End Class
    End Class

    ''' <summary>Keeps the socket settings the host sent; every new connection starts from a copy.</summary>
    Public NotInheritable Class modGlobal
        Private Shared _keys As GlobalObjects.TCPSocketKeys

        Public Shared Sub SetGlobalSocketInfo(keys As GlobalObjects.TCPSocketKeys)
            _keys = keys
        End Sub

        Public Shared Function GetGlobalSocketInfo() As GlobalObjects.TCPSocketKeys
            Return _keys
        End Function
    End Class

    Public Interface ISocketCallbackRecepient
        Sub OnClientConnected(sender As QSSTCPClientProxy, socketKeys As GlobalObjects.TCPSocketKeys)
        Sub OnClientDisconnected(sender As QSSTCPClientProxy, msg As String)
        Sub OnClientSocketError(sender As QSSTCPClientProxy, info As Exception)
        Sub OnClientStatusUpdate(sender As QSSTCPClientProxy, msg As String)
        Sub OnDataReceived(sender As QSSTCPClientProxy, msg As TELTANORCommandPacket)
        Sub OnDataSent(sender As QSSTCPClientProxy, msg As TELTANORCommandPacket)
    End Interface

    ''' <summary>
    ''' A TCP connection. Connect returns at once; a background thread connects, sends the connect
    ''' packet, reads the server's connect reply, raises the connected events and then delivers
    ''' every reply packet to the proxy's callback.
    ''' </summary>
    Public Class QSSTCPClient
        Private Const CONNECT_TIMEOUT_MS As Integer = 10000

        Private _tcp As TcpClient
        Private _socket As Socket
        Private _stream As NetworkStream
        Private ReadOnly _writeLock As New Object()
        Private ReadOnly _stateLock As New Object()
        Private _connected As Boolean
        Private _closed As Boolean

        Friend Proxy As QSSTCPClientProxy

        Public Property ProcessSentinels As Boolean
        Public Property ProcessEncryptionKeys As Boolean
        Public ReadOnly Property ServerIP As String = ""
        Public ReadOnly Property ServerPort As Integer
        Public ReadOnly Property SocketKeys As GlobalObjects.TCPSocketKeys
        Public ReadOnly Property ServerVersionInfo As String = ""

        Public Event ClientConnected(sender As QSSTCPClient, socketKeys As GlobalObjects.TCPSocketKeys)
        Public Event ClientSocketError(sender As QSSTCPClient, info As Exception)

        Public ReadOnly Property ClientSocket As Socket
            Get
                Return _socket
            End Get
        End Property

        Public ReadOnly Property IsConnected As Boolean
            Get
                Return _connected
            End Get
        End Property

        Public Sub Connect(serverIP As String, serverPort As Integer, packet As TELTANORCommandPacket)
            _ServerIP = serverIP
            _ServerPort = serverPort
            _tcp = New TcpClient(AddressFamily.InterNetwork)
            _socket = _tcp.Client
            If packet Is Nothing Then packet = New TELTANORCommandPacket(TELTANORDataPacketBase.TELTANORPacketTypes.Command, "")
            Dim t As New Thread(Sub() Run(packet)) With {.IsBackground = True, .Name = "QSSTCPClient " & serverIP & ":" & serverPort}
            t.Start()
        End Sub

        Private Sub Run(connectPacket As TELTANORCommandPacket)
            Dim reply As TELTANORCommandPacket
            Try
                Dim ar As IAsyncResult = _tcp.BeginConnect(ServerIP, ServerPort, Nothing, Nothing)
                If Not ar.AsyncWaitHandle.WaitOne(CONNECT_TIMEOUT_MS) Then
                    Throw New SocketException(10060) ' timed out
                End If
                _tcp.EndConnect(ar)
                _stream = _tcp.GetStream()
                Write(connectPacket)
                _tcp.ReceiveTimeout = CONNECT_TIMEOUT_MS
                reply = TELTANORCommandPacket.Decode(_stream)
                _tcp.ReceiveTimeout = 0
                _SocketKeys = BuildKeys(reply)
            Catch ex As Exception
                SyncLock _stateLock
                    _closed = True
                End SyncLock
                Try : _tcp.Close() : Catch : End Try
                Try : RaiseEvent ClientSocketError(Me, ex) : Catch : End Try
                If Proxy IsNot Nothing Then Proxy.RaiseSocketError(ex)
                Exit Sub
            End Try

            _connected = True
            Try : RaiseEvent ClientConnected(Me, SocketKeys) : Catch : End Try
            If Proxy IsNot Nothing Then
                Proxy.RaiseConnected(SocketKeys)
                Proxy.RaiseStatusUpdate("Connected to " & ServerVersionInfo)
                Proxy.RaiseDataReceived(reply) ' the server's welcome is the first data on the socket
            End If

            Try
                Do
                    Dim p As TELTANORCommandPacket = TELTANORCommandPacket.Decode(_stream)
                    If Proxy IsNot Nothing Then Proxy.RaiseDataReceived(p)
                Loop
            Catch ex As Exception
                Close("Connection closed by the server")
            End Try
        End Sub

        ''' <summary>The host's keys (modGlobal) with the session id and version the server sent filling blanks.</summary>
        Private Function BuildKeys(reply As TELTANORCommandPacket) As GlobalObjects.TCPSocketKeys
            Dim keys As GlobalObjects.TCPSocketKeys = modGlobal.GetGlobalSocketInfo()
            keys = If(keys Is Nothing, New GlobalObjects.TCPSocketKeys(), keys.Copy())
            Dim sessionID As String = "", version As String = ""
            For Each part As String In reply.Message.Split(";"c)
                Dim i As Integer = part.IndexOf("="c)
                If i < 0 Then Continue For
                Select Case part.Substring(0, i).Trim()
                    Case "SessionID" : sessionID = part.Substring(i + 1).Trim()
                    Case "Version" : version = part.Substring(i + 1).Trim()
                End Select
            Next
            If String.IsNullOrEmpty(keys.SessionID) Then keys.SessionID = sessionID
            If String.IsNullOrEmpty(keys.SERVER_VERSION_INFO) Then keys.SERVER_VERSION_INFO = version
            _ServerVersionInfo = version
            Return keys
        End Function

        Friend Sub Write(packet As TELTANORCommandPacket)
            Dim bytes As Byte() = packet.Encode()
            SyncLock _writeLock
                _stream.Write(bytes, 0, bytes.Length)
                _stream.Flush()
            End SyncLock
        End Sub

        ''' <summary>Closes the connection once; when it was connected the proxy reports the disconnect.</summary>
        Friend Sub Close(msg As String)
            Dim wasConnected As Boolean
            SyncLock _stateLock
                If _closed Then Exit Sub
                _closed = True
                wasConnected = _connected
                _connected = False
            End SyncLock
            Try : _tcp.Close() : Catch : End Try
            If wasConnected AndAlso Proxy IsNot Nothing Then Proxy.RaiseDisconnected(msg)
        End Sub
    End Class

    ''' <summary>The caller's handle on a QSSTCPClient: sends packets and relays events to the callback.</summary>
    Public Class QSSTCPClientProxy
        Private Shared _lastHandle As Integer
        Private ReadOnly _client As QSSTCPClient
        Private ReadOnly _callback As ISocketCallbackRecepient
        Private _listening As Boolean = True

        Public Event ClientDisconnected(sender As QSSTCPClientProxy, msg As String)

        Public Sub New(client As QSSTCPClient, callback As ISocketCallbackRecepient)
            _client = client
            _callback = callback
            client.Proxy = Me
            Handle = CStr(Interlocked.Increment(_lastHandle))
        End Sub

        Public ReadOnly Property Handle As String

        Public ReadOnly Property Connected As Boolean
            Get
                Return _client.IsConnected
            End Get
        End Property

        Public ReadOnly Property ServerVersionInfo As String
            Get
                Return _client.ServerVersionInfo
            End Get
        End Property

        ''' <summary>"ip.port": the end of the host's "appToken.ip.port" keys.</summary>
        Public ReadOnly Property ServerPortHandleKey As String
            Get
                Return _client.ServerIP & "." & _client.ServerPort
            End Get
        End Property

        ''' <summary>Cleared by StopListening, set again by SendToServer. Replies are delivered either way.</summary>
        Public ReadOnly Property Listening As Boolean
            Get
                Return _listening
            End Get
        End Property

        Public Sub SendToServer(packet As TELTANORCommandPacket)
            _listening = True
            Try
                If Not _client.IsConnected Then Throw New InvalidOperationException("Socket is not connected")
                _client.Write(packet)
            Catch ex As Exception
                RaiseSocketError(ex)
                _client.Close("Send failed: " & ex.Message)
                Exit Sub
            End Try
            Try : If _callback IsNot Nothing Then _callback.OnDataSent(Me, packet)
            Catch : End Try
        End Sub

        Public Sub StopListening()
            _listening = False
        End Sub

        Public Sub Disconnect()
            _client.Close("Disconnected by client")
        End Sub

        Friend Sub RaiseConnected(keys As GlobalObjects.TCPSocketKeys)
            Try : If _callback IsNot Nothing Then _callback.OnClientConnected(Me, keys)
            Catch : End Try
        End Sub

        Friend Sub RaiseDisconnected(msg As String)
            Try : RaiseEvent ClientDisconnected(Me, msg) : Catch : End Try
            Try : If _callback IsNot Nothing Then _callback.OnClientDisconnected(Me, msg)
            Catch : End Try
        End Sub

        Friend Sub RaiseSocketError(ex As Exception)
            Try : If _callback IsNot Nothing Then _callback.OnClientSocketError(Me, ex)
            Catch : End Try
        End Sub

        Friend Sub RaiseStatusUpdate(msg As String)
            Try : If _callback IsNot Nothing Then _callback.OnClientStatusUpdate(Me, msg)
            Catch : End Try
        End Sub

        Friend Sub RaiseDataReceived(p As TELTANORCommandPacket)
            Try : If _callback IsNot Nothing Then _callback.OnDataReceived(Me, p)
            Catch : End Try
        End Sub
    End Class

End Namespace
