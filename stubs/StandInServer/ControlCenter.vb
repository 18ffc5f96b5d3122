' Control-center commands of the task sockets (TELTANORSocketProxy.SendCommand), answered from the masterfile data.
' Cmd 04 Opt 06, district records: the Message is the 7-character key, district in 1-3 (zero-padded) and the
' 4-digit year in 4-7; a blank part matches every district or year. The GLDSYS.DISTRICT records come from the
' masterfile lookup (MasterfileCommand, Cmd 05 Opt 01) with the year in the key's places 87-88, then matched on No.
' Replies are Cmd 04 Opt 06: status 02 packets of records (none when nothing matches), then 03; 04 with the text on an error.
' Masterfile lookups sent on the control-center socket (Cmd 05) go to MasterfileCommand as they are.
Imports LorroZo.Sockets

Public Module ControlCenter

    Public Function Handle(request As TELTANORCommandPacket) As List(Of TELTANORCommandPacket)
        If request.Opt <> "06" Then Return New List(Of TELTANORCommandPacket) From {ErrorReply(request, "Unknown option " & request.Opt)}
        Dim key As String = Space(89)
        Mid(key, 87, 2) = Right(Field(request.Message, 4, 4), 2)
        Dim lookup As New TELTANORCommandPacket(request.PacketType, request.App, request.Module_, request.Task, "05", "01", "00", key, True, True, "GLDSYS", "DISTRICT")
        ' The district data is year-driven (no district in its keys), so the district is matched here on the record's No.
        Dim district As String = Right(Field(request.Message, 1, 3), 2).Trim()
        Dim records As New List(Of String)
        Dim recSize As Integer = New LorroZo.Databases.GLDSYS.DISTRICT().GetSize("")
        For Each r In MasterfileCommand.Handle(lookup)
            If r.Status = "04" Then Return New List(Of TELTANORCommandPacket) From {ErrorReply(request, r.Message)}
            If r.Status <> "02" Then Continue For
            For i As Integer = 0 To CInt(r.CommandInfo.Num_Recs) - 1
                Dim rec As String = Mid(r.Message, i * recSize + 1, recSize)
                If district = "" OrElse New LorroZo.Databases.GLDSYS.DISTRICT(rec).No = district Then records.Add(rec)
            Next
        Next
        Dim result As List(Of TELTANORCommandPacket) = RecordReplies(request, "02", records, recSize, 50)
        result.Add(EndReply(request))
        Return result
    End Function

End Module
