Imports LorroZo.WCFServices.Services.AttachmentObjects


''' <summary>Attachments on MF01, the viewer and sockets for a client, through the WCF service against the stand-in server.</summary>
Public Class AttachmentTests

    Private Shared Function Connected(client As WcfClient) As String
        client.Service.SetGlobalSocketInfo(StandIn.SocketInfo(New IAttachService.UsersecInfo("ATCHSU", "N")))
        Return client.Service.Connect("Purchasing")
    End Function

    <Fact>
    Public Sub LookupListsTheKeysAttachmentsAndHidesDeletedOnes()
        Using client As New WcfClient
            Dim token = Connected(client)
            Dim list = client.Service.GetAttachmentsList(token, IAttachService.AttachmentAppID.AccountsPayable, IAttachService.AttachmentDocType.APY_Requisition, "000001", "39", "08")
            Assert.True(list.HasFiles)
            Dim rows = list.Attachment_DataSet.Tables(0).Rows
            Assert.Equal(1, rows.Count)
            Assert.Equal("REQ", rows(0)("gDocType"))
            Assert.Equal(1, client.Service.GetAttachmentsCount(token, IAttachService.AttachmentAppID.AccountsPayable, IAttachService.AttachmentDocType.APY_Requisition, "000001", "39", "08"))
            Dim none = client.Service.GetAttachmentsList(token, IAttachService.AttachmentAppID.AccountsPayable, IAttachService.AttachmentDocType.APY_Requisition, "999999", "39", "08")
            Assert.False(none.HasFiles)
        End Using
    End Sub

    ''' <summary>
    ''' The upload runs in three stages on the same object: a first call with the header fields and
    ''' the default Mode, then each Data call carrying one record, then a Finalize call that returns
    ''' the new file number.
    ''' </summary>
    <Fact>
    Public Sub UploadedFileIsRetrievedRenamedAndDeleted()
        Using client As New WcfClient
            Connected(client)
            Dim upload As New AttachmentsUploadFileData With {.District = "39", .Year = "2008", .AppID = "APY", .DocumentType = "REQ", .Key = "000077", .Description = "Quote", .FileType = "TXT"}
            client.Service.UpdateFileCommand(upload)
            upload.Mode = AttachmentsUploadFileData.UpdateMode.Data
            upload.RecordCount = 1
            ' The two Data parts are expected to be joined in order with nothing between them,
            ' which the check on the retrieved text relies on.
            upload.RecordValue = "first part;"
            client.Service.UpdateFileCommand(upload)
            upload.RecordValue = "second part"
            client.Service.UpdateFileCommand(upload)
            upload.Mode = AttachmentsUploadFileData.UpdateMode.Finalize
            Dim done = client.Service.UpdateFileCommand(upload)
            Assert.False(done.HadDBError)
            ' FileNumber is a string; CInt turns padding into a plain number, so a value of
            ' "000000005" is sent back below as DocID "5".
            Dim number = done.FileNumber
            Assert.True(CInt(number) > 0)

            Dim file = client.Service.RetrieveFileCommand(New AttachmentsRetrieveFileData With {.District = "39", .Year = "2008", .DocID = CStr(CInt(number)), .AppID = "APY", .RecordType = "REQ", .RecordKey = "000077"})
            Assert.False(file.HadDBError)
            ' TrimEnd lets the retrieved content carry trailing blanks; only the joined text of
            ' the two parts has to match.
            Assert.Equal("first part;second part", file.FileAsString.TrimEnd)
            Assert.Equal("Quote", file.HoldFileDesc.Trim)

            ' The description and URL updates and the permanent delete must each succeed with no
            ' DB error.
            Assert.False(client.Service.UpdateDescCommand(New AttachmentsUpdateDescData With {.DocID = CStr(CInt(number)), .Description = "Signed quote"}).HadDBError)
            Assert.False(client.Service.UpdateURLCommand(New AttachmentsUpdateURLData With {.DocID = CStr(CInt(number)), .Desc = "Signed quote", .Path = "/share/quote.txt"}).HadDBError)
            Assert.False(client.Service.DeleteFileCommand(New AttachmentsDeleteFileData With {.DocID = CStr(CInt(number)), .PermanentlyDelete = True}).HadDBError)
            ' A second delete of the same number, this time without PermanentlyDelete, must fail
            ' with "not found", which shows the first delete removed the attachment.
            Dim again = client.Service.DeleteFileCommand(New AttachmentsDeleteFileData With {.DocID = CStr(CInt(number))})
            Assert.True(again.HadDBError)
            Assert.Contains("not found", again.DBErrorMessage)
        End Using
    End Sub

    <Fact>
    Public Sub CreatedSocketReportsConnectedAndPassesServerDataOn()
        Using client As New WcfClient
            Dim token = Connected(client)
            client.Service.SubscribeClient(token)
            client.Service.CreateSocket(token, IAttachService.ServerType.Linux, IAttachService.ServerNames.MF01, "")
            Dim seen As New List(Of String)
            Do
                Dim msg = client.NextMessage()
                If msg Is Nothing Then Exit Do
                seen.Add(msg)
                If msg.StartsWith("SocketDataReceived") Then Exit Do
            Loop
            Assert.Contains(seen, Function(m) m.StartsWith("SocketConnected"))
            Assert.Contains(seen, Function(m) m.StartsWith("SocketDataReceived"))
            ' TriggerSocketcallback's text must come back as the very next message, prefixed with
            ' "SocketDataReceived ".
            client.Service.TriggerSocketcallback(token, "relayed")
            Assert.Equal("SocketDataReceived relayed", client.NextMessage())
        End Using
    End Sub

    <Fact>
    Public Sub LookupReturnsWhenMF01IsMissingOrUnreachable()
        Using client As New WcfClient
            Dim token = Connected(client)
            DisconnectMF01Socket("ServiceHost")
            Try
                Dim info = StandIn.SocketInfo()
                For Each table In {New IAttachService.ServerInfo() {}, New IAttachService.ServerInfo() {New IAttachService.ServerInfo(IAttachService.ServerType.Linux, IAttachService.ServerNames.MF01, "127.0.0.1", CStr(StandIn.FreePort()))}}
                    info.ServerInfoTable = table
                    client.Service.SetGlobalSocketInfo(info)
                    Dim lookup = Threading.Tasks.Task.Run(Function() client.Service.GetAttachmentsList(token, IAttachService.AttachmentAppID.AccountsPayable, IAttachService.AttachmentDocType.APY_Requisition, "000001", "39", "08"))
                    Assert.True(lookup.Wait(20000))
                    Assert.False(lookup.Result.HasFiles)
                Next
            Finally
                client.Service.SetGlobalSocketInfo(StandIn.SocketInfo())
            End Try
            Assert.True(client.Service.GetAttachmentsList(token, IAttachService.AttachmentAppID.AccountsPayable, IAttachService.AttachmentDocType.APY_Requisition, "000001", "39", "08").HasFiles)
        End Using
    End Sub

    <Fact>
    Public Sub AttachmentDataKeepsItsCommentsOverTheWire()
        Dim data As New AttachmentData
        data.SetReqAttachmentComment(New String("r"c, 60) & "second half")
        data.SetPOAttachmentComment("po")
        Dim serializer As New Runtime.Serialization.DataContractSerializer(GetType(AttachmentData))
        Using stream As New IO.MemoryStream
            serializer.WriteObject(stream, data)
            stream.Position = 0
            Dim back = CType(serializer.ReadObject(stream), AttachmentData)
            Assert.Equal({New String("r"c, 60), "second half"}, back.ReqAttachmentComment)
            Assert.Equal({"po"}, back.POAttachmentComment)
        End Using
    End Sub

    <Fact>
    Public Sub SplitRecordsSkipsABlankRecordAndKeepsTheRest()
        ' With width 3, "AAA   BBB" gives "AAA", a blank "   " and "BBB"; the blank record is
        ' dropped.
        Assert.Equal({"AAA", "BBB"}, SplitRecords({"AAA   BBB"}, 3))
    End Sub

