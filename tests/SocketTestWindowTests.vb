Imports System.Windows.Forms

''' <summary>
''' Shows frmSocketTest, clicks its buttons and waits for lines in its list, pumping window messages
''' on the thread that made the form.
''' </summary>
Public Class SocketTestWindowTests

    Private Shared Function Find(Of T As Control)(form As Form, name As String) As T
        ' The search includes nested controls and takes the first match; an
        ' IndexOutOfRangeException follows if none is found.
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    Private Shared Function WaitForLine(list As ListBox, text As String) As Boolean
        ' 100 tries at 50 ms give about five seconds, and DoEvents lets the window add its lines
        ' in between.
        For i = 1 To 100
            Application.DoEvents()
            If list.Items.Cast(Of Object).Any(Function(item) CStr(item).Contains(text)) Then Return True
            Threading.Thread.Sleep(50)
        Next
        Return False
    End Function

    <Fact>
    Public Sub ConnectSendDisconnectListEachSocketEvent()
        Using client As New WcfClient
            client.Service.SetGlobalSocketInfo(StandIn.SocketInfo())
            ' This two-way call returns only after the settings call before it has been handled.
            client.Service.GetCurrentVersion()
        End Using
        Using form As New frmSocketTest
            form.Show()
            Dim list = Find(Of ListBox)(form, "ListBox1")
            Find(Of Button)(form, "btnSend").PerformClick()
            Assert.True(WaitForLine(list, "Socket connected"))
            Find(Of Button)(form, "btn_Multi").PerformClick()
            Assert.True(WaitForLine(list, "Cmd=20 Opt=01 Status=03"))
            Find(Of Button)(form, "Button1").PerformClick()
            ' Button1 empties the event list.
            Assert.Empty(list.Items)
            Find(Of Button)(form, "btnDisconnect").PerformClick()
            Assert.True(WaitForLine(list, "Socket disconnected"))
        End Using
    End Sub

    <Fact>
    Public Sub ASocketAskedForByAnEventDuringAPendingConnectDoesNotHangTheWindow()
        ' Port 0 takes any free port; the listener is never accepted from and never replies.
        Dim silent As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        silent.Start()
        Dim info = StandIn.SocketInfo()
        info.ServerInfoTable = {New IAttachService.ServerInfo(IAttachService.ServerType.Linux, IAttachService.ServerNames.MF01, "127.0.0.1", CStr(CType(silent.LocalEndpoint, Net.IPEndPoint).Port))}
        Using client As New WcfClient
            client.Service.SetGlobalSocketInfo(info)
            client.Service.GetCurrentVersion()
        End Using
        ' Dropping the host's MF01 socket makes the next request open a new one to the silent
        ' listener.
        DisconnectMF01Socket("ServiceHost")
        Dim nestedReturned As Boolean
        ' The window connects to a server that never answers; meanwhile its timer asks for the attachments' socket.
        Dim ui As New Threading.Thread(Sub()
                                          Using form As New frmSocketTest, timer As New Timer With {.Interval = 200}
                                              form.Show()
                                              AddHandler timer.Tick, Sub()
                                                                         timer.Stop()
                                                                         ' The timer fires while the window's connect is
                                                                         ' pending, and this nested request must return.
                                                                         TestGetAttachmentsList("ServiceHost")
                                                                         nestedReturned = True
                                                                         ' Stopping the listener ends the pending connect, so
                                                                         ' the click can return and the thread can end.
                                                                         silent.Stop()
                                                                     End Sub
                                              timer.Start()
                                              Find(Of Button)(form, "btnSend").PerformClick()
                                          End Using
                                      End Sub) With {.IsBackground = True}
        ui.Start()
        Try
            Assert.True(ui.Join(30000))
            Assert.True(nestedReturned)
        Finally
            ' The listener is stopped again in case the timer never fired, and the usual settings
            ' are restored for later tests.
            silent.Stop()
            Using client As New WcfClient
                client.Service.SetGlobalSocketInfo(StandIn.SocketInfo())
            End Using
        End Try
    End Sub

End Class
