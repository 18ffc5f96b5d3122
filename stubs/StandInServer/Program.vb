' Stand-in for the maker's back-end server "MF01": listens on 127.0.0.1 and answers from its data folder.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports LorroZo.Sockets

''' <summary>What the server keeps per connection.</summary>
Public Class ClientSession
    Public Property Number As Integer
    Public Property SessionID As String
    ''' <summary>The upload between its H and F records (Cmd 20 Opt 03).</summary>
    Public Property PendingUpload As Attachment
End Class

Public Module Program
    Public Const VERSION_INFO As String = "StandInServer MF01 1.0"
    Public DataFolder As String
    Private _lastSession As Integer

    ''' <summary>StandInServer.exe [port (default 9500)] [data folder (default: "data" beside the exe)]</summary>
    Public Sub Main(args As String())
        Dim port As Integer = 9500
        If args.Length > 0 Then port = CInt(args(0))
        DataFolder = If(args.Length > 1, args(1), FindDefaultDataFolder())
        DataFolder = Path.GetFullPath(DataFolder)
        Directory.CreateDirectory(DataFolder)

        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Log("StandInServer (MF01) listening on 127.0.0.1:" & port & ", data " & DataFolder)
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim t As New Thread(Sub() Serve(client)) With {.IsBackground = True}
            t.Start()
        Loop
    End Sub

    Private Function FindDefaultDataFolder() As String
        Dim exeDir As String = AppDomain.CurrentDomain.BaseDirectory
        ' beside the exe (copied by the build), else the project's own folder (bin/Debug/net48/../../..)
        For Each candidate In {Path.Combine(exeDir, "data"), Path.Combine(exeDir, "..", "..", "..", "data")}
            If Directory.Exists(candidate) Then Return candidate
        Next
        Return Path.Combine(exeDir, "data")
    End Function

    Public Sub Log(line As String)
        Console.WriteLine(Now.ToString("HH:mm:ss") & " " & line)
    End Sub

    Private Sub Serve(client As TcpClient)
        Dim session As New ClientSession With {.Number = Interlocked.Increment(_lastSession)}
        session.SessionID = CStr(1000 + session.Number)
        Dim who As String = "#" & session.Number
        Try
            Using client
                Dim stream As NetworkStream = client.GetStream()
                ' The first packet is the client's connect packet; the reply carries the session id and version.
                Dim hello As TELTANORCommandPacket = TELTANORCommandPacket.Decode(stream)
                Dim welcome As String = "SessionID=" & session.SessionID & ";Version=" & VERSION_INFO
                Send(stream, MakeReply(hello, "00", welcome, welcome.Length, 1))
                Log(who & " connected from " & client.Client.RemoteEndPoint.ToString() & ", session " & session.SessionID)
                Do
                    Dim request As TELTANORCommandPacket = TELTANORCommandPacket.Decode(stream)
                    Dim replies As List(Of TELTANORCommandPacket) = Dispatch(request, session)
                    For Each r In replies
                        Send(stream, r)
                    Next
                    Log(who & " " & request.App & "/" & request.Module_ & "/" & request.Task & " Cmd " & request.Cmd & " Opt " & request.Opt &
                        " [" & Left(request.Message.TrimEnd(), 40) & "] -> " & String.Join(", ", replies.Select(Function(r) r.Status & If(CInt(r.CommandInfo.Num_Recs) > 1, "x" & r.CommandInfo.Num_Recs, ""))))
                Loop
            End Using
        Catch ex As EndOfStreamException
            Log(who & " disconnected")
        Catch ex As IOException
            Log(who & " disconnected")
        Catch ex As Exception
            Log(who & " dropped: " & ex.Message)
        End Try
    End Sub

    ''' <summary>One handler per command; add more Cases here.</summary>
    Private Function Dispatch(request As TELTANORCommandPacket, session As ClientSession) As List(Of TELTANORCommandPacket)
        Try
            Select Case request.Cmd
                Case "04"
                    Return ControlCenter.Handle(request)
                Case "20"
                    Return AttachmentCommand.Handle(request, session)
                Case "05"
                    Return MasterfileCommand.Handle(request)
                Case Else
                    Return New List(Of TELTANORCommandPacket) From {ErrorReply(request, "Unknown command " & request.Cmd)}
            End Select
        Catch ex As Exception
            Return New List(Of TELTANORCommandPacket) From {ErrorReply(request, "Server error: " & ex.Message)}
        End Try
    End Function

    Private Sub Send(stream As NetworkStream, packet As TELTANORCommandPacket)
        Dim bytes As Byte() = packet.Encode()
        stream.Write(bytes, 0, bytes.Length)
    End Sub

    ''' <summary>A reply echoing the request's App/Module/Task/Cmd/Opt (and Database/RecordName).</summary>
    Public Function MakeReply(request As TELTANORCommandPacket, status As String, message As String, recSize As Integer, numRecs As Integer) As TELTANORCommandPacket
        Dim r As New TELTANORCommandPacket(request.PacketType, request.App, request.Module_, request.Task, request.Cmd, request.Opt, status, message, True, True, request.Database, request.RecordName)
        r.CommandInfo.Rec_Size = CStr(recSize)
        r.CommandInfo.Num_Recs = CStr(numRecs)
        Return r
    End Function

    ''' <summary>Status 03: end of the reply.</summary>
    Public Function EndReply(request As TELTANORCommandPacket) As TELTANORCommandPacket
        Return MakeReply(request, "03", "", 0, 0)
    End Function

    ''' <summary>Status 04: error, the text in Message.</summary>
    Public Function ErrorReply(request As TELTANORCommandPacket, text As String) As TELTANORCommandPacket
        Return MakeReply(request, "04", text, text.Length, 1)
    End Function

    ''' <summary>Records of recSize characters back to back, in packets of at most perPacket records.</summary>
    Public Function RecordReplies(request As TELTANORCommandPacket, status As String, records As List(Of String), recSize As Integer, perPacket As Integer) As List(Of TELTANORCommandPacket)
        Dim result As New List(Of TELTANORCommandPacket)
        For i As Integer = 0 To records.Count - 1 Step perPacket
            Dim chunk = records.Skip(i).Take(perPacket).Select(Function(s) Fit(s, recSize)).ToList()
            result.Add(MakeReply(request, status, String.Concat(chunk), recSize, chunk.Count))
        Next
        Return result
    End Function

    ''' <summary>Pads or cuts to exactly width characters.</summary>
    Public Function Fit(s As String, width As Integer) As String
        s = If(s, "")
        If s.Length > width Then Return s.Substring(0, width)
        Return s.PadRight(width)
    End Function

    ''' <summary>Mid on a string padded far enough that short messages give blanks.</summary>
    Public Function Field(s As String, start As Integer, length As Integer) As String
        Return Mid(If(s, "").PadRight(start + length), start, length)
    End Function
End Module
