' Stand-in for the maker's framework library LorroZo.TELTANORNetBase (not available): called members only.
Imports System.Drawing
Imports LorroZo.ConstantsAndStructures.TELTANORDataStructures
Imports LorroZo.Sockets

Namespace Global.LorroZo.TELTANORNetBase

    ''' <summary>A masterfile record that decodes itself from the server's fixed-width text.</summary>
    Public Interface IMasterfileRetriever
        Function StringToObject(str As String, serverDataType As String) As Object
    End Interface

    ''' <summary>A window that can end the application.</summary>
    Public Interface ITerminator
        Sub TerminateApplication(sender As Object, reason As String)
    End Interface

    Public Enum LogLevel
        Info = 5
    End Enum

    Public Class TraceSwitch
        Public Enum TracePriority
            One = 1
            Two = 2
        End Enum
    End Class

    Public Class Constants
        Public Const vbSpace As String = " "
    End Class

    Public Class CoreRoutines
        ''' <summary>"08" gives "2008"; a 4-digit year stays.</summary>
        Public Shared Function getFullYear(value As String) As String
            value = If(value, "").Trim
            If value.Length = 4 OrElse Not IsNumeric(value) Then Return value
            Return (2000 + CInt(value) Mod 100).ToString
        End Function
    End Class

    ''' <summary>The logged-on user's settings.</summary>
    Public Class TELTANORClass
        Public Shared UserDiNo As String = ""
        Public Shared UserYear As String = ""
        Public Shared Info As New GlobalSocketInfo

        Public Class GlobalSocketInfo
            Public Property SessionID As String
            Public Property UserDiNo As String
            Public Property UserYear As String
            Public Property UserSite As String
            Public Property SERVER_VERSION_INFO As String
            Public Property TELTANORMode As String
            Public Property ServerDataType As String
            Public Property Username As String
            Public Property ServerUsername As String
            Public Property ConnectionWaitTime As Integer
            Public Property EnableLogging As Boolean
        End Class

        Public Shared Sub SetGlobalSocketInfo(value As GlobalSocketInfo)
            Info = value
            UserDiNo = value.UserDiNo
            UserYear = value.UserYear
        End Sub
    End Class

    Public Class TELTANORGlobal
        Public Enum EnumStatusLevelType
            INFORMATION = 5
        End Enum

        Public Shared ApplicationFriendlyName As String = ""
        Public Shared CmdLineDictionary As New Dictionary(Of String, String)
        Public Shared TELTANORPathDataQCCUser As String = IO.Path.Combine(IO.Path.GetTempPath, "TELTANOR", "QCCUser")
        Public Shared TELTANORPathDataIXSARIXUser As String = TELTANORPathDataQCCUser
        Public Shared ReadOnly StatusLines As New List(Of String)
        Public Shared ProgressIcon As Icon

        Public Shared Sub AddStatus(level As Integer, msg As String)
            SyncLock StatusLines
                StatusLines.Add(Now.ToString("HH:mm:ss") & " [" & level & "] " & msg)
            End SyncLock
        End Sub

        ''' <summary>Shows the status lines collected by AddStatus.</summary>
        Public Shared Sub ShowStatus()
            SyncLock StatusLines
                MsgBox(String.Join(vbCrLf, StatusLines.ToArray), MsgBoxStyle.Information, ApplicationFriendlyName)
            End SyncLock
        End Sub

        ''' <summary>The framework's icons are not here: a blank placeholder.</summary>
        Public Shared Function GetTELTANORIcon(name As String) As Icon
            Using bmp As New Bitmap(16, 16)
                Return Icon.FromHandle(bmp.GetHicon)
            End Using
        End Function

        Public Shared Sub UpdateProgressIcon(value As Icon)
            ProgressIcon = value
        End Sub

        ''' <summary>String resources: the environment variable TELTANOR_&lt;name&gt;, else the local setting.</summary>
        Public Shared Function GetTELTANORStringRes(name As String) As String
            Dim value = Environment.GetEnvironmentVariable("TELTANOR_" & name)
            If Not String.IsNullOrEmpty(value) Then Return value
            Select Case name
                Case "PORT" : Return "9500"
                Case "SID" : Return "0"
                Case "HOST" : Return "127.0.0.1"
            End Select
            Return ""
        End Function
    End Class

    Public Class TELTANORExceptionManager
        Public Shared Function GetExceptionDetail(ex As Exception) As String
            Return ex.ToString
        End Function

        Public Shared Sub LogException(ex As Exception, show As Boolean)
            TELTANORGlobal.AddStatus(1, ex.ToString)
        End Sub

        ''' <summary>No mail service here: the exception is only logged.</summary>
        Public Shared Sub EmailException(ex As Exception)
            LogException(ex, False)
        End Sub
    End Class

    ''' <summary>The control-center socket of a task.</summary>
    Public Class TELTANORSocketProxy
        Public Structure MessageHeaderNET
            Public strCmd As String
            Public strOpt As String
            Public strStatus As String
            Public strNum_Recs As String
            Public strRec_Size As String
        End Structure

        Public Enum ServerRequestStatus
            Pending
            Completed
            TimedOut
            Failed
        End Enum

        Public Delegate Sub ReplyHandler(sender As Object, ByRef MH As MessageHeaderNET, strInfo As String, status As ServerRequestStatus)

        Public Property Handle As String = ""
        Public Property QCCClientSessionID As Integer
        Public Property ServerDataType As String = ""
        Public Property TaskInfo As ServerTaskInfo
        ''' <summary>How long SendCommand waits for each reply packet before the timeout sub is called.</summary>
        Public Property TimeoutSeconds As Integer = 30

        Private _tcp As System.Net.Sockets.TcpClient
        Private ReadOnly _sendLock As New Object

        ''' <summary>
        ''' Opens the TCP connection (LorroZo.Sockets packet framing) and sends the connect packet with the
        ''' task and "SID=sid"; the server's answer "SessionID=n;..." gives QCCClientSessionID. Throws when it fails.
        ''' </summary>
        Public Sub Connect(host As String, port As Integer, sid As String)
            _tcp = New System.Net.Sockets.TcpClient(System.Net.Sockets.AddressFamily.InterNetwork)
            _tcp.Connect(host, port)
            _tcp.ReceiveTimeout = TimeoutSeconds * 1000
            Write(New TELTANORCommandPacket(TELTANORDataPacketBase.TELTANORPacketTypes.Command, TaskInfo.Task_App, TaskInfo.Task_Module, TaskInfo.Task_Task, "00", "00", "00", "SID=" & sid, True, True))
            Dim reply As TELTANORCommandPacket = TELTANORCommandPacket.Decode(_tcp.GetStream)
            For Each part As String In reply.Message.Split(";"c)
                If part.StartsWith("SessionID=") Then QCCClientSessionID = CInt(part.Substring(10))
            Next
            Handle = host & "." & port & "." & QCCClientSessionID
            TELTANORGlobal.AddStatus(5, "Control center " & host & ":" & port & " session " & QCCClientSessionID & " (" & reply.Message & ")")
        End Sub

        Private Sub Write(packet As TELTANORCommandPacket)
            Dim bytes As Byte() = packet.Encode()
            _tcp.GetStream.Write(bytes, 0, bytes.Length)
        End Sub

        ''' <summary>
        ''' Sends the command and hands every reply packet to handler, in order, until the final one
        ''' (any status but 00, 01 and 02); returns after it. When a reply does not come within
        ''' TimeoutSeconds (or the connection ends) the connection is closed and timeoutHandler is called.
        ''' </summary>
        Public Sub SendCommand(task As ServerTaskInfo, command As ServerCommandInfo, Optional handler As ReplyHandler = Nothing, Optional timeoutHandler As Action(Of Object) = Nothing)
            SyncLock _sendLock
                Write(New TELTANORCommandPacket(TELTANORDataPacketBase.TELTANORPacketTypes.ServerCommand, task.Task_App, task.Task_Module, task.Task_Task,
                                                command.Cmd, command.Opt, command.Status, command.Message, command.Flag = "Y", True, command.Database, command.RecordName))
                Do
                    Dim reply As TELTANORCommandPacket
                    Try
                        reply = TELTANORCommandPacket.Decode(_tcp.GetStream)
                    Catch ex As IO.IOException
                        _tcp.Close()
                        TELTANORGlobal.AddStatus(1, "Control center: no reply to Cmd " & command.Cmd & " Opt " & command.Opt & " (" & ex.Message & ")")
                        If timeoutHandler IsNot Nothing Then timeoutHandler(Me)
                        Exit Sub
                    End Try
                    Dim final As Boolean = Array.IndexOf({"00", "01", "02"}, reply.Status) < 0
                    Dim MH As New MessageHeaderNET With {.strCmd = reply.Cmd, .strOpt = reply.Opt, .strStatus = reply.Status,
                                                         .strNum_Recs = reply.CommandInfo.Num_Recs, .strRec_Size = reply.CommandInfo.Rec_Size}
                    Dim status As ServerRequestStatus = If(Not final, ServerRequestStatus.Pending, If(reply.Status = "03", ServerRequestStatus.Completed, ServerRequestStatus.Failed))
                    If handler IsNot Nothing Then handler(Me, MH, reply.Message, status)
                    If final Then Exit Sub
                Loop
            End SyncLock
        End Sub
    End Class

End Namespace

Namespace Global.LorroZo.GUI.Controls
    Public Class TELTANORComboBox
        Inherits System.Windows.Forms.ComboBox
    End Class

    Public Class TELTANORDateTimePicker
        Public Shared ReadOnly ZERO_DATE As Date = New Date(1900, 1, 1)
    End Class

    Public Class TELTANORDateTimePicker2
        Public Shared ReadOnly ZERO_DATE As Date = TELTANORDateTimePicker.ZERO_DATE
    End Class

    Public Class TELTANORStatusStripManager
        ''' <summary>Shows the message in the form's title.</summary>
        Public Shared Sub setStatusMessage(form As System.Windows.Forms.Form, msg As String)
            form.Text = msg
        End Sub
    End Class