End Class

Public Class AttachmentViewerTests

    <Fact>
    Public Sub DisplayStartsTheViewerWithTheAttachmentsName()
        Dim log = IO.Path.Combine(IO.Directory.GetCurrentDirectory, "TELTANORNetAttachmentsManager.log")
        ' Deleting the log first means only output from this run can satisfy the checks below.
        IO.File.Delete(log)
        Using client As New WcfClient
            Dim token = client.Service.Connect("Purchasing")
            client.Service.DisplayAttachment(token, IAttachService.AttachmentAppID.AccountsPayable, IAttachService.AttachmentDocType.APY_Requisition, "000001", "39", "08", 2)
            ' Polls up to 100 times at 100 ms, about 10 seconds, and stops once the log exists and
            ' ends with a line break.
            For i = 1 To 100
                If IO.File.Exists(log) AndAlso IO.File.ReadAllText(log).EndsWith(Environment.NewLine) Then Exit For ' the viewer's line is written after the file is made
                Threading.Thread.Sleep(100)
            Next
            ' The expected line holds the key, district and year given to DisplayAttachment, the
            ' name passed to Connect and the final argument 2, joined by dots.
            Assert.Contains("1.2.000001.39.08.Purchasing.2", IO.File.ReadAllText(log))
        End Using
    End Sub

End Class
