' Runs lookup requests against the MF01 server over one shared socket, one request at a time.
' SendLookupCommand claims the _socketBusy flag, connects lazily through InitMF01Socket, sends a
' command packet and then pumps the Windows message loop until the reply ends or the connection
' drops. MF01Callback turns the socket library's callback interface into events. The shared
' handlers below update IsConnected and _isConnecting, which end the waiting loops, and forward
' received packets to the handler the current request installed. Every piece of state is Shared,
' so all callers in the process use the same socket and flags.
#Region "Option Statements"
Option Explicit On
Option Strict On
#End Region

#Region "Imports Statements"
Imports LorroZo.ConstantsAndStructures
Imports LorroZo.ConstantsAndStructures.TELTANORDataStructures
Imports LorroZo.TELTANORNet
#End Region

Public Class MasterfileCommands

#Region "SHARED MEMBERS"
    ''' <summary>
    ''' Replaced by InitMF01Socket whenever it is Nothing or no longer connected.
    ''' </summary>
    Private Shared _MF01Proxy As Sockets.QSSTCPClientProxy  'this class handles socket related functions
    ''' <summary>
    ''' WithEvents lets the Handles clauses below bind to this single instance, which is also passed
    ''' to CreateSocket as the callback target.
    ''' </summary>
    Private Shared WithEvents _MF01CB As MF01Callback = New MF01Callback         'this class handles callbacks

#Region "MF01 Socket Types"
    Private Const SERVER_TYPE As IAttachService.ServerType = IAttachService.ServerType.Linux
    Private Const SERVER_NAME As IAttachService.ServerNames = IAttachService.ServerNames.MF01
#End Region



    ''' <summary>
    ''' True from a connect request until the connected, disconnected or error event arrives, or
    ''' until socket creation fails. It stops InitMF01Socket from starting a second connection and
    ''' keeps the connect wait in SendLookupCommand running.
    ''' </summary>
    Private Shared _isConnecting As Boolean = False
    Private Shared _isConnected As Boolean = False


    Private Shared _MasterfileRecs As DataTable
    Private Shared _FirstReturn As Boolean = False
    Private Shared _numOfReturns As Integer
    Private Shared _prevPercent As Integer


    ''' <summary>
    ''' True while a request owns the socket. Within this class only the failure path clears it, so
    ''' the reply handling must set it False before SendLookupCommand can return True and the next
    ''' request can proceed.
    ''' </summary>
    Friend Shared _socketBusy As Boolean

    ''' <summary>
    ''' Holds the current request's reply handler. Each request replaces it, and while it is
    ''' Nothing, received packets are dropped.
    ''' </summary>
    Private Shared SocketDataReceivedHandler As Action(Of Sockets.QSSTCPClientProxy, Sockets.TELTANORCommandPacket) = Nothing

#End Region

#Region "CONSTRUCTORS"

#End Region

#Region "OPEN/CLOSE METHODS"
    ''' <summary>
    ''' Starts a connection without waiting for it. The outcome arrives through the _MF01CB events,
    ''' which set IsConnected or clear _isConnecting.
    ''' </summary>
    Friend Shared Sub InitMF01Socket()
        Try

            'https://www.visualbasic.happycodings.com/networking/code21.html

            'open socket to server via openSocket
            If _isConnecting = True Then
                Exit Sub
            End If
            If _MF01Proxy Is Nothing OrElse _MF01Proxy.Connected = False Then
                _isConnecting = True 'set a flag to prevent object being created repeatedly
                LogCorrespondence("Service", "Sending connect request: " & System.Enum.GetName(GetType(IAttachService.ServerType), SERVER_TYPE) & "/" & System.Enum.GetName(GetType(IAttachService.ServerNames), SERVER_NAME))
                _MF01Proxy = SocketManager.CreateSocket(SERVER_TYPE, SERVER_NAME, _MF01CB, "")
                ' No socket means no connect, error or disconnect event will clear the flag.
                If _MF01Proxy Is Nothing Then _isConnecting = False

            End If

        Catch ex As Exception
            ' Clearing the flag here lets a later call try again instead of returning early
            ' forever.
            _isConnecting = False
        End Try
    End Sub

#End Region

#Region "COMMAND METHODS"
    ''' <summary>
    ''' Sends command to Masterfile 01 socket
    ''' </summary>
    ''' <param name="taskAPP"></param>
    ''' <param name="taskMODULE"></param>
    ''' <param name="taskTASK"></param>
    ''' <param name="CMD"></param>
    ''' <param name="OPT"></param>
    ''' <param name="STATUS"></param>
    ''' <param name="MSG"></param>
    ''' <returns>False when no connection was made or the socket was lost before the reply ended.</returns>
    Friend Shared Function SendLookupCommand(taskAPP As MasterfileCommands.ServerApps, taskMODULE As MasterfileCommands.ServerModules, taskTASK As MasterfileCommands.ServerTasks, CMD As String,
                                     OPT As String, STATUS As String, MSG As String, database As String, record_name As String, ByRef pMasterfileRecs As DataTable) As Boolean
        ' Passes no reply handler, so _MF01CB_DataReceived forwards nothing for this request.
        Return SendLookupCommand(taskAPP, taskMODULE, taskTASK, CMD, OPT, STATUS, MSG, database,
                                     record_name, pMasterfileRecs, Nothing)
    End Function

    Friend Shared Function SendLookupCommand(taskAPP As MasterfileCommands.ServerApps, taskMODULE As MasterfileCommands.ServerModules, taskTASK As MasterfileCommands.ServerTasks, CMD As String,
                                     OPT As String, STATUS As String, MSG As String, database As String, record_name As String, ByRef pMasterfileRecs As DataTable, callback As Action(Of LorroZo.Sockets.QSSTCPClientProxy, LorroZo.Sockets.TELTANORCommandPacket)) As Boolean


        Try
            ' DoEvents keeps window messages flowing while an earlier request holds the socket. A
            ' re-entrant call made from one of those messages waits here too.
            While _socketBusy = True
                System.Windows.Forms.Application.DoEvents()
            End While

            ' The handler is installed and the socket claimed before anything is sent, so no reply
            ' packet can arrive before its handler is in place.
            SocketDataReceivedHandler = callback
            _socketBusy = True
            _MasterfileRecs = pMasterfileRecs

            If IsConnected = False Then
                InitMF01Socket()
                ' This loop ends once the ClientConnected handler sets IsConnected, or a socket
                ' error or a disconnect clears _isConnecting; the request then fails below.
                While Not IsConnected AndAlso _isConnecting
                    System.Windows.Forms.Application.DoEvents()
                End While
                If Not IsConnected Then Throw New InvalidOperationException("MF01 socket is not connected")
            End If


            Dim MyMFPacket As LorroZo.Sockets.TELTANORCommandPacket
            ' Apps, modules and tasks travel as their enum member names, so ServerApps.QQCC is
            ' sent as the text QQCC.
            MyMFPacket = New LorroZo.Sockets.TELTANORCommandPacket(Sockets.TELTANORDataPacketBase.TELTANORPacketTypes.ServerCommand, _
                                System.Enum.GetName(GetType(ServerApps), taskAPP), _
                                System.Enum.GetName(GetType(ServerModules), taskMODULE), System.Enum.GetName(GetType(ServerTasks), taskTASK), CMD,
                                OPT, STATUS, MSG, True, True, database, record_name)

            LorroZo.TELTANORNet.LogCorrespondence("Service", "Packet to server: " & MyMFPacket.ToString)
            _MF01Proxy.SendToServer(MyMFPacket)
            ' The reply callback clears _socketBusy when the reply ends. A socket error or a
            ' disconnect ends this wait too, and the request fails below.
            While _socketBusy = True AndAlso IsConnected
                System.Windows.Forms.Application.DoEvents()
            End While
            ' Listening stops after every reply wait, whether the wait ended because the flag
            ' cleared or because the connection dropped.
            _MF01Proxy.StopListening()
            ' A flag still set here means only the lost connection ended the wait.
            If _socketBusy Then Throw New InvalidOperationException("MF01 socket lost before the reply ended")

        Catch ex As Exception
            ' A failed request frees the socket for the next one and reports False.
            _socketBusy = False
            Return False
        End Try

        Return True


    End Function


