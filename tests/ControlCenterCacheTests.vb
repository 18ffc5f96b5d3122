''' <summary>Through the control-center connection: the instance caches and the district records.</summary>
Public Class ControlCenterCacheTests

    <Fact>
    Public Sub InstanceCacheGetsTheServersRecordsThroughTheControlCenter()
        ' Connect clicks the control-center button only once per run and keeps the caption, so
        ' every test here calls it first and later calls return at once.
        ControlCenterWindow.Connect()
        Dim jobs As New MasterfileDataCacheNonStatic.PERPAY_M_JOB_CODE_CACHE
        Dim rows = jobs.GetAllForDistrict("39").Rows
        ' Rows come back in order, 101 before 102, each shown as the six-digit padded code, " - ",
        ' then the name.
        Assert.Equal({"000101 - TEACHER", "000102 - INSTRUCTIONAL AIDE"}, rows.Cast(Of DataRow).Select(Function(r) CStr(r("DisplayCodeFirst"))))
        ' The code is passed unpadded as "102" and still finds the record "000102", so the lookup
        ' pads the code before matching it.
        Assert.Equal("INSTRUCTIONAL AIDE", jobs.GetARecordAsDLL("39", "102").Name)
    End Sub

    <Fact>
    Public Sub DistrictRecordsComeFromTheServersGldsysRecords()
        ControlCenterWindow.Connect()
        Dim districts As New DistrictRecords
        ' The district table has no data until RetrieveRecordsFromServer runs, so this call must
        ' come before any of the lookups below.
        districts.RetrieveRecordsFromServer()
        Assert.Equal(3, districts.GLDistrictDataSet.Rows.Count)
        Assert.Equal("MAPLE CITY SCHOOLS", districts("12", "08").Name)
        ' DisplayDistrict puts the district code before that year's name, so "39" with "07" gives
        ' "39 - ROSEWOOD UNIFIED 2007".
        Assert.Equal("39 - ROSEWOOD UNIFIED 2007", districts.DisplayDistrict("39", "07"))
        Assert.Equal("ROSEWOOD GENERAL LEDGER", districts.AccountTitle("39", "08"))
        ' CHGDIS grants nothing here; the user's own district (39) is always allowed.
        Assert.Equal({"12 - MAPLE CITY SCHOOLS", "39 - ROSEWOOD UNIFIED"}, districts.DistrictDropdown("08", False, False).DefaultView.Cast(Of DataRowView).Select(Function(r) CStr(r("Display"))))
        ' With the last flag True the dropdown keeps only district 39, the one the rule above
        ' always allows, and drops district 12.
        Assert.Equal({"39 - ROSEWOOD UNIFIED"}, districts.DistrictDropdown("08", False, True).DefaultView.Cast(Of DataRowView).Select(Function(r) CStr(r("Display"))))
    End Sub

    <Fact>
    Public Sub YearDrivenInstanceCacheHoldsOnlyThatYearsRecords()
        ControlCenterWindow.Connect()
        Dim years As New MasterfileDataCacheNonStatic.GLDSYS_DISTRICT_CACHE
        ' Only district 39 has a record for year 07, so the year in the key filters the server's
        ' records down to that one row.
        Assert.Equal({"39"}, years.GetAllForYear("07").Rows.Cast(Of DataRow).Select(Function(r) CStr(r("ComboCode"))))
    End Sub

    <Fact>
    Public Sub ScheduleCacheKeepsOnlyModel00Schedules()
        ControlCenterWindow.Connect()
        Dim schedules As New MasterfileDataCacheNonStatic.PERPAY_D_PC_SCHEDULE_ENHANCED_CACHE
        ' The enhanced schedule cache for district 39 and year 08 yields exactly these two names,
        ' in this order.
        Assert.Equal({"CERTIFICATED", "CLASSIFIED"}, schedules.GetAllForDistrictYear("39", "08").Rows.Cast(Of DataRow).Select(Function(r) CStr(r("ComboName"))))
    End Sub

    <Fact>
    Public Sub SerializedCacheFileRestoresIntoANewInstance()
        ControlCenterWindow.Connect()
        Dim stored As New MasterfileDataCacheNonStatic.PERPAY_M_JOB_CODE_CACHE
        stored.GetAllForDistrict("12")
        ' The cache is written under the given name and then read back into a fresh instance, and
        ' the two GetAllInCache data sets must give identical XML.
        stored.CreateSerializedFile("CCTEST_JOB_CODE")
        Dim restored As New MasterfileDataCacheNonStatic.PERPAY_M_JOB_CODE_CACHE
        restored.RestoreSerializedFile("CCTEST_JOB_CODE")
        Assert.Equal(stored.GetAllInCache.GetXml, restored.GetAllInCache.GetXml)
        ' District 12 was the only table loaded, so clearing it leaves the restored instance with
        ' zero tables.
        restored.ClearMasterfiles("12")
        Assert.Equal(0, restored.TableCount)
    End Sub

    ''' <summary>Runs one call while there is no control-center connection; says whether it left the shared busy flag set.</summary>
    Private Shared Function LeavesBusy(failing As Action) As Boolean
        ' The private static socket proxy is reached by reflection; while it is Nothing, any call
        ' that needs the control-center socket fails.
        Dim proxy = GetType(MasterfileDataCacheNonStatic).Assembly.GetType("LorroZo.WCFServices.Services.Entrypoint").GetField("_MySocketProxy", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        Dim busy = GetType(MasterfileDataCacheNonStatic).GetField("_IsProcessing", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        ' The live proxy is kept so that Finally can put it back whether the call throws or not,
        ' which leaves later tests connected.
        Dim connected = proxy.GetValue(Nothing)
        proxy.SetValue(Nothing, Nothing)
        Try
            ' A NullReferenceException from the missing socket is expected and is swallowed; any
            ' other exception still propagates after the proxy has been restored.
            failing()
        Catch ex As NullReferenceException
        Finally
            proxy.SetValue(Nothing, connected)
        End Try
        ' The flag is read only after Finally has run, so the result shows what the failing call
        ' left behind, and it is then reset so no later test is held up.
        LeavesBusy = CBool(busy.GetValue(Nothing))
        busy.SetValue(Nothing, False) ' else every later call waits for ever
    End Function

    <Fact>
    Public Sub AFetchThatCouldNotBeSentIsAskedForAgainByTheNextCall()
        ControlCenterWindow.Connect()
        Dim payTypes As New MasterfileDataCacheNonStatic.PERPAY_M_PAY_TYPE_CACHE
        Dim jobs As New MasterfileDataCacheNonStatic.PERPAY_M_JOB_CODE_CACHE
        Dim rules As New MasterfileDataCacheNonStatic.GLDSYS_M_IC_RULE_CACHE
        Dim years As New MasterfileDataCacheNonStatic.GLDSYS_DISTRICT_CACHE
        Dim standard As New MasterfileDataCacheNonStatic.PERPAY_D_PC_SCHEDULE_STANDARD_CACHE
        ' Each of the six calls runs with the socket missing, left to right; all False means every
        ' path clears the busy flag when the fetch fails.
        Assert.Equal({False, False, False, False, False, False},
                     {LeavesBusy(Sub() payTypes.GetAll()), LeavesBusy(Sub() jobs.GetAllForDistrict("39")), LeavesBusy(Sub() rules.GetAllForDistrictYear("39", "08")),
                      LeavesBusy(Sub() years.GetAllForYear("07")), LeavesBusy(Sub() standard.GetAllForDistrictYear("39", "08")), LeavesBusy(AddressOf MasterfileDataCacheNonStatic.RefreshCache)})
        ' With the proxy back, the same instances return full rows, so a failed fetch cached no
        ' empty table and the next call asked the server again.
        Assert.Equal(2, payTypes.GetAll().Rows.Count)
        Assert.Equal(2, jobs.GetAllForDistrict("39").Rows.Count)
        Assert.Equal(1, rules.GetAllForDistrictYear("39", "08").Rows.Count)
        Assert.Equal(1, years.GetAllForYear("07").Rows.Count)
        ' The standard schedule cache uses the same key as the enhanced one but returns a
        ' different schedule.
        Assert.Equal("STANDARD SCHEDULE", standard.GetAllForDistrictYear("39", "08").Rows(0)("ComboName"))
    End Sub

    <Fact>
    Public Sub RefreshClearsEveryCacheWhoseServerStampChanged()
        ControlCenterWindow.Connect()
        Using MasterfileTests.Client()
            ' ClearAllRecords empties the static caches first, so the two GetAll calls below load
            ' fresh tables that carry the current stamps.
            MasterfileDataCache.ClearAllRecords()
            MasterfileDataCache.PERPAY_M_JOB_CODE_CACHE.GetAll()
            MasterfileDataCache.PERPAY_M_PAY_TYPE_CACHE.GetAll()
            For Each name In {"PERPAY.M_JOB_CODE.txt", "PERPAY.M_PAY_TYPE.txt"}
                Dim data = IO.Path.Combine(StandIn.DataFolder, "masterfiles", name)
                ' Moving the last-write time forward one second changes each file's stamp without
                ' changing its records.
                IO.File.SetLastWriteTime(data, IO.File.GetLastWriteTime(data).AddSeconds(1))
            Next
            MasterfileDataCacheNonStatic.RefreshCache()
            ' RefreshCache on the non-static class also clears these static caches, so fresh
            ' instances report zero tables.
            Assert.Equal({0, 0}, {New MasterfileDataCache.PERPAY_M_JOB_CODE_CACHE().TableCount, New MasterfileDataCache.PERPAY_M_PAY_TYPE_CACHE().TableCount})
        End Using
    End Sub

    <Fact>
    Public Sub ExactTableHoldsTheRecordsValuesUnderTheirOwnColumns()
        ' GetStructureAsDataTableExact is private and static, so it is reached by reflection and
        ' invoked with one record built from the fixed-width text "39000101TEACHER".
        Dim exact = GetType(MasterfileDataCacheNonStatic).GetMethod("GetStructureAsDataTableExact", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        Dim row = CType(exact.Invoke(Nothing, {New LorroZo.Databases.PERPAY.M_JOB_CODE("39000101TEACHER")}), DataTable).Rows(0)
        ' The record text splits into "39", "000101" and the rest, and the name is trimmed before
        ' it is compared.
        Assert.Equal({"39", "000101", "TEACHER"}, {row("Dist"), row("Code"), CStr(row("Name")).Trim})
    End Sub

End Class
