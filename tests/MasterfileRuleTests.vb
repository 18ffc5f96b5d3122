Imports System.Data
Imports LorroZo.TELTANORNetBase
Imports MDC = LorroZo.WCFServices.Services.MasterfileDataCache

''' <summary>The rules the masterfile jobs rest on: code padding, filters by the key, the all-records shortcut, stamps.</summary>
Public Class MasterfileRuleTests

    <Fact>
    Public Sub CodesArePaddedAsTheCacheSpecSaysAndShownCodeOrNameFirst()
        Using MasterfileTests.Client()
            ' The job code is given as "101" and comes back padded to six digits in all three
            ' shown forms.
            Dim job = MDC.PERPAY_M_JOB_CODE_CACHE.GetARecordAsDataRow("39", "101")
            Assert.Equal({"000101", "000101 - TEACHER", "TEACHER (000101)"}, {job(MDC.STR_ComboCode), job(MDC.STR_DisplayCodeFirst), job(MDC.STR_DisplayNameFirst)})
            Dim pay = MDC.PERPAY_M_PAY_TYPE_CACHE.GetARecordAsDataRow("OVT")
            ' A pay type is padded to four characters, so "OVT" becomes "OVT ", and both displays
            ' keep that space: "OVT " & " - " gives two spaces before the dash.
            Assert.Equal({"OVT ", "OVT  - OVERTIME", "OVERTIME (OVT )"}, {pay(MDC.STR_ComboCode), pay(MDC.STR_DisplayCodeFirst), pay(MDC.STR_DisplayNameFirst)})
            ' A code the cache does not hold returns Nothing rather than throwing.
            Assert.Null(MDC.PERPAY_M_JOB_CODE_CACHE.GetARecordAsDLL("39", "999"))
        End Using
    End Sub

    <Fact>
    Public Sub DistrictAndYearInTheKeyFilterTheServersRecords()
        Using MasterfileTests.Client()
            ' Clearing everything first makes each lookup below ask the server, so the results
            ' show the server filtering by the key.
            MDC.ClearAllRecords()
            Assert.Equal({"MAPLE TEACHER"}, Names(MDC.PERPAY_M_JOB_CODE_CACHE.GetAllForDistrict("12")))
            Assert.Equal({"INDIRECT COST 2007"}, Names(MDC.GLDSYS_M_IC_RULE_CACHE.GetAllForDistrictYear("39", "07")))
            Assert.Equal({"MAPLE CITY SCHOOLS", "ROSEWOOD UNIFIED"}, Names(MDC.GLDSYS_DISTRICT_CACHE.GetAllForYear("08")))
            ' GetAll has no key, so it returns all three indirect-cost rules across every district
            ' and year.
            Assert.Equal(3, MDC.GLDSYS_M_IC_RULE_CACHE.GetAll().Rows.Count)
            ' A masterfile with no records gives an empty table, not Nothing.
            Assert.Equal(0, MDC.PERPAY_M_ETHNIC_CACHE.GetAll().Rows.Count)
        End Using
    End Sub

    Private Shared Function Names(dt As DataTable) As String()
        ' Names are sorted, so the assertions do not depend on the order of the server's rows.
        Return dt.Rows.Cast(Of DataRow).Select(Function(r) r(MDC.STR_ComboName).ToString).OrderBy(Function(s) s).ToArray
    End Function

    <Fact>
    Public Sub OnceAllRecordsAreCachedADistrictIsCutFromThemWithoutTheServer()
        Using MasterfileTests.Client()
            MDC.PERPAY_M_JOB_CODE_CACHE.ClearMasterfiles()
            ' GetAll caches all three job-code records under one table, which the district lookup
            ' below can cut from.
            Assert.Equal(3, MDC.PERPAY_M_JOB_CODE_CACHE.GetAll().Rows.Count)
            Dim data = IO.Path.Combine(StandIn.DataFolder, "masterfiles", "PERPAY.M_JOB_CODE.txt")
            ' Moving the data file away means the server cannot answer for job codes, so the
            ' district 12 result can only come from the cached records.
            IO.File.Move(data, data & ".away")
            Try
                Assert.Equal({"MAPLE TEACHER"}, Names(MDC.PERPAY_M_JOB_CODE_CACHE.GetAllForDistrict("12")))
            Finally
                ' The file is put back in Finally so that later tests still find their data.
                IO.File.Move(data & ".away", data)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ACacheFileIsRestoredOnlyWhileTheServersStampMatches()
        Using MasterfileTests.Client()
            ' StoreCache writes into the MasterFiles folder, which has to exist before it is
            ' called.
            IO.Directory.CreateDirectory(IO.Path.Combine(TELTANORGlobal.TELTANORPathDataQCCUser, "MasterFiles"))
            MDC.ClearAllRecords()
            MDC.PERPAY_M_JOB_CODE_CACHE.GetAll()
            MDC.PERPAY_M_PAY_TYPE_CACHE.GetAll()
            MDC.StoreCache()
            Dim data = IO.Path.Combine(StandIn.DataFolder, "masterfiles", "PERPAY.M_JOB_CODE.txt")
            ' Only the job-code stamp changes; the pay-type file keeps its stamp.
            IO.File.SetLastWriteTime(data, IO.File.GetLastWriteTime(data).AddSeconds(1))
            MDC.PERPAY_M_JOB_CODE_CACHE.ClearMasterfiles()
            MDC.PERPAY_M_PAY_TYPE_CACHE.ClearMasterfiles()
            ' On restore the job-code file is skipped because its stamp no longer matches, leaving
            ' no tables and an empty stamp, while pay types come back with their two AllRecords
            ' rows.
            MDC.RestoreCache()
            Assert.Equal(0, New MDC.PERPAY_M_JOB_CODE_CACHE().TableCount)
            Assert.Equal("", MDC.PERPAY_M_JOB_CODE_CACHE.DateTimeStamp)
            Assert.Equal(2, MDC.PERPAY_M_PAY_TYPE_CACHE.GetAllInCache().Tables("AllRecords").Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub RefreshClearsEveryCacheWhoseStampChanged()
        Using MasterfileTests.Client()
            MDC.ClearAllRecords()
            MDC.PERPAY_M_JOB_CODE_CACHE.GetAll()
            MDC.PERPAY_M_PAY_TYPE_CACHE.GetAll()
            For Each f In {"PERPAY.M_JOB_CODE.txt", "PERPAY.M_PAY_TYPE.txt"}
                Dim data = IO.Path.Combine(StandIn.DataFolder, "masterfiles", f)
                IO.File.SetLastWriteTime(data, IO.File.GetLastWriteTime(data).AddSeconds(1))
            Next
            MDC.RefreshCache()
            Assert.Equal(0, New MDC.PERPAY_M_JOB_CODE_CACHE().TableCount)
            Assert.Equal(0, New MDC.PERPAY_M_PAY_TYPE_CACHE().TableCount)
        End Using
    End Sub

    ''' <summary>No MF01 socket, then a refused one: each lookup ends, keeps no table, and the next one asks the server again.</summary>
    <Fact>
    Public Sub ALookupWithoutTheServerEndsAndTheNextOneAsksAgain()
        Using MasterfileTests.Client()
            MDC.PERPAY_M_JOB_CODE_CACHE.ClearMasterfiles()
            MDC.GLDSYS_DISTRICT_CACHE.ClearMasterfiles()
            Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static
            ' The MF01 proxy is read by reflection and disconnected; the ?. covers the case where
            ' no proxy has been made yet.
            CType(GetType(MasterfileCommands).GetField("_MF01Proxy", flags).GetValue(Nothing), LorroZo.Sockets.QSSTCPClientProxy)?.Disconnect()
            ' This waits up to 10 seconds for the disconnect to show before the lookups run.
            Assert.True(Threading.SpinWait.SpinUntil(Function() Not MasterfileCommands.IsConnected, 10000))
            ' The settings object is changed in place, so the original server table is saved here
            ' and put back in Finally.
            Dim info = CType(GetType(MasterfileCommands).Assembly.GetType("LorroZo.WCFServices.Services.SocketManager").GetProperty("GlobalSocketInfo").GetValue(Nothing), IAttachService.GlobalSocketInfo)
            Dim servers = info.ServerInfoTable
            Try
                ' An empty server table leaves no MF01 entry to connect to.
                info.ServerInfoTable = {}
                ' The lookup runs on another task so that a hang fails the 20-second wait instead
                ' of blocking the test; it must end and return Nothing.
                Dim noSocket = Threading.Tasks.Task.Run(Function() MDC.PERPAY_M_JOB_CODE_CACHE.GetAllForDistrict("39"))
                Assert.True(noSocket.Wait(20000))
                Assert.Null(noSocket.Result)
                ' FreePort gives a port with no listener, so the connection is refused.
                info.ServerInfoTable = {New IAttachService.ServerInfo(IAttachService.ServerType.Linux, IAttachService.ServerNames.MF01, "127.0.0.1", CStr(StandIn.FreePort()))}
                Dim refused = Threading.Tasks.Task.Run(Function() MDC.GLDSYS_DISTRICT_CACHE.GetAllForYear("08"))
                Assert.True(refused.Wait(20000))
                Assert.Null(refused.Result)
            Finally
                info.ServerInfoTable = servers
            End Try
            ' With the servers back, the same lookups return rows, so neither failure left a table
            ' that blocks asking again.
            Assert.Equal(2, MDC.PERPAY_M_JOB_CODE_CACHE.GetAllForDistrict("39").Rows.Count)
            Assert.Equal(2, MDC.GLDSYS_DISTRICT_CACHE.GetAllForYear("08").Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub TheExactTableHoldsTheRecordsValuesInTheirOwnColumns()
        Dim exact = GetType(MDC).GetMethod("GetStructureAsDataTableExact", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        Dim row = CType(exact.Invoke(Nothing, {New LorroZo.Databases.PERPAY.M_JOB_CODE("39000101TEACHER")}), DataTable).Rows(0)
        ' The untrimmed columns are joined with spaces, so one compare checks all three and shows
        ' that Name holds "TEACHER" without padding.
        Assert.Equal("39 000101 TEACHER", String.Join(" ", row("Dist"), row("Code"), row("Name")))
    End Sub
End Class
