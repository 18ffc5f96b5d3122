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
            TELTANORGlobal.AddStatus(5, "Startup " & TELTANORGlobal.ApplicationFriendlyName)
        End Sub

        Public Sub SetupCommsWCF(taskInfo As ServerTaskInfo, version As String)
            ClientSocket = New TELTANORSocketProxy With {.TaskInfo = taskInfo}
        End Sub
    End Class

End Namespace
