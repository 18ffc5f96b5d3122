Imports System.Data
Imports System.Windows.Forms
Imports LorroZo.TELTANORNetBase
Imports MDC = LorroZo.WCFServices.Services.MasterfileDataCache

''' <summary>The static masterfile caches against the stand-in MF01 server's data/masterfiles.</summary>
Public Class MasterfileTests

    ''' <summary>
    ''' A WCF client; the socket settings (MF01 = the stand-in) are sent only when the service has none, since
    ''' sending them calls back every subscribed client, and a callback to a gone client blocks the service.
    ''' </summary>
    Friend Shared Function Client() As WcfClient
        Dim c As New WcfClient
        Dim token = "Masterfiles"
        ' Socket settings are sent only when the service has none, because sending them calls back
        ' every subscribed client.
        If c.Service.GetGlobalSocketInfo(token)?.ServerInfoTable Is Nothing Then c.Service.SetGlobalSocketInfo(StandIn.SocketInfo())
        ' This polls every 50 ms until the service reports a server table, with no timeout.
        Do While c.Service.GetGlobalSocketInfo(token)?.ServerInfoTable Is Nothing : Threading.Thread.Sleep(50) : Loop
        ' StandIn.Start runs only once the settings are in place; the client is returned for the
        ' caller to dispose.
        StandIn.Start()
        Return c
    End Function

    Private Shared Function Codes(dt As DataTable) As String
        ' Codes are trimmed, so "OVT " reads "OVT", and they follow the DefaultView order so any
        ' sort on the view shows.
        Return String.Join(",", dt.DefaultView.Cast(Of DataRowView).Select(Function(r) r(MDC.STR_ComboCode).ToString.Trim))
    End Function

    <Fact>
    Public Sub J10_DistrictNamesThroughWcf()
        Using c = Client()
            Assert.Equal("ROSEWOOD UNIFIED", c.Service.CurrentPerpayDistRecordName("39"))
            Assert.Equal("ROSEWOOD UNIFIED 2007", c.Service.CurrentGLDSYSDistRecordName("39", "07"))
            ' An unknown district gives an empty string, not Nothing.
            Assert.Equal("", c.Service.CurrentPerpayDistRecordName("77"))
        End Using
    End Sub

    <Fact>
    Public Sub J11_CacheFilesStoredAndRestoredThroughWcf()
        Using c = Client()
            ' The cache file is named after the cache class plus ".txt", inside MasterFiles.
            Dim file = IO.Path.Combine(TELTANORGlobal.TELTANORPathDataQCCUser, "MasterFiles", "PERPAY_M_JOB_CODE_CACHE.txt")
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(file))
            ' Deleting the file first means the Exists check below proves that the store wrote it.
            IO.File.Delete(file)
            MDC.PERPAY_M_JOB_CODE_CACHE.ClearMasterfiles()
            MDC.PERPAY_M_JOB_CODE_CACHE.GetAllForDistrict("39")
            c.Service.StoreMasterfileDataCache()
            c.Service.GetCurrentVersion()
            Assert.True(IO.File.Exists(file))
            MDC.PERPAY_M_JOB_CODE_CACHE.ClearMasterfiles()
            c.Service.RestoreMasterfileDataCache()
            ' The restore may finish later, so this spins up to 10 seconds for district 39's
            ' table, which is named with three digits as "Dist039".
            Assert.True(SpinUntil(Function() MDC.PERPAY_M_JOB_CODE_CACHE.GetAllInCache().Tables.Contains("Dist039")))
            Assert.Equal(2, MDC.PERPAY_M_JOB_CODE_CACHE.GetAllInCache().Tables("Dist039").Rows.Count)
            c.Service.GetCurrentVersion() ' a two-way call waits for the one-way restore to end
        End Using
    End Sub

    Private Shared Function SpinUntil(condition As Func(Of Boolean)) As Boolean
        Return Threading.SpinWait.SpinUntil(condition, 10000)
    End Function

    <Fact>
    Public Sub J12_CachesAnswerFromTheServer()
        Using Client()
            MDC.ClearAllRecords()
            Assert.Equal("000101,000102", Codes(MDC.PERPAY_M_JOB_CODE_CACHE.GetAllForDistrict("39")))
            Assert.Equal("TEACHER", MDC.PERPAY_M_JOB_CODE_CACHE.GetARecordAsDLL("39", "101").Name)
            Assert.Equal("INDIRECT COST 2008", MDC.GLDSYS_M_IC_RULE_CACHE.GetARecordAsDataRow("39", "08", "IC1")("IcrlDesc"))
            Assert.Equal("ROSEWOOD GENERAL LEDGER", MDC.GLDSYS_DISTRICT_CACHE.GetARecordAsRow("08", "39")("AcctTitle"))
            ' The combo box has no parent form, so it is given its own BindingContext for its data
            ' binding to work.
            Dim cbo As New LorroZo.GUI.Controls.TELTANORComboBox With {.BindingContext = New BindingContext}
            MDC.PERPAY_M_PAY_TYPE_CACHE.PopulateComboBox(True, MDC.MasterfileSortMode.ByCode, MDC.DisplayMode.CodeFirst, cbo)
            ' The True flag adds a blank first row, and sorting by code puts OVT before REG.
            Assert.Equal({"", "OVT  - OVERTIME", "REG  - REGULAR PAY"}, cbo.Items.Cast(Of DataRowView).Select(Function(r) r(cbo.DisplayMember).ToString))
            Assert.Equal("MONTHL", Codes(MDC.PERPAY_M_PAY_SCHEDULE_CACHE.GetLinkedPaySchedules("39", "08", False, False)))
            Assert.Equal("01,02", Codes(MDC.PERPAY_D_PC_SCHEDULE_ENHANCED_CACHE.GetAllForDistrictYear("39", "08")))
            Assert.True(MDC.PERPAY_RET_EDITS_CACHE.IsACPCValid("10-20-30", "5", Nothing))
            MDC.ClearAllRecords()
            ' A fresh instance sees zero tables after ClearAllRecords, so instances share the
            ' cleared storage.
            Assert.Equal(0, New MDC.GLDSYS_M_IC_RULE_CACHE().TableCount)
        End Using
    End Sub

    <Fact>
    Public Sub J13_BrowserWindowGetsAndClearsMasterfiles()
        Using Client()
            Using frm As New frmMasterFiles
                frm.Show()
                ' The form's controls are non-public instance properties, so they are read by
                ' reflection.
                Dim ctl = Function(name As String) frm.GetType().GetProperty(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(frm)
                CType(ctl("cboDatabase"), ComboBox).SelectedValue = "GLDSYS"
                CType(ctl("cboRecord"), ComboBox).SelectedValue = "GLDSYS_DISTRICT_CACHE"
                CType(ctl("cboYear"), ComboBox).SelectedValue = "07"
                CType(ctl("btnYear"), Button).PerformClick()
                ' Year 07 holds only district 39, so the grid shows just that code.
                Assert.Equal("39", Codes(CType(CType(ctl("DataGridView1"), DataGridView).DataSource, DataTable)))
                CType(ctl("btnClear"), Button).PerformClick()
                ' The Clear button empties the district cache that the year lookup filled.
                Assert.Equal(0, New MDC.GLDSYS_DISTRICT_CACHE().TableCount)
            End Using
        End Using
    End Sub
End Class
