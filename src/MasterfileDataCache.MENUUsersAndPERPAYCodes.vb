' Builds per-table caches for menu users and payroll master tables. Each cache supplies a
' MasterfileCodeSpec, and its base class (district, year, district-and-year or code driven) uses
' that spec to load and key tables in the singleton's shared internal DataSet. The pay schedule
' cache adds a second filter: a district sees only the district '00' schedules that have a 'PS'
' row for it in the county link table. The combo and record lookups here read that filtered list.
' The pay name cache returns only sequence '00' rows, and the enhanced salary schedule cache can
' build a district/year table from an already cached all-districts table before it goes to the
' database.
Imports System.Data
Imports LorroZo.Databases
Imports LorroZo.GUI.Controls
Imports System.Windows.Forms
Imports LorroZo.TELTANORNetBase
Imports LorroZo.Databases.PERPAY

Partial Public NotInheritable Class MasterfileDataCache
    Partial Public Class MENU_USERS_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of MENU_USERS_CACHE, LorroZo.Databases.MENU.USERS)

        ''' <summary>
        ''' A new spec object is built on each read, so nothing set on a returned spec is kept.
        ''' </summary>
        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' Users are keyed by district only; the year field name is empty, matching the
                ' district-driven base class.
                Return New MasterfileCodeSpec(8, " "c, True, "UserName", "UserId", "DistNo", "", "USERS")
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Bonus codes are keyed by both district (MbcDiNo) and year (MbcYrNo), so each district and
    ''' year pair has its own cached table.
    ''' </summary>
    Public Class PERPAY_M_BONUS_CODE_CACHE
        Inherits DistrictYearDrivenMasterfileBaseClass(Of PERPAY_M_BONUS_CODE_CACHE, PERPAY.M_BONUS_CODE)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(6, " "c, True, "MbcCode", "MbcName", "MbcDiNo", "MbcYrNo", "Bonus Codes")
            End Get
        End Property
    End Class

    Public Class PERPAY_M_PC_BONUS_CODE_CACHE
        Inherits DistrictYearDrivenMasterfileBaseClass(Of PERPAY_M_PC_BONUS_CODE_CACHE, PERPAY.M_PC_BONUS_CODE)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(6, " "c, True, "MpbCode", "MpbName", "MpbDiNo", "MpbYrNo", "Position Control Bonus Codes")
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Work calendars use plain DiNo/YrNo field names, unlike the prefixed names of the bonus code
    ''' tables.
    ''' </summary>
    Public Class PERPAY_D_CALENDAR_CACHE
        Inherits DistrictYearDrivenMasterfileBaseClass(Of PERPAY_D_CALENDAR_CACHE, PERPAY.D_CALENDAR)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(4, " "c, True, "Calendar", "Name", "DiNo", "YrNo", "Work Calendars")
            End Get
        End Property
    End Class

    Public Class PERPAY_M_PAY_SCHEDULE_CACHE
        Inherits YearDrivenMasterfileBaseClass(Of PERPAY_M_PAY_SCHEDULE_CACHE, PERPAY.M_PAY_SCHEDULE)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' The district field name is empty, so the base class caches pay schedules by year
                ' only; districts are told apart later through the MpsDiNo column in
                ' GetLinkedPaySchedules.
                Return New MasterfileCodeSpec(6, " "c, True, "MpsPaySched", "MpsPaySchedDesc", "", "MpsYrNo", "Pay Schedules")
            End Get
        End Property

        ''' <summary>
        ''' Returns an empty copy of the cached year table, filled with the district '00' schedules
        ''' for the year that have a matching 'PS' link row for dist. An optional empty row comes
        ''' first. Returns Nothing when dist or year is empty or an outer exception occurs. With
        ''' SendAll False, only sequence '01' rows are considered.
        ''' </summary>
        Public Shared Function GetLinkedPaySchedules(ByVal dist As String, ByVal year As String, ByVal IncludeBlankLine As Boolean, ByVal SendAll As Boolean) As DataTable
            Dim mylinkedDT As New DataTable
            Try
                If String.IsNullOrEmpty(dist) Then Return Nothing
                If String.IsNullOrEmpty(year) Then Return Nothing
                ' The year table is loaded from the database on first use and read from the shared
                ' DataSet after that.
                Dim YearKey = GetYearKey(year)
                If Not _mySingleton._internalDS.Tables.Contains(YearKey) Then
                    _mySingleton.GetRecordsFromDatabaseForYear(year)
                End If
                ' Copy then Clear keeps the full column set, including the combo display columns,
                ' with no rows. Imported rows fit the new table, and the cached table itself is
                ' never changed.
                mylinkedDT = _mySingleton._internalDS.Tables(YearKey).Copy()
                mylinkedDT.Clear()
                mylinkedDT.TableName = YearKey
                If IncludeBlankLine Then
                    Dim dr As DataRow = mylinkedDT.NewRow()
                    dr(STR_ComboCode) = ""
                    dr(STR_ComboName) = ""
                    dr(STR_DisplayCodeFirst) = ""
                    dr(STR_DisplayNameFirst) = ""
                    ' This blank row uses empty strings for its code; PopulateLinkedComboBox asks
                    ' for no blank row here and adds its own padded one instead.
                    mylinkedDT.Rows.Add(dr)
                End If
                ' Only rows stored under district '00' are candidates. The dist argument is
                ' checked only against the link table below. The year is padded to two digits
                ' here as in the link filter, so "8" finds '08'.
                Dim testfilter As String = "MpsDiNo ='00' and MpsYrNo ='" & year.PadLeft(2, "0"c) & "'"
                If (SendAll = False) Then
                    testfilter &= " and MpsSeqNo ='01'"
                End If
                ' Select runs against the cached table; matching rows are only copied into
                ' mylinkedDT, never moved.
                Dim dra As DataRow() = _mySingleton._internalDS.Tables(YearKey).Select(testfilter)
                Dim LinkDT As New DataTable
                ' The link table is fetched once for the district and year and then filtered for
                ' each candidate row in the loop.
                LinkDT = PERPAY_M_COUNTY_LINK_CACHE.GetAllForDistrictYear(dist, year)
                For Each dr As DataRow In dra
                    Try
                        ' Example: dist "5", year "8" and code "AB" give "DiNo= '05' and YrNo=
                        ' '08' and RecID= 'PS' and XxNo= 'AB    '". The code is space-padded to
                        ' six characters to match how XxNo is compared.
                        Dim myfilter As String = "DiNo= '" & dist.PadLeft(2, "0"c) & "' and YrNo= '" & year.PadLeft(2, "0"c) & "' and RecID= 'PS' and XxNo= '" & dr("MpsPaySched").ToString.PadRight(6, " "c) & "'"
                        Dim ResultDV As New DataView(LinkDT, myfilter, "RecID", DataViewRowState.CurrentRows)
                        ' Any link row for the schedule is enough; the count is all that is
                        ' checked, so the view's sort order has no effect.
                        If ResultDV.Count > 0 Then
                            ' Errors on a single row are swallowed by the inner Try, so that row
                            ' is skipped and the loop continues.
                            mylinkedDT.ImportRow(dr)
                        End If
                    Catch ex As Exception

                    End Try
                Next
            Catch ex As Exception
                ' After an exception this returns Nothing, not the rows imported before it.
                Return Nothing
            End Try
            Return mylinkedDT
        End Function

        Public Shared Sub PopulateLinkedComboBox(ByVal dist As String, _
                        ByVal year As String, _
                        ByVal IncludeBlankLine As Boolean, _
                        ByVal sortMode As MasterfileSortMode, _
                        ByVal display As DisplayMode, _
                        ByRef ctl As TELTANORComboBox)
            ' Forwards with includeZeroCode False, so this overload never adds the NO CODE row.
            PopulateLinkedComboBox(dist, year, IncludeBlankLine, False, sortMode, display, ctl)
        End Sub

        ''' <summary>
        ''' Binds the linked pay schedules for dist/year to ctl. It adds an optional blank row and
        ''' an optional all-zero NO CODE row, sorts by code or name, and tries to keep the current
        ''' selection. Exceptions are swallowed at each stage, so a failure leaves whatever later
        ''' steps still manage to do.
        ''' </summary>
        Public Shared Sub PopulateLinkedComboBox(ByVal dist As String, _
                                       ByVal year As String, _
                                       ByVal IncludeBlankLine As Boolean, _
                                       ByVal includeZeroCode As Boolean, _
                                       ByVal sortMode As MasterfileSortMode, _
                                       ByVal display As DisplayMode, _
                                       ByRef ctl As TELTANORComboBox)
            If String.IsNullOrEmpty(dist) Then Exit Sub
            Try
                Dim linkedDT As New DataTable

                ' Asks for no blank line and only sequence '01' rows; the blank row is added below
                ' with a code of spaces.
                linkedDT = GetLinkedPaySchedules(dist, year, False, False)

                If IncludeBlankLine Then
                    Dim dr As DataRow = linkedDT.NewRow()
                    ' The blank code is CodeLength spaces (six for pay schedules), not the empty
                    ' string that GetLinkedPaySchedules would use.
                    dr(STR_ComboCode) = New String(" "c, MasterfileBaseClass(Of PERPAY_M_PAY_SCHEDULE_CACHE, PERPAY.M_PAY_SCHEDULE).CodeLength)
                    dr(STR_ComboName) = ""
                    dr(STR_DisplayCodeFirst) = ""
                    dr(STR_DisplayNameFirst) = ""
                    linkedDT.Rows.Add(dr)
                End If

                If includeZeroCode Then
                    ' Example: with CodeLength 6, CodeZeros is "000000" and the row shows as
                    ' "000000 - NO CODE" or "NO CODE - (000000)" depending on display mode.
                    Dim CodeZeros As String = New String("0"c, MasterfileBaseClass(Of PERPAY_M_PAY_SCHEDULE_CACHE, PERPAY.M_PAY_SCHEDULE).CodeLength)
                    Dim filter = MasterfileBaseClass(Of PERPAY_M_PAY_SCHEDULE_CACHE, PERPAY.M_PAY_SCHEDULE).CodeSpec.CodeFieldName & " = '" & CodeZeros & "'"
                    ' The duplicate check reads the code field named in the spec (MpsPaySched),
                    ' while the new row sets only STR_ComboCode. A real schedule already coded
                    ' "000000" therefore suppresses the synthetic row.
                    Dim ResultDRs As DataRow() = linkedDT.Select(filter)
                    If (ResultDRs Is Nothing OrElse ResultDRs.Length <= 0) Then
                        Dim dr As DataRow = linkedDT.NewRow()
                        dr(STR_ComboCode) = CodeZeros
                        dr(STR_ComboName) = STR_NOCODE
                        dr(STR_DisplayCodeFirst) = CodeZeros & " - NO CODE"
                        dr(STR_DisplayNameFirst) = "NO CODE - (" & CodeZeros & ")"
                        linkedDT.Rows.Add(dr)
                    End If
                End If

                Try
                    Dim sort As String = ""
                    If sortMode = sortMode.ByName Then
                        sort = STR_ComboName
                    Else
                        sort = STR_ComboCode
                    End If
                    ' Only the DefaultView is sorted, and the combo binds through that view, so
                    ' the blank and NO CODE rows added last still take their sorted places. Blank
                    ' codes of spaces and empty names sort first.
                    linkedDT.DefaultView.Sort = sort & " ASC"
                Catch ex As Exception

                End Try

                ' The old selection is read before DataSource changes and applied again after
                ' rebinding, so a still-listed schedule stays selected across repopulation.
                Dim selValue As Object = ""
                Try

                    If Not IsNothing(ctl.SelectedValue) Then selValue = ctl.SelectedValue.ToString()
                Catch ex As Exception

                End Try
                Try
                    With ctl
                        .DataSource = linkedDT
                        If (display = DisplayMode.CodeFirst) Then
                            .DisplayMember = STR_DisplayCodeFirst
                        Else
                            .DisplayMember = STR_DisplayNameFirst
                        End If
                        .ValueMember = STR_ComboCode
                        .SelectedValue = selValue
                    End With
                Catch ex As Exception

                End Try
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Looks up Code in the linked schedule list and rebuilds the pay schedule record from the
        ''' string in the STR_DllRecord column of the first match. Returns Nothing when Code is
        ''' Nothing, there is no match, or an error occurs. Only sequence '01' schedules linked to
        ''' the district can be found.
        ''' </summary>
        Public Shared Function GetLinkedRecordAsDLL(ByVal dist As String, ByVal year As String, ByVal Code As String) As PERPAY.M_PAY_SCHEDULE
            Dim result As PERPAY.M_PAY_SCHEDULE = Nothing
            If IsNothing(Code) Then Return result
            Try
                Dim linkedDT As New DataTable
                Dim FoundDR As DataRow
                Dim dra() As DataRow
                linkedDT = GetLinkedPaySchedules(dist, year, False, False)
                Dim filter As String = ""
                ' The spec for this class pads on the right with spaces, so "AB" becomes "AB    "
                ' before it is compared with ComboCode.
                If _mySingleton.CodeSpecInt.CodePadRight Then
                    filter = "ComboCode = '" & Code.PadRight(CodeLength, CodePaddingChar) & "'"
                Else
                    filter = "ComboCode = '" & Code.PadLeft(CodeLength, CodePaddingChar) & "'"
                End If
                dra = linkedDT.Select(filter)
                If dra.Length > 0 Then
                    FoundDR = dra(0)
                    result = GetDLLObjectFromString(FoundDR(STR_DllRecord).ToString())
                    Return result
                End If
            Catch ex As Exception

            End Try
            Return result
        End Function
    End Class

    Public Class PERPAY_M_ABT_LV_GROUP_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY_M_ABT_LV_GROUP_CACHE, PERPAY.M_ABT_LV_GROUP)

        ''' <summary>
        ''' Leave groups are district-keyed two-character codes padded with spaces.
        ''' </summary>
        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, " "c, True, "LvgCode", "LvgName", "LvgDiNo", "", "Leave Groups")
            End Get
        End Property
    End Class

    Public Class PERPAY_M_EMP_TYPE_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY_M_EMP_TYPE_CACHE, PERPAY.M_EMP_TYPE)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, " "c, True, "Code", "Name", "Dist", "", "Employee Types")
            End Get
        End Property
    End Class

    Public Class PERPAY_M_JOB_CAT_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY_M_JOB_CAT_CACHE, PERPAY.M_JOB_CAT)

        ''' <summary>
        ''' Job categories use '0' with False, unlike the space/True pair of text codes.
        ''' GetLinkedRecordAsDLL shows what that pair means: False pads codes on the left.
        ''' </summary>
        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(4, "0"c, False, "Code", "Name", "Dist", "", "Job Categories")
            End Get
        End Property
    End Class

    Public Class PERPAY_M_CONTROL_GROUP_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY_M_CONTROL_GROUP_CACHE, PERPAY.M_CONTROL_GROUP)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(4, " "c, True, "McgGroup", "McgName", "McgDiNo", "", "Control Groups")
            End Get
        End Property
    End Class

    Public Class PERPAY_M_REPORT_CODE_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY_M_REPORT_CODE_CACHE, PERPAY.M_REPORT_CODE)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, "0"c, False, "Code", "Name", "Dist", "", "Report Codes")
            End Get
        End Property
    End Class

    Public Class PERPAY_M_TERM_CODE_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY_M_TERM_CODE_CACHE, PERPAY.M_TERM_CODE)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, " "c, True, "Code", "Name", "Dist", "", "Termination Codes")
            End Get
        End Property
    End Class

    Public Class PERPAY_M_PAY_CODE_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of PERPAY_M_PAY_CODE_CACHE, PERPAY.M_PAY_CODE)

        ''' <summary>
        ''' As a code-driven table, pay codes have no district or year field, so a single cached
        ''' table serves all districts and years.
        ''' </summary>
        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, "0"c, False, "No", "Name", "", "", "Pay Codes")
            End Get
        End Property
    End Class

    Public Class PERPAY_M_RET_SYSTEM_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of PERPAY_M_RET_SYSTEM_CACHE, PERPAY.M_RET_SYSTEM)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, "0"c, False, "MrsCode", "MrsName", "", "", "Retirement Systems")
            End Get
        End Property
    End Class

    Public Class PERPAY_M_ETHNIC_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of PERPAY_M_ETHNIC_CACHE, PERPAY.M_ETHNIC)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, " "c, True, "Code", "Name", "", "", "Ethnic Codes")
            End Get
        End Property
    End Class

    Public Class PERPAY_M_PAY_NAME_CACHE
        Inherits YearDrivenMasterfileBaseClass(Of PERPAY_M_PAY_NAME_CACHE, PERPAY.M_PAY_NAME)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Dim TempMaster As New PERPAY.M_PAY_NAME("")
                ' No name field is given, so only the Paynam code and the Yr year field describe
                ' this table.
                Return New MasterfileCodeSpec(6, " "c, True, "Paynam", "", "", "Yr", "Payroll Name")
            End Get
        End Property
        ''' <summary>
        ''' Returns a copy of the cached year table holding only rows with SeqNo '00', with its
        ''' DefaultView sorted by code or name. Returns Nothing for an empty year, or if an error
        ''' happens before the copy is assigned to result.
        ''' </summary>
        Public Shared Function GetAllForYearSeqNo00Only(ByVal year As String, ByVal sortMode As MasterfileSortMode) As DataTable
            Dim result As DataTable = Nothing
            If String.IsNullOrEmpty(year) Then Return result
            Try
                Dim YearKey = GetYearKey(year)
                If Not _mySingleton._internalDS.Tables.Contains(YearKey) Then
                    _mySingleton.GetRecordsFromDatabaseForYear(year)
                End If
                ' The copy keeps the cached table's columns; the cached rows are only read through
                ' Select and never changed.
                Dim yearDT As DataTable = _mySingleton._internalDS.Tables(YearKey).Copy()
                yearDT.Clear()
                Dim filter As String = "SeqNo = '00'"
                Dim foundDRs As DataRow() = _mySingleton._internalDS.Tables(YearKey).Select(filter)
                For Each dr As DataRow In foundDRs
                    Try
                        ' A row that fails to import is skipped on its own; the rest are still
                        ' returned.
                        yearDT.ImportRow(dr)
                    Catch ex As Exception

                    End Try
                Next
                result = yearDT
                Try
                    Dim sort As String = ""
                    If sortMode = sortMode.ByName Then
                        sort = STR_ComboName
                    Else
                        sort = STR_ComboCode
                    End If
                    ' Only the view is sorted; the table's rows stay in import order, so callers
                    ' must read DefaultView to see this order.
                    result.DefaultView.Sort = sort & " ASC"
                Catch ex As Exception

                End Try
            Catch ex As Exception

            End Try

            Return result
        End Function
    End Class

    Public Class PERPAY_M_COUNTRY_STATE_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of PERPAY_M_COUNTRY_STATE_CACHE, PERPAY.M_COUNTRY_STATE)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, " "c, True, "Code", "Name", "", "", "Country/State Codes")
            End Get
        End Property
    End Class

    Public Class PERPAY_M_LANGUAGE_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY_M_LANGUAGE_CACHE, PERPAY.M_LANGUAGE)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, " "c, True, "Code", "Name", "Dist", "", "Language Codes")
            End Get
        End Property
    End Class

    Public Class PERPAY_M_PEND_RET_CODE_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY_M_PEND_RET_CODE_CACHE, PERPAY.M_PEND_RET_CODE)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, "0"c, False, "PrsCode", "PrsName", "PrsDiNo", "", "Pending Ret-Codes")
            End Get
        End Property
    End Class

    Public Class PERPAY_M_JOB_CODE_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY_M_JOB_CODE_CACHE, PERPAY.M_JOB_CODE)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(6, "0"c, False, "Code", "Name", "Dist", "", "Job Codes")
            End Get
        End Property
    End Class

    Public Class PERPAY_LOCATION_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY_LOCATION_CACHE, PERPAY.LOCATION)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(4, "0"c, False, "No", "Name", "DiNo", "", "Locations")
            End Get
        End Property
    End Class

    Partial Public Class PERPAY_D_PC_SCHEDULE_ENHANCED_CACHE
        Inherits DistrictYearDrivenMasterfileBaseClass(Of PERPAY_D_PC_SCHEDULE_ENHANCED_CACHE, PERPAY.D_PC_SCHEDULE)

        Private Shared _resultDT As DataTable = Nothing

        ''' <summary>
        ''' Salary schedules are keyed by district and year, with two-character codes padded with
        ''' '0'.
        ''' </summary>
        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, "0"c, False, "No", "Name", "DiNo", "YrNo", "Salary Schedules/ENH")
            End Get
        End Property

        ''' <summary>
        ''' Returns the dist/year schedule table and adds it to the shared DataSet. If an
        ''' all-districts table is already cached, the rows are filtered from it without a database
        ''' call. Otherwise an expanded structure table is created, cached, and filled by
        ''' GetScheduleRecords. Returns Nothing if both paths fail.
        ''' </summary>
        Protected Overrides Function GetRecordsFromDatabaseForDistrictYear(ByVal dist As String, ByVal year As String) As DataTable
            Dim result As DataTable = Nothing

            Try

                'It's possible that we already have it in the CACHE unexpanded as a result
                'of the Class, Step, and Schedule Pre-populate setup.  So lets gather the AllDistrictsAndYear
                'Record and filter for the proper record.  If we find it, send that result back instead of
                'going off to the database.
                If MyBase._internalDS.Tables.Contains(GetAllKey) Then
                    Dim ResultDT As New DataTable
                    ResultDT = _mySingleton._internalDS.Tables(GetAllKey).Copy()
                    ResultDT.Clear()
                    ' The copy must be renamed before it is added, because a DataSet cannot hold
                    ' two tables with the GetAllKey name.
                    ResultDT.TableName = GetDistFYKey(dist, year)

                    ' dist and year go into the filter exactly as passed, with no padding, so they
                    ' must already be in the stored form, for example '05' and '08'.
                    Dim DataViewString As String = CodeSpec.DistFieldName & " = '" & dist & "' AND " & CodeSpec.YearFieldName & " = '" & year & "'"

                    Dim foundDR() As DataRow = _mySingleton._internalDS.Tables(GetAllKey).Select(DataViewString)

                    For Each dr As DataRow In foundDR
                        Try
                            ResultDT.ImportRow(dr)
                        Catch ex As Exception

                        End Try

                    Next
                    MyBase._internalDS.Tables.Add(ResultDT)

                    ' Returning here skips the database load; the table just added is what later
                    ' calls for this key will find.
                    Return ResultDT
                End If
            Catch ex As Exception

            End Try


            Try
                'Create the MasterfileRetriever for the supplied Table
                Dim mf As IMasterfileRetriever = CType(Activator.CreateInstance(GetType(PERPAY.D_PC_SCHEDULE),
                                                                                New Object() {String.Empty}),
                                                  IMasterfileRetriever)

                Dim KeyName As String = GetDistFYKey(dist, year)
                ' When all masterfiles are being loaded, the table is stored under GetAllKey,
                ' which is the table the first branch filters on later calls.
                If Me.GettingAllMasterfiles Then
                    KeyName = GetAllKey()
                End If
                ' The retriever, created with an empty-string argument, is used here to describe
                ' the table's columns; GetScheduleRecords below fills the rows.
                Dim mydt As DataTable = MasterfileDataCache.GetStructureAsDataTableExpanded(mf, KeyName)

                ' The table is cached before GetScheduleRecords fills it, and taken out again if
                ' the request fails.
                _internalDS.Tables.Add(mydt)
                result = GetScheduleRecords(dist, year, mydt)
                If result Is Nothing Then _internalDS.Tables.Remove(mydt)

            Catch ex As Exception

            End Try
            Return result
        End Function
    End Class

End Class
