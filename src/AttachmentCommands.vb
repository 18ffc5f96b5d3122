' Sends attachment commands (lookup, retrieve, upload, delete, URL update and description update)
' to a server over a socket from LorroZo.Sockets. It runs one command at a time and keeps the
' caller waiting in a DoEvents loop until the reply is complete. Each command method stores the
' caller's data object in a shared field and connects if needed. It then sends a packet built from
' enum names and strings, waits for IsSocketBusy to clear, stops listening and returns that same
' object. Replies come through MF01Callback, which turns the interface calls into events handled
' here. The DataReceived handler dispatches on command, option and status codes: it fills the held
' object, updates or closes the progress form, and clears the busy flag. Three shared flags,
' IsConnecting, IsConnected and IsSocketBusy, coordinate the command methods with the callbacks.
Imports LorroZo
Imports LorroZo.Sockets

''' <summary>
''' Every member is Shared, so the process has a single connection and a single pending request,
''' used by all callers.
''' </summary>
Public Class AttachmentCommands

#Region "Commands"
    ''' <summary>
    ''' Only the member names of these three enums reach the server: Enum.GetName turns the chosen
    ''' value into packet text, so renaming a member changes what is sent.
    ''' </summary>
    Public Enum ServerApps
        QQCC
    End Enum

    Public Enum ServerModules
        QCC
    End Enum

    Public Enum ServerTasks
        XDS
    End Enum
#End Region

