Imports System.Windows.Forms

''' <summary>
''' The service window (frmMain) connected once per run to the stand-in server as the control center through its
''' "Connect to MF01" button, pumped on the test's thread as the other window tests do; the host's socket settings go first.
''' </summary>
Public Class ControlCenterWindow
    Public Shared Form As frmMain

    Private Class PumpedContext
        Inherits Threading.SynchronizationContext
        Public ReadOnly Posted As New Concurrent.BlockingCollection(Of Action)
        Public Overrides Sub Post(d As Threading.SendOrPostCallback, state As Object)
            Posted.Add(Sub() d(state))
        End Sub
    End Class
    Private Shared _caption As String

    ''' <summary>Clicks Connect to MF01 (once) and returns the button's caption after the worker completed.</summary>
    Public Shared Function Connect() As String
        SyncLock GetType(ControlCenterWindow)
            If _caption IsNot Nothing Then Return _caption
            Using client As New WcfClient
                client.Service.SetGlobalSocketInfo(StandIn.SocketInfo())
            End Using
            Environment.SetEnvironmentVariable("TELTANOR_PORT", CStr(StandIn.Port))
            ' The worker reports its completion to the context its start ran in. Mono's WinForms context posts to
            ' the thread that first made one (maybe another test's), so this thread gets its own context and runs what
            ' is posted to it while it pumps the window; the one before is put back afterwards.
            Dim previous = Threading.SynchronizationContext.Current
            ' The click's first use of Entrypoint makes its frmMain, and a new control puts Mono's WinForms context
            ' back on this thread before the worker starts: make it now, before this thread's own context is set.
            Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(GetType(frmMain).Assembly.GetType("LorroZo.WCFServices.Services.Entrypoint").TypeHandle)
            Form = New frmMain
            Form.Show()
            Dim context As New PumpedContext
            Threading.SynchronizationContext.SetSynchronizationContext(context)
            Dim btn = CType(Form.Controls("btnMF01"), Button)
            btn.PerformClick()
            For i = 1 To 1200
                Application.DoEvents()
                Dim posted As Action = Nothing
                If context.Posted.TryTake(posted, 50) Then posted()
                If btn.Enabled AndAlso IsNumeric(btn.Text) Then _caption = btn.Text : Exit For
            Next
            Threading.SynchronizationContext.SetSynchronizationContext(previous)
            Return _caption
        End SyncLock
    End Function
End Class

''' <summary>The control-center connection.</summary>
Public Class ControlCenterTests

    <Fact>
    Public Sub ConnectToMF01PutsTheServersSessionNumberOnTheButton()
        Dim caption = ControlCenterWindow.Connect()
        Assert.Equal(LorroZo.QSSNETBase.TELTANORStartup.ClientSocket.QCCClientSessionID.ToString, caption)
        Assert.True(CInt(caption) > 1000)
        Assert.False(ControlCenterWindow.Form.Controls("Button3").Enabled)
    End Sub

End Class
