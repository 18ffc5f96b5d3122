' A control window that runs Entrypoint.main on a cancellable BackgroundWorker, with btnMF01 or
' btnHR01 choosing the mode through Entrypoint._UseMF01 before starting it. While a run is active,
' btnMF01 is disabled and Button3 is enabled; completion reverses this. ListBox1 serves as the
' log. Closing the window only hides it, and TerminateApplication ends the process.
Imports LorroZo.TELTANORNetBase.Support
Imports LorroZo.TELTANORNetBase
Imports System.ComponentModel

Public Class frmMain
    Implements LorroZo.TELTANORNetBase.ITerminator
    Dim stopRequested As Boolean = False
    Private WithEvents worker As New BackgroundWorker With {.WorkerSupportsCancellation = True}

    Private Sub btnMF01_Click(sender As Object, e As EventArgs) Handles btnMF01.Click
        ' Entrypoint.main reads this flag on the worker thread, so it must be set before
        ' RunWorkerAsync; btnHR01 sets it False instead.
        Entrypoint._UseMF01 = True
        btnMF01.Enabled = False : Button3.Enabled = True : worker.RunWorkerAsync()
    End Sub

    Public Sub LogMsg(msg As String)
        ListBox1.Items.Add(msg)
    End Sub

    Public Sub ClearLogs()
        ListBox1.Items.Clear()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ClearLogs()
    End Sub

    Public Sub TerminateApplication(ByVal sender As Object, ByVal reason As String) Implements LorroZo.TELTANORNetBase.ITerminator.TerminateApplication
        AttachService.ThreadSafeLogCorrespondence(Me, "Terminate called")
        ' Ends the whole process with EXIT_ABORTIVE straight after logging, from whichever thread
        ' calls it.
        Environment.Exit(EXIT_ABORTIVE)
    End Sub

    Private Sub worker_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs) Handles worker.DoWork
        Entrypoint.main(Nothing)
    End Sub

    Private Sub worker_ProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs) Handles worker.ProgressChanged
    End Sub

    Private Sub worker_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs) Handles worker.RunWorkerCompleted
        btnMF01.Enabled = True
        Button3.Enabled = False
        ' RunWorkerCompleted is raised on the UI thread, so the controls can be touched directly;
        ' the caption shows the session ID read from Entrypoint._MySocketProxy after the run.
        btnMF01.Text = Entrypoint._MySocketProxy.QCCClientSessionID.ToString
    End Sub

    Public Sub New()

        InitializeComponent()

        On Error Resume Next

        'Set the icon
        Me.Icon = TELTANORGlobal.GetTELTANORIcon("icoGETSERVER24")
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        ' CancelAsync only sets the worker's CancellationPending flag; it does not stop
        ' Entrypoint.main by itself.
        worker.CancelAsync()
    End Sub

    Private Sub frmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Me.Hide()
        ' Cancelling the close keeps this form and any running worker alive; the window is just
        ' hidden.
        e.Cancel = True
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        TELTANORGlobal.ShowStatus()
    End Sub

    Private Sub btnHR01_Click(sender As Object, e As EventArgs) Handles btnHR01.Click
        Entrypoint._UseMF01 = False
        btnMF01.Enabled = False : Button3.Enabled = True : worker.RunWorkerAsync()
    End Sub
End Class
