' Fetches district records from the GLD server over the shared socket proxy. Each public function
' resets a shared result field, sends a command with a seven-character key, and returns whatever
' that field holds when SendCommand comes back. The matching Process handler is the only code that
' fills the field, and it does so only when the reply status is "02". A missing, failed or
' timed-out reply therefore yields the blank record or the empty array.
Option Strict On
Imports LorroZo.Databases


Public Class GlobalServerCalls

    ''' <summary>
    ''' Shared by every call, so each new request resets the previous result.
    ''' </summary>
    Private Shared _DistrictRec As GLDSYS.DISTRICT
    Private Shared _Districts As LorroZo.Databases.GLDSYS.DISTRICT()

    Private Shared Sub HandleTimeout(ByVal sender As Object)
    End Sub

#Region "TCP Commands"

    Friend Shared Function GetDistrictRecord(District As String, Year As String) As LorroZo.Databases.GLDSYS.DISTRICT

        _DistrictRec = New GLDSYS.DISTRICT
        Dim DisKey As String = ""

        ' A key that cannot be built (a district of Nothing) sends nothing and returns the blank
        ' record.
        Try
            'Build Key
            DisKey = DisKey.PadRight(7, " "c)
            ' Example: district "7" becomes "007" in positions 1 to 3. Positions 4 to 7 take the
            ' year text, and a year shorter than four characters leaves the rest as spaces.
            Mid$(DisKey, 1, 3) = District.PadLeft(3, "0"c)
            Mid$(DisKey, 4, 4) = GetFourDigitYear(Year)
        Catch ex As Exception
            Return _DistrictRec
        End Try

        Dim ShortTask As ConstantsAndStructures.TELTANORDataStructures.ServerTaskInfo = New ConstantsAndStructures.TELTANORDataStructures.ServerTaskInfo("GLD", "GLD", "GENERAL")
        Entrypoint._MySocketProxy.SendCommand(ShortTask, New ConstantsAndStructures.TELTANORDataStructures.ServerCommandInfo(ShortTask, "04", "06", "00", "N", DisKey), AddressOf ProcessGetDistrictRecord, AddressOf HandleTimeout)

        Return _DistrictRec

    End Function


    Private Shared Sub ProcessGetDistrictRecord(ByVal sender As Object, ByRef MH As TELTANORNetBase.TELTANORSocketProxy.MessageHeaderNET, ByVal strInfo As String, ServerReqStatus As TELTANORNetBase.TELTANORSocketProxy.ServerRequestStatus)
        If MH.strStatus = "02" Then _DistrictRec = New GLDSYS.DISTRICT(Mid(strInfo, 1, CInt(MH.strRec_Size)))
    End Sub

    Friend Shared Function GetDistrictRecords() As LorroZo.Databases.GLDSYS.DISTRICT()

        _Districts = New GLDSYS.DISTRICT() {}
        Dim ShortTask As New ConstantsAndStructures.TELTANORDataStructures.ServerTaskInfo("GLD", "GLD", "GENERAL")
        Entrypoint._MySocketProxy.SendCommand(ShortTask, New ConstantsAndStructures.TELTANORDataStructures.ServerCommandInfo(ShortTask, "04", "06", "00", "N", Space(7)), AddressOf ProcessGetDistrictRecords, AddressOf HandleTimeout)
        Return _Districts

    End Function

    Private Shared Sub ProcessGetDistrictRecords(ByVal sender As Object, ByRef MH As TELTANORNetBase.TELTANORSocketProxy.MessageHeaderNET, ByVal strInfo As String, ServerReqStatus As TELTANORNetBase.TELTANORSocketProxy.ServerRequestStatus)
        If MH.strStatus <> "02" Then Return
        For i As Integer = 0 To CInt(MH.strNum_Recs) - 1
            ' Records arrive back to back at a fixed width. With a size of 50, record i starts at
            ' i*50+1, so the third record starts at 101.
            _Districts = _Districts.Concat({New GLDSYS.DISTRICT(Mid(strInfo, i * CInt(MH.strRec_Size) + 1, CInt(MH.strRec_Size)))}).ToArray
        Next

    End Sub

#End Region

End Class
