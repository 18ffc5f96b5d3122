<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The stand-in MF01 server, run once per test run in this process on a copy of its data.</summary>
Public Class StandIn
    Public Shared ReadOnly Port As Integer = FreePort()
    Public Shared DataFolder As String
    Private Shared _thread As Threading.Thread

    Public Shared Sub Start()
        SyncLock GetType(StandIn)
            If _thread IsNot Nothing Then Return
            DataFolder = IO.Path.Combine(IO.Path.GetTempPath, "standin-" & Guid.NewGuid.ToString("N"))
            CopyFolder(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data"), DataFolder)
            _thread = New Threading.Thread(Sub() StandInServer.Program.Main({CStr(Port), DataFolder})) With {.IsBackground = True}
            _thread.Start()
            For i = 1 To 100
                Try
                    Using c As New Net.Sockets.TcpClient("127.0.0.1", Port)
                        Return
                    End Using
                Catch ex As Net.Sockets.SocketException
                    Threading.Thread.Sleep(100)
                End Try
            Next
        End SyncLock
    End Sub

    ''' <summary>A port nobody listens on, so that runs side by side do not meet.</summary>
    Public Shared Function FreePort() As Integer
        Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        FreePort = CType(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
    End Function

    Private Shared Sub CopyFolder(source As String, target As String)
        IO.Directory.CreateDirectory(target)
        For Each f In IO.Directory.GetFiles(source)
            IO.File.Copy(f, IO.Path.Combine(target, IO.Path.GetFileName(f)))
        Next
        For Each d In IO.Directory.GetDirectories(source)
            CopyFolder(d, IO.Path.Combine(target, IO.Path.GetFileName(d)))
        Next
    End Sub

    ''' <summary>The socket settings a client sends first: MF01 (Linux) is the stand-in server, usersec as given.</summary>
    Public Shared Function SocketInfo(ParamArray usersec() As IAttachService.UsersecInfo) As IAttachService.GlobalSocketInfo
        Start()
        Return New IAttachService.GlobalSocketInfo With {
            .SessionID = "1", .UserDiNo = "39", .UserYear = "2008", .ServerDataType = "LINUX", .Username = "tester",
            .TELTANORPathDataQCCUser = IO.Path.Combine(DataFolder, "QCCUser"),
            .ServerInfoTable = {New IAttachService.ServerInfo(IAttachService.ServerType.Linux, IAttachService.ServerNames.MF01, "127.0.0.1", CStr(Port))},
            .UsersecInfoTable = usersec}
    End Function
End Class
