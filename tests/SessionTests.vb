Public Class SessionTests

    <Fact>
    Public Sub ConnectGivesATokenThatNamesTheApp()
        Using client As New WcfClient
            Dim token = client.Service.Connect("Payroll")
            Assert.False(String.IsNullOrEmpty(token))
            Assert.Equal("Payroll", client.Service.GetAppNameFromToken(token))
            Assert.Contains(token, client.Service.GetActiveClients(token))
        End Using
    End Sub

End Class
