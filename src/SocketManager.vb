' Opens TCP client sockets to servers looked up by type and name in a shared server table, one
' connection at a time, and keeps a shared map from each proxy to its client and the keys it
' received on connect. The server-name overload of CreateSocket finds the IP and port through
' GetServerAndPortForSocket. The IP overload then pumps UI messages until a connect or error event
' clears _connecting, stores a connected socket in the map, and a disconnect event removes it.
' GlobalSocketInfo must be set before any lookup can succeed. UserSecurityManager reads
' user-security values from the same info, and its nested classes load them once, on first use.
Imports LorroZo.TELTANORNetBase.TELTANORClass
Imports LorroZo.Sockets
Imports System.Windows.Forms
Friend Class SocketManager


#Region "NESTED CLASSES"
    ''' <summary>
    ''' Turns each interface callback into a same-named event with the same arguments, so a caller
    ''' can handle socket activity with event handlers instead of implementing the interface.
    ''' </summary>
    Friend Class GlobalSocketCallbackRecepient
        Implements LorroZo.Sockets.ISocketCallbackRecepient

        Public Event ClientConnected(sender As LorroZo.Sockets.QSSTCPClientProxy, socketKeys As LorroZo.Sockets.GlobalObjects.TCPSocketKeys)
        Public Event ClientDisconnected(sender As LorroZo.Sockets.QSSTCPClientProxy, msg As String)
        Public Event ClientSocketError(sender As LorroZo.Sockets.QSSTCPClientProxy, info As System.Exception)
        Public Event ClientStatusUpdate(sender As LorroZo.Sockets.QSSTCPClientProxy, msg As String)
        Public Event DataReceived(sender As LorroZo.Sockets.QSSTCPClientProxy, msg As LorroZo.Sockets.TELTANORCommandPacket)
        Public Event DataSent(sender As LorroZo.Sockets.QSSTCPClientProxy, msg As LorroZo.Sockets.TELTANORCommandPacket)

        Public Sub OnClientConnected(sender As LorroZo.Sockets.QSSTCPClientProxy, socketKeys As LorroZo.Sockets.GlobalObjects.TCPSocketKeys) Implements LorroZo.Sockets.ISocketCallbackRecepient.OnClientConnected
            RaiseEvent ClientConnected(sender, socketKeys)

        End Sub

        Public Sub OnClientDisconnected(sender As LorroZo.Sockets.QSSTCPClientProxy, msg As String) Implements LorroZo.Sockets.ISocketCallbackRecepient.OnClientDisconnected
            RaiseEvent ClientDisconnected(sender, msg)
        End Sub

        Public Sub OnClientSocketError(sender As LorroZo.Sockets.QSSTCPClientProxy, info As System.Exception) Implements LorroZo.Sockets.ISocketCallbackRecepient.OnClientSocketError
            RaiseEvent ClientSocketError(sender, info)
        End Sub

        Public Sub OnClientStatusUpdate(sender As LorroZo.Sockets.QSSTCPClientProxy, msg As String) Implements LorroZo.Sockets.ISocketCallbackRecepient.OnClientStatusUpdate
            RaiseEvent ClientStatusUpdate(sender, msg)
        End Sub

        Public Sub OnDataReceived(sender As LorroZo.Sockets.QSSTCPClientProxy, msg As LorroZo.Sockets.TELTANORCommandPacket) Implements LorroZo.Sockets.ISocketCallbackRecepient.OnDataReceived
            RaiseEvent DataReceived(sender, msg)
        End Sub

        Public Sub OnDataSent(sender As LorroZo.Sockets.QSSTCPClientProxy, msg As LorroZo.Sockets.TELTANORCommandPacket) Implements LorroZo.Sockets.ISocketCallbackRecepient.OnDataSent
            RaiseEvent DataSent(sender, msg)
        End Sub
    End Class
    ''' <summary>
    ''' Pairs a connected client with the keys and sentinels handed over by its connect event; it is
    ''' the value type of the shared socket map.
    ''' </summary>
    Friend Class TCPSocketInfo

        Private _tcpClient As QSSTCPClient
        Private _keysAndSentinels As GlobalObjects.TCPSocketKeys

        ReadOnly Property KeysAndSentinels As GlobalObjects.TCPSocketKeys
            Get
                Return _keysAndSentinels
            End Get
        End Property

        Friend ReadOnly Property TCPClient As LorroZo.Sockets.QSSTCPClient
            Get
                Return _tcpClient
            End Get
        End Property

        ''' <summary>
        ''' Copies both references from the other instance, so the copy and the source share one
        ''' client object.
        ''' </summary>
        Public Sub New(socketInfo As TCPSocketInfo)
            Me._tcpClient = socketInfo._tcpClient
            Me._keysAndSentinels = socketInfo._keysAndSentinels
        End Sub
        Public Sub New(tcpClient As LorroZo.Sockets.QSSTCPClient, keysAndSentinels As GlobalObjects.TCPSocketKeys)
            Me._tcpClient = tcpClient
            Me._keysAndSentinels = keysAndSentinels
        End Sub
    End Class

