''' <summary>
''' Drives the WCF session service through one or two clients at a time. Each client calls Connect
''' with an app name to get a token, and Subscribe also registers its callback and reads the
''' greeting, so later messages line up with NextMessage. Tokens are then passed on every call:
''' pings, logs, messages between apps, socket settings and the host's client list. Other tests
''' check what happens with a token that is not connected, an app without a callback, and an app
''' name that needs trimming and cutting.
''' </summary>
Public Class SessionTests

    ''' <summary>Connects and subscribes the client's callback; returns its token once "Hi name!" arrived.</summary>
    Private Shared Function Subscribe(client As WcfClient, appName As String) As String
        Dim token = client.Service.Connect(appName)
        client.Service.SubscribeClient(token)
        ' The greeting is the first callback message, and consuming it here keeps each test's next
        ' NextMessage on the reply it expects.
        Assert.Equal("Hi " & appName & "!", client.NextMessage())
        Return token
    End Function

    <Fact>
    Public Sub J4_TwoClientsSubscribePingAndOneDisconnects()
        Using a As New WcfClient, b As New WcfClient
            Dim ta = Subscribe(a, "Payroll"), tb = Subscribe(b, "Vendors")
            a.Service.TestPing(ta)
            Assert.Equal("Ping back from server", a.NextMessage())
            Assert.Equal("Vendors", a.Service.GetAppNameFromToken(tb))
            Assert.Subset(New HashSet(Of String)(a.Service.GetActiveClients(ta)), New HashSet(Of String)({ta, tb}))
            b.Service.Disconnect(tb)
            Assert.Equal("2.0.0.0", b.Service.GetCurrentVersion())
            Assert.DoesNotContain(tb, a.Service.GetActiveClients(ta))
            Assert.Equal("Received: hi. Build: 3/15/2018", a.Service.TestWrapper("hi"))
        End Using
    End Sub

    <Fact>
    Public Sub J5_LogsAndMessagesBetweenTwoApps()
        Using a As New WcfClient, b As New WcfClient
            Dim ta = Subscribe(a, "Payroll"), tb = Subscribe(b, "Vendors")
            a.Service.LogApplicationMessage(ta, "hello log")
            Assert.Equal("Payroll: hello log", a.NextMessage())
            Assert.Contains("Payroll - hello log", a.Service.GetLogs(ta))

            a.Service.SendMessageToApp(ta, tb, "0123456789012345678901234567890123456789")
            ' The 40-character message arrives cut to its first 30 characters, with the sender's
            ' name in front.
            Assert.Equal("Payroll: 012345678901234567890123456789", b.NextMessage())
            ' The sender's confirmation quotes the same cut 30-character text.
            Assert.Equal("""012345678901234567890123456789"" was sent to Vendors", a.NextMessage())
            Assert.Equal({"Payroll: 012345678901234567890123456789"}, b.Service.GetMessagesForApp(tb))

            a.Service.ClearLogs(ta)
            Assert.Equal("Payroll cleared logs", a.NextMessage())
            Assert.DoesNotContain("Payroll - hello log", a.Service.GetLogs(ta))
        End Using
    End Sub

    <Fact>
    Public Sub J6_SocketSettingsComeBackToTheClient()
        Using a As New WcfClient
            Dim ta = a.Service.Connect("Payroll")
            ' The key is registered with 70 characters, but GetUsersec returns only 60.
            a.Service.SetGlobalSocketInfo(StandIn.SocketInfo(New IAttachService.UsersecInfo("TESTKY", New String("Y"c, 70))))
            Assert.Equal("tester", a.Service.GetGlobalSocketInfo(ta).Username)
            Assert.Equal(New String("Y"c, 60), a.Service.GetUsersec(ta, "TESTKY"))
            Assert.Equal(IO.Path.Combine(StandIn.DataFolder, "QCCUser"), a.Service.GetTELTANORPathDataQCCUser(ta))
        End Using
    End Sub

    <Fact>
    Public Sub J3_HostListsAndClearsConnectedClients()
        Using a As New WcfClient
            Dim ta = a.Service.Connect("Retirement")
            Assert.Contains("Retirement", GetConnectedClientNames())
            ClearConnectedClientList()
            ' After the clear the list may be Nothing, so it is replaced with an empty array
            ' before the check.
            Assert.Empty(If(GetConnectedClientNames(), {}))
        End Using
    End Sub

    <Fact>
    Public Sub CallsWithATokenThatIsNotConnectedGetNothing()
        Using a As New WcfClient
            Dim ta = Subscribe(a, "Payroll")
            a.Service.SendMessageToApp(ta, "not-a-token", "hello")
            a.Service.ClearLogs("not-a-token")
            Assert.Null(a.Service.GetLogs("not-a-token"))
            Assert.Null(a.Service.GetMessagesForApp("not-a-token"))
            ' No callback reaches the sender for the calls made with the unknown token.
            Assert.Null(a.NextMessage(1))
            ' For an unknown token the app name returned is the token itself.
            Assert.Equal("not-a-token", a.Service.GetAppNameFromToken("not-a-token"))
        End Using
    End Sub

    <Fact>
    Public Sub AMessageToAnAppWithoutCallbackReachesNoOtherApp()
        Using a As New WcfClient, b As New WcfClient
            Dim ta = Subscribe(a, "Payroll"), tb = b.Service.Connect("Vendors")
            a.Service.SendMessageToApp(ta, tb, "private")
            ' The target never subscribed, so the only message seen is the sender's own
            ' confirmation.
            Assert.Equal("""private"" was sent to Vendors", a.NextMessage())
        End Using
    End Sub

    <Fact>
    Public Sub AnAppNameIsTrimmedAndCutTo40()
        Using a As New WcfClient
            Dim token = a.Service.Connect("  " & New String("n"c, 50) & " ")
            ' The 50 n's with padding on both sides are trimmed and then cut to 40.
            Assert.Equal(New String("n"c, 40), a.Service.GetAppNameFromToken(token))
        End Using
    End Sub

End Class
