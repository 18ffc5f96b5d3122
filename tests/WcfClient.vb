''' <summary>A WCF client of AttachService, with its callback, against the service hosted as the host does it.</summary>
Public Class WcfClient
    Implements IAttachService.IClientMessageCallback, IDisposable

    Private Shared _host As System.ServiceModel.ServiceHost
    Public Shared ReadOnly Port As Integer = StandIn.FreePort()

    Public ReadOnly Messages As New Concurrent.BlockingCollection(Of String)
    Public ReadOnly Service As IAttachService
    Private ReadOnly _factory As DuplexChannelFactory(Of IAttachService)

    Public Sub New()
        SyncLock GetType(WcfClient)
            If _host Is Nothing Then _host = ServiceHost.Program.OpenService(Port)
        End SyncLock
        ' Mono's net.tcp listener now and then loses a connection it accepted, and the client then waits
        ' for ever for the handshake: open on another thread and try again with a new connection.
        For attempt = 1 To 5
            _factory = New DuplexChannelFactory(Of IAttachService)(New InstanceContext(Me), New NetTcpBinding(SecurityMode.None), ServiceHost.Program.Address(Port))
            Service = _factory.CreateChannel()
            Dim channel = CType(Service, ICommunicationObject)
            If Threading.Tasks.Task.Run(Sub() channel.Open()).Wait(5000) Then Exit For
            _factory.Abort()
        Next
    End Sub

    ''' <summary>The next callback text, or Nothing after the timeout.</summary>
    Public Function NextMessage(Optional seconds As Integer = 10) As String
        Dim msg As String = Nothing
        Messages.TryTake(msg, seconds * 1000)
        Return msg
    End Function

    Public Sub SendMessageToClient(msg As String) Implements IAttachService.IClientMessageCallback.SendMessageToClient
        Messages.Add(msg)
    End Sub

    Public Sub SocketConnected(appToken As String, socketHandle As String) Implements IAttachService.IClientMessageCallback.SocketConnected
        Messages.Add("SocketConnected " & socketHandle)
    End Sub

    Public Sub SocketDataReceived(handle As String, packet As String) Implements IAttachService.IClientMessageCallback.SocketDataReceived
        Messages.Add("SocketDataReceived " & packet)
    End Sub

    ''' <summary>Abort, not Close: a Mono client's Close hangs until its timeout.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        CType(Service, ICommunicationObject).Abort()
        _factory.Abort()
    End Sub
End Class