#End Region
#Region "STATIC MEMBERS"
    ' Shared members
    Private Shared _socketsDictionary As Dictionary(Of QSSTCPClientProxy, TCPSocketInfo) = New Dictionary(Of QSSTCPClientProxy, TCPSocketInfo)
    ''' <summary>
    ''' _busy and _busyThread guard CreateSocket: _busy marks a connect in progress, and _busyThread
    ''' records which thread owns it.
    ''' </summary>
    Private Shared _busy As Boolean = False
    Private Shared _busyThread As Integer
    ''' <summary>
    ''' _connecting is set just before Connect and cleared by either the connect handler or the
    ''' error handler; _keysInfo holds the keys from the latest connect event.
    ''' </summary>
    Private Shared _connecting As Boolean = False
    Private Shared _keysInfo As GlobalObjects.TCPSocketKeys = Nothing
#End Region
#Region "SOCKETSERVICE HELPERS"

    ''' <summary>
    ''' Returns the first table entry matching both type and name, or Nothing when no info has been
    ''' received, the table is Nothing, or nothing matches. Every table entry is logged on each
    ''' call.
    ''' </summary>
    Shared Function GetServerAndPortForSocket(serverType As IAttachService.ServerType, serverName As IAttachService.ServerNames) As IAttachService.ServerInfo?
        GetServerAndPortForSocket = Nothing
        Broadcaster.onLogCorrespondence("Service", "GetServerAndPortForSocket() called for " & _
            System.Enum.GetName(GetType(IAttachService.ServerType), serverType) & "/" & _
            System.Enum.GetName(GetType(IAttachService.ServerNames), serverName))
        If _globalSocketInfoReceived AndAlso _globalSocketInfo.ServerInfoTable IsNot Nothing Then
            Broadcaster.onLogCorrespondence("Service", "ServerInfoTable found")
            Array.ForEach(_globalSocketInfo.ServerInfoTable, Sub(i) Broadcaster.onLogCorrespondence("Service", i.ToString))
            Dim serversQuery = From s As IAttachService.ServerInfo In _globalSocketInfo.ServerInfoTable
                               Where s.ServerType = serverType AndAlso s.ServerName = serverName
            Broadcaster.onLogCorrespondence("Service", "LINQ Executed")
            ' Count runs the query and ElementAt runs it again from the start, so with two
            ' matching entries the one earlier in the table is returned.
            If serversQuery IsNot Nothing AndAlso serversQuery.Count > 0 Then
                GetServerAndPortForSocket = serversQuery.ElementAt(0) : Broadcaster.onLogCorrespondence("Service", "Matching entry found: " & _
                    System.Enum.GetName(GetType(IAttachService.ServerNames), GetServerAndPortForSocket.Value.ServerName) & "/" & _
                        GetServerAndPortForSocket.Value.ServerPort)
            Else
                Broadcaster.onLogCorrespondence("Service", "No matching server info found")
            End If
        End If
    End Function
#End Region
#Region "SOCKETS CREATION"

    ''' <summary>
    ''' Connects with sentinel and key processing both off. A missing entry, a blank IP, or any
    ''' exception gives Nothing.
    ''' </summary>
    Shared Function CreateSocket(serverType As IAttachService.ServerType, serverName As IAttachService.ServerNames, callback As ISocketCallbackRecepient, Optional msg As String = "") As LorroZo.Sockets.QSSTCPClientProxy
        CreateSocket = Nothing
        Try
            Dim serverInfo As IAttachService.ServerInfo? = GetServerAndPortForSocket(serverType, serverName)
            If serverInfo IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(serverInfo.Value.ServerIP) Then
                If Not String.IsNullOrWhiteSpace(serverInfo.Value.ServerIP) Then
                    ' Convert.ToInt32 throws on a non-numeric port; the empty Catch then makes the
                    ' result Nothing.
                    CreateSocket = CreateSocket(serverInfo.Value.ServerIP, Convert.ToInt32(serverInfo.Value.ServerPort), callback, False, False, msg)
                End If
            End If
        Catch ex As Exception
        End Try
    End Function
    Shared Function CreateSocket(serverIP As String, serverPort As Integer, callback As ISocketCallbackRecepient, processSentinels As Boolean, processEncryptionKeys As Boolean, Optional msg As String = "") As QSSTCPClientProxy
        ' Waits for any other CreateSocket call to finish. One connect at a time keeps the shared
        ' _connecting and _keysInfo tied to this socket. A call from a UI event pumped by the wait
        ' below, on the thread that is connecting, cannot wait for it, so it returns Nothing.
        If _busy AndAlso _busyThread = System.Threading.Thread.CurrentThread.ManagedThreadId Then Return Nothing
        ' Each pass pumps pending messages, so the UI keeps responding while another caller
        ' finishes.
        Do While _busy
            Application.DoEvents()
        Loop
        ' Both Try blocks end in Catch, so the _busy = False at the end is always reached.
        _busy = True : _busyThread = System.Threading.Thread.CurrentThread.ManagedThreadId : CreateSocket = Nothing
        Try
            ' The optional message is wrapped in a Command packet and sent as part of Connect.
            Dim tmpPacket As TELTANORCommandPacket = New TELTANORCommandPacket(Sockets.TELTANORDataPacketBase.TELTANORPacketTypes.Command, msg)
            Dim socketClient As New QSSTCPClient With {
                    .ProcessSentinels = processSentinels,
                    .ProcessEncryptionKeys = processEncryptionKeys
                }
            Try
                ' Attached before Connect, so the handler is in place for a connect event raised
                ' while Connect is still running.
                AddHandler socketClient.ClientConnected, AddressOf client_ClientConnected
                ' Create an instance of QSSTCPClientProxy set to use the callback kind specified
                CreateSocket = New QSSTCPClientProxy(socketClient, callback)
                AddHandler CreateSocket.ClientDisconnected, AddressOf clientProxy_ClientDisconnected
                AddHandler socketClient.ClientSocketError, AddressOf client_ClientSocketError
                ' Attempt connection
                _connecting = True
                socketClient.Connect(serverIP, serverPort, tmpPacket)
                ' Only client_ClientConnected and client_ClientSocketError clear _connecting, so
                ' this wait ends when one of them fires.
                Do While _connecting : Application.DoEvents() : Loop
                ' Success is judged by ClientSocket.Connected, not by which handler fired. When
                ' the socket is not connected, the proxy is still returned but is not stored, so
                ' GetSocketKeys gives Nothing for it.
                If socketClient IsNot Nothing AndAlso socketClient.ClientSocket.Connected Then
                    ' _keysInfo belongs to this socket here because the _busy guard lets only one
                    ' connect run at a time.
                    Dim socketInfo As New TCPSocketInfo(socketClient, _keysInfo)
                    _socketsDictionary.Add(CreateSocket, socketInfo)
                    Broadcaster.onLogCorrespondence("Service", "Socket created: " & CreateSocket.ServerVersionInfo)
                End If
            Catch ex As Exception
                ' Dictionary.Add throws on a duplicate key; that error, like one from Connect, is
                ' logged here and the proxy is still returned.
                Broadcaster.onLogCorrespondence("Service", "Error creating socket: " & ex.Message)
            End Try
        Catch ex As Exception
        End Try
        _busy = False
    End Function

    ''' <summary>
    ''' Removes itself so it fires at most once per client. The keys are stored before _connecting
    ''' is cleared, so the waiting loop in CreateSocket reads this connect's keys.
    ''' </summary>
    Private Shared Sub client_ClientConnected(sender As QSSTCPClient, socketKeys As GlobalObjects.TCPSocketKeys)
        RemoveHandler sender.ClientConnected, AddressOf client_ClientConnected
        _keysInfo = socketKeys
        _connecting = False
    End Sub


    ''' <summary>
    ''' After removal, GetSocketKeys returns Nothing for this proxy. Errors during cleanup are
    ''' ignored.
    ''' </summary>
    Private Shared Sub clientProxy_ClientDisconnected(sender As QSSTCPClientProxy, msg As String)
        Try
            RemoveHandler sender.ClientDisconnected, AddressOf clientProxy_ClientDisconnected
            _socketsDictionary.Remove(sender)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Detaches both connect-phase handlers and releases the wait in CreateSocket. _keysInfo keeps
    ''' whatever value it had before.
    ''' </summary>
    Private Shared Sub client_ClientSocketError(sender As QSSTCPClient, info As Exception)
        RemoveHandler sender.ClientConnected, AddressOf client_ClientConnected
        RemoveHandler sender.ClientSocketError, AddressOf client_ClientSocketError
        _connecting = False
    End Sub

    ''' <summary>
    ''' Nothing is returned for a proxy that never connected or has since disconnected.
    ''' </summary>
    Shared Function GetSocketKeys(sender As LorroZo.Sockets.QSSTCPClientProxy) As GlobalObjects.TCPSocketKeys
        If _socketsDictionary.ContainsKey(sender) Then
            Return _socketsDictionary.Item(sender).KeysAndSentinels
        Else
            Return Nothing
        End If
    End Function
