' Stand-in for the maker's startup library LorroZo.QSSNETBase (not available): called members only.
' The framework classes live in LorroZo.TELTANORNetBase; the names here reach them from files that import QSSNETBase.
Imports LorroZo.ConstantsAndStructures.TELTANORDataStructures

Namespace Global.LorroZo.QSSNETBase

    Public Class TELTANORGlobal
        Inherits LorroZo.TELTANORNetBase.TELTANORGlobal
    End Class

    Public Class TELTANORSocketProxy
        Inherits LorroZo.TELTANORNetBase.TELTANORSocketProxy
    End Class

    Public Class TELTANORExceptionManager
        Inherits LorroZo.TELTANORNetBase.TELTANORExceptionManager
    End Class

    ''' <summary>Reads "KEY=value" (or "/KEY:value") pairs from a command line.</summary>
    Public Class TELTANORCommandLineParser
        Private Shared _pairs As New Dictionary(Of String, String)

        Public Shared Function ParseCmdLineString(cmdLine As String) As Boolean
            _pairs = New Dictionary(Of String, String)
            For Each part In Split(If(cmdLine, "").Trim, " ")
                Dim p = part.TrimStart("/"c, "-"c)
                Dim i = p.IndexOfAny({"="c, ":"c})
                If i > 0 Then _pairs(p.Substring(0, i).ToUpper) = p.Substring(i + 1)
            Next
            Return _pairs.Count > 0
        End Function

        Public Shared Function GetCmdLineKeyPairs() As Dictionary(Of String, String)
            Return _pairs
        End Function
    End Class

    ''' <summary>Starts the framework and opens the task's socket to the control center.</summary>
    Public Class TELTANORStartup
        Public Shared ClientSocket As TELTANORSocketProxy
        Public Shared Started As Boolean

        Public Shared Sub TELTANORStartUp(showSplash As Boolean, appNumber As Integer, options As Integer)
            Started = True
            ' The framework keeps its user data folders; the masterfile caches write to MasterFiles in them.
            IO.Directory.CreateDirectory(IO.Path.Combine(TELTANORGlobal.TELTANORPathDataIXSARIXUser, "MasterFiles"))
            IO.Directory.CreateDirectory(IO.Path.Combine(TELTANORGlobal.TELTANORPathDataQCCUser, "MasterFiles"))
            TELTANORGlobal.AddStatus(5, "Startup " & TELTANORGlobal.ApplicationFriendlyName)
        End Sub

        ''' <summary>Connects the task's proxy to the control-center server: PORT and SID from the command line, else the string resources; HOST from the string resources.</summary>
        Public Sub SetupCommsWCF(taskInfo As ServerTaskInfo, version As String)
            Dim args As Dictionary(Of String, String) = TELTANORGlobal.CmdLineDictionary
            Dim port As String = If(args.ContainsKey("PORT"), args("PORT"), TELTANORGlobal.GetTELTANORStringRes("PORT"))
            Dim sid As String = If(args.ContainsKey("SID"), args("SID"), TELTANORGlobal.GetTELTANORStringRes("SID"))
            Dim proxy As New TELTANORSocketProxy With {.TaskInfo = taskInfo}
            Try
                proxy.Connect(TELTANORGlobal.GetTELTANORStringRes("HOST"), CInt(port), sid)
            Catch ex As Exception
                TELTANORGlobal.AddStatus(1, "Control center on port " & port & " not reached: " & ex.Message)
                Throw
            End Try
            ClientSocket = proxy
        End Sub
    End Class

End Namespace
