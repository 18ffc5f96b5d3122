Option Explicit On

Imports System.ComponentModel
Imports System.ServiceModel
Imports System.Text
Imports System.Threading
Imports TELTANORNetDatabases
Imports LorroZo.TELTANORNetBase
Imports LorroZo.Sockets

''' <summary>
''' One instance of this class serves every client because of InstanceContextMode.Single, so even
''' its instance fields, such as the socket callback sink and the background worker, are shared by
''' all callers. Reentrant concurrency lets calls re-enter this instance while it makes outgoing
''' callbacks. AddressFilterMode.Any accepts messages whatever their To address. The shared
''' dictionaries below are each guarded by their own lock object, and client identity everywhere is
''' the GUID string that Connect hands out.
''' </summary>
<ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single, ConcurrencyMode:=ConcurrencyMode.Reentrant, AddressFilterMode:=AddressFilterMode.Any)>
Public Class AttachService

    Implements IAttachService

#Region "CONSTANTS"

    ''' <summary>
    ''' Upper bound applied in ThreadSafeLogFirstCall after trimming. A 55-character name is cut to
    ''' its first 40 characters, and those 40 become the registered name.
    ''' </summary>
    Public Const MAX_APPNAME_LEN As Integer = 40
    ''' <summary>
    ''' Upper bound applied in SendMessageToApp. A 45-character message is stored and delivered as
    ''' its first 30 characters.
    ''' </summary>
    Public Const MAX_APPMSG_LEN As Integer = 30

    ''' <summary>
    ''' Used both as the log sender that yields a "&lt;Service&gt; - " prefix and as a target token.
    ''' Because it is not a client GUID, TriggerMsgCallback sends messages for it to every
    ''' subscribed client.
    ''' </summary>
    Public Const STR_SERVICE As String = "Service"
    ''' <summary>
    ''' The only other sender name that ThreadSafeLogCorrespondence accepts without an active-client
    ''' lookup.
    ''' </summary>
    Public Const STR_SERVICEHOST As String = "ServiceHost"

    ''' <summary>
    ''' The log worker sleeps this long on each pass. With zero, Thread.Sleep only yields the rest
    ''' of the time slice.
    ''' </summary>
    Public Const THREAD_SLEEP_INTERVAL As Integer = 0

    Public Const CURRENT_VERSION As String = "2.0.0.0"

#End Region

#Region "NESTED CLASS - MESSAGELOG"

    ''' <summary>
    ''' One message sent between two connected apps. It is stored in clientMessages under its MsgID
    ''' and read back by GetMessagesForApp, which matches on toGUID.
    ''' </summary>
    Private Class MessageLog

        Private _msgID As Guid

        Public Property MsgID As Guid
            Get
                Return _msgID
            End Get
            Private Set(value As Guid)
                _msgID = value
            End Set
        End Property

        Public Sub New()
            ' The id is fixed at construction, and the setter is private, so the key used in
            ' clientMessages cannot change afterwards.
            MsgID = Guid.NewGuid()
        End Sub

        Public Property fromGUID As Guid
        Public Property toGUID As Guid
        Public Property fromName As String
        Public Property toName As String
        Public Property Msg As String
        Public Property TimeStamp As Date

    End Class

#End Region

#Region "MEMBER VARIABLES AND OBJECTS"

    'Service-related memvars
    Private Shared logList As New List(Of String)()
    ''' <summary>
    ''' Registry of connected apps, mapping the GUID issued at connect time to the app name.
    ''' IsValidToken, GetAppNameFromTokenInt and ThreadSafeLogCorrespondence all read it under
    ''' _clientListLock.
    ''' </summary>
    Private Shared activeClients As New Dictionary(Of System.Guid, String)()
    ''' <summary>
    ''' Every app-to-app message, keyed by MsgID. Entries are only added here, so GetMessagesForApp
    ''' returns the same messages again on later calls.
    ''' </summary>
    Private Shared clientMessages As New Dictionary(Of System.Guid, MessageLog)()
    Private Shared usedAppNames As New List(Of String)()

    ''' <summary>
    ''' True while a log worker thread is draining _messageQueue. It is read and reset under the
    ''' queue's lock, so that at most one worker is started per drain cycle.
    ''' </summary>
    Private Shared _processorOn As Boolean = False
    Private _stopListeningToSocketData As Boolean = False
    Private Shared _processorThread As System.Threading.Thread

    'Receive buffer properties that maintain the thread in which a dedicated buffer processor resides
    Private _receiveBufferProcessorThread As Thread
    ''' <summary>
    ''' Its DoWork handler runs on a thread-pool thread whenever RunWorkerAsync is called on it.
    ''' </summary>
    Private WithEvents worker As New BackgroundWorker

#End Region

#Region "PROPERTIES"

    'Communcation callback dictionary and propeties
    Private Shared ReadOnly CallbackChannels As New Dictionary(Of String, IAttachService.IClientMessageCallback)()
    ''' <summary>
    ''' Passed to every SocketManager.CreateSocket call, so connect and data events from all sockets
    ''' arrive at the handlers at the end of this class. WithEvents is what wires those Handles
    ''' clauses.
    ''' </summary>
    Private WithEvents SocketCallbackSink As New SocketManager.GlobalSocketCallbackRecepient

    'Dictionary that maps an application name to a socket connection
    Private Shared ReadOnly AppTokenSocketHandleMap As New Dictionary(Of String, QSSTCPClientProxy)()
    ''' <summary>
    ''' Maps a WCF session id to the client token, so that Channel_Faulted can find which app to
    ''' disconnect when a channel dies. It is filled in ThreadSafeConnect.
    ''' </summary>
    Private Shared SessionIDAppTokenMap As New Dictionary(Of String, String)()

    'Synchronixation object and member variable used when queuing internal messages to post to the log
    Private Shared _messageQueue As New Queue(Of String)
    ''' <summary>
    ''' Serializes the attachment calls that launch external processes or open forms, so only one
    ''' launch runs at a time.
    ''' </summary>
    Private Shared _attachmentLock As New Object()

    Private Shared _socketInfoSetLock As New Object()
    Private Shared _clientMessagesLock As New Object()
    Private Shared _logListLock As New Object()
    Private Shared _createSocketLock As New Object()
    Private Shared _channelLock As New Object()
    Private Shared _sessionIDMapLock As New Object()
    ''' <summary>
    ''' Taken first inside ThreadSafeLogCorrespondence, before _clientListLock and then the queue's
    ''' lock. Callers that hold _clientListLock release it before logging, which keeps that order.
    ''' </summary>
    Private Shared _correspondenceLock As New Object()
    Private Shared _clientListLock As New Object()
    Private Shared _connectLock As New Object()
    Private Shared _disconnectLock As New Object()
    ''' <summary>
    ''' Guards AppTokenSocketHandleMap. UnSubscribeFromServiceCallbacks takes _channelLock while
    ''' holding it.
    ''' </summary>
    Private Shared _unsubscribeLock As New Object()

#End Region

