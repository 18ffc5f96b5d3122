' Masterfile lookups (Cmd 05 Opt 01), answered from data/masterfiles/<DB>.<RECORD>.txt.
' A data line is the 2-character district and 2-character year the server filters on (blank = every
' key), then the record as its class writes it (New <DB>.<RECORD>(...).ToString()).
' Replies are Cmd 05 Opt 00: status 02 packets of records, or 00 when there are none, then the footer 03
' whose characters 65-80 are the file's stamp (its last-write time, yyyyMMddHHmmssff).
Imports LorroZo.Sockets

Public Module MasterfileCommand
    Private Const PER_PACKET As Integer = 50

    Public Function Handle(request As TELTANORCommandPacket) As List(Of TELTANORCommandPacket)
        If request.Opt <> "01" Then Return New List(Of TELTANORCommandPacket) From {Reply(request, "04", "Unknown option " & request.Opt, 0, 0)}
        Dim folder As String = Path.Combine(DataFolder, "masterfiles")
        Dim name As String = request.Database & "." & request.RecordName
        Dim records As New List(Of String)
        Dim stamp As String = Space(16)
        Dim recSize As Integer = RecordWidth(request.Database, request.RecordName)
        If name = "SYSCTL.M_MASTERFILES" Then
            stamp = Now.ToString("yyyyMMddHHmmssff")
            If Directory.Exists(folder) Then
                For Each f In Directory.GetFiles(folder, "*.txt").OrderBy(Function(x) x)
                    Dim rec As New LorroZo.Databases.SYSCTL.M_MASTERFILES() With {
                        .Mfkey = Path.GetFileNameWithoutExtension(f), .Desc = Path.GetFileNameWithoutExtension(f), .DateTime = FileStamp(f)}
                    records.Add(rec.ToString())
                Next
            End If
        Else
            Dim file As String = Path.Combine(folder, name & ".txt")
            If IO.File.Exists(file) Then
                stamp = FileStamp(file)
                Dim dist As String = Field(request.Message, 81, 2).Trim()
                Dim year As String = Field(request.Message, 87, 2).Trim()
                ' Schedule requests always carry a district: "00" there means every district.
                If dist = "00" AndAlso (request.RecordName = "D_PC_SCHEDULE" OrElse request.RecordName = "D_SCHEDULE") Then dist = ""
                For Each line In IO.File.ReadAllLines(file)
                    If line.Trim() = "" Then Continue For
                    Dim lineDist As String = Field(line, 1, 2).Trim()
                    Dim lineYear As String = Field(line, 3, 2).Trim()
                    If dist <> "" AndAlso lineDist <> "" AndAlso lineDist <> dist Then Continue For
                    If year <> "" AndAlso lineYear <> "" AndAlso lineYear <> year Then Continue For
                    records.Add(Mid(line, 5))
                Next
            End If
        End If

        Dim result As New List(Of TELTANORCommandPacket)
        If records.Count = 0 Then
            result.Add(Reply(request, "00", "", recSize, 0))
        Else
            For Each p In RecordReplies(request, "02", records, recSize, PER_PACKET)
                p.Opt = "00"
                result.Add(p)
            Next
        End If
        result.Add(Reply(request, "03", Space(64) & stamp, 0, 0))
        Return result
    End Function

    Private Function Reply(request As TELTANORCommandPacket, status As String, message As String, recSize As Integer, numRecs As Integer) As TELTANORCommandPacket
        Dim r As TELTANORCommandPacket = MakeReply(request, status, message, recSize, numRecs)
        r.Opt = "00"
        Return r
    End Function

    ''' <summary>The file's 16-character stamp: its last-write time as yyyyMMddHHmmssff.</summary>
    Public Function FileStamp(file As String) As String
        Return IO.File.GetLastWriteTime(file).ToString("yyyyMMddHHmmssff")
    End Function

    ''' <summary>GetSize of the record class LorroZo.Databases.DB+RECORD; 0 when there is no such class.</summary>
    Private Function RecordWidth(database As String, recordName As String) As Integer
        Dim t As Type = GetType(LorroZo.Databases.FixedWidthRecord).Assembly.GetType("LorroZo.Databases." & database & "+" & recordName)
        If t Is Nothing Then Return 0
        Return CType(Activator.CreateInstance(t, New Object() {""}), LorroZo.Databases.FixedWidthRecord).GetSize("")
    End Function
End Module
