''' <summary>Through the control-center connection: the instance caches (J14) and the district records (J15).</summary>
Public Class ControlCenterCacheTests

    <Fact>
    Public Sub InstanceCacheGetsTheServersRecordsThroughTheControlCenter()
        ControlCenterWindow.Connect()
        Dim jobs As New MasterfileDataCacheNonStatic.PERPAY_M_JOB_CODE_CACHE
        Dim rows = jobs.GetAllForDistrict("39").Rows
        Assert.Equal({"000101 - TEACHER", "000102 - INSTRUCTIONAL AIDE"}, rows.Cast(Of DataRow).Select(Function(r) CStr(r("DisplayCodeFirst"))))
        Assert.Equal("INSTRUCTIONAL AIDE", jobs.GetARecordAsDLL("39", "102").Name)
    End Sub

    <Fact>
    Public Sub DistrictRecordsComeFromTheServersGldsysRecords()
        ControlCenterWindow.Connect()
        Dim districts As New DistrictRecords
        districts.RetrieveRecordsFromServer()
        Assert.Equal(3, districts.GLDistrictDataSet.Rows.Count)
        Assert.Equal("MAPLE CITY SCHOOLS", districts("12", "08").Name)
        Assert.Equal("39 - ROSEWOOD UNIFIED 2007", districts.DisplayDistrict("39", "07"))
        Assert.Equal("ROSEWOOD GENERAL LEDGER", districts.AccountTitle("39", "08"))
        ' CHGDIS grants nothing here; the user's own district (39) is always allowed.
        Assert.Equal({"12 - MAPLE CITY SCHOOLS", "39 - ROSEWOOD UNIFIED"}, districts.DistrictDropdown("08", False, False).DefaultView.Cast(Of DataRowView).Select(Function(r) CStr(r("Display"))))
        Assert.Equal({"39 - ROSEWOOD UNIFIED"}, districts.DistrictDropdown("08", False, True).DefaultView.Cast(Of DataRowView).Select(Function(r) CStr(r("Display"))))
    End Sub

    <Fact>
    Public Sub YearDrivenInstanceCacheHoldsOnlyThatYearsRecords()
        ControlCenterWindow.Connect()
        Dim years As New MasterfileDataCacheNonStatic.GLDSYS_DISTRICT_CACHE
        Assert.Equal({"39"}, years.GetAllForYear("07").Rows.Cast(Of DataRow).Select(Function(r) CStr(r("ComboCode"))))
    End Sub

    <Fact>
    Public Sub ScheduleCacheKeepsOnlyModel00Schedules()
        ControlCenterWindow.Connect()
        Dim schedules As New MasterfileDataCacheNonStatic.PERPAY_D_PC_SCHEDULE_ENHANCED_CACHE
        Assert.Equal({"CERTIFICATED", "CLASSIFIED"}, schedules.GetAllForDistrictYear("39", "08").Rows.Cast(Of DataRow).Select(Function(r) CStr(r("ComboName"))))
    End Sub

    <Fact>
    Public Sub SerializedCacheFileRestoresIntoANewInstance()
        ControlCenterWindow.Connect()
        Dim stored As New MasterfileDataCacheNonStatic.PERPAY_M_JOB_CODE_CACHE
        stored.GetAllForDistrict("12")
        stored.CreateSerializedFile("CCTEST_JOB_CODE")
        Dim restored As New MasterfileDataCacheNonStatic.PERPAY_M_JOB_CODE_CACHE
        restored.RestoreSerializedFile("CCTEST_JOB_CODE")
        Assert.Equal(stored.GetAllInCache.GetXml, restored.GetAllInCache.GetXml)
        restored.ClearMasterfiles("12")
        Assert.Equal(0, restored.TableCount)
    End Sub

End Class
