Imports System.Windows.Forms

Public Class SocketTestWindowTests

    Private Shared Function Find(Of T As Control)(form As Form, name As String) As T
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    Private Shared Function WaitForLine(list As ListBox, text As String) As Boolean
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
            Assert.Empty(list.Items)
            Find(Of Button)(form, "btnDisconnect").PerformClick()
            Assert.True(WaitForLine(list, "Socket disconnected"))
        End Using
    End Sub

End Class