#End Region

#Region "RECEIVING METHODS"

#End Region

#Region "INTERNAL EVENT HANDLING METHODS"

    'CALLBACK FOR INTERNAL EVENTS
    Private Shared Sub _MF01CB_ClientConnected(ByVal sender As Sockets.QSSTCPClientProxy, ByVal socketKeys As Sockets.GlobalObjects.TCPSocketKeys) Handles _MF01CB.ClientConnected
        ' On Error Resume Next keeps a logging failure from escaping the socket library's
        ' callback. Setting IsConnected ends the connect wait in SendLookupCommand.
        On Error Resume Next
        IsConnected = True
        _isConnecting = False
        Dim msg As String = "MF01 Socket connected: " & socketKeys.ToString
        LogCorrespondence("Service", msg)
    End Sub
    ''' <summary>
    ''' Clearing both flags ends both waits in SendLookupCommand, which then fails the request.
    ''' </summary>
    Private Shared Sub _MF01CB_ClientDisconnected(ByVal sender As Sockets.QSSTCPClientProxy, ByVal msg As String) Handles _MF01CB.ClientDisconnected
        On Error Resume Next
        IsConnected = False
        _isConnecting = False
        Dim InfoMessage As String = "MF01 Socket disconnected"
        LogCorrespondence("Service", InfoMessage)
    End Sub
    ''' <summary>
    ''' Has the same effect as a disconnect: both waits end and the pending request fails.
    ''' </summary>
    Private Shared Sub _MF01CB_ClientSocketError(ByVal sender As Sockets.QSSTCPClientProxy, ByVal info As System.Exception) Handles _MF01CB.ClientSocketError
        On Error Resume Next
        IsConnected = False
        _isConnecting = False
        Dim msg As String = "MF01 Socket interruption."
        LogCorrespondence("Service", msg)
    End Sub
    Private Shared Sub _MF01CB_ClientStatusUpdate(ByVal sender As Sockets.QSSTCPClientProxy, ByVal msg As String) Handles _MF01CB.ClientStatusUpdate
        On Error Resume Next
        Dim InfoMessage As String = "Message from Server: " & msg
        LogCorrespondence("Service", InfoMessage)
    End Sub

    'EXTERNAL EVENT HANDLING


    Private Shared Sub _MF01CB_DataReceived(ByVal sender As Sockets.QSSTCPClientProxy, ByVal msg As Sockets.TELTANORCommandPacket) Handles _MF01CB.DataReceived

        ' Packets go only to the handler of the request in progress. The handler runs inside the
        ' event, so it must finish before the library's OnDataReceived call returns.
        If SocketDataReceivedHandler IsNot Nothing Then
            SocketDataReceivedHandler.Invoke(sender, msg)
        End If

    End Sub

    ''' <summary>
    ''' Gets the new file name for a specific Masterfile bulk copy request.
    ''' </summary>
    Public Shared Function SpecialMasterFile(ByVal FileName As String) As String
        Dim strNewFN As String = ""

        Try
            If (FileName = "PERPAY_D_PC_SCHEDULE_CACHE") Then
                Return "PERPAY_D_PC_SCHEDULE_ENHANCED_CACHE"
            ElseIf (FileName = "PERPAY_D_SCHEDULE_CACHE") Then
                Return "PERPAY_D_PC_SCHEDULE_STANDARD_CACHE"
            End If

        Catch ex As Exception

        Finally
            ' with bulk copy of PC schedules instead of re-assembling this CACHE in the IIS we will just copy over from PERPAY 
            '   the SWIFT version to be the CACHE.

            ' PERPAY_D_PC_SCHEDULE_ENHANCED_CACHE is the SWIFT version so we change the file name to this and perform a bulkcopy so
            '   that we can use EXISTING SWIFT code for populating this CACHE structure.


        End Try

        Return strNewFN
    End Function
    ''' <summary>
    ''' Together with the log line written before SendToServer, a packet sent by SendLookupCommand
    ''' appears in the log twice when the library raises this event.
    ''' </summary>
    Private Shared Sub _MF01CB_DataSent(ByVal sender As Sockets.QSSTCPClientProxy, ByVal msg As Sockets.TELTANORCommandPacket) Handles _MF01CB.DataSent
        On Error Resume Next
        Dim InfoMessage As String = "Packet to MF01: " & msg.ToString
        LogCorrespondence("Service", InfoMessage)
    End Sub

#End Region

#Region "PROPERTIES"
    ''' <summary>
    ''' Any caller can read it, but only the connect, disconnect and error handlers write it.
    ''' </summary>
    Shared Property IsConnected As Boolean
        Get
            Return _isConnected
        End Get
        Private Set(value As Boolean)
            _isConnected = value
        End Set
    End Property
