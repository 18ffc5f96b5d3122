' A Windows Forms test window that opens a TCP client socket to a chosen server, shows the
' connection's traffic and lets the user send command packets built from text boxes. The connect
' button passes the nested callback relay to CreateSocket; the relay turns each interface callback
' into an event, and the form's handlers write it to the log through LogCorrespondence and to the
' list box. Callbacks may arrive on a socket thread, so every change to a control goes through
' helpers that move the work to the UI thread with Invoke or BeginInvoke. Packets can be sent only
' while the proxy reports Connected; before that, the send button tries to connect instead.
Imports System.Threading
Imports LorroZo.WCFServices.Services.SocketManager
Imports LorroZo.Sockets
Imports LorroZo.Sockets.TELTANORDataPacketBase
Imports LorroZo.TELTANORNetBase.TELTANORGlobal

Partial Public Class frmSocketTest

    ''' <summary>
    ''' Implements the callback interface by raising one matching event per method, so the form can
    ''' handle each callback with a Handles clause. Events are raised on whichever thread invokes
    ''' the interface method, which is why the handlers go through the thread-marshalling helpers.
    ''' </summary>
    Private Class RelayCB
        Implements LorroZo.Sockets.ISocketCallbackRecepient
        Public Event ClientStatusUpdate(ByVal sender As QSSTCPClientProxy, ByVal msg As String)
        Public Event DataSent(ByVal sender As QSSTCPClientProxy, ByVal msg As TELTANORCommandPacket)
        Public Event DataReceived(ByVal sender As QSSTCPClientProxy, ByVal msg As TELTANORCommandPacket)
        Public Event ClientSocketError(ByVal sender As QSSTCPClientProxy, ByVal info As Exception)
        Public Event ClientConnected(ByVal sender As QSSTCPClientProxy, ByVal socketKeys As GlobalObjects.TCPSocketKeys)
        Public Event ClientDisconnected(ByVal sender As QSSTCPClientProxy, ByVal msg As String)

        Public Sub OnClientConnected(ByVal sender As QSSTCPClientProxy, ByVal socketKeys As GlobalObjects.TCPSocketKeys) Implements LorroZo.Sockets.ISocketCallbackRecepient.OnClientConnected
            RaiseEvent ClientConnected(sender, socketKeys)

        End Sub

        ' Fires upon disconnect from server socket
        Public Sub OnClientDisconnected(ByVal sender As QSSTCPClientProxy, ByVal msg As String) Implements LorroZo.Sockets.ISocketCallbackRecepient.OnClientDisconnected
            RaiseEvent ClientDisconnected(sender, msg)

        End Sub

        ' Fires upon low level socket exception
        Public Sub OnClientSocketError(ByVal sender As QSSTCPClientProxy, ByVal info As Exception) Implements LorroZo.Sockets.ISocketCallbackRecepient.OnClientSocketError
            RaiseEvent ClientSocketError(sender, info)

        End Sub

        Public Sub OnClientStatusUpdate(ByVal sender As QSSTCPClientProxy, ByVal msg As String) Implements LorroZo.Sockets.ISocketCallbackRecepient.OnClientStatusUpdate
            RaiseEvent ClientStatusUpdate(sender, msg)

        End Sub

        Public Sub OnDataReceived(ByVal sender As QSSTCPClientProxy, ByVal msg As TELTANORCommandPacket) Implements LorroZo.Sockets.ISocketCallbackRecepient.OnDataReceived
            RaiseEvent DataReceived(sender, msg)

        End Sub

        Public Sub OnDataSent(ByVal sender As QSSTCPClientProxy, ByVal msg As TELTANORCommandPacket) Implements LorroZo.Sockets.ISocketCallbackRecepient.OnDataSent
            RaiseEvent DataSent(sender, msg)

        End Sub

    End Class

    ''' <summary>
    ''' The one proxy the form uses. It is Nothing until the first connect attempt and is replaced
    ''' on every later attempt.
    ''' </summary>
    Private _proxyMF01 As LorroZo.Sockets.QSSTCPClientProxy
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below receive its events; it is also the
    ''' recipient handed to CreateSocket.
    ''' </summary>
    Private WithEvents _proxyCB1 As New RelayCB
    Private sType As IAttachService.ServerType
    ''' <summary>
    ''' The server name never changes here, while sType is chosen from the radio buttons each time
    ''' btnSend is clicked.
    ''' </summary>
    Private sName As IAttachService.ServerNames = IAttachService.ServerNames.MF01
    ''' <summary>
    ''' Serialises UpdateStatus1 callers so that status lines from different threads enter
    ''' SetStatus1 one at a time.
    ''' </summary>
    Private _lock As New Object
    Private WithEvents bw As New System.ComponentModel.BackgroundWorker

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        On Error Resume Next
        ' Because of On Error Resume Next, a failed icon lookup leaves the form's default icon and
        ' construction continues.
        Me.Icon = TELTANORNetBase.TELTANORGlobal.GetTELTANORIcon("icoGETSERVER24")

    End Sub

    Delegate Sub ButtonTextUpdater(ByVal btn As Button, ByVal txt As String, ByVal enable As Boolean)
    Delegate Sub GroupBoxTextUpdater(ByVal GB As GroupBox, ByVal txt As String, ByVal enable As Boolean)

    Private Sub btnSend_Click(sender As Object, e As EventArgs) Handles btnSend.Click
        ' Load checks rbLinux, so Linux is used unless the user picks HP.
        If rbHP.Checked Then
            sType = IAttachService.ServerType.HP
        Else
            sType = IAttachService.ServerType.Linux
        End If

        Dim msg = ""

        ' Connects only when there is no proxy or it is not connected; a click while connected
        ' does nothing.
        If _proxyMF01 Is Nothing OrElse Not _proxyMF01.Connected Then
            ' The button stays disabled until the ClientConnected or ClientDisconnected handler
            ' sets it again, or until the connect below fails.
            UpdateButtonStatus(btnSend, "Connecting", False)
            LogCorrespondence("Service", "Sending connect request: " & [Enum].GetName(GetType(IAttachService.ServerType), sType) & "/" & [Enum].GetName(GetType(IAttachService.ServerNames), sName))
            Dim proxy = CreateSocket(sType, sName, _proxyCB1, msg)
            _proxyMF01 = proxy
            ' When the attempt yields no proxy or an unconnected one, the button is re-enabled as
            ' Connect.
            If proxy Is Nothing OrElse Not proxy.Connected Then UpdateButtonStatus(btnSend, "Connect", True)
        End If

    End Sub

    Private Sub btn_Multi_Click(sender As Object, e As EventArgs) Handles btn_Multi.Click
        ' Before btnSend has ever run, sType still holds the enum's default value, so this connect
        ' uses that type.
        If _proxyMF01 Is Nothing OrElse Not _proxyMF01.Connected Then
            _proxyMF01 = CreateSocket(sType, sName, _proxyCB1, "")
        Else

            Dim procString As String = txtMessage.Text

            ' Every field comes straight from the text boxes, and the free text from txtMessage
            ' becomes the packet body.
            Dim p As New TELTANORCommandPacket(TELTANORPacketTypes.Command, txtApp.Text, txtModule.Text, txtTask.Text, txtCmd.Text, txtOpt.Text, txtStatus.Text, procString, True, True)

            LogCorrespondence("Service", "Packet to server: " & p.ToString)
            _proxyMF01.SendToServer(p)

        End If

    End Sub

    Private Sub UpdateStatus1(ByVal msg As String)
        Dim lockTaken As Boolean = False
        Try
            ' Passing lockTaken lets the Finally block release the lock only if Enter actually
            ' acquired it. Any exception from SetStatus1 is swallowed here.
            System.Threading.Monitor.Enter(_lock, lockTaken)
            SetStatus1(msg)
        Catch exc As Exception
        Finally
            If lockTaken Then
                System.Threading.Monitor.Exit(_lock)
            End If
        End Try
    End Sub

    Private Sub ThreadProcSafe1(ByVal msg As Object)
        SetStatus1(msg)
    End Sub

    Private Delegate Sub SetStatusCallback1(ByVal msg As Object)

    ''' <summary>
    ''' Safe to call from any thread: off the UI thread it calls itself again through BeginInvoke
    ''' with the trimmed text. The lines are queued in order, and the socket thread does not wait
    ''' for the UI thread while UpdateStatus1 holds the lock that the UI thread's own updates take.
    ''' </summary>
    Private Sub SetStatus1(msg As Object)
        Try
            If Me.IsDisposed Then Exit Sub
            If ListBox1.IsDisposed Then Exit Sub
            ' Trims the text and replaces a blank result, so an input of "   " is listed as
            ' "<Blank Message>".
            Dim s As String = Trim(msg.ToString())
            If String.IsNullOrWhiteSpace(s) Then
                s = "<Blank Message>"
            End If
            If Me.ListBox1.InvokeRequired Then
                ' This is a worker thread so delegate the task.
                Dim d As New SetStatusCallback1(AddressOf SetStatus1)
                ' BeginInvoke queues the call and returns at once. The queued call receives the
                ' trimmed text, so on the UI thread it passes the blank check unchanged.
                Me.BeginInvoke(d, s)
            Else
                Me.ListBox1.Items.Add(s)
                ' Scrolls to the newest line: with 5 items, TopIndex becomes 4.
                Me.ListBox1.TopIndex = Me.ListBox1.Items.Count - 1
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub UpdateGroupBoxStatus(ByVal GB As GroupBox, ByVal txt As String, ByVal enable As Boolean)
        If GB.InvokeRequired Then
            ' Unlike SetStatus1, Invoke blocks the calling thread until the UI thread has applied
            ' the change. It re-enters this method with the same arguments.
            Me.Invoke(New GroupBoxTextUpdater(AddressOf UpdateGroupBoxStatus), GB, txt, enable)
        Else
            ' An empty txt keeps the current caption and only toggles Enabled; the connect and
            ' disconnect handlers pass "" for the group box.
            If txt.Length > 0 Then GB.Text = txt
            GB.Enabled = enable
        End If
    End Sub

    Private Sub UpdateButtonStatus(ByVal btn As Button, ByVal txt As String, ByVal enable As Boolean)
        Try
            ' Assign the result of the method call to the button control.
            If btn.InvokeRequired Then
                ' Same synchronous re-entry through Invoke as UpdateGroupBoxStatus, but any
                ' exception, including one from the Invoke itself, is discarded.
                Me.Invoke(New ButtonTextUpdater(AddressOf UpdateButtonStatus), btn, txt, enable)
            Else
                If txt.Length > 0 Then btn.Text = txt
                btn.Enabled = enable
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Disconnects on close and ignores errors, so a socket failure cannot stop the form from
    ''' closing.
    ''' </summary>
    Private Sub frmSocketTest_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            If Not _proxyMF01 Is Nothing Then
                _proxyMF01.Disconnect()
            End If
        Catch ex As Exception
        End Try
    End Sub


    Private Sub btnDisconnect_Click(sender As System.Object, e As System.EventArgs) Handles btnDisconnect.Click
        Try
            ' Before any connect the proxy is Nothing; the resulting exception is swallowed like
            ' any other disconnect failure.
            _proxyMF01.Disconnect()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub frmSocketTest_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        rbLinux.Checked = True
        On Error Resume Next
        ' Brings a window that opened minimised back to normal size and focuses it.
        If Me.WindowState = FormWindowState.Minimized Then
            Me.WindowState = FormWindowState.Normal
            Me.Activate()
        End If
    End Sub

    ''' <summary>
    ''' On connect the send button is disabled and shows the session ID, while Disconnect and the
    ''' test group box are enabled.
    ''' </summary>
    Private Sub _proxyCB1_ClientConnected1(sender As QSSTCPClientProxy, socketKeys As GlobalObjects.TCPSocketKeys) Handles _proxyCB1.ClientConnected
        Dim pendingMsg As String = "Socket connected: " & socketKeys.ToString
        LogCorrespondence("Service", pendingMsg)
        UpdateStatus1(pendingMsg)
        UpdateButtonStatus(btnSend, "Connected - " & socketKeys.SessionID, False)
        UpdateButtonStatus(btnDisconnect, "Disconnect", True)

        UpdateGroupBoxStatus(gbMulti, "", True) ' Enable test group box


    End Sub
    ''' <summary>
    ''' Reverses the connect handler: Connect is re-enabled, and Disconnect and the test group box
    ''' are disabled.
    ''' </summary>
    Private Sub _proxyCB1_ClientDisconnected1(sender As QSSTCPClientProxy, msg As String) Handles _proxyCB1.ClientDisconnected
        Dim pendingMsg As String = "Socket disconnected: " & msg
        LogCorrespondence("Service", pendingMsg)
        UpdateStatus1(pendingMsg)
        UpdateButtonStatus(btnSend, "Connect", True)
        UpdateButtonStatus(btnDisconnect, "Disconnect", False)
        UpdateGroupBoxStatus(gbMulti, "", False) ' Disable test group box

    End Sub
    ''' <summary>
    ''' Only logs the error; button states are left for the disconnect handler to change.
    ''' </summary>
    Private Sub _proxyCB1_ClientSocketError1(sender As QSSTCPClientProxy, info As Exception) Handles _proxyCB1.ClientSocketError
        Dim msg = info.Message
        Dim pendingMsg As String = "Socket exception: " & msg
        LogCorrespondence("Service", "Socket interruption: " & msg.ToString)
        UpdateStatus1(pendingMsg)
    End Sub
    Private Sub _proxyCB1_ClientStatusUpdate1(sender As QSSTCPClientProxy, msg As String) Handles _proxyCB1.ClientStatusUpdate

        Dim pendingMsg As String = "Update from server: " & msg

        ' The log file receives the raw server text, while the list box line carries the prefix.
        LogCorrespondence("Service", msg)
        UpdateStatus1(pendingMsg)

    End Sub

    Private Sub _proxyCB1_DataReceived1(sender As QSSTCPClientProxy, msg As TELTANORCommandPacket) Handles _proxyCB1.DataReceived

        Dim pendingMsg As String = "Packet from server: " & msg.ToString
        LogCorrespondence("Service", pendingMsg)
        UpdateStatus1(pendingMsg)
    End Sub
    ''' <summary>
    ''' The log and the list box receive the same packet text, with slightly different prefixes.
    ''' </summary>
    Private Sub _proxyCB1_DataSent1(sender As QSSTCPClientProxy, msg As TELTANORCommandPacket) Handles _proxyCB1.DataSent
        LogCorrespondence("Service", "Packet to server: " & msg.ToString)
        Dim pendingMsg As String = "Packet To server: " & msg.ToString
        UpdateStatus1(pendingMsg)

    End Sub

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        On Error Resume Next
        ' Clears only the on-screen list; lines already written through LogCorrespondence are
        ' unaffected.
        ListBox1.Items.Clear()
    End Sub


    Private Sub bw_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bw.DoWork

    End Sub
End Class