End Namespace

Namespace Global.LorroZo.ConstantsAndStructures
    Public Class TELTANORDataStructures
        Public Structure ServerTaskInfo
            Public Task_App As String
            Public Task_Module As String
            Public Task_Task As String
            Public Sub New(app As String, moduleName As String, task As String)
                Task_App = app : Task_Module = moduleName : Task_Task = task
            End Sub
        End Structure

        Public Structure ServerCommandInfo
            Public Task As ServerTaskInfo
            Public Cmd As String
            Public Opt As String
            Public Status As String
            Public Flag As String
            Public Message As String
            ''' <summary>For masterfile lookups (Cmd 05): the database and record named in the packet.</summary>
            Public Database As String
            Public RecordName As String
            Public Sub New(task As ServerTaskInfo, cmd As String, opt As String, status As String, flag As String, message As String)
                Me.Task = task : Me.Cmd = cmd : Me.Opt = opt : Me.Status = status : Me.Flag = flag : Me.Message = message
            End Sub
        End Structure
    End Class
End Namespace

Namespace Global.LorroZo.TELTANORNet
    Public Module Correspondence
        ''' <summary>The framework's correspondence log: kept with the status lines.</summary>
        Public Sub LogCorrespondence(sender As Object, info As String)
            LorroZo.TELTANORNetBase.TELTANORGlobal.AddStatus(5, CStr(sender) & ": " & info)
        End Sub
    End Module
End Namespace