#End Region
#Region "GLOBAL SOCKET SERVICE INFO"

    Shared ReadOnly Property GlobalSocketInfoReceived As Boolean
        Get
            Return _globalSocketInfoReceived
        End Get
    End Property

    Shared Property GlobalSocketInfo As IAttachService.GlobalSocketInfo
        Get
            Return _globalSocketInfo
        End Get
        Set(value As IAttachService.GlobalSocketInfo)
            ' Setting any value, even one whose tables are Nothing, marks the info as received;
            ' nothing here clears the flag again.
            _globalSocketInfo = value : _globalSocketInfoReceived = True
        End Set
    End Property
    Private Shared _globalSocketInfo As IAttachService.GlobalSocketInfo
    Private Shared _globalSocketInfoReceived As Boolean = False
#End Region
End Class
Friend Class UserSecurityManager
    ''' <summary>
    ''' Returns at most the first 60 characters of the value from the first entry whose key matches.
    ''' It returns an empty string for a blank key, before the info is received, or when the lookup
    ''' throws, for example on a Nothing table.
    ''' </summary>
    Friend Shared Function GetUsersec(usersecKey As String) As String
        GetUsersec = String.Empty
        If String.IsNullOrWhiteSpace(usersecKey) Then Return GetUsersec
        If Not SocketManager.GlobalSocketInfoReceived Then Return GetUsersec
        Try
            GetUsersec = Mid(New List(Of IAttachService.UsersecInfo)(SocketManager.GlobalSocketInfo.UsersecInfoTable).FirstOrDefault(Function(i) i.UsersecKey = usersecKey).UsersecVal, 1, 60)
        Catch ex As Exception
        End Try
    End Function

    Public Class USERSEC_ATCHSU

        Private Const holdID As String = "ATCHSU"
        Private Shared holdBuffer As String = Nothing
        Private Shared holdSuperUser As Boolean = False

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Runs once, on first use of the class, so the flag reflects the info available at that
        ''' moment. On Error Resume Next lets an error skip to the next statement.
        ''' </summary>
        Shared Sub New()
            On Error Resume Next
            holdBuffer = GetUsersec(holdID).PadRight(60, " ")
            FromString(holdBuffer)
        End Sub

        Private Shared Sub FromString(str As String)
            If Not String.IsNullOrEmpty(Trim$(str)) Then
                Try
                    ' ToUpper makes the test case-insensitive, so a value starting with "y" also
                    ' sets the flag. Any other first character leaves it as it was, False at
                    ' start.
                    If Mid$(str, 1, 1).ToUpper = "Y" Then holdSuperUser = True
                Catch ex As Exception
                End Try
            End If
        End Sub

        ''' <summary>Gets or sets a value indicating whether this instance has super user classification.</summary>
        Public Shared Property SuperUser As Boolean
            Get
                Return holdSuperUser
            End Get
            Set(value As Boolean)
                ' A value set here replaces the loaded one for the rest of the process.
                holdSuperUser = value
            End Set
        End Property
    End Class
    Public Class USERSEC_CHGDIS
        Private Const holdID0 As String = "CHGDIS0"
        Private Const holdID1 As String = "CHGDIS1"
        Private Shared holdBuffer As String = Nothing
        Private Shared holdAccess As String = ""

        Private Sub New()
        End Sub

        Shared Sub New()
            ' Padding comes first because the Mid$ statement only replaces existing characters and
            ' never lengthens the string.
            holdAccess = holdAccess.PadRight(99, " ")
            holdBuffer = GetUsersec(holdID0).PadRight(60, " ")
            ' Positions 1–50 come from CHGDIS0 and 51–99 from the first 49 characters of CHGDIS1,
            ' so district 51 maps to the first character of CHGDIS1.
            Mid$(holdAccess, 1, 50) = Mid$(holdBuffer, 1, 50)
            holdBuffer = GetUsersec(holdID1).PadRight(60, " ")
            Mid$(holdAccess, 51, 49) = Mid$(holdBuffer, 1, 49)
            Try
                ' Forces the user's own district to "Y" whatever the loaded data says; if this
                ' assignment fails, the error is ignored.
                Mid$(holdAccess, CInt(UserDiNo), 1) = "Y"
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Holds the padded CHGDIS1 value, because that was the last value loaded into the buffer.
        ''' </summary>
        Public Shared Property Buffer As String
            Get
                Return holdBuffer
            End Get
            Private Set(value As String)
                holdBuffer = value
            End Set
        End Property
        Public Shared ReadOnly Property HasAccess(District As Integer) As Boolean
            Get
                Try
                    ' The test is case-sensitive, unlike ATCHSU. A district above 99 gives an
                    ' empty Mid$ result and so False, and a district below 1 makes Mid$ throw,
                    ' which the Catch also turns into False.
                    If Mid$(holdAccess, District, 1) = "Y" Then Return True Else Return False
                Catch ex As Exception
                    Return False
                End Try
            End Get
        End Property
    End Class
End Class
