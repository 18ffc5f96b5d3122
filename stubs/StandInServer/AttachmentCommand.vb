' Stand-in for the maker's back-end server "MF01": Cmd 20, attachments (lookup, retrieve, upload, delete, URL, description).
Imports System.Globalization
Imports LorroZo.Sockets

''' <summary>Cmd 20. Replies carry the request's Cmd and Opt; status 03 ends a reply, 04 is an error.</summary>
Public Module AttachmentCommand
    Private Const LOOKUP_REC_SIZE As Integer = 172
    Private Const CONTENT_REC_SIZE As Integer = 128
    Private Const RECORDS_PER_PACKET As Integer = 50

    Public Function Handle(request As TELTANORCommandPacket, session As ClientSession) As List(Of TELTANORCommandPacket)
        Select Case request.Opt
            Case "01" : Return Lookup(request)
            Case "02" : Return Retrieve(request)
            Case "03" : Return Upload(request, session)
            Case "04" : Return Delete(request)
            Case "05" : Return UpdateURL(request)
            Case "06" : Return UpdateDescription(request)
            Case Else : Return New List(Of TELTANORCommandPacket) From {ErrorReply(request, "Unknown attachment option " & request.Opt)}
        End Select
    End Function

    ' ---- Opt 01: district 1-3, year 4-7, app 8-13, doc type 14-19, key 20-39, file type 40-43,
    '      upload dates from 44-53 and to 54-63 (MM/dd/yyyy); blank fields do not filter.
    Private Function Lookup(request As TELTANORCommandPacket) As List(Of TELTANORCommandPacket)
        Dim m As String = request.Message
        Dim district As String = Field(m, 1, 3).Trim(), year As String = Field(m, 4, 4).Trim()
        Dim app As String = Field(m, 8, 6).Trim(), docType As String = Field(m, 14, 6).Trim()
        Dim key As String = Field(m, 20, 20).Trim(), fileType As String = Field(m, 40, 4).Trim()
        Dim fromDate As Date? = ParseDate(Field(m, 44, 10)), toDate As Date? = ParseDate(Field(m, 54, 10))

        Dim records As New List(Of String)
        For Each a In AttachmentStore.All()
            If district <> "" AndAlso SameNumber(a.District, district) = False Then Continue For
            If year <> "" AndAlso FullYear(a.Year) <> FullYear(year) Then Continue For
            If app <> "" AndAlso Not a.App.Equals(app, StringComparison.OrdinalIgnoreCase) Then Continue For
            If docType <> "" AndAlso ShortDocType(a.DocType) <> ShortDocType(docType) Then Continue For
            If key <> "" AndAlso a.Key <> key Then Continue For
            If fileType <> "" AndAlso Not a.FileType.Equals(fileType, StringComparison.OrdinalIgnoreCase) Then Continue For
            Dim uploaded As Date? = ParseDate(a.UploadDate)
            If fromDate.HasValue AndAlso (Not uploaded.HasValue OrElse uploaded.Value < fromDate.Value) Then Continue For
            If toDate.HasValue AndAlso (Not uploaded.HasValue OrElse uploaded.Value > toDate.Value) Then Continue For
            records.Add(LookupRecord(a))
        Next

        Dim replies As New List(Of TELTANORCommandPacket)
        If records.Count = 0 Then
            replies.Add(MakeReply(request, "01", "", 0, 0))
        Else
            replies.AddRange(RecordReplies(request, "02", records, LOOKUP_REC_SIZE, RECORDS_PER_PACKET))
        End If
        replies.Add(EndReply(request))
        Return replies
    End Function

    ''' <summary>172 wide: 1-9 doc id, 10-19 doc date, 20-39 key, 40-99 description, 100-103 file type,
    ''' 104-113 upload date, 114-117 times viewed, 118-147 last user, 148-157 last-user date,
    ''' 158-162 last-user time, 163-165 district, 166 deleted, 167-172 doc type code.</summary>
    Private Function LookupRecord(a As Attachment) As String
        Dim district As String = a.District
        If IsNumeric(district) Then district = CInt(district).ToString("000")
        Return Fit(CStr(a.Number), 9) & Fit(a.UploadDate, 10) & Fit(a.Key, 20) & Fit(a.Description, 60) &
            Fit(a.FileType, 4) & Fit(a.UploadDate, 10) & Fit(CStr(a.TimesViewed), 4) & Fit("", 30) &
            Fit(a.LastViewedDate, 10) & Fit(a.LastViewedTime, 5) & Fit(district, 3) & If(a.Deleted, "Y", "N") &
            Fit(DocTypeCode(a.DocType), 6)
    End Function

    ' ---- Opt 02: district 1-3, year 4-7, doc id 8-16, app 17-22, record type 23-28, key 29-48.
    '      Reply: a header record (file type 1-4, doc id 5-13, size 14-25, description 26-85,
    '      record estimate 86-95), then the content in records of 128.
    Private Function Retrieve(request As TELTANORCommandPacket) As List(Of TELTANORCommandPacket)
        Dim docID As String = Field(request.Message, 8, 9).Trim()
        Dim a As Attachment = AttachmentStore.Find(docID)
        If a Is Nothing Then Return New List(Of TELTANORCommandPacket) From {ErrorReply(request, "Attachment " & docID & " not found")}

        Dim records As New List(Of String)
        Dim pieces As New List(Of String)
        For i As Integer = 0 To a.Content.Length - 1 Step CONTENT_REC_SIZE
            pieces.Add(a.Content.Substring(i, Math.Min(CONTENT_REC_SIZE, a.Content.Length - i)))
        Next
        records.Add(Fit(a.FileType, 4) & Fit(CStr(a.Number), 9) & Fit(CStr(a.Content.Length), 12) &
                    Fit(a.Description, 60) & Fit(CStr(pieces.Count + 1), 10))
        records.AddRange(pieces)

        a.TimesViewed += 1
        a.LastViewedDate = AttachmentStore.Today()
        a.LastViewedTime = Now.ToString("HH:mm", CultureInfo.InvariantCulture)
        AttachmentStore.Save(a)

        Dim replies As List(Of TELTANORCommandPacket) = RecordReplies(request, "02", records, CONTENT_REC_SIZE, RECORDS_PER_PACKET)
        replies.Add(EndReply(request))
        Return replies
    End Function

    ' ---- Opt 03, one call per record. H: district 2-4, year 5-8, app 9-14, doc type 15-20, key 21-40,
    '      description 41-100, file type 101-104, compressed 105. D: count 2-3, value 202-6801.
    '      F: store the file. Each call: ack 02 (new file number at 34-42), then 03.
    Private Function Upload(request As TELTANORCommandPacket, session As ClientSession) As List(Of TELTANORCommandPacket)
        Dim m As String = request.Message
        Dim mode As String = Field(m, 1, 1)
        Dim a As Attachment = session.PendingUpload
        Select Case mode
            Case "H"
                If a IsNot Nothing Then AttachmentStore.Release(a.Number)
                a = New Attachment With {
                    .Number = AttachmentStore.ReserveNumber(),
                    .District = Field(m, 2, 3).Trim(), .Year = Field(m, 5, 4).Trim(),
                    .App = Field(m, 9, 6).Trim(), .DocType = Field(m, 15, 6).Trim(), .Key = Field(m, 21, 20).Trim(),
                    .Description = Field(m, 41, 60).Trim(), .FileType = Field(m, 101, 4).Trim(),
                    .UploadDate = AttachmentStore.Today()}
                session.PendingUpload = a
            Case "D"
                If a Is Nothing Then Return New List(Of TELTANORCommandPacket) From {ErrorReply(request, "Upload data without a header record")}
                a.Content &= Field(m, 202, 6600).TrimEnd(" "c)
            Case "F"
                If a Is Nothing Then Return New List(Of TELTANORCommandPacket) From {ErrorReply(request, "Upload finalize without a header record")}
                AttachmentStore.Save(a)
                session.PendingUpload = Nothing
            Case Else
                Return New List(Of TELTANORCommandPacket) From {ErrorReply(request, "Unknown upload record type '" & mode & "'")}
        End Select
        Dim ack As String = Fit("UPLOAD " & mode & " RECEIVED", 33) & a.Number.ToString("000000000")
        Return New List(Of TELTANORCommandPacket) From {MakeReply(request, "02", ack, ack.Length, 1), EndReply(request)}
    End Function

    ' ---- Opt 04: doc id 1-9; 10 "Y" permanent; 11 "Y" undelete.
    Private Function Delete(request As TELTANORCommandPacket) As List(Of TELTANORCommandPacket)
        Dim docID As String = Field(request.Message, 1, 9).Trim()
        Dim a As Attachment = AttachmentStore.Find(docID)
        If a Is Nothing Then Return New List(Of TELTANORCommandPacket) From {ErrorReply(request, "Attachment " & docID & " not found")}
        If Field(request.Message, 10, 1) = "Y" Then
            AttachmentStore.Remove(a)
        Else
            a.Deleted = (Field(request.Message, 11, 1) <> "Y")
            AttachmentStore.Save(a)
        End If
        Return New List(Of TELTANORCommandPacket) From {EndReply(request)}
    End Function

    ' ---- Opt 05: doc id 1-9, description 10-69, URL/path 70-1069.
    Private Function UpdateURL(request As TELTANORCommandPacket) As List(Of TELTANORCommandPacket)
        Dim docID As String = Field(request.Message, 1, 9).Trim()
        Dim a As Attachment = AttachmentStore.Find(docID)
        If a Is Nothing Then Return New List(Of TELTANORCommandPacket) From {ErrorReply(request, "Attachment " & docID & " not found")}
        a.Description = Field(request.Message, 10, 60).Trim()
        a.URL = Field(request.Message, 70, 1000).Trim()
        AttachmentStore.Save(a)
        Return New List(Of TELTANORCommandPacket) From {EndReply(request)}
    End Function

    ' ---- Opt 06: doc id 1-9, description 10-69.
    Private Function UpdateDescription(request As TELTANORCommandPacket) As List(Of TELTANORCommandPacket)
        Dim docID As String = Field(request.Message, 1, 9).Trim()
        Dim a As Attachment = AttachmentStore.Find(docID)
        If a Is Nothing Then Return New List(Of TELTANORCommandPacket) From {ErrorReply(request, "Attachment " & docID & " not found")}
        a.Description = Field(request.Message, 10, 60).Trim()
        AttachmentStore.Save(a)
        Return New List(Of TELTANORCommandPacket) From {EndReply(request)}
    End Function

    ' ---- helpers

    ''' <summary>"REQ"/"A:RQ" -> "REQ", "PO"/"A:PO" -> "PO", "PM"/"A:PM" -> "PM", else the type.</summary>
    Private Function ShortDocType(t As String) As String
        t = If(t, "").Trim().ToUpperInvariant()
        Select Case t
            Case "A:RQ" : Return "REQ"
            Case "A:PO" : Return "PO"
            Case "A:PM" : Return "PM"
            Case Else : Return t
        End Select
    End Function

    ''' <summary>The code a lookup record carries: "A:RQ", "A:PO", "A:PM", else the type.</summary>
    Private Function DocTypeCode(t As String) As String
        Select Case ShortDocType(t)
            Case "REQ" : Return "A:RQ"
            Case "PO" : Return "A:PO"
            Case "PM" : Return "A:PM"
            Case Else : Return If(t, "").Trim()
        End Select
    End Function

    Private Function FullYear(y As String) As String
        y = If(y, "").Trim()
        If y.Length = 2 AndAlso IsNumeric(y) Then Return "20" & y
        Return y
    End Function

    Private Function SameNumber(a As String, b As String) As Boolean
        a = If(a, "").Trim() : b = If(b, "").Trim()
        If IsNumeric(a) AndAlso IsNumeric(b) Then Return CInt(a) = CInt(b)
        Return a = b
    End Function

    Private Function ParseDate(s As String) As Date?
        Dim d As Date
        If Date.TryParseExact(If(s, "").Trim(), "MM/dd/yyyy", CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d
        Return Nothing
    End Function
End Module
