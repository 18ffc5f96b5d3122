' A single shared progress window that callers drive through shared methods to set its caption,
' show a clamped percentage, center it over another form, and show or close it. The shared
' instance frm is rebuilt whenever it is Nothing or disposed. Caption and percent updates marshal
' themselves onto the UI thread with Invoke and then re-enter the same method. Errors are
' swallowed by empty Catch blocks or On Error Resume Next.
Imports System.Windows.Forms
Imports LorroZo.TELTANORNetBase
Imports System.ServiceModel

Public Class frmProgress
    ''' <summary>
    ''' The one-argument overloads, ShowForm and CloseForm all use this instance, and each rebuilds
    ''' it first if it is gone.
    ''' </summary>
    Private Shared frm As New frmProgress
    Delegate Sub ProgressUpdater(ByVal Percent As Integer)
    Delegate Sub CaptionUpdater(ByVal theForm As frmProgress, ByVal Caption As String)
#Region "Utility Functions"

    Public Shared Sub CenterForm(ByVal frm As frmProgress, ByRef theForm As Form)
        Dim TitleHeight As Integer
        Dim BorderWidth As Integer
        Dim TopPosition As Integer
        Dim LeftPosition As Integer

        Try

            BorderWidth = theForm.Width - theForm.ClientSize.Width
            TitleHeight = theForm.Height - theForm.ClientSize.Height
            ' Offsets are measured from theForm's outer corner. For example, a form 816 wide with
            ' a client width of 800 gives BorderWidth 16, and a progress form 300 wide gets
            ' (816-16-300)/2 = 250. A remainder such as 249.5 rounds away from zero to 250.
            LeftPosition = CInt(Math.Round((((theForm.Width) - BorderWidth) - (frm.Width)) / 2, 0, MidpointRounding.AwayFromZero))
            TopPosition = CInt(Math.Round((((theForm.Height) - TitleHeight) - (frm.Height)) / 2, 0, MidpointRounding.AwayFromZero))
            frm.Left = theForm.Left + LeftPosition
            frm.Top = theForm.Top + TopPosition

        Catch ex As Exception


        End Try
    End Sub

    Public Shared Sub CenterForm(ByRef theForm As Form)
        Dim TitleHeight As Integer
        Dim BorderWidth As Integer
        Dim TopPosition As Integer
        Dim LeftPosition As Integer


        Try

            If frm Is Nothing OrElse frm.IsDisposed Then
                'If form is no longer there then get a fresh one
                frm = New frmProgress
            End If

            BorderWidth = theForm.Width - theForm.ClientSize.Width
            TitleHeight = theForm.Height - theForm.ClientSize.Height

            LeftPosition = CInt(Math.Round((((theForm.Width) - BorderWidth) - (frm.Width)) / 2, 0, MidpointRounding.AwayFromZero))
            TopPosition = CInt(Math.Round((((theForm.Height) - TitleHeight) - (frm.Height)) / 2, 0, MidpointRounding.AwayFromZero))

            frm.Left = theForm.Left + LeftPosition
            frm.Top = theForm.Top + TopPosition

        Catch ex As Exception


        End Try

    End Sub
    Public Shared Sub SetFormCaption(ByVal theForm As frmProgress, ByVal Caption As String)
        Try
            With theForm
                If .InvokeRequired Then
                    ' Invoke blocks until the UI thread reruns this method with the same form and
                    ' caption; there InvokeRequired is False and the Else branch sets Text.
                    .Invoke(New CaptionUpdater(AddressOf SetFormCaption), New Object() _
                             {theForm, Caption})
                Else
                    .Text = Caption
                End If
            End With

        Catch ex As Exception

        End Try

    End Sub

    Public Shared Sub SetFormCaption(ByVal Caption As String)
        Try

            If frm Is Nothing OrElse frm.IsDisposed Then
                'If form is no longer there then get a fresh one
                frm = New frmProgress
            End If


            With frm

                If .InvokeRequired Then
                    ' CaptionUpdater's signature picks the two-argument overload, so the
                    ' marshalled call goes to the form-taking version with frm.
                    .Invoke(New CaptionUpdater(AddressOf SetFormCaption), New Object() _
                             {frm, Caption})
                Else
                    .Text = Caption
                End If

            End With
        Catch ex As Exception
        End Try
    End Sub
    Public Shared Sub UpdateStatusPercent(ByVal Percent As Integer)

        Try
            ' Clamps to the ProgressBar range before any marshalling: 150 becomes 100 and -5
            ' becomes 0.
            If Percent < 0 Then Percent = 0
            If Percent > 100 Then Percent = 100

            If frm Is Nothing OrElse frm.IsDisposed Then
                'If form is no longer there then get a fresh one
                frm = New frmProgress
            End If

            With frm
                If .ProgressBar1.InvokeRequired Then
                    ' The clamped value is passed on, and the rerun on the UI thread takes the
                    ' Else branch.
                    .Invoke(New ProgressUpdater(AddressOf UpdateStatusPercent), _
                     New Object() {Percent})
                Else
                    .ProgressBar1.Value = Percent
                    .Percent.Text = Percent.ToString & "%"

                    If frm.Visible Then
                        frm.Activate()
                    Else
                        frm.Show()
                        frm.Activate()
                    End If


                    .ProgressBar1.Refresh()
                    ' DoEvents processes pending window messages so the bar and label repaint even
                    ' when this is called from a long loop on the UI thread.
                    Application.DoEvents()
                End If

            End With
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "Shared Form Functions"

    Public Shared Sub ShowForm()
        On Error Resume Next

        If frm Is Nothing OrElse frm.IsDisposed Then
            'If form is no longer there then get a fresh one
            frm = New frmProgress
        End If

        If frm.Visible Then
            frm.Activate()
        Else
            frm.Show()
            frm.Activate()
        End If

    End Sub
    Public Shared Sub CloseForm()
        On Error Resume Next

        If frm Is Nothing OrElse frm.IsDisposed Then
            Exit Sub
        End If

        ' Closing a form shown with Show disposes it, which is why the other entry points check
        ' IsDisposed and create a fresh instance.
        frm.Close()

    End Sub
#End Region
    Public Sub New()
        InitializeComponent()
        ' If the icon cannot be loaded, the form keeps its default icon.
        On Error Resume Next

        'Set the icon
        Me.Icon = TELTANORGlobal.GetTELTANORIcon("icoFOLDER24")
    End Sub
End Class
