Imports System.Data
Imports LorroZo.TELTANORNetBase
Imports MDC = LorroZo.WCFServices.Services.MasterfileDataCache

''' <summary>The rules the masterfile jobs rest on: code padding, filters by the key, the all-records shortcut, stamps.</summary>
Public Class MasterfileRuleTests

    <Fact>
    Public Sub CodesArePaddedAsTheCacheSpecSaysAndShownCodeOrNameFirst()
        Using MasterfileTests.Client()
            Dim job = MDC.PERPAY_M_JOB_CODE_CACHE.GetARecordAsDataRow("39", "101")
            Assert.Equal({"000101", "000101 - TEACHER", "TEACHER (000101)"}, {job(MDC.STR_ComboCode), job(MDC.STR_DisplayCodeFirst), job(MDC.STR_DisplayNameFirst)})
            Dim pay = MDC.PERPAY_M_PAY_TYPE_CACHE.GetARecordAsDataRow("OVT")
            Assert.Equal({"OVT ", "OVT  - OVERTIME", "OVERTIME (OVT )"}, {pay(MDC.STR_ComboCode), pay(MDC.STR_DisplayCodeFirst), pay(MDC.STR_DisplayNameFirst)})
            Assert.Null(MDC.PERPAY_M_JOB_CODE_CACHE.GetARecordAsDLL("39", "999"))
        End Using
    End Sub

    <Fact>
    Public Sub DistrictAndYearInTheKeyFilterTheServersRecords()
        Using MasterfileTests.Client()
            MDC.ClearAllRecords()
            Assert.Equal({"MAPLE TEACHER"}, Names(MDC.PERPAY_M_JOB_CODE_CACHE.GetAllForDistrict("12")))
            Assert.Equal({"INDIRECT COST 2007"}, Names(MDC.GLDSYS_M_IC_RULE_CACHE.GetAllForDistrictYear("39", "07")))
            Assert.Equal({"MAPLE CITY SCHOOLS", "ROSEWOOD UNIFIED"}, Names(MDC.GLDSYS_DISTRICT_CACHE.GetAllForYear("08")))
            Assert.Equal(3, MDC.GLDSYS_M_IC_RULE_CACHE.GetAll().Rows.Count)
            Assert.Equal(0, MDC.PERPAY_M_ETHNIC_CACHE.GetAll().Rows.Count)
        End Using
    End Sub

    Private Shared Function Names(dt As DataTable) As String()
        Return dt.Rows.Cast(Of DataRow).Select(Function(r) r(MDC.STR_ComboName).ToString).OrderBy(Function(s) s).ToArray
    End Function

    <Fact>
    Public Sub OnceAllRecordsAreCachedADistrictIsCutFromThemWithoutTheServer()
        Using MasterfileTests.Client()
            MDC.PERPAY_M_JOB_CODE_CACHE.ClearMasterfiles()
            Assert.Equal(3, MDC.PERPAY_M_JOB_CODE_CACHE.GetAll().Rows.Count)
            Dim data = IO.Path.Combine(StandIn.DataFolder, "masterfiles", "PERPAY.M_JOB_CODE.txt")
            IO.File.Move(data, data & ".away")
            Try
                Assert.Equal({"MAPLE TEACHER"}, Names(MDC.PERPAY_M_JOB_CODE_CACHE.GetAllForDistrict("12")))
            Finally
                IO.File.Move(data & ".away", data)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ACacheFileIsRestoredOnlyWhileTheServersStampMatches()
        Using MasterfileTests.Client()
            IO.Directory.CreateDirectory(IO.Path.Combine(TELTANORGlobal.TELTANORPathDataQCCUser, "MasterFiles"))
            MDC.ClearAllRecords()
            MDC.PERPAY_M_JOB_CODE_CACHE.GetAll()
            MDC.PERPAY_M_PAY_TYPE_CACHE.GetAll()
            MDC.StoreCache()
            Dim data = IO.Path.Combine(StandIn.DataFolder, "masterfiles", "PERPAY.M_JOB_CODE.txt")
            IO.File.SetLastWriteTime(data, IO.File.GetLastWriteTime(data).AddSeconds(1))
            MDC.PERPAY_M_JOB_CODE_CACHE.ClearMasterfiles()
            MDC.PERPAY_M_PAY_TYPE_CACHE.ClearMasterfiles()
            MDC.RestoreCache()
            Assert.Equal(0, New MDC.PERPAY_M_JOB_CODE_CACHE().TableCount)
            Assert.Equal("", MDC.PERPAY_M_JOB_CODE_CACHE.DateTimeStamp)
            Assert.Equal(2, MDC.PERPAY_M_PAY_TYPE_CACHE.GetAllInCache().Tables("AllRecords").Rows.Count)
        End Using
    End Sub
End Class