#Region "PROTECTED. THREAD-SAFE METHODS"

    ''' <summary>
    ''' Pushes a message to th einternal message queue which is processed sequentially using one thread.
    ''' Used to log various internal service events which can be logged or printed to the Event log
    ''' </summary>
    ''' <param name="msg"></param>
    ''' <remarks></remarks>
    Private Shared Sub PushToMessageQueue(ByVal msg As String)
        ' Every failure is swallowed, so logging can never throw into a service call.
        Try
            ' Blank or whitespace entries are dropped before they reach the queue.
            If (String.IsNullOrWhiteSpace(msg)) Then
                Exit Sub
            End If

            Static verifier As Boolean = False

            ' The queue's lock makes the push and the worker's last look at the queue one step each,
            ' so a message pushed while the worker stops starts a new one.
            SyncLock _messageQueue
                _messageQueue.Enqueue(msg)

                If (Not (_processorOn)) Then
                    StartProcessingMessages()
                End If
            End SyncLock
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Callers must hold the queue's lock. The flag is set before the thread starts, so a second
    ''' push cannot start a second worker. The thread is a background thread, so it does not keep
    ''' the process alive.
    ''' </summary>
    Private Shared Sub StartProcessingMessages()
        _processorOn = True
        _processorThread = New System.Threading.Thread(AddressOf ProcessMessageQueue)
        _processorThread.IsBackground = True

        _processorThread.Start()
    End Sub

    ''' <summary>
    ''' Drains the queue one message at a time. Each message is appended to logList, written through
    ''' modGlobal.AddToLog, and raised to Broadcaster listeners as coming from the service. The loop
    ''' ends once a check under the lock finds the queue empty.
    ''' </summary>
    Private Shared Sub ProcessMessageQueue()
        Try
            Dim msg As String = String.Empty
            Dim st As Integer = AttachService.THREAD_SLEEP_INTERVAL

            While (_processorOn)
                Thread.Sleep(st)

                ' The count is read outside the lock, but only this one worker dequeues, so the
                ' queue cannot be emptied between the check and the Dequeue.
                While (_messageQueue.Count > 0)
                    SyncLock _messageQueue
                        msg = _messageQueue.Dequeue()
                    End SyncLock

                    SyncLock _logListLock
                        logList.Add(msg)
                    End SyncLock

                    modGlobal.AddToLog(msg)

                    Broadcaster.onLogCorrespondence(AttachService.STR_SERVICE, msg)
                End While

                SyncLock _messageQueue
                    ' Clearing the flag inside the same lock that PushToMessageQueue uses means a
                    ' push either lands before this check, and is drained, or sees false and
                    ' starts a new worker.
                    _processorOn = (_messageQueue.Count > 0)
                End SyncLock
            End While

        Catch ex As Exception
            ' A worker that ends here is no longer running: the next push starts another.
            _processorOn = False

        End Try


    End Sub

    Private Sub worker_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs) Handles worker.DoWork
        ' Shows the main form from the worker's thread-pool thread.
        Entrypoint._mainForm.Show()
    End Sub


    ''' <summary>
    ''' Only logs. The actual cleanup happens on Closed, which Connect routes to Channel_Faulted.
    ''' </summary>
    Private Sub Channel_Closing(ByVal sender As Object, ByVal e As EventArgs)
        On Error Resume Next

        Dim msg As String = "Closing communication channel."

        ThreadSafeLogCorrespondence(AttachService.STR_SERVICE, msg)
    End Sub

    ''' <summary>
    ''' Handles both Faulted and Closed for channels that went through Connect. Errors are ignored,
    ''' so a sender that is not an IContextChannel simply does nothing.
    ''' </summary>
    Private Sub Channel_Faulted(ByVal sender As Object, ByVal e As EventArgs)
        On Error Resume Next

        ThreadSafeLogCorrespondence(AttachService.STR_SERVICE, "Communication channel closed")

        Dim channel As IContextChannel = CType(sender, IContextChannel)
        Dim appToken As String = String.Empty

        ' The token is looked up before the map entry is removed, because the removal would
        ' otherwise leave nothing to find.
        If (SessionIDAppTokenMap.ContainsKey(channel.SessionId)) Then
            appToken = SessionIDAppTokenMap.Item(channel.SessionId)
        End If

        'Remove the session-id entry from the AppCallback map
        ThreadSafeRemoveSessionIDAppTokenMapEntry(channel.SessionId)

        If (Not (String.IsNullOrEmpty(appToken))) Then
            ' LockedDisconnect skips a token equal to the one it handled last. A Closed event that
            ' follows an explicit Disconnect for the same app therefore does not repeat the work.
            Me.Disconnect(appToken)
        End If

    End Sub


#End Region

#Region "PROTECTED. ATTACH SERVICE. THREAD-SAFE METHODS"

    Public Function GetCurrentVersion() As String Implements IAttachService.GetCurrentVersion
        Return CURRENT_VERSION
    End Function

    ''' <summary>
    ''' Disconnects the client socket, the client's callback channel, and removes the client's app name/guid from activeClients
    ''' </summary>
    ''' <param name="appToken"></param>
    ''' <remarks></remarks>
    Public Sub Disconnect(appToken As String) Implements IAttachService.Disconnect
        LockedDisconnect(appToken)
    End Sub

    ''' <summary>
    ''' The callback mechanism. Each app can have multiple socket connections but only one callback channel
    ''' </summary>
    ''' <param name="appToken"></param>
    ''' <param name="packet"></param>
    Public Sub TriggerSocketcallback(appToken As String, packet As String) Implements IAttachService.TriggerSocketcallback
        ' If the token has its own channel, the packet goes to it as socket data. Otherwise the
        ' packet is sent as a plain message to every subscribed client. With no subscribers it
        ' goes nowhere, but it is still logged.
        SyncLock _channelLock
            If (CallbackChannels.ContainsKey(appToken) = False) Then
                If (CallbackChannels.Count > 0) Then
                    For Each pair As KeyValuePair(Of String, IAttachService.IClientMessageCallback) In CallbackChannels
                        pair.Value.SendMessageToClient(packet)
                    Next
                End If
            Else
                CallbackChannels.Item(appToken).SocketDataReceived(appToken, packet)
            End If
        End SyncLock

        ThreadSafeLogCorrespondence(appToken, "Datapacket received")
    End Sub

    ''' <summary>
    ''' Registers the caller's duplex callback channel under the token. A token can subscribe only
    ''' once, and later calls do nothing. The channel comes from OperationContext.Current, so this
    ''' must be called over the client's duplex session.
    ''' </summary>
    Public Sub SubscribeClient(appToken As String) Implements IAttachService.SubscribeClient
        On Error Resume Next

        Dim appName As String
        Dim logmsg As String = String.Empty
        Dim g As Guid

        SyncLock _channelLock
            If (CallbackChannels.ContainsKey(appToken) = False) Then
                Dim channel As IAttachService.IClientMessageCallback = OperationContext.Current.GetCallbackChannel(Of IAttachService.IClientMessageCallback)()

                ' The greeting and the log text are produced only for a token that is an active
                ' client. For any other token the channel is still stored, but the empty log text
                ' means nothing is queued.
                If (Guid.TryParse(appToken, g)) Then
                    SyncLock _clientListLock
                        If (activeClients.ContainsKey(g)) Then appName = activeClients.Item(g)
                    End SyncLock

                    If (Not (String.IsNullOrEmpty(appName))) Then
                        logmsg = appName & " -  subscribed on callback channel"

                        channel.SendMessageToClient("Hi " & appName & "!")

                    End If
                End If

                ' This takes _channelLock again on the same thread. Monitor locks are reentrant,
                ' so this does not block.
                ThreadSafeAddCallbackChannel(appToken, channel)
                ThreadSafeLogCorrespondence(appToken, logmsg)
            End If
        End SyncLock
    End Sub

    Public Sub TestPing(appToken As String) Implements IAttachService.TestPing
        On Error Resume Next

        ThreadSafeLogCorrespondence(appToken, "Pinged")
        ' Echoes back over the caller's own callback channel if it has one. A valid token that has
        ' not subscribed gets nothing.
        TriggerMsgCallback(appToken, "Ping back from server")
    End Sub

    Public Sub CreateSocket(appToken As String, serverType As IAttachService.ServerType, serverName As IAttachService.ServerNames, Optional msg As String = "") Implements IAttachService.CreateSocket
        On Error Resume Next

        ' Errors are ignored, so a socket that fails to resolve or connect gives the caller no
        ' signal. Whether it exists afterwards shows only in AppTokenSocketHandleMap.
        ThreadSafeCreateSocket(serverType, serverName, SocketCallbackSink, appToken, msg)
    End Sub

    ''' <summary>
    ''' Returns Nothing for an unknown token. Otherwise it returns the shared service log followed
    ''' by the messages addressed to this app.
    ''' </summary>
    Public Function GetLogs(appToken As String) As String() Implements IAttachService.GetLogs

        Dim arr1 As String()
        Dim arr2 As String()
        Dim ret As String() = Nothing

        Try
            If (IsValidToken(appToken)) Then
                SyncLock _logListLock
                    arr1 = logList.ToArray()
                End SyncLock
                arr2 = GetMessagesForApp(appToken)

                Dim total As Integer = arr1.Length
                Dim subtotal As Integer = 0

                If (Not (arr2 Is Nothing)) Then
                    subtotal = arr2.Length
                End If

                ' For example, 3 log lines and 2 messages give a 5-slot array: the logs fill 0 to
                ' 2 and the messages fill 3 and 4. With no logs and no messages, ReDim ret(-1)
                ' yields an empty array rather than Nothing.
                ReDim ret(total + subtotal - 1)

                'Copy logs and app-specific messages into single array
                Array.Copy(arr1, ret, arr1.Length)

                If (subtotal > 0) Then
                    Array.ConstrainedCopy(arr2, 0, ret, total, subtotal)
                End If

                ThreadSafeLogCorrespondence(appToken, "Requested logs")
            End If

        Catch ex As Exception

        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Clears the shared log for every client, not just the caller. The caller's own "Cleared logs"
    ''' entry passes through the asynchronous queue, so it may land before or after the clear.
    ''' </summary>
    Public Sub ClearLogs(appToken As String) Implements IAttachService.ClearLogs
        If (IsValidToken(appToken)) Then
            ThreadSafeLogCorrespondence(appToken, "Cleared logs")

            TriggerMsgCallback(appToken, GetAppNameFromToken(appToken) & " cleared logs")
            ThreadSafeClearLogs()
        End If
    End Sub

    ''' <summary>
    ''' The message is queued in the log only when the token is an active client, because
    ''' ThreadSafeLogCorrespondence drops unknown senders. The callback still goes out. An unknown
    ''' token makes TriggerMsgCallback broadcast, prefixed with the token text itself.
    ''' </summary>
    Public Sub LogApplicationMessage(appToken As String, msg As String) Implements IAttachService.LogApplicationMessage
        ThreadSafeLogCorrespondence(appToken, msg)

        Dim appName As String = GetAppNameFromToken(appToken)

        TriggerMsgCallback(appToken, appName & ": " & msg)
    End Sub

    ''' <summary>
    ''' Scans every stored message and keeps those whose toGUID matches, formatted as "sender name:
    ''' text". Returns Nothing when there are none, and the messages are kept after reading.
    ''' </summary>
    Public Function GetMessagesForApp(appToken As String) As String() Implements IAttachService.GetMessagesForApp
        If (Not (IsValidToken(appToken))) Then
            Return Nothing
        End If

        Dim arr As String() = Nothing
        Dim appID As Guid = AppTokenToGUID(appToken)

        If (clientMessages.Count > 0) Then
            Dim lst As New List(Of String)

            For Each pair As KeyValuePair(Of Guid, MessageLog) In clientMessages
                If (pair.Value.toGUID = appID) Then
                    lst.Add(pair.Value.fromName & ": " & pair.Value.Msg)
                End If
            Next

            If (lst.Count > 0) Then
                arr = lst.ToArray()
            End If
        End If

        ThreadSafeLogCorrespondence(appToken, "Requested application messages")

        Return arr
    End Function

    Public Function GetAppNameFromToken(appToken As String) As String Implements IAttachService.GetAppNameFromToken
        Return GetAppNameFromTokenInt(appToken)
    End Function

    ''' <summary>
    ''' Both tokens must be active clients and the text non-blank. Otherwise nothing happens. The
    ''' stored copy, the recipient's callback and the sender's confirmation all carry the truncated
    ''' text.
    ''' </summary>
    Public Sub SendMessageToApp(appTokenFrom As String, appTokenTo As String, msg As String) Implements IAttachService.SendMessageToApp
        Dim logmsg As String = String.Empty

        If (IsValidToken(appTokenFrom) AndAlso IsValidToken(appTokenTo) AndAlso Not (String.IsNullOrWhiteSpace(msg))) Then
            If (msg.Length > MAX_APPMSG_LEN) Then
                msg = msg.Substring(0, MAX_APPMSG_LEN)
            End If

            Try
                Dim log As New MessageLog()
                log.fromGUID = AppTokenToGUID(appTokenFrom)
                log.toGUID = AppTokenToGUID(appTokenTo)
                log.fromName = GetAppNameFromToken(appTokenFrom)
                log.toName = GetAppNameFromToken(appTokenTo)
                log.Msg = msg
                log.TimeStamp = DateTime.Now

                logmsg = log.fromName & " to " & log.toName & ": " & msg

                ThreadSafeLogCorrespondence(STR_SERVICE, logmsg)
                ThreadSafeAddClientMessage(log.MsgID, log)

                ' The recipient gets "sender: text", and the sender gets a quoted confirmation
                ' naming the recipient. Each reaches only a client that has subscribed its
                ' callback channel.
                TriggerMsgCallback(appTokenTo, log.fromName & ": " & msg)
                TriggerMsgCallback(appTokenFrom, """" & msg & """ was sent to " & log.toName)
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns token GUID strings, not names, and Nothing when no client is connected. The caller's
    ''' token does not have to be valid, because it is used only for the log line.
    ''' </summary>
    Public Function GetActiveClients(appToken As String) As String() Implements IAttachService.GetActiveClients
        Dim s As String() = Nothing

        Try
            SyncLock _clientListLock
                If (activeClients.Count > 0) Then
                    Dim lst As New List(Of String)

                    For Each pair As KeyValuePair(Of System.Guid, String) In activeClients
                        lst.Add(pair.Key.ToString)
                    Next

                    s = lst.ToArray()
                End If
            End SyncLock

        Catch ex As Exception

        End Try

        ThreadSafeLogCorrespondence(appToken, "Requested Active Client List")
        Return s
    End Function


#Region "SOCKET CONNECTION-SPECIFIC"

    ''' <summary>
    ''' Stores the settings for all later sockets. The confirmation goes to every subscribed client,
    ''' because STR_SERVICE is never a client token.
    ''' </summary>
    Public Sub SetGlobalSocketInfo(info As IAttachService.GlobalSocketInfo) Implements IAttachService.SetGlobalSocketInfo
        ThreadSafeSetSocketInfo(info)
        ThreadSafeLogCorrespondence(STR_SERVICE, "Socket Config received: " & info.ToString())
        TriggerMsgCallback(STR_SERVICE, "Socket Config received: " & info.ToString())
    End Sub

    Public Function GetGlobalSocketInfo(appToken As String) As IAttachService.GlobalSocketInfo Implements IAttachService.GetGlobalSocketInfo
        ThreadSafeLogCorrespondence(appToken, "Called GetGlobalSocketInfo()")
        Return SocketManager.GlobalSocketInfo
    End Function

    ''' <summary>
    ''' Handlers are removed before they are added, so repeated Connect calls on the same channel
    ''' leave one subscription each. Closed is routed to Channel_Faulted, so a normal close
    ''' disconnects the app just as a fault does.
    ''' </summary>
    Public Function Connect(ByVal appName As String) As String Implements IAttachService.Connect
        'Setup the channel faulted event handler
        On Error Resume Next

        RemoveHandler OperationContext.Current.Channel.Faulted, AddressOf Channel_Faulted
        RemoveHandler OperationContext.Current.Channel.Closing, AddressOf Channel_Closing
        RemoveHandler OperationContext.Current.Channel.Closed, AddressOf Channel_Faulted

        AddHandler OperationContext.Current.Channel.Faulted, AddressOf Channel_Faulted
        AddHandler OperationContext.Current.Channel.Closing, AddressOf Channel_Closing
        AddHandler OperationContext.Current.Channel.Closed, AddressOf Channel_Faulted

        ' Returns a GUID token for a new or already-active app, or an empty string when the name
        ' is blank or cannot be accepted.
        Return ThreadSafeConnect(appName)
    End Function

#End Region


    ''' <summary>
    ''' Forwards the key to UserSecurityManager. The key is also written into the shared log.
    ''' </summary>
    Public Function GetUsersec(appToken As String, usersecKey As String) As String Implements IAttachService.GetUsersec
        ThreadSafeLogCorrespondence(appToken, "Called GetUsersec(" & usersecKey & ")")

        Return UserSecurityManager.GetUsersec(usersecKey)
    End Function
#End Region

#Region "PROTECTED. ATTACH SERVICE UNSAFE INTERNAL METHODS"


#Region "SOCKET COMMANDS"

    ''' <summary>
    ''' Returns one path field of the socket settings last stored by SetGlobalSocketInfo.
    ''' </summary>
    Public Function GetTELTANORPathDataQCCUser(appToken As String) As String Implements IAttachService.GetTELTANORPathDataQCCUser
        ThreadSafeLogCorrespondence(appToken, "Called GetTELTANORPathDataQCCUser()")
        Return SocketManager.GlobalSocketInfo.TELTANORPathDataQCCUser
    End Function


    ''' <summary>
    ''' Unsafe call to GetAttachment INT method. This code should be contained in GetAttachmentINT but
    ''' because I'm doing a "promote to unsafe method" push, I'll route all threaded calls to 
    ''' the unsafe method from here  to minimize stitching at this time.
    ''' </summary>
    ''' <param name="appTokenFrom"></param>
    ''' <param name="AppID"></param>
    ''' <param name="DocType"></param>
    ''' <param name="key"></param>
    ''' <param name="dist"></param>
    ''' <param name="FY"></param>
    Public Sub GetAttachment(appTokenFrom As String, AppID As IAttachService.AttachmentAppID, DocType As IAttachService.AttachmentDocType, key As String, dist As String, FY As String) Implements IAttachService.GetAttachment
        GetAttachmentINT(appTokenFrom, AppID, DocType, key, dist, FY)
    End Sub

    ''' <summary>
    ''' Unsafe call to GetAttachmentsList INT method. This code should be contained in GetAttachmentsListINT but
    ''' because I'm doing a "promote to unsafe method" push, I'll route all threaded calls to 
    ''' the unsafe method from here  to minimize stitching at this time.
    ''' </summary>
    ''' <param name="appTokenFrom"></param>
    ''' <param name="appID"></param>
    ''' <param name="docType"></param>
    ''' <param name="key"></param>
    ''' <param name="dist"></param>
    ''' <param name="FY"></param>
    ''' <returns></returns>
    Public Function GetAttachmentsList(appTokenFrom As String, appID As IAttachService.AttachmentAppID, docType As IAttachService.AttachmentDocType, key As String, dist As String, FY As String) As AttachmentObjects.AttachmentLookupData Implements IAttachService.GetAttachmentsList
        Return AttachService.GetAttachmentsListINT(appTokenFrom, appID, docType, key, dist, FY)
    End Function

    ''' <summary>
    ''' Counts the rows in the first table of the lookup result. It is 0 when the lookup returned
    ''' nothing, reported no files, or threw while being read.
    ''' </summary>
    Public Function GetAttachmentsCount(appTokenFrom As String, appID As IAttachService.AttachmentAppID, docType As IAttachService.AttachmentDocType, key As String, dist As String, FY As String) As Integer Implements IAttachService.GetAttachmentsCount
        Dim ret As Integer = 0
        Dim holdAttachmentData As AttachmentObjects.AttachmentLookupData

        holdAttachmentData = AttachService.GetAttachmentsListINT(appTokenFrom, appID, docType, key, dist, FY)

        Try
            If holdAttachmentData IsNot Nothing Then
                If (holdAttachmentData.HasFiles) Then
                    ret = holdAttachmentData.Attachment_DataSet.Tables(0).Rows.Count
                End If
            End If
        Catch ex As Exception

        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Unsafe call to DisplayAttachment INT method. This code should be contained in DisplayAttachmentINT but
    ''' because I'm doing a "promote to unsafe method" push, I'll route all threaded calls to 
    ''' the unsafe method from here  to minimize stitching at this time.
    ''' </summary>
    ''' <param name="appTokenFrom"></param>
    ''' <param name="appID"></param>
    ''' <param name="docType"></param>
    ''' <param name="key"></param>
    ''' <param name="dist"></param>
    ''' <param name="FY"></param>
    Public Sub DisplayAttachment(appTokenFrom As String, appID As IAttachService.AttachmentAppID, docType As IAttachService.AttachmentDocType, key As String, dist As String, FY As String, attachmentIdx As Integer) Implements IAttachService.DisplayAttachment
        DisplayAttachmentINT(appTokenFrom, appID, docType, key, dist, FY, attachmentIdx)
    End Sub

    ''' <summary>
    ''' Each command wrapper below passes the same fixed app, module and task values and a fixed set
    ''' of code strings, then forwards the data object. If the command throws, the object passed in
    ''' is returned unchanged, because the assignment never happened.
    ''' </summary>
    Public Function SendLookupCommand(holdAttachLookupData As AttachmentObjects.AttachmentLookupData) As AttachmentObjects.AttachmentLookupData Implements IAttachService.SendLookupCommand
        Try
            Dim holdMsg As String = holdAttachLookupData.ToString
            holdAttachLookupData = AttachmentCommands.SendLookupCommand(AttachmentCommands.ServerApps.QQCC, AttachmentCommands.ServerModules.QCC, AttachmentCommands.ServerTasks.XDS, "20", "01", "00", holdMsg, holdAttachLookupData)
        Catch ex As Exception

        End Try

        Return holdAttachLookupData
    End Function

    Public Function RetrieveFileCommand(holdAttachRetrieveFileData As AttachmentObjects.AttachmentsRetrieveFileData) As AttachmentObjects.AttachmentsRetrieveFileData Implements IAttachService.RetrieveFileCommand
        Try
            holdAttachRetrieveFileData = AttachmentCommands.RetrieveFileCommand(AttachmentCommands.ServerApps.QQCC, AttachmentCommands.ServerModules.QCC, AttachmentCommands.ServerTasks.XDS, "20", "02", "00", holdAttachRetrieveFileData)
        Catch ex As Exception

        End Try

        Return holdAttachRetrieveFileData
    End Function

    Public Function UpdateFileCommand(holdUploadFileData As AttachmentObjects.AttachmentsUploadFileData) As AttachmentObjects.AttachmentsUploadFileData Implements IAttachService.UpdateFileCommand
        Try
            holdUploadFileData = AttachmentCommands.UpdateFileCommand(AttachmentCommands.ServerApps.QQCC, AttachmentCommands.ServerModules.QCC, AttachmentCommands.ServerTasks.XDS, "20", "03", "00", holdUploadFileData)
        Catch ex As Exception

        End Try

        Return holdUploadFileData
    End Function


#End Region

    Public Sub GetAttachmentSuperUser(appToken As String) Implements IAttachService.GetAttachmentSuperUser
        Dim locked As Boolean = False

        Try
            Monitor.Enter(_attachmentLock, locked)
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Catch ex As Exception

        Finally
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            If (locked) Then
                Monitor.Exit(_attachmentLock)
            End If
        End Try

        ThreadSafeLogCorrespondence(appToken, "Called GetAttachmentSuperUser()")
    End Sub

    ''' <summary>
    ''' Same pattern as the other command wrappers. Only the fixed code strings differ.
    ''' </summary>
    Public Function DeleteFileCommand(holdDeleteFileData As AttachmentObjects.AttachmentsDeleteFileData) As AttachmentObjects.AttachmentsDeleteFileData Implements IAttachService.DeleteFileCommand
        Try
            holdDeleteFileData = AttachmentCommands.DeleteFileCommand(AttachmentCommands.ServerApps.QQCC, AttachmentCommands.ServerModules.QCC, AttachmentCommands.ServerTasks.XDS, "20", "04", "00", holdDeleteFileData)
        Catch ex As Exception

        End Try

        Return holdDeleteFileData
    End Function
    Public Function UpdateURLCommand(holdUpdateURLData As AttachmentObjects.AttachmentsUpdateURLData) As AttachmentObjects.AttachmentsUpdateURLData Implements IAttachService.UpdateURLCommand
        Try
            holdUpdateURLData = AttachmentCommands.UpdateURLCommand(AttachmentCommands.ServerApps.QQCC, AttachmentCommands.ServerModules.QCC, AttachmentCommands.ServerTasks.XDS, "20", "05", "00", holdUpdateURLData)
        Catch ex As Exception

        End Try

        Return holdUpdateURLData
    End Function
    Public Function UpdateDescCommand(holdUpdateDescData As AttachmentObjects.AttachmentsUpdateDescData) As AttachmentObjects.AttachmentsUpdateDescData Implements IAttachService.UpdateDescCommand
        Try
            holdUpdateDescData = AttachmentCommands.UpdateDescCommand(AttachmentCommands.ServerApps.QQCC, AttachmentCommands.ServerModules.QCC, AttachmentCommands.ServerTasks.XDS, "20", "06", "00", holdUpdateDescData)
        Catch ex As Exception

        End Try

        Return holdUpdateDescData
    End Function

#Region "MODGLOBAL"
    Public Function CurrentGLDSYSDistRecordName(ByVal Dist As String, ByVal Year As String) As String Implements IAttachService.CurrentGLDSYSDistRecordName
        Return modGlobal.CurrentGLDSYSDistRecordName(Dist, Year)
    End Function

    Public Function CurrentPerpayDistRecordName(ByVal Dist As String) As String Implements IAttachService.CurrentPerpayDistRecordName
        Return modGlobal.CurrentPerpayDistRecordName(Dist)
    End Function
#End Region

#Region "Cache Records"
    Public Sub RestoreMasterfileDataCache() Implements IAttachService.RestoreMasterfileDataCache
        MasterfileDataCache.RestoreCache()
    End Sub


    Public Sub StoreMasterfileDataCache() Implements IAttachService.StoreMasterfileDataCache
        MasterfileDataCache.StoreCache()
    End Sub

#End Region


    ''' <summary>
    ''' Echoes the input inside fixed text, with no dependence on service state.
    ''' </summary>
    Public Function TestWrapper(ByVal msg As String) As String Implements IAttachService.TestWrapper
        Return "Received: " & msg & ". Build: 3/15/2018"
    End Function

#End Region

#Region "INTERNAL ATTACHMENT METHODS"

    ''' <summary>
    ''' Shared twin of SendLookupCommand, so that the shared attachment helpers can run a lookup
    ''' without a service instance.
    ''' </summary>
    Friend Shared Function SendLookupCommandINT(holdAttachLookupData As AttachmentObjects.AttachmentLookupData) As AttachmentObjects.AttachmentLookupData
        Try
            Dim holdMsg As String = holdAttachLookupData.ToString
            holdAttachLookupData = AttachmentCommands.SendLookupCommand(AttachmentCommands.ServerApps.QQCC, AttachmentCommands.ServerModules.QCC, AttachmentCommands.ServerTasks.XDS, "20", "01", "00", holdMsg, holdAttachLookupData)
        Catch ex As Exception

        End Try

        Return holdAttachLookupData
    End Function

    ''' <summary>
    ''' Builds one dotted argument and starts the attachments manager executable without waiting for
    ''' it. Holding _attachmentLock means only one launch, from any client, runs at a time. The wait
    ''' cursor is shown only while the launch is being set up.
    ''' </summary>
    Friend Shared Sub GetAttachmentINT(appTokenFrom As String, AppID As IAttachService.AttachmentAppID, DocType As IAttachService.AttachmentDocType, key As String, dist As String, FY As String)
        Dim locked As Boolean = False

        Try
            Monitor.Enter(_attachmentLock, locked)
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            Dim appName As String = String.Empty

            Try
                ' If the token is not an active client, GetAppNameFromTokenInt returns the token
                ' text itself, so that text becomes the last field.
                appName = GetAppNameFromTokenInt(appTokenFrom)
            Catch ex As Exception

            End Try

            Try
                Dim sb As New StringBuilder()
                ' CStr on an enum yields its numeric value. For example, AppID 2, DocType 5, key
                ' "123", dist "01", FY "19" and app "App1" give "2.5.123.01.19.App1".
                sb.Append(CStr(AppID) & ".")
                sb.Append(CStr(DocType) & ".")
                sb.Append(key & ".")
                sb.Append(dist & ".")
                sb.Append(FY & ".")
                sb.Append(appName)

                ' This is quoted only when a field holds whitespace or a quote, so the whole
                ' string reaches the child process as one argument.
                Dim args As String = QuoteCommandLineArgument(sb.ToString())
                Dim cmd As String = String.Empty

                ' Under a debugger the executable is taken from a fixed folder. Otherwise the bare
                ' file name relies on the process's working directory and search path.
                If (Debugger.IsAttached) Then
                    cmd = "c:\teltanor\qsscontrolcenter\TELTANORNetAttachmentsManager.exe " & args
                Else
                    cmd = "TELTANORNetAttachmentsManager.exe " & args
                End If

                ' Passing False for Wait makes Shell return as soon as the process starts, so the
                ' lock is held only for the launch.
                Shell(cmd, AppWinStyle.NormalFocus, False, -1)
            Catch ex As Exception

            End Try

        Catch ex As Exception

        Finally
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            If (locked) Then
                Monitor.Exit(_attachmentLock)
            End If
        End Try

        ThreadSafeLogCorrespondence(appTokenFrom, "Called GetAttachment()")
    End Sub

    ''' <summary>
    ''' Builds a lookup request from the call's fields, converted to text by modGlobal, and runs it.
    ''' If that fails, the method returns an empty AttachmentLookupData rather than Nothing.
    ''' </summary>
    Friend Shared Function GetAttachmentsListINT(appTokenFrom As String, AppID As IAttachService.AttachmentAppID, DocType As IAttachService.AttachmentDocType, key As String, dist As String, FY As String) As AttachmentObjects.AttachmentLookupData
        Dim ret As New AttachmentObjects.AttachmentLookupData()
        Dim appName As String = String.Empty

        Try
            appName = GetAppNameFromTokenInt(appTokenFrom)
        Catch ex As Exception

        End Try

        Try
            ret = SendLookupCommandINT(New AttachmentObjects.AttachmentLookupData With {
                .District = dist,
                .AppID = modGlobal.GetAppIDString(AppID),
                .DBErrorMessage = String.Empty,
                .DocumentType = modGlobal.GetDocTypeString(DocType),
                .Year = modGlobal.getFullYear(FY),
                .Key = key})
        Catch ex As Exception

        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Same launch as GetAttachmentINT with the attachment index appended as a seventh field. For
    ''' example, index 3 adds ".3" after the app name.
    ''' </summary>
    Friend Shared Sub DisplayAttachmentINT(appTokenFrom As String, AppID As IAttachService.AttachmentAppID, DocType As IAttachService.AttachmentDocType, key As String, dist As String, FY As String, attachmentIndex As Integer)
        Dim locked As Boolean = False

        Try
            Monitor.Enter(_attachmentLock, locked)
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            Dim appName As String = String.Empty

            Try
                appName = GetAppNameFromTokenInt(appTokenFrom)
            Catch ex As Exception

            End Try

            Try
                Dim sb As New StringBuilder()
                sb.Append(CStr(AppID) & ".")
                sb.Append(CStr(DocType) & ".")
                sb.Append(key & ".")
                sb.Append(dist & ".")
                sb.Append(FY & ".")
                sb.Append(appName & ".")
                sb.Append(attachmentIndex.ToString())

                Dim args As String = QuoteCommandLineArgument(sb.ToString())
                Dim cmd As String = String.Empty

                If (Debugger.IsAttached) Then
                    cmd = "c:\teltanor\qsscontrolcenter\TELTANORNetAttachmentsManager.exe " & args
                Else
                    cmd = "TELTANORNetAttachmentsManager.exe " & args
                End If

                Shell(cmd, AppWinStyle.NormalFocus, False, -1)
            Catch ex As Exception

            End Try

        Catch ex As Exception

        Finally
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            If (locked) Then
                Monitor.Exit(_attachmentLock)
            End If
        End Try

        ThreadSafeLogCorrespondence(appTokenFrom, "Called GetAttachment()")
    End Sub

    ''' <summary>
    ''' Opens a new master-files form on every call, restores it if it is minimized, and brings it
    ''' to the front. Returns True only if all of that ran without an exception.
    ''' </summary>
    Friend Shared Function GetMasterfilesINT(appTokenFrom As String) As Boolean
        Dim ret As Boolean = False
        Dim locked As Boolean = False

        Try
            Monitor.Enter(_attachmentLock, locked)
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            Try
                Dim frm As New frmMasterFiles()

                If (Not (frm.Visible)) Then
                    frm.Show()
                End If

                If (frm.WindowState = System.Windows.Forms.FormWindowState.Minimized) Then
                    frm.WindowState = System.Windows.Forms.FormWindowState.Normal
                End If

                frm.Activate()
                frm = Nothing

                ret = True
            Catch ex As Exception

            End Try

        Catch ex As Exception

        Finally
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            If (locked) Then
                Monitor.Exit(_attachmentLock)
            End If
        End Try

        ThreadSafeLogCorrespondence(appTokenFrom, "Called GetAttachment()")

        Return ret
    End Function

    ''' <summary>
    ''' The sender argument is not used.
    ''' </summary>
    Friend Shared Sub DisconnectMF01SocketINT(sender As Object)
        AttachmentCommands.DisconnectMF01Socket()
    End Sub

    ''' <summary>
    ''' Returns the value as a single command-line argument, quoting it only when it contains whitespace or quotes.
    ''' </summary>
    Private Shared Function QuoteCommandLineArgument(arg As String) As String
        ' An empty or Nothing input becomes a pair of quotes, so it still counts as one, empty
        ' argument.
        If (String.IsNullOrEmpty(arg)) Then
            Return """"""
        End If

        Dim needsQuotes As Boolean = False

        For Each c As Char In arg
            If (Char.IsWhiteSpace(c) OrElse c = """"c) Then
                needsQuotes = True
                Exit For
            End If
        Next

        If (Not needsQuotes) Then
            Return arg
        End If

        Dim sb As New StringBuilder()
        Dim backslashes As Integer = 0

        sb.Append(""""c)

        ' Follows the usual Windows argument rules. Backslashes are counted and written out only
        ' when the next character is known. Before a quote they are doubled plus one, to escape
        ' that quote. For example, a\"b becomes "a\\\"b". Before any other character they are kept
        ' as they are.
        For Each c As Char In arg
            If (c = "\"c) Then
                backslashes += 1
            ElseIf (c = """"c) Then
                sb.Append("\"c, backslashes * 2 + 1)
                sb.Append(""""c)
                backslashes = 0
            Else
                sb.Append("\"c, backslashes)
                sb.Append(c)
                backslashes = 0
            End If
        Next

        ' Trailing backslashes are doubled so they do not escape the closing quote. For example,
        ' C:\x y\ becomes "C:\x y\\".
        sb.Append("\"c, backslashes * 2)
        sb.Append(""""c)

        Return sb.ToString()
    End Function

#End Region

#Region "PRIVATE. THREAD-SAFE HELPERS"

    ''' <summary>
    ''' Stores the settings in SocketManager, then copies them into the socket library's key set
    ''' and, as a subset, into TELTANORClass. An exception part-way is swallowed, and any
    ''' assignments already made stay in place.
    ''' </summary>
    Private Shared Sub ThreadSafeSetSocketInfo(info As IAttachService.GlobalSocketInfo)
        Dim locked As Boolean = False

        Monitor.Enter(_socketInfoSetLock, locked)
        Try
            SocketManager.GlobalSocketInfo = info

            LorroZo.Sockets.modGlobal.SetGlobalSocketInfo(New GlobalObjects.TCPSocketKeys With {
                .ConnectionWaitTime = info.ConnectionWaitTime,
                .EndSentinel = info.EndSentinel,
                .KeyIndex1 = info.KeyIndex1,
                .KeyIndex2 = info.KeyIndex2,
                .KeyString1 = info.KeyString1,
                .KeyString2 = info.KeyString2,
                .KeyVersion = info.KeyVersion,
                .NumKeys = info.NumKeys,
                .TELTANORMode = info.TELTANORMode,
                .SERVER_VERSION = info.SERVER_VERSION,
                .SERVER_VERSION_INFO = info.SERVER_VERSION_INFO,
                .SessionID = info.SessionID,
                .StartSentinel = info.StartSentinel,
                .KeepAliveTime = info.KeepAliveTime,
                .EnableLogging = info.EnableLogging,
                .ServerDataType = info.ServerDataType,
                .TELTANORPathDataRoot = info.TELTANORPathDataRoot,
                .TELTANORPathDataQCCUser = info.TELTANORPathDataQCCUser,
                .Username = info.Username,
                .ServerUsername = info.ServerUsername,
                .UserDiNo = info.UserDiNo,
                .UserYear = info.UserYear,
                .UserSite = info.UserSite})

            TELTANORClass.SetGlobalSocketInfo(New TELTANORClass.GlobalSocketInfo With {
                .SessionID = info.SessionID,
                .UserDiNo = info.UserDiNo,
                .UserYear = info.UserYear,
                .UserSite = info.UserSite,
                .SERVER_VERSION_INFO = info.SERVER_VERSION_INFO,
                .TELTANORMode = info.TELTANORMode,
                .ConnectionWaitTime = CInt(info.ConnectionWaitTime),
                .EnableLogging = info.EnableLogging,
                .ServerDataType = info.ServerDataType,
                .Username = info.Username,
                .ServerUsername = info.ServerUsername})
        Catch ex As Exception

        Finally
            If (locked) Then
                Monitor.Exit(_socketInfoSetLock)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' A duplicate id makes Add throw, and On Error Resume Next discards that message.
    ''' </summary>
    Private Shared Sub ThreadSafeAddClientMessage(id As Guid, log As MessageLog)
        On Error Resume Next

        SyncLock _clientMessagesLock
            clientMessages.Add(id, log)
        End SyncLock
    End Sub

    Private Shared Sub ThreadSafeClearLogs()
        On Error Resume Next

        SyncLock _logListLock
            logList.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Keys each socket as token.server.port, for example "&lt;token&gt;.host.4000". A second
    ''' request for the same key does nothing. A placeholder entry holds the key while the connect
    ''' runs, and _createSocketLock makes all socket creation sequential.
    ''' </summary>
    Private Shared Sub ThreadSafeCreateSocket(server As String, port As Integer, callback As SocketManager.GlobalSocketCallbackRecepient, appToken As String, serverType As IAttachService.ServerType, serverName As IAttachService.ServerNames, Optional msg As String = "")
        Dim locked As Boolean = False
        Dim refKey As String = String.Empty

        Try
            Monitor.Enter(_createSocketLock, locked)

            refKey = String.Concat(appToken, ".", server, ".", port)

            ' The map is shared with unsubscribing and socket events, which take _unsubscribeLock.
            SyncLock _unsubscribeLock
                If (AppTokenSocketHandleMap.ContainsKey(refKey)) Then
                    ' Exit Sub inside the Try still runs Finally, so _createSocketLock is
                    ' released.
                    Exit Sub
                End If
            End SyncLock

            ThreadSafeLogCorrespondence(appToken, "Called CreateSocket(). RefKey: " & refKey)

            Dim proxy As QSSTCPClientProxy = Nothing
            SyncLock _unsubscribeLock
                AppTokenSocketHandleMap.Add(refKey, proxy)
            End SyncLock

            proxy = SocketManager.CreateSocket(server, port, callback, True, True, msg)
            ' A socket that did not connect leaves no entry, so a later request tries again.
            SyncLock _unsubscribeLock
                If (proxy IsNot Nothing AndAlso proxy.Connected) Then AppTokenSocketHandleMap.Item(refKey) = proxy Else AppTokenSocketHandleMap.Remove(refKey)
            End SyncLock
        Catch ex As Exception
            ' Drops the empty entry added for a socket whose creation threw.
            SyncLock _unsubscribeLock
                AppTokenSocketHandleMap.Remove(refKey)
            End SyncLock

        Finally
            If (locked) Then
                Monitor.Exit(_createSocketLock)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the overload above, but the server and port come from SocketManager. When it
    ''' has no entry for the type and name, nothing is created.
    ''' </summary>
    Private Shared Sub ThreadSafeCreateSocket(serverType As IAttachService.ServerType, serverName As IAttachService.ServerNames, callback As SocketManager.GlobalSocketCallbackRecepient, appToken As String, Optional msg As String = "")
        Dim locked As Boolean = False
        Dim refKey As String = String.Empty

        Try
            Monitor.Enter(_createSocketLock, locked)

            Dim serverInfo As IAttachService.ServerInfo? = SocketManager.GetServerAndPortForSocket(serverType, serverName)

            If (serverInfo.HasValue) Then
                Dim server As String = serverInfo.Value.ServerIP
                Dim port As String = serverInfo.Value.ServerPort
                refKey = appToken & "." & server & "." & port

                SyncLock _unsubscribeLock
                    If (AppTokenSocketHandleMap.ContainsKey(refKey)) Then
                        Exit Sub
                    End If
                End SyncLock

                ThreadSafeLogCorrespondence(appToken, "Called CreateSocket(). RefKey: " & refKey)

                Dim proxy As QSSTCPClientProxy = Nothing
                SyncLock _unsubscribeLock
                    AppTokenSocketHandleMap.Add(refKey, proxy)
                End SyncLock

                ' The port arrives as text. A non-numeric value makes Convert.ToInt32 throw, and
                ' the Catch removes the placeholder.
                proxy = SocketManager.CreateSocket(server, Convert.ToInt32(port), callback, False, False, msg)
                ' A socket that did not connect leaves no entry, so a later request tries again.
                SyncLock _unsubscribeLock
                    If (proxy IsNot Nothing AndAlso proxy.Connected) Then AppTokenSocketHandleMap.Item(refKey) = proxy Else AppTokenSocketHandleMap.Remove(refKey)
                End SyncLock
            End If
        Catch ex As Exception
            ' Drops the empty entry added for a socket whose creation threw.
            SyncLock _unsubscribeLock
                AppTokenSocketHandleMap.Remove(refKey)
            End SyncLock

        Finally
            If (locked) Then
                Monitor.Exit(_createSocketLock)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' A token that already has a channel makes Add throw. The error is ignored and the first
    ''' channel is kept.
    ''' </summary>
    Private Shared Sub ThreadSafeAddCallbackChannel(appToken As String, callback As IAttachService.IClientMessageCallback)
        On Error Resume Next

        SyncLock _channelLock
            CallbackChannels.Add(appToken, callback)
        End SyncLock
    End Sub

    Private Shared Sub ThreadSafeRemoveSessionIDAppTokenMapEntry(sessionID As String)
        On Error Resume Next

        SyncLock _sessionIDMapLock
            If (SessionIDAppTokenMap.ContainsKey(sessionID)) Then
                SessionIDAppTokenMap.Remove(sessionID)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Turns a connect name into a token. A GUID that is already active is returned as is, which
    ''' lets a client reconnect. A GUID that is not active yields an empty string. A name listed in
    ''' usedAppNames is returned as plain text, which ThreadSafeConnect then rejects because it is
    ''' not a GUID. Any other name is registered under a new GUID.
    ''' </summary>
    Private Shared Function ThreadSafeLogFirstCall(appName As String) As String
        Dim locked As Boolean = False
        Dim appToken As String = String.Empty

        Try
            Monitor.Enter(_clientListLock, locked)

            If (String.IsNullOrWhiteSpace(appName)) Then
                Return String.Empty
            End If

            appName = Trim(appName)

            If (appName.Length > MAX_APPNAME_LEN) Then
                appName = appName.Substring(0, MAX_APPNAME_LEN)
            End If

            Dim g As Guid

            If (Guid.TryParse(appName, g)) Then
                If (activeClients.ContainsKey(g)) Then
                    appToken = appName
                End If
            ElseIf (usedAppNames.Contains(appName)) Then
                appToken = appName
            Else
                g = Guid.NewGuid()
                activeClients.Add(g, appName)

                ' Listeners hear of the join while _clientListLock is still held.
                Broadcaster.onClientJoined(STR_SERVICE, EventArgs.Empty, appName)

                appToken = g.ToString()
            End If

        Catch ex As Exception

        Finally
            If (locked) Then
                Monitor.Exit(_clientListLock)
            End If

            ' The log call runs after the lock is released, keeping the
            ' _correspondenceLock-before-_clientListLock order. Logging from Finally also covers
            ' the Return paths.
            If (Not (String.IsNullOrWhiteSpace(appToken))) Then
                ThreadSafeLogCorrespondence(STR_SERVICE, appName & " logged on")
            End If
        End Try

        Return appToken
    End Function

    ''' <summary>
    ''' Formats a log line and queues it. The two service names get an angle-bracket prefix, and an
    ''' active client's token is replaced by its name. Any other sender, including an unknown or
    ''' disconnected token, produces an empty string and queues nothing. The formatted line is
    ''' returned.
    ''' </summary>
    Friend Shared Function ThreadSafeLogCorrespondence(sender As Object, info As String) As String
        Dim locked As Boolean = False
        Dim logEntry As String = String.Empty

        Try
            Monitor.Enter(_correspondenceLock, locked)

            If (sender Is Nothing) Then
                Return String.Empty
            End If

            Dim senderName As String = sender.ToString()

            If (senderName = STR_SERVICEHOST) Then
                logEntry = "<" & senderName & "> - " & info
            ElseIf (senderName = STR_SERVICE) Then
                logEntry = "<" & senderName & "> - " & info
            Else
                Dim g As Guid

                SyncLock _clientListLock
                    If (Guid.TryParse(senderName, g) AndAlso activeClients.ContainsKey(g)) Then
                        logEntry = activeClients.Item(g) & " - " & info
                    End If
                End SyncLock
            End If

            If (Not (String.IsNullOrWhiteSpace(logEntry))) Then
                PushToMessageQueue(logEntry)
            End If

        Catch ex As Exception

        Finally
            If (locked) Then
                Monitor.Exit(_correspondenceLock)
            End If
        End Try

        Return logEntry
    End Function

    Friend Shared Sub ThreadSafeClearClientList()
        On Error Resume Next

        SyncLock _clientListLock
            If (activeClients.Count > 0) Then
                activeClients.Clear()
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Connect name in, token out. The session id is mapped to the token only the first time it is
    ''' seen, so a reconnect on the same session keeps the first token.
    ''' </summary>
    Private Shared Function ThreadSafeConnect(appName As String) As String
        Dim locked As Boolean = False
        Dim ret As String = String.Empty

        Try
            ThreadSafeLogCorrespondence(STR_SERVICE, "Connect request from " & appName)

            Dim appToken As String = ThreadSafeLogFirstCall(appName)

            Monitor.Enter(_connectLock, locked)

            If (String.IsNullOrEmpty(appToken)) Then
                ret = appToken
            Else
                Dim g As Guid

                If (Guid.TryParse(appToken, g)) Then
                    Dim sessionID As String = OperationContext.Current.Channel.SessionId

                    If (Not (SessionIDAppTokenMap.ContainsKey(sessionID))) Then
                        SessionIDAppTokenMap.Add(sessionID, appToken)
                    End If

                    ret = appToken
                End If
            End If

        Catch ex As Exception

        Finally
            If (locked) Then
                Monitor.Exit(_connectLock)
            End If
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Removes the client, announces that it left, then drops its sockets and callback channel. A
    ''' call repeating the token of the previous call returns at once. An unknown but non-empty
    ''' token still runs the whole sequence, because GetAppNameFromTokenInt returns the token text
    ''' for it.
    ''' </summary>
    Private Shared Sub LockedDisconnect(appToken As String)
        Dim locked As Boolean = False

        Try
            Static lastToken As String = String.Empty

            Dim appName As String

            ' The remembered token is shared by all callers. Disconnecting A, then A again, skips
            ' the second call, while A, B, A runs all three.
            If (appToken = lastToken) Then
                Exit Sub
            End If

            lastToken = appToken

            appName = GetAppNameFromTokenInt(appToken)

            If (String.IsNullOrEmpty(appName)) Then
                Exit Sub
            End If

            ' This is logged before the client is removed, while the token still resolves to a
            ' name. After the removal, the later lines have to use STR_SERVICE as the sender.
            ThreadSafeLogCorrespondence(appToken, "Requested disconnect")

            Monitor.Enter(_disconnectLock, locked)

            SyncLock _clientListLock
                activeClients.Remove(AppTokenToGUID(appToken))
            End SyncLock

            Broadcaster.onClientLeft(STR_SERVICE, EventArgs.Empty, appName)
            ThreadSafeLogCorrespondence(STR_SERVICE, appName & " logged off")

            UnSubscribeFromServiceCallbacks(appToken)
            ThreadSafeLogCorrespondence(STR_SERVICE, appName & " unsubscribed from callback channel")

        Catch ex As Exception

        Finally
            If (locked) Then
                Monitor.Exit(_disconnectLock)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Disconnects every socket whose key contains the token and removes those entries, then drops
    ''' the token's callback channel. The keys are collected first because a Dictionary cannot be
    ''' changed while it is being enumerated.
    ''' </summary>
    Private Shared Sub UnSubscribeFromServiceCallbacks(appToken As String)
        On Error Resume Next

        SyncLock _unsubscribeLock
            Dim keysToRemove As New List(Of String)

            For Each pair As KeyValuePair(Of String, QSSTCPClientProxy) In AppTokenSocketHandleMap
                If (pair.Key.Contains(appToken)) Then
                    pair.Value.Disconnect()
                    keysToRemove.Add(pair.Key)
                End If
            Next

            If (keysToRemove.Count > 0) Then
                keysToRemove.ForEach(Sub(socketKey) AppTokenSocketHandleMap.Remove(socketKey))
            End If

            SyncLock _channelLock
                If (CallbackChannels.ContainsKey(appToken)) Then
                    CallbackChannels.Remove(appToken)
                End If
            End SyncLock
        End SyncLock
    End Sub

    ''' <summary>
    ''' Sends to the token's own channel when it has one. Otherwise the message is broadcast only if
    ''' the token is not an active client. The name is resolved while _channelLock is still held,
    ''' but the log line is written after it is released.
    ''' </summary>
    Private Shared Sub TriggerMsgCallback(appToken As String, msg As String)
        On Error Resume Next

        Dim appName As String

        SyncLock _channelLock
            If (CallbackChannels.ContainsKey(appToken) = False) Then
                ' Only a message that is for no client (the service's own) goes to every client; one
                ' for a client that has not subscribed goes to nobody.
                If (CallbackChannels.Count > 0 AndAlso Not IsValidToken(appToken)) Then
                    For Each pair As KeyValuePair(Of String, IAttachService.IClientMessageCallback) In CallbackChannels
                        pair.Value.SendMessageToClient(msg)
                    Next
                End If
            Else
                CallbackChannels.Item(appToken).SendMessageToClient(msg)
            End If

            appName = GetAppNameFromTokenInt(appToken)
        End SyncLock

        ThreadSafeLogCorrespondence(appToken, "<<Callback to " & appName & ">> " & msg)
    End Sub

    ''' <summary>
    ''' Finds the first map key that contains the given socket key and returns the text before its
    ''' first dot. GUID strings contain no dots, so this is the token even when the server part is
    ''' dotted. Returns an empty string when nothing matches.
    ''' </summary>
    Private Shared Function GetAppTokenFromSocketKey(socketKey As String) As String
        GetAppTokenFromSocketKey = String.Empty

        On Error Resume Next

        SyncLock _unsubscribeLock
            For Each pair As KeyValuePair(Of String, QSSTCPClientProxy) In AppTokenSocketHandleMap
                If (pair.Key.Contains(socketKey)) Then
                    GetAppTokenFromSocketKey = pair.Key.Substring(0, pair.Key.IndexOf("."))
                    Exit For
                End If
            Next
        End SyncLock
    End Function

    ''' <summary>
    ''' Returns the registered name for an active token, and otherwise the token text itself. For a
    ''' Nothing token it returns an empty string, because of that fallback.
    ''' </summary>
    Private Shared Function GetAppNameFromTokenInt(AppToken As String) As String
        Dim ret As String = String.Empty

        Try
            Dim g As Guid = AppTokenToGUID(AppToken)

            SyncLock _clientListLock
                If (activeClients.ContainsKey(g)) Then
                    ret = activeClients.Item(g)
                Else
                    ret = AppToken
                End If
            End SyncLock
        Catch ex As Exception

        End Try

        Return ret
    End Function

    ''' <summary>
    ''' A token that does not parse is checked as Guid.Empty.
    ''' </summary>
    Private Shared Function IsValidToken(appToken As String) As Boolean
        Dim ret As Boolean = False

        Try
            SyncLock _clientListLock
                ret = activeClients.ContainsKey(AppTokenToGUID(appToken))
            End SyncLock
        Catch ex As Exception

        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Any text that does not parse as a GUID, including Nothing or an empty string, becomes
    ''' Guid.Empty rather than raising an error.
    ''' </summary>
    Private Shared Function AppTokenToGUID(appToken As String) As Guid
        Dim ret As Guid
        Dim g As Guid

        If (Guid.TryParse(appToken, g)) Then
            ret = g
        Else
            ret = Guid.Empty
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Shared copy of the service's GetActiveClients, for in-process callers that have no token.
    ''' Returns GUID strings, or Nothing when the list is empty.
    ''' </summary>
    Friend Shared Function GetActiveClients() As String()
        Dim s As String() = Nothing

        Try
            SyncLock _clientListLock
                If (activeClients.Count > 0) Then
                    Dim lst As New List(Of String)

                    For Each pair As KeyValuePair(Of System.Guid, String) In activeClients
                        lst.Add(pair.Key.ToString)
                    Next

                    s = lst.ToArray()
                End If
            End SyncLock

        Catch ex As Exception

        End Try

        Return s
    End Function

    ''' <summary>
    ''' Same as GetActiveClients but returns display names, in the dictionary's enumeration order.
    ''' </summary>
    Friend Shared Function GetActiveClientNames() As String()
        Dim s As String() = Nothing

        Try
            SyncLock _clientListLock
                If (activeClients.Count > 0) Then
                    Dim lst As New List(Of String)

                    For Each pair As KeyValuePair(Of System.Guid, String) In activeClients
                        lst.Add(pair.Value.ToString)
                    Next

                    s = lst.ToArray()
                End If
            End SyncLock

        Catch ex As Exception

        End Try

        Return s
    End Function

#End Region

#Region "SOCKET CALLBACK SINK EVENTS"

    ''' <summary>
    ''' A socket whose token has a subscribed channel notifies only that client, and only this path
    ''' logs. If no channel matches, for example because no map key contains the socket's key, every
    ''' subscribed client is told, and nothing is logged.
    ''' </summary>
    Private Sub GlobalSocketCallbackSink_ClientConnected(sender As QSSTCPClientProxy, socketKeys As GlobalObjects.TCPSocketKeys) Handles SocketCallbackSink.ClientConnected
        Dim appToken As String = GetAppTokenFromSocketKey(sender.ServerPortHandleKey)

        SyncLock _channelLock
            If (CallbackChannels.ContainsKey(appToken) = False) Then
                If (CallbackChannels.Count > 0) Then
                    For Each pair As KeyValuePair(Of String, IAttachService.IClientMessageCallback) In CallbackChannels
                        pair.Value.SocketConnected(appToken, sender.Handle)
                    Next
                End If
            Else
                CallbackChannels.Item(appToken).SocketConnected(appToken, sender.Handle)

                Dim logmsg As String = "Socket Created. Handle: " & sender.Handle & "<" & socketKeys.ToString() & ">"
                ThreadSafeLogCorrespondence(appToken, logmsg)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Same routing as ClientConnected, but the first argument passed is the socket handle rather
    ''' than the token, and nothing is logged.
    ''' </summary>
    Private Sub GlobalSocketCallbackSink_DataReceived(sender As QSSTCPClientProxy, msg As TELTANORCommandPacket) Handles SocketCallbackSink.DataReceived
        Dim appToken As String = GetAppTokenFromSocketKey(sender.ServerPortHandleKey)

        SyncLock _channelLock
            If (CallbackChannels.ContainsKey(appToken) = False) Then
                If (CallbackChannels.Count > 0) Then
                    For Each pair As KeyValuePair(Of String, IAttachService.IClientMessageCallback) In CallbackChannels
                        pair.Value.SocketDataReceived(sender.Handle, msg.ToString())
                    Next
                End If
            Else
                CallbackChannels.Item(appToken).SocketDataReceived(sender.Handle, msg.ToString())
            End If
        End SyncLock
    End Sub

#End Region

End Class
