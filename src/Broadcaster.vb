' Relays service notifications to listeners through three shared events, one for log
' correspondence and one each for clients joining and leaving. Code inside the assembly raises
' them through the Friend methods; the correspondence path always passes EventArgs.Empty.
Option Strict On
Option Explicit On

''' <summary>
''' Purpose: Broadcast notifications to clients of the WCF service
''' </summary>
Public Class Broadcaster
    ''' <summary>
    ''' Shared events belong to the type, so a handler stays attached for the life of the process
    ''' until it is removed with RemoveHandler.
    ''' </summary>
    Public Shared Event OnServiceNotificationReceived(ByVal sender As Object, ByVal e As System.EventArgs, ByVal msg As String)
    Public Shared Event ClientJoined(ByVal sender As Object, ByVal e As System.EventArgs, ByVal msg As String)
    Public Shared Event ClientLeft(ByVal sender As Object, ByVal e As System.EventArgs, ByVal msg As String)


    Friend Shared Sub onLogCorrespondence(sender As Object, ByVal msg As String)
        RaiseEvent OnServiceNotificationReceived(sender, EventArgs.Empty, msg)
    End Sub

    Friend Shared Sub onClientJoined(sender As Object, e As EventArgs, ByVal msg As String)
        RaiseEvent ClientJoined(sender, e, msg)
    End Sub

    Friend Shared Sub onClientLeft(sender As Object, e As EventArgs, ByVal msg As String)
        RaiseEvent ClientLeft(sender, e, msg)
    End Sub


End Class
