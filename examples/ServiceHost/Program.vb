' The start: plays the missing host program. Opens AttachService on net.tcp, shows the service window
' with every service log line, and reads typed commands that call the modGlobal hooks.
Public Module Program

    Public Const DEFAULT_PORT As Integer = 8733

    Function Address(port As Integer) As String
        Return "net.tcp://127.0.0.1:" & port & "/AttachService"
    End Function

    ''' <summary>Opens the service the way the host program does.</summary>
    Function OpenService(port As Integer) As System.ServiceModel.ServiceHost
        Dim host As New System.ServiceModel.ServiceHost(GetType(AttachService))
        host.AddServiceEndpoint(GetType(IAttachService), New NetTcpBinding(SecurityMode.None), Address(port))
        host.Open()
        Return host
    End Function

    Sub Main(args() As String)
        ' A non-numeric first argument makes CInt throw, so the program ends before the service
        ' opens.
        Dim port As Integer = If(args.Length > 0, CInt(args(0)), DEFAULT_PORT)
        Dim host = OpenService(port)
        Dim form As New frmMain
        ' Service notifications can arrive on other threads, so each line is marshalled to the UI
        ' thread; lines arriving before the handle exists are dropped.
        AddHandler Broadcaster.OnServiceNotificationReceived,
            Sub(sender, e, msg) If form.IsHandleCreated Then form.BeginInvoke(Sub() form.LogMsg(msg))
        ' Forcing the window handle into existence here, before the reader thread starts, lets its
        ' Invoke calls work at once and makes IsHandleCreated true for service log lines arriving
        ' before the form is shown.
        form.CreateControl()
        Dim h = form.Handle
        Console.WriteLine("AttachService listening on " & Address(port))
        Console.WriteLine("Commands: masterfiles, sockettest, attach, display N, list, disconnect, clients, clearclients, quit")
        ' A background thread does not keep the process alive once the form closes.
        Dim reader As New Threading.Thread(Sub() ReadCommands(form)) With {.IsBackground = True}
        reader.Start()
        Application.Run(form)
    End Sub

    Sub ReadCommands(form As frmMain)
        Do
            Dim line = Console.ReadLine()
            ' ReadLine gives Nothing at end of input, which ends only the reader; the window stays
            ' open.
            If line Is Nothing Then Exit Do
            Dim words = line.Trim.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
            If words.Length = 0 Then Continue Do
            ' Invoke waits until the command finishes on the UI thread, so commands run one at a
            ' time and in order.
            form.Invoke(Sub() RunCommand(form, words))
        Loop
    End Sub

    Sub RunCommand(form As frmMain, words() As String)
        Select Case words(0).ToLower
            Case "masterfiles" : LaunchMasterfiles("ServiceHost")
            Case "sockettest" : LaunchSocketTestForm()
            Case "attach" : TestLaunchAttachments("ServiceHost")
            ' A missing or non-numeric index falls back to 0; for example "display 3" passes 3.
            Case "display" : TestDisplayAttachment("ServiceHost", If(words.Length > 1 AndAlso IsNumeric(words(1)), CInt(words(1)), 0))
            Case "list"
                Dim list = TestGetAttachmentsList("ServiceHost")
                If list.HasFiles Then
                    For Each row As System.Data.DataRow In list.Attachment_DataSet.Tables(0).Rows
                        Console.WriteLine(String.Join(" | ", row.ItemArray))
                    Next
                Else
                    Console.WriteLine("no attachments")
                End If
            Case "disconnect" : DisconnectMF01Socket("ServiceHost")
            Case "clients"
                ' Nothing from the client list is treated as an empty list.
                For Each name In If(GetConnectedClientNames(), {})
                    Console.WriteLine(name)
                Next
            Case "clearclients" : ClearConnectedClientList()
            Case "quit" : form.TerminateApplication("ServiceHost", "quit")
            Case Else : Console.WriteLine("unknown command: " & words(0))
        End Select
    End Sub

End Module