#Region "Internal - MF01"

    ''' <summary>
    ''' It is declared WithEvents so the Handles clauses below attach to its events. The same
    ''' instance is passed to every socket that CreateSocket makes, so replies after a reconnect
    ''' still reach these handlers.
    ''' </summary>
    Private Shared WithEvents _MF01CB As New MF01Callback
    ''' <summary>
    ''' SERVER_TYPE and SERVER_NAME choose the endpoint in CreateSocket and are also written into
    ''' the connect and disconnect log lines.
    ''' </summary>
    Const SERVER_TYPE As IAttachService.ServerType = IAttachService.ServerType.Linux
    Const SERVER_NAME As IAttachService.ServerNames = IAttachService.ServerNames.MF01
    ''' <summary>
    ''' InitMF01Socket replaces this with a new proxy, and DisconnectMF01Socket sets it to Nothing.
    ''' The command methods use it both to send and to stop listening.
    ''' </summary>
    Private Shared _MF01Proxy As QSSTCPClientProxy
    Private Shared _isConnecting As Boolean = False
    Private Shared _isConnected As Boolean = False

    ''' <summary>
    ''' Each hold field points at the caller's object for the command in progress. DataReceived
    ''' writes into these fields, so reply data appears in the object the caller passed in.
    ''' _holdAttachRetrieveFileData starts as Nothing, so a retrieve reply that arrives before any
    ''' RetrieveFileCommand throws inside the handler and is swallowed there.
    ''' </summary>
    Private Shared _holdAttachLookupData As New AttachmentObjects.AttachmentLookupData
    Private Shared _holdAttachRetrieveFileData As AttachmentObjects.AttachmentsRetrieveFileData
    Private Shared _holdUploadFileData As New AttachmentObjects.AttachmentsUploadFileData
    Private Shared _holdDeleteFileData As New AttachmentObjects.AttachmentsDeleteFileData
    Private Shared _holdUpdateURLData As New AttachmentObjects.AttachmentsUpdateURLData
    Private Shared _holdUpdateDescData As New AttachmentObjects.AttachmentsUpdateDescData

    ''' <summary>
    ''' _FirstReturn, _numOfReturns and _prevPercent are used only by file retrieval, and
    ''' RetrieveFileCommand resets them before each send. New Boolean starts as False.
    ''' </summary>
    Private Shared _FirstReturn As New Boolean
    Private Shared _numOfReturns As Integer
    Private Shared _prevPercent As Integer
    Private Shared _socketBusy As Boolean

    ''' <summary>
    ''' Starts an asynchronous connect and returns before the connection exists. Callers must
    ''' therefore wait until IsConnected turns True or IsConnecting drops, as the command methods
    ''' do.
    ''' </summary>
    Friend Shared Sub InitMF01Socket()
        Try
            ' IsConnecting is cleared by the connected, disconnected and socket error callbacks, or
            ' below when no socket could be made, so a second connect or disconnect is ignored
            ' while one is pending.
            If IsConnecting Then Exit Sub

            ' A proxy that exists and is still connected is reused. Otherwise a new socket
            ' replaces it, and the old reference is dropped.
            If _MF01Proxy Is Nothing OrElse Not _MF01Proxy.Connected Then
                IsConnecting = True

                LogCorrespondence("Service", "Sending connect request: " & [Enum].GetName(GetType(IAttachService.ServerType), SERVER_TYPE) & "/" & [Enum].GetName(GetType(IAttachService.ServerNames), SERVER_NAME))
                _MF01Proxy = SocketManager.CreateSocket(SERVER_TYPE, SERVER_NAME, _MF01CB, "")
                ' No callback comes for a socket that was never made.
                If _MF01Proxy Is Nothing Then IsConnecting = False
            End If
        Catch ex As Exception
            ' Any exception from CreateSocket or from logging ends the pending state, so a later
            ' call can try again.
            IsConnecting = False
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing while a connect or disconnect is pending or when there is no live proxy.
    ''' IsConnecting stays True until the disconnected or socket error callback clears it, and
    ''' during that time InitMF01Socket is blocked as well.
    ''' </summary>
    Friend Shared Sub DisconnectMF01Socket()
        ' With On Error Resume Next, a failure inside Disconnect still moves on to the next line,
        ' which drops the proxy reference.
        On Error Resume Next

        If IsConnecting Then Exit Sub

        If Not _MF01Proxy Is Nothing AndAlso _MF01Proxy.Connected Then
            IsConnecting = True

            LogCorrespondence("Service", "Sending disconnect request: " & [Enum].GetName(GetType(IAttachService.ServerType), SERVER_TYPE) & "/" & [Enum].GetName(GetType(IAttachService.ServerNames), SERVER_NAME))

            _MF01Proxy.Disconnect()
            ' Once the reference is dropped, the next InitMF01Socket creates a new socket instead
            ' of reusing this one.
            _MF01Proxy = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Returns the object it was given, filled in by the search replies: HasFiles, the records
    ''' added through AddAttachmentToDataset, and the error flag and message. MSG goes into the
    ''' packet as given, while the other five commands send their data object's ToString.
    ''' </summary>
    Friend Shared Function SendLookupCommand(ByVal taskAPP As ServerApps, ByVal taskMODULE As ServerModules, ByVal taskTASK As ServerTasks, ByVal CMD As String, ByVal OPT As String, ByVal STATUS As String, ByVal MSG As String, ByVal holdAttachLookupData As AttachmentObjects.AttachmentLookupData) As AttachmentObjects.AttachmentLookupData
        Try
            ' IsSocketBusy is the single gate for all six commands. The reply handler (end, error
            ' or unknown status), the disconnect and socket error callbacks, and a request that
            ' could not be sent clear it. DoEvents keeps the form responsive while waiting.
            Do While IsSocketBusy
                Application.DoEvents()
            Loop

            ' The flag is set before connecting, so a second command entered through DoEvents
            ' waits in its own loop until this one ends.
            IsSocketBusy = True
            ' The reply handler fills _holdAttachLookupData, the caller's object that is returned.
            _holdAttachLookupData = holdAttachLookupData

            If Not IsConnected Then
                InitMF01Socket()
                ' Waits until the ClientConnected callback sets IsConnected to True, or a failed
                ' connect (socket error, disconnect or no socket) clears IsConnecting.
                Do While Not IsConnected AndAlso IsConnecting
                    Application.DoEvents()
                Loop
            End If

            ' The app, module and task fields carry the enum member names. For example,
            ' ServerApps.QQCC is sent as the text "QQCC".
            Dim request As New TELTANORCommandPacket(TELTANORDataPacketBase.TELTANORPacketTypes.Command,
                [Enum].GetName(GetType(ServerApps), taskAPP),
                [Enum].GetName(GetType(ServerModules), taskMODULE),
                [Enum].GetName(GetType(ServerTasks), taskTASK),
                CMD,
                OPT,
                STATUS,
                MSG, True, True)

            LogCorrespondence("Service", "Packet to server: " & request.ToString())

            _MF01Proxy.SendToServer(request)
        Catch ex As Exception
            ' No reply comes for a request that was not sent.
            IsSocketBusy = False
        End Try

        ' This wait runs even after a failed send; in that case the flag is already clear and the
        ' loop ends at once. Otherwise it ends when DataReceived handles a finishing status, or
        ' when the socket disconnects or fails.
        Do While IsSocketBusy
            Application.DoEvents()
        Loop

        ' Every command calls this once its wait is over, and the next command sends through the
        ' same proxy.
        _MF01Proxy.StopListening()

        Return holdAttachLookupData
    End Function

    ''' <summary>
    ''' The first record of the reply becomes header information and each later record becomes file
    ''' content. The counters are reset here, so a second retrieval starts again with a header.
    ''' </summary>
    Friend Shared Function RetrieveFileCommand(ByVal taskAPP As ServerApps, ByVal taskMODULE As ServerModules, ByVal taskTASK As ServerTasks, ByVal CMD As String, ByVal OPT As String, ByVal STATUS As String, ByVal holdAttachRetrieveFileData As AttachmentObjects.AttachmentsRetrieveFileData) As AttachmentObjects.AttachmentsRetrieveFileData
        Try
            Do While IsSocketBusy
                Application.DoEvents()
            Loop

            IsSocketBusy = True
            _holdAttachRetrieveFileData = holdAttachRetrieveFileData

            ' These are reset before SendToServer, because replies can start arriving as soon as
            ' the packet is sent.
            _FirstReturn = True
            _numOfReturns = 0
            _prevPercent = 0

            If Not IsConnected Then
                InitMF01Socket()
                Do While Not IsConnected AndAlso IsConnecting
                    Application.DoEvents()
                Loop
            End If

            ' The message field carries the data object's ToString, so what the request says about
            ' the file comes from that object's own formatting.
            Dim request As New TELTANORCommandPacket(TELTANORDataPacketBase.TELTANORPacketTypes.Command,
                [Enum].GetName(GetType(ServerApps), taskAPP),
                [Enum].GetName(GetType(ServerModules), taskMODULE),
                [Enum].GetName(GetType(ServerTasks), taskTASK),
                CMD,
                OPT,
                STATUS,
                holdAttachRetrieveFileData.ToString, True, True)

            LogCorrespondence("Service", "Packet to server: " & request.ToString())

            _MF01Proxy.SendToServer(request)
        Catch ex As Exception
            IsSocketBusy = False
        End Try

        Do While IsSocketBusy
            Application.DoEvents()
        Loop

        _MF01Proxy.StopListening()

        Try
            ' For the four listed file types, trailing spaces are trimmed from the last record
            ' only; for example, a last record of "ABC   " becomes "ABC". If HoldRecords is empty,
            ' the index is -1; the exception that follows is ignored by the empty Catch, and the
            ' object is returned unchanged.
            If holdAttachRetrieveFileData.HoldFileType = "DOC" Or holdAttachRetrieveFileData.HoldFileType = "DOCX" Or holdAttachRetrieveFileData.HoldFileType = "XLS" Or holdAttachRetrieveFileData.HoldFileType = "XLSX" Then
                holdAttachRetrieveFileData.HoldRecords(holdAttachRetrieveFileData.HoldRecords.Length - 1) = holdAttachRetrieveFileData.HoldRecords(holdAttachRetrieveFileData.HoldRecords.Length - 1).TrimEnd(" "c)
            End If
        Catch ex As Exception

        End Try

        Return holdAttachRetrieveFileData

    End Function

    ''' <summary>
    ''' The upload reply fills FileNumber and the error fields of the object passed in.
    ''' </summary>
    Friend Shared Function UpdateFileCommand(ByVal taskAPP As ServerApps, ByVal taskMODULE As ServerModules, ByVal taskTASK As ServerTasks, ByVal CMD As String, ByVal OPT As String, ByVal STATUS As String, ByVal holdUploadFileData As AttachmentObjects.AttachmentsUploadFileData) As AttachmentObjects.AttachmentsUploadFileData
        Try
            Do While IsSocketBusy
                Application.DoEvents()
            Loop

            IsSocketBusy = True
            _holdUploadFileData = holdUploadFileData
            ' FileNumber is cleared before sending, so it stays empty unless an acknowledgement
            ' reply sets it. A caller can check for an empty FileNumber to see that none arrived.
            _holdUploadFileData.FileNumber = ""

            If Not IsConnected Then
                InitMF01Socket()
                Do While Not IsConnected AndAlso IsConnecting
                    Application.DoEvents()
                Loop
            End If

            Dim request As New TELTANORCommandPacket(TELTANORDataPacketBase.TELTANORPacketTypes.Command,
                [Enum].GetName(GetType(ServerApps), taskAPP),
                [Enum].GetName(GetType(ServerModules), taskMODULE),
                [Enum].GetName(GetType(ServerTasks), taskTASK),
                CMD,
                OPT,
                STATUS,
                holdUploadFileData.ToString, True, True)

            LogCorrespondence("Service", "Packet to server: " & request.ToString())

            _MF01Proxy.SendToServer(request)
        Catch ex As Exception
            IsSocketBusy = False
        End Try

        Do While IsSocketBusy
            Application.DoEvents()
        Loop

        _MF01Proxy.StopListening()

        Return holdUploadFileData

    End Function

    ''' <summary>
    ''' Delete, URL update and description update replies carry no data. The held object changes
    ''' only when the reply has status "04" or an unrecognized status, which set HadDBError and
    ''' DBErrorMessage.
    ''' </summary>
    Friend Shared Function DeleteFileCommand(ByVal taskAPP As ServerApps, ByVal taskMODULE As ServerModules, ByVal taskTASK As ServerTasks, ByVal CMD As String, ByVal OPT As String, ByVal STATUS As String, ByVal holdDeleteFileData As AttachmentObjects.AttachmentsDeleteFileData) As AttachmentObjects.AttachmentsDeleteFileData
        Try
            Do While IsSocketBusy
                Application.DoEvents()
            Loop

            IsSocketBusy = True
            _holdDeleteFileData = holdDeleteFileData

            If Not IsConnected Then
                InitMF01Socket()
                Do While Not IsConnected AndAlso IsConnecting
                    Application.DoEvents()
                Loop
            End If

            Dim request As New TELTANORCommandPacket(TELTANORDataPacketBase.TELTANORPacketTypes.Command,
                [Enum].GetName(GetType(ServerApps), taskAPP),
                [Enum].GetName(GetType(ServerModules), taskMODULE),
                [Enum].GetName(GetType(ServerTasks), taskTASK),
                CMD,
                OPT,
                STATUS,
                holdDeleteFileData.ToString, True, True)

            LogCorrespondence("Service", "Packet to server: " & request.ToString())

            _MF01Proxy.SendToServer(request)
        Catch ex As Exception
            IsSocketBusy = False
        End Try

        Do While IsSocketBusy
            Application.DoEvents()
        Loop

        _MF01Proxy.StopListening()

        Return holdDeleteFileData

    End Function

    ''' <summary>
    ''' Follows the same wait, connect, send and wait sequence as DeleteFileCommand; only the held
    ''' object and the reply option differ.
    ''' </summary>
    Friend Shared Function UpdateURLCommand(ByVal taskAPP As ServerApps, ByVal taskMODULE As ServerModules, ByVal taskTASK As ServerTasks, ByVal CMD As String, ByVal OPT As String, ByVal STATUS As String, ByVal holdUpdateURLData As AttachmentObjects.AttachmentsUpdateURLData) As AttachmentObjects.AttachmentsUpdateURLData
        Try
            Do While IsSocketBusy
                Application.DoEvents()
            Loop

            IsSocketBusy = True
            _holdUpdateURLData = holdUpdateURLData

            If Not IsConnected Then
                InitMF01Socket()
                Do While Not IsConnected AndAlso IsConnecting
                    Application.DoEvents()
                Loop
            End If

            Dim request As New TELTANORCommandPacket(TELTANORDataPacketBase.TELTANORPacketTypes.Command,
                [Enum].GetName(GetType(ServerApps), taskAPP),
                [Enum].GetName(GetType(ServerModules), taskMODULE),
                [Enum].GetName(GetType(ServerTasks), taskTASK),
                CMD,
                OPT,
                STATUS,
                holdUpdateURLData.ToString, True, True)

            LogCorrespondence("Service", "Packet to server: " & request.ToString())

            _MF01Proxy.SendToServer(request)
        Catch ex As Exception
            IsSocketBusy = False
        End Try

        Do While IsSocketBusy
            Application.DoEvents()
        Loop

        _MF01Proxy.StopListening()

        Return holdUpdateURLData

    End Function

    ''' <summary>
    ''' Follows the same sequence again; its replies are handled under option "06".
    ''' </summary>
    Friend Shared Function UpdateDescCommand(ByVal taskAPP As ServerApps, ByVal taskMODULE As ServerModules, ByVal taskTASK As ServerTasks, ByVal CMD As String, ByVal OPT As String, ByVal STATUS As String, ByVal holdUpdateDescData As AttachmentObjects.AttachmentsUpdateDescData) As AttachmentObjects.AttachmentsUpdateDescData
        Try
            Do While IsSocketBusy
                Application.DoEvents()
            Loop

            IsSocketBusy = True
            _holdUpdateDescData = holdUpdateDescData

            If Not IsConnected Then
                InitMF01Socket()
                Do While Not IsConnected AndAlso IsConnecting
                    Application.DoEvents()
                Loop
            End If

            Dim request As New TELTANORCommandPacket(TELTANORDataPacketBase.TELTANORPacketTypes.Command,
                [Enum].GetName(GetType(ServerApps), taskAPP),
                [Enum].GetName(GetType(ServerModules), taskMODULE),
                [Enum].GetName(GetType(ServerTasks), taskTASK),
                CMD,
                OPT,
                STATUS,
                holdUpdateDescData.ToString, True, True)

            LogCorrespondence("Service", "Packet to server: " & request.ToString())

            _MF01Proxy.SendToServer(request)
        Catch ex As Exception
            IsSocketBusy = False
        End Try

        Do While IsSocketBusy
            Application.DoEvents()
        Loop

        _MF01Proxy.StopListening()

        Return holdUpdateDescData

    End Function

    ''' <summary>
    ''' Setting IsConnected and clearing IsConnecting ends the connect wait in the command methods.
    ''' IsSocketBusy is left set, because the command still has to send.
    ''' </summary>
    Private Shared Sub _MF01CB_ClientConnected(ByVal sender As QSSTCPClientProxy, socketKeys As GlobalObjects.TCPSocketKeys) Handles _MF01CB.ClientConnected
        On Error Resume Next
        IsConnected = True
        IsConnecting = False

        Dim msg As String = "MF01 Socket connected: " & socketKeys.ToString()

        LogCorrespondence("Service", msg)
    End Sub

    ''' <summary>
    ''' Clearing IsSocketBusy releases any command waiting for a reply; that command returns its
    ''' object with whatever replies arrived before the disconnect. This callback also ends a
    ''' pending DisconnectMF01Socket.
    ''' </summary>
    Private Shared Sub _MF01CB_ClientDisconnected(ByVal sender As QSSTCPClientProxy, msg As String) Handles _MF01CB.ClientDisconnected
        On Error Resume Next
        IsConnected = False
        IsConnecting = False

        Dim statusMessage As String = "MF01 Socket disconnected"

        LogCorrespondence("Service", statusMessage)
        IsSocketBusy = False
    End Sub

    ''' <summary>
    ''' Has the same effect on the flags as a disconnect, so a failed connect ends the connect wait
    ''' with IsConnected still False.
    ''' </summary>
    Private Shared Sub _MF01CB_ClientSocketError(ByVal sender As QSSTCPClientProxy, info As Exception) Handles _MF01CB.ClientSocketError
        On Error Resume Next
        IsConnected = False
        IsConnecting = False

        Dim statusMessage As String = "MF01 Socket interruption."

        LogCorrespondence("Service", statusMessage)
        IsSocketBusy = False
    End Sub

    ''' <summary>
    ''' Status messages are only logged; they change no flag.
    ''' </summary>
    Private Shared Sub _MF01CB_ClientStatusUpdate(ByVal sender As QSSTCPClientProxy, ByVal msg As String) Handles _MF01CB.ClientStatusUpdate
        On Error Resume Next
        Dim statusMessage As String = "Message from Server: " & msg

        LogCorrespondence("Service", statusMessage)
    End Sub

    ''' <summary>
    ''' Dispatches on Cmd, then Opt, then Status. Status "03" and "04" finish a command, and "02"
    ''' carries data. Any exception that escapes the inner handlers is caught by the outer empty
    ''' Catch, which leaves IsSocketBusy unchanged.
    ''' </summary>
    Private Shared Sub _MF01CB_DataReceived(ByVal sender As QSSTCPClientProxy, ByVal msg As TELTANORCommandPacket) Handles _MF01CB.DataReceived

        Try

            ' The task that needs the return data
            Dim RecSize As Integer = msg.CommandInfo.Rec_Size

            ' A Num_Recs that is not numeric counts as one record.
            Dim NumRecs As Integer = 1
            If IsNumeric(msg.CommandInfo.Num_Recs) Then
                NumRecs = msg.CommandInfo.Num_Recs
            End If

            Select Case msg.Cmd

                Case "20" ' SEARCH COMMAND
                    '-------------------------------------------------------------------
                    Select Case msg.Opt
                        Case "01" ' SEARCH ON ATTACHMENT  
                            '-------------------------------------------------------------------
                            Select Case msg.Status
                                Case "00"
                                    'Do nothing; just initializing.
                                Case "01"
                                    ' HasFiles is set False here; once a "02" reply sets it True,
                                    ' only another "01" can clear it.
                                    _holdAttachLookupData.HasFiles = False
                                Case "02"
                                    Try
                                        Dim startFrom As Integer = 1
                                        ' For example, with RecSize 100 and NumRecs 3, Mid reads
                                        ' characters 1 to 100, 101 to 200 and 201 to 300. Mid is
                                        ' 1-based and returns a shorter or empty string when the
                                        ' message runs out.
                                        For i As Integer = 1 To NumRecs
                                            _holdAttachLookupData.HasFiles = True
                                            _holdAttachLookupData.AddAttachmentToDataset(Mid(msg.Message, startFrom, RecSize))
                                            _holdAttachLookupData.HadDBError = False
                                            startFrom = startFrom + RecSize
                                        Next

                                    Catch ex As Exception

                                    End Try

                                Case "03"   'End of transmission
                                    CloseProgress()

                                    IsSocketBusy = False
                                Case "04"   'Error
                                    _holdAttachLookupData.HadDBError = True
                                    _holdAttachLookupData.DBErrorMessage = msg.Message
                                    CloseProgress()

                                    IsSocketBusy = False
                            End Select

                        Case "02" ' RETRIEVE A FILE
                            '-------------------------------------------------------------------
                            Select Case msg.Status
                                Case "01"
                                    _holdAttachRetrieveFileData.DBErrorMessage = ""
                                Case "02"
                                    Try
                                        Dim startFrom As Integer = 1
                                        For i As Integer = 1 To NumRecs
                                            ' _FirstReturn persists across DataReceived calls, so
                                            ' only the first record of the whole retrieval is
                                            ' header data, not the first record of each packet.
                                            If _FirstReturn Then
                                                _holdAttachRetrieveFileData.AddHeaderInformation(Mid(msg.Message, startFrom, RecSize))
                                                _FirstReturn = False
                                            Else
                                                _holdAttachRetrieveFileData.AddFileString(Mid(msg.Message, startFrom, RecSize))

                                            End If
                                            ' The count includes both the header record and the
                                            ' file records, and PercentComplete receives this
                                            ' count.
                                            _numOfReturns = _numOfReturns + 1
                                            ' The progress form is updated only when the value
                                            ' from PercentComplete differs from the last one
                                            ' shown, so repeated equal values don't refresh it.
                                            If _holdAttachRetrieveFileData.ShowProgress AndAlso _prevPercent <> _holdAttachRetrieveFileData.PercentComplete(_numOfReturns) Then
                                                frmProgress.UpdateStatusPercent(_holdAttachRetrieveFileData.PercentComplete(_numOfReturns))
                                                _prevPercent = _holdAttachRetrieveFileData.PercentComplete(_numOfReturns)
                                            End If
                                            _holdAttachRetrieveFileData.HadDBError = False
                                            startFrom = startFrom + RecSize
                                        Next
                                    Catch ex As Exception

                                    End Try
                                Case "03"   'End of transmission
                                    CloseProgress()

                                    IsSocketBusy = False
                                Case "04"   'Error
                                    _holdAttachRetrieveFileData.HadDBError = True
                                    _holdAttachRetrieveFileData.DBErrorMessage = msg.Message
                                    CloseProgress()

                                    IsSocketBusy = False
                                ' Any other status counts as an error and ends the command, so an
                                ' unexpected reply can't leave the caller waiting.
                                Case Else
                                    _holdAttachRetrieveFileData.HadDBError = True
                                    _holdAttachRetrieveFileData.DBErrorMessage = msg.Message
                                    CloseProgress()

                                    IsSocketBusy = False
                            End Select

                        Case "03" ' UPLOAD A FILE
                            '-------------------------------------------------------------------
                            Select Case msg.Status
                                ' Status "01" is ignored for uploads.
                                Case "01"
                                Case "02"   'Acknowledgement of file received
                                    Try
                                        ' Takes characters 34 through 42 of the message. A message
                                        ' shorter than 34 characters gives an empty FileNumber.
                                        _holdUploadFileData.FileNumber = Mid(msg.Message, 34, 9)
                                    Catch ex As Exception

                                    End Try
                                    _holdUploadFileData.HadDBError = False

                                Case "03"   'End of transmission
                                    CloseProgress()

                                    IsSocketBusy = False
                                Case "04"   'Error
                                    _holdUploadFileData.HadDBError = True
                                    _holdUploadFileData.DBErrorMessage = msg.Message
                                    CloseProgress()

                                    IsSocketBusy = False
                                Case Else
                                    _holdUploadFileData.HadDBError = True
                                    _holdUploadFileData.DBErrorMessage = msg.Message
                                    CloseProgress()

                                    IsSocketBusy = False
                            End Select

                        Case "04" ' DELETE A FILE
                            '-------------------------------------------------------------------
                            Select Case msg.Status
                                Case "01", "02" 'Nothing is returned
                                Case "03"   'End of transmission
                                    CloseProgress()

                                    IsSocketBusy = False
                                Case "04"   'Error
                                    _holdDeleteFileData.HadDBError = True
                                    _holdDeleteFileData.DBErrorMessage = msg.Message
                                    CloseProgress()

                                    IsSocketBusy = False
                                Case Else
                                    _holdDeleteFileData.HadDBError = True
                                    _holdDeleteFileData.DBErrorMessage = msg.Message
                                    CloseProgress()

                                    IsSocketBusy = False
                            End Select

                        Case "05" ' UPDATE FILE URL
                            '-------------------------------------------------------------------
                            Select Case msg.Status
                                Case "01", "02" 'Nothing is returned
                                Case "03"   'End of transmission
                                    CloseProgress()

                                    IsSocketBusy = False
                                Case "04"   'Error
                                    _holdUpdateURLData.HadDBError = True
                                    _holdUpdateURLData.DBErrorMessage = msg.Message
                                    CloseProgress()

                                    IsSocketBusy = False
                                Case Else
                                    _holdUpdateURLData.HadDBError = True
                                    _holdUpdateURLData.DBErrorMessage = msg.Message
                                    CloseProgress()

                                    IsSocketBusy = False

                            End Select

                        Case "06" ' UPDATE FILE DESCRIPTION
                            '-------------------------------------------------------------------
                            Select Case msg.Status
                                Case "01", "02" 'Nothing is returned
                                Case "03"   'End of transmission
                                    ' This end-of-transmission branch clears the busy flag without
                                    ' calling CloseProgress.
                                    IsSocketBusy = False
                                Case "04"   'Error
                                    _holdUpdateDescData.HadDBError = True
                                    _holdUpdateDescData.DBErrorMessage = msg.Message
                                    CloseProgress()

                                    IsSocketBusy = False
                                Case Else
                                    _holdUpdateDescData.HadDBError = True
                                    _holdUpdateDescData.DBErrorMessage = msg.Message
                                    CloseProgress()

                                    IsSocketBusy = False
                            End Select
                    End Select

            End Select

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Because of On Error Resume Next, a failure while closing the progress form doesn't stop the
    ''' reply handler, so it still clears IsSocketBusy.
    ''' </summary>
    Friend Shared Sub CloseProgress()
        On Error Resume Next

        frmProgress.CloseForm()
    End Sub

    ''' <summary>
    ''' Each packet the proxy reports as sent is logged with its ToString text.
    ''' </summary>
    Private Shared Sub _MF01CB_DataSent(ByVal sender As QSSTCPClientProxy, ByVal msg As TELTANORCommandPacket) Handles _MF01CB.DataSent
        On Error Resume Next
        Dim statusMessage As String = "Packet to MF01: " & msg.ToString

        LogCorrespondence("Service", statusMessage)

    End Sub

    ''' <summary>
    ''' Any caller can read this, but only this class can set it, so outside code can observe
    ''' connection state without changing it.
    ''' </summary>
    Public Shared Property IsConnecting As Boolean
        Get
            Return _isConnecting
        End Get
        Private Set(value As Boolean)
            _isConnecting = value
        End Set
    End Property

    ''' <summary>
    ''' Set True only by the connected callback and False by the disconnected and socket error
    ''' callbacks. The command methods check it before connecting.
    ''' </summary>
    Public Shared Property IsConnected As Boolean
        Get
            Return _isConnected
        End Get
        Private Set(value As Boolean)
            _isConnected = value
        End Set
    End Property

    ''' <summary>
    ''' True from the moment a command claims the socket until its reply finishes, the socket drops
    ''' or fails, or the send throws.
    ''' </summary>
    Public Shared Property IsSocketBusy As Boolean
        Get
            Return _socketBusy
        End Get
        Private Set(value As Boolean)
            _socketBusy = value
        End Set
    End Property

    ''' <summary>
    ''' Receives the socket library's calls through ISocketCallbackRecepient and raises each one
    ''' again as an event with the same arguments. This lets the shared handlers above bind to them
    ''' with Handles.
    ''' </summary>
    Private Class MF01Callback
        Implements ISocketCallbackRecepient

        Public Event ClientStatusUpdate(ByVal sender As QSSTCPClientProxy, ByVal msg As String)
        Public Event DataSent(ByVal sender As QSSTCPClientProxy, ByVal msg As TELTANORCommandPacket)
        Public Event DataReceived(ByVal sender As QSSTCPClientProxy, ByVal msg As TELTANORCommandPacket)
        Public Event ClientSocketError(ByVal sender As QSSTCPClientProxy, ByVal info As Exception)
        Public Event ClientConnected(ByVal sender As QSSTCPClientProxy, socketKeys As GlobalObjects.TCPSocketKeys)
        Public Event ClientDisconnected(ByVal sender As QSSTCPClientProxy, ByVal msg As String)

        Public Sub OnClientConnected(ByVal sender As QSSTCPClientProxy, socketKeys As GlobalObjects.TCPSocketKeys) Implements ISocketCallbackRecepient.OnClientConnected
            RaiseEvent ClientConnected(sender, socketKeys)
        End Sub

        Public Sub OnClientDisconnected(ByVal sender As QSSTCPClientProxy, ByVal msg As String) Implements ISocketCallbackRecepient.OnClientDisconnected
            RaiseEvent ClientDisconnected(sender, msg)
        End Sub

        Public Sub OnClientSocketError(ByVal sender As QSSTCPClientProxy, ByVal info As Exception) Implements ISocketCallbackRecepient.OnClientSocketError
            RaiseEvent ClientSocketError(sender, info)
        End Sub

        Public Sub OnClientStatusUpdate(ByVal sender As QSSTCPClientProxy, ByVal msg As String) Implements ISocketCallbackRecepient.OnClientStatusUpdate
            RaiseEvent ClientStatusUpdate(sender, msg)
        End Sub

        Public Sub OnDataReceived(ByVal sender As QSSTCPClientProxy, ByVal msg As TELTANORCommandPacket) Implements ISocketCallbackRecepient.OnDataReceived
            RaiseEvent DataReceived(sender, msg)
        End Sub

        Public Sub OnDataSent(ByVal sender As QSSTCPClientProxy, ByVal msg As TELTANORCommandPacket) Implements ISocketCallbackRecepient.OnDataSent
            RaiseEvent DataSent(sender, msg)
        End Sub
    End Class
#End Region

End Class