#End Region

#Region "OBJECTS"
    ''' <summary>
    ''' Adapts the socket library's callback interface to events. Each On method raises the matching
    ''' event synchronously, so the Handles methods above run on whichever thread the library uses
    ''' for the callback.
    ''' </summary>
    Private Class MF01Callback
        Implements Sockets.ISocketCallbackRecepient

        Public Event ClientStatusUpdate(ByVal sender As Sockets.QSSTCPClientProxy, ByVal msg As String)
        Public Event DataSent(ByVal sender As Sockets.QSSTCPClientProxy, ByVal msg As Sockets.TELTANORCommandPacket)
        Public Event DataReceived(ByVal sender As Sockets.QSSTCPClientProxy, ByVal msg As Sockets.TELTANORCommandPacket)
        Public Event ClientSocketError(ByVal sender As Sockets.QSSTCPClientProxy, ByVal info As System.Exception)
        Public Event ClientConnected(ByVal sender As Sockets.QSSTCPClientProxy, ByVal socketKeys As Sockets.GlobalObjects.TCPSocketKeys)
        Public Event ClientDisconnected(ByVal sender As Sockets.QSSTCPClientProxy, ByVal msg As String)

        Public Sub OnClientConnected(sender As Sockets.QSSTCPClientProxy, socketKeys As Sockets.GlobalObjects.TCPSocketKeys) Implements Sockets.ISocketCallbackRecepient.OnClientConnected
            RaiseEvent ClientConnected(sender, socketKeys)
        End Sub

        Public Sub OnClientDisconnected(sender As Sockets.QSSTCPClientProxy, msg As String) Implements Sockets.ISocketCallbackRecepient.OnClientDisconnected
            RaiseEvent ClientDisconnected(sender, msg)
        End Sub

        Public Sub OnClientSocketError(sender As Sockets.QSSTCPClientProxy, info As Exception) Implements Sockets.ISocketCallbackRecepient.OnClientSocketError
            RaiseEvent ClientSocketError(sender, info)
        End Sub

        Public Sub OnClientStatusUpdate(sender As Sockets.QSSTCPClientProxy, msg As String) Implements Sockets.ISocketCallbackRecepient.OnClientStatusUpdate
            RaiseEvent ClientStatusUpdate(sender, msg)
        End Sub

        Public Sub OnDataReceived(sender As Sockets.QSSTCPClientProxy, msg As Sockets.TELTANORCommandPacket) Implements Sockets.ISocketCallbackRecepient.OnDataReceived
            RaiseEvent DataReceived(sender, msg)
        End Sub

        Public Sub OnDataSent(sender As Sockets.QSSTCPClientProxy, msg As Sockets.TELTANORCommandPacket) Implements Sockets.ISocketCallbackRecepient.OnDataSent
            RaiseEvent DataSent(sender, msg)
        End Sub

    End Class

#End Region

#Region "ENUMS"

    ''' <summary>
    ''' Member names are sent as text via System.Enum.GetName, so renaming a member changes what the
    ''' server receives.
    ''' </summary>
    Friend Enum ServerApps
        QQCC
    End Enum

    Friend Enum ServerModules
        QCC
    End Enum

    Friend Enum ServerTasks
        XDS

    End Enum


#End Region


End Class
