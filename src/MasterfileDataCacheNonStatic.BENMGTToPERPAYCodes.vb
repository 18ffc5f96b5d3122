' Defines nested cache classes inside the partial MasterfileDataCacheNonStatic, each tying a
' record type to a generic masterfile base class (code, district, year or district-and-year
' driven) and describing its key and display columns through a MasterfileCodeSpec returned by the
' overridden CodeSpecInt property. The pay-schedule cache also adds linked lookups.
' GetLinkedPaySchedules narrows a year's cached schedules to those that have county-link records
' for a district, and PopulateLinkedComboBox and GetLinkedRecordAsDLL both build on that table.
' These lookups reach the data through the shared MasterfileDataCache instances and load a year
' into _internalDS only when it is missing. They swallow exceptions, so a failure gives back an
' empty, partial or default result instead of an error.
Imports LorroZo.Databases

Partial Public NotInheritable Class MasterfileDataCacheNonStatic

    Public Class BENMGT_M_BEN_FTE_TBL_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of BENMGT.M_BEN_FTE_TBL)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' Across this file, a "0"c padding char is always paired with False and a " "c
                ' padding char with True. The third field-name argument is filled for
                ' district-driven bases, the fourth for year-driven bases, both for district-year
                ' bases and neither for code-driven bases. New specs should keep that shape.
                Return New MasterfileCodeSpec(2, "0"c, False, "BftBuNo", "BftAllocOpt", "BftDist", "", "FTE Allocation Table")
            End Get
        End Property
    End Class

    Public Class BENMGT_M_PKG_ASSIGN_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of BENMGT.M_PKG_ASSIGN)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' Same two-digit, zero-padded shape as the FTE table, keyed on BpaSsNo with
                ' BpaDiNo as the district column.
                Return New MasterfileCodeSpec(2, "0"c, False, "BpaSsNo", "BpaPackage", "BpaDiNo", "", "Package Assignment")
            End Get
        End Property
    End Class

    Public Class ECOMRC_D_ECOM_USER_XREF_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of ECOMRC.D_ECOM_USER_XREF)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' Code-driven, so both the district and the year arguments are empty strings.
                Return New MasterfileCodeSpec(8, " "c, True, "EcuxId", "EcuxUser", "", "", "Ecom User")
            End Get
        End Property
    End Class

    Public Class ECOMRC_M_ECOM_ID_MASTER_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of ECOMRC.M_ECOM_ID_MASTER)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(8, " "c, True, "EcidId", "EcidName", "", "", "Ecom ID")
            End Get
        End Property
    End Class

    Public Class FASSET_ACQ_REASON_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of FASSET.ACQ_REASON)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, " "c, True, "Code", "Name", "Dist", "", "Acquisition Reason")
            End Get
        End Property
    End Class

    Public Class FASSET_CATEGORY_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of FASSET.CATEGORY)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' Unlike the other FASSET code tables around it, which use space padding, this one
                ' zero-pads its two-character code.
                Return New MasterfileCodeSpec(2, "0"c, False, "No", "Name", "DiNo", "", "Category")
            End Get
        End Property
    End Class

    Public Class FASSET_CONDITION_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of FASSET.CONDITION)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, " "c, True, "Code", "Name", "Dist", "", "Condition Code")
            End Get
        End Property
    End Class

    Public Class FASSET_DISP_REASON_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of FASSET.DISP_REASON)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, " "c, True, "Code", "Name", "Dist", "", "Disposition Code")
            End Get
        End Property
    End Class

    Public Class FASSET_D_BC_LOCATION_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of FASSET.D_BC_LOCATION)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' Location, building and room all use eight-character, space-padded codes.
                Return New MasterfileCodeSpec(8, " "c, True, "BcLocn", "Descriptor", "DiNo", "", "Location")
            End Get
        End Property
    End Class

    Public Class FASSET_M_BUILDING_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of FASSET.M_BUILDING)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(8, " "c, True, "BuBldg", "BuName", "BuDiNo", "", "Building")
            End Get
        End Property
    End Class

    Public Class FASSET_M_ROOM_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of FASSET.M_ROOM)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(8, " "c, True, "RmRoom", "RmName", "RmDiNo", "", "Room")
            End Get
        End Property
    End Class

    Public Class FASSET_ASSET_TYPE_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of FASSET.ASSET_TYPE)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' Asset types and sites use four-character, zero-padded numeric keys held in the
                ' "No" column.
                Return New MasterfileCodeSpec(4, "0"c, False, "No", "Name", "DiNo", "", "Asset Type")
            End Get
        End Property
    End Class

    Public Class FASSET_SITE_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of FASSET.SITE)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(4, "0"c, False, "No", "Name", "DiNo", "", "Site")
            End Get
        End Property
    End Class

    Public Class FASSET_DISTRICT_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of FASSET.DISTRICT)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' The single column "No" is passed as both the code column and the district
                ' column.
                Return New MasterfileCodeSpec(2, "0"c, False, "No", "Name", "No", "", "Fixed Asset District")
            End Get
        End Property
    End Class

    Public Class FASSET_M_INV_SET_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of FASSET.M_INV_SET)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(8, " "c, True, "InvSet", "InvSetDesc", "", "", "Inv Set")
            End Get
        End Property
    End Class

    Public Class GLDSYS_DISTRICT_CACHE
        Inherits YearDrivenMasterfileBaseClass(Of GLDSYS.DISTRICT)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' Year-driven, so only the year column "YrNo" is given and the district argument
                ' is empty.
                Return New MasterfileCodeSpec(2, "0"c, False, "No", "Name", "", "YrNo", "Finance District Records")
            End Get
        End Property
    End Class

    Public Class GLDSYS_D_MSG_LIBRARY_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of GLDSYS.D_MSG_LIBRARY)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' The name argument here is the "MsgId" column rather than a descriptive name.
                Return New MasterfileCodeSpec(2, " "c, True, "MsgType", "MsgId", "MsgDist", "", "Message Library")
            End Get
        End Property
    End Class

    Public Class GLDSYS_M_BUYER_MASTER_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of GLDSYS.M_BUYER_MASTER)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(4, " "c, True, "BuyBuyer", "BuyName", "BuyDist", "", "Buyer Code")
            End Get
        End Property
    End Class

    Public Class GLDSYS_M_COMMODITY_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of GLDSYS.M_COMMODITY)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' Twelve characters is the longest code length in this file except for the
                ' sixteen-character MENU codes.
                Return New MasterfileCodeSpec(12, " "c, True, "CmtCode", "CmtName", "CmtDist", "", "Commodity Codes")
            End Get
        End Property
    End Class

    Public Class GLDSYS_M_FIELD_MASTER_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of GLDSYS.M_FIELD_MASTER)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(4, " "c, True, "FieldId", "FieldName", "", "", "Field Master")
            End Get
        End Property
    End Class

    Public Class GLDSYS_M_PO_TYPE_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of GLDSYS.M_PO_TYPE)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, " "c, True, "PotType", "PotDesc", "PotDist", "", "Purchase Order Types")
            End Get
        End Property
    End Class

    Public Class GLDSYS_CSSF_OPTION_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of GLDSYS.CSSF_OPTION)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, " "c, True, "Key", "SuperName", "CssfDiNo", "", "CSSF Option")
            End Get
        End Property
    End Class

    Public Class GLDSYS_M_IC_RULE_CACHE
        Inherits DistrictYearDrivenMasterfileBaseClass(Of GLDSYS.M_IC_RULE)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' District-year driven: both IcrlDiNo and IcrlYrNo are supplied.
                Return New MasterfileCodeSpec(8, " "c, True, "IcrlRuleId", "IcrlDesc", "IcrlDiNo", "IcrlYrNo", "IC Rule")
            End Get
        End Property
    End Class

    Public Class GLDSYS_PROGRAM_OPTION_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of GLDSYS.PROGRAM_OPTION)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' The name argument is the "Data" column.
                Return New MasterfileCodeSpec(6, " "c, True, "PgName", "Data", "DiNo", "", "Program Option")
            End Get
        End Property
    End Class

    Public Class MENU_CONTROL_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of MENU.CONTROL)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, " "c, True, "Key", "ProgName", "", "", "Control")
            End Get
        End Property
    End Class

    Public Class MENU_SCREEN_MASTER_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of MENU.SCREEN_MASTER)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' Only a code column is given; the name, district and year arguments are all empty
                ' strings.
                Return New MasterfileCodeSpec(16, " "c, True, "Screen", "", "", "", "Screen Master")
            End Get
        End Property
    End Class

    Public Class MENU_SYSTEM_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of MENU.SYSTEM)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(16, " "c, True, "SySystem", "", "", "", "System")
            End Get
        End Property
    End Class

    Public Class MENU_USERS_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of MENU.USERS)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' The code column is UserName and the name column is UserId.
                Return New MasterfileCodeSpec(8, " "c, True, "UserName", "UserId", "DistNo", "", "USERS")
            End Get
        End Property
    End Class

    Public Class PERPAY_M_BONUS_CODE_CACHE
        Inherits DistrictYearDrivenMasterfileBaseClass(Of PERPAY.M_BONUS_CODE)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(6, " "c, True, "MbcCode", "MbcName", "MbcDiNo", "MbcYrNo", "Bonus Codes")
            End Get
        End Property
    End Class

    Public Class PERPAY_M_PC_BONUS_CODE_CACHE
        Inherits DistrictYearDrivenMasterfileBaseClass(Of PERPAY.M_PC_BONUS_CODE)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(6, " "c, True, "MpbCode", "MpbName", "MpbDiNo", "MpbYrNo", "Position Control Bonus Codes")
            End Get
        End Property
    End Class

    Public Class PERPAY_D_CALENDAR_CACHE
        Inherits DistrictYearDrivenMasterfileBaseClass(Of PERPAY.D_CALENDAR)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' Both DiNo and YrNo are supplied, matching the district-year base class.
                Return New MasterfileCodeSpec(4, " "c, True, "Calendar", "Name", "DiNo", "YrNo", "Work Calendars")
            End Get
        End Property
    End Class

    Public Class PERPAY_M_PAY_SCHEDULE_CACHE
        Inherits YearDrivenMasterfileBaseClass(Of PERPAY.M_PAY_SCHEDULE)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' The length 6 and right-side space padding are read back as CodeLength,
                ' CodePaddingChar and CodePadRight by the linked methods below. They agree with
                ' the PadRight(6) applied to XxNo in GetLinkedPaySchedules.
                Return New MasterfileCodeSpec(6, " "c, True, "MpsPaySched", "MpsPaySchedDesc", "", "MpsYrNo", "Pay Schedules")
            End Get
        End Property

        ''' <summary>
        ''' Returns the year's pay schedules that have a matching 'PS' county-link row for the given
        ''' district, in a table with the cached table's schema. A null or empty dist or year
        ''' returns Nothing, not an empty table, and callers below depend on their own error
        ''' handling for that case.
        ''' </summary>
        Public Function GetLinkedPaySchedules(ByVal dist As String, ByVal year As String, ByVal IncludeBlankLine As Boolean, ByVal SendAll As Boolean) As DataTable

            Dim dt As New DataTable

            Try
                Dim dtret As DataTable = Nothing
                If String.IsNullOrEmpty(dist) Then Return dtret
                If String.IsNullOrEmpty(year) Then Return dtret

                ' Loads the year on demand, so the first call for a year goes to the database and
                ' later calls use _internalDS.
                Dim YearKey As String = GetYearKey(year)
                If _internalDS.Tables.Contains(YearKey) = False Then
                    GetRecordsFromDatabaseForYear(year)
                End If

                ' Copy then Clear keeps the cached table's columns, including the combo display
                ' columns, but drops its rows, so ImportRow below can add source rows unchanged.
                dt = _internalDS.Tables(YearKey).Copy
                dt.Clear()
                dt.TableName = YearKey

                ' The blank row here has an empty-string code, unlike the space-padded blank row
                ' that PopulateLinkedComboBox adds.
                If IncludeBlankLine Then
                    Dim newRow As DataRow = dt.NewRow
                    newRow(STR_ComboCode) = ""
                    newRow(STR_ComboName) = ""
                    newRow(STR_DisplayCodeFirst) = ""
                    newRow(STR_DisplayNameFirst) = ""

                    dt.Rows.Add(newRow)
                End If

                ' Candidate schedules are only those stored under district "00". The year is used
                ' as passed, with no padding.
                Dim matchStr As String = "MpsDiNo ='" + "00" + "' and MpsYrNo ='" + year + "'"
                ' Without SendAll, only sequence '01' rows are kept, so each schedule appears at
                ' most once when every schedule has a single '01' row.
                If Not SendAll Then
                    matchStr += " and MpsSeqNo ='01'"
                End If

                Dim rows As DataRow() = _internalDS.Tables(YearKey).Select(matchStr)
                Dim dtCountyLink As New DataTable

                ' County-link rows are fetched once for the whole district and year and then
                ' filtered per schedule in the loop.
                dtCountyLink = MasterfileDataCache.PERPAY_M_COUNTY_LINK_CACHE.GetAllForDistrictYear(dist, year)

                For Each row As DataRow In rows
                    Try
                        ' Example: dist "5", year "24" and schedule "AB" give "DiNo= '05' and
                        ' YrNo= '24' and RecID= 'PS' and XxNo= 'AB    '". Padding the schedule to
                        ' six characters matches the pay-schedule code length.
                        Dim findXStr As String = "DiNo= '" + dist.PadLeft(2, "0"c) + "' and YrNo= '" + year.PadLeft(2, "0"c) + "' and RecID= 'PS' and XxNo= '" + row("MpsPaySched").ToString.PadRight(6) + "'"
                        Dim dvCountyLink As DataView = New DataView(dtCountyLink, findXStr, "RecID", DataViewRowState.CurrentRows)
                        ' Any one matching link row is enough to keep the schedule. A failure on
                        ' one row skips only that row.
                        If dvCountyLink.Count > 0 Then
                            dt.ImportRow(row)
                        End If
                    Catch ex As Exception
                    End Try
                Next

            Catch ex As Exception
            End Try
            ' If an exception escapes the loop setup, the table built so far is returned, which
            ' may be empty or hold only the blank row.
            Return dt
        End Function

        ''' <summary>
        ''' Same as the full overload with includeZeroCode set to False.
        ''' </summary>
        Public Overloads Sub PopulateLinkedComboBox( _
           ByVal dist As String, _
           ByVal year As String, _
           ByVal IncludeBlankLine As Boolean, _
           ByVal sortMode As MasterfileSortMode, _
           ByVal display As DisplayMode, _
           ByRef ctl As GUI.Controls.TELTANORComboBox)
            PopulateLinkedComboBox(dist, year, IncludeBlankLine, False, sortMode, display, ctl)
        End Sub

        ''' <summary>
        ''' Binds ctl to the district's linked pay schedules, optionally adding a blank row and a
        ''' zero "NO CODE" row, sorts the view, and tries to keep the control's current selection.
        ''' </summary>
        Public Overloads Sub PopulateLinkedComboBox( _
            ByVal dist As String, _
            ByVal year As String, _
            ByVal IncludeBlankLine As Boolean, _
            ByVal includeZeroCode As Boolean, _
            ByVal sortMode As MasterfileSortMode, _
            ByVal display As DisplayMode, _
            ByRef ctl As GUI.Controls.TELTANORComboBox)


            ' Only dist is checked here. An empty year makes GetLinkedPaySchedules return Nothing,
            ' the NewRow or Select call that follows then throws, and the outer Catch leaves ctl
            ' unchanged.
            If String.IsNullOrEmpty(dist) Then Exit Sub
            Try

                Dim newDT As New DataTable
                ' Data is read through the shared MasterfileDataCache instance, always with
                ' sequence '01' rows only and no blank row, while CodeLength and CodeSpec below
                ' come from Me.
                newDT = MasterfileDataCache.PERPAY_M_PAY_SCHEDULE_CACHE.GetLinkedPaySchedules(dist, year, False, False)
                If IncludeBlankLine Then
                    Dim r As DataRow = newDT.NewRow
                    ' The blank code is CodeLength spaces (six here) so that it lines up with
                    ' padded codes when sorting by code.
                    r(STR_ComboCode) = New String(" "c, Me.CodeLength)
                    r(STR_ComboName) = ""
                    r(STR_DisplayCodeFirst) = ""
                    r(STR_DisplayNameFirst) = ""
                    newDT.Rows.Add(r)
                End If

                If includeZeroCode Then
                    ' With a code length of 6, zroCode is "000000". The row is added only when no
                    ' existing row already has that code, so a real zero code is never duplicated.
                    Dim zroCode As String = New String("0"c, Me.CodeLength)
                    Dim findStr As String = Me.CodeSpec.CodeFieldName + " = '" + zroCode + "'"
                    Dim rows As DataRow() = newDT.Select(findStr)
                    If rows Is Nothing OrElse rows.Length <= 0 Then
                        Dim r As DataRow = newDT.NewRow
                        r(STR_ComboCode) = zroCode
                        r(STR_ComboName) = STR_NOCODE
                        ' The code-first and name-first texts put the code and the "NO CODE" label
                        ' in opposite orders, one for each DisplayMode.
                        r(STR_DisplayCodeFirst) = zroCode + " - NO CODE"
                        r(STR_DisplayNameFirst) = "NO CODE - (" + zroCode + ")"
                        newDT.Rows.Add(r)
                    End If
                End If
                Try
                    Dim sortstr As String = ""
                    ' Any mode other than ByName sorts by the padded combo code. A sort error is
                    ' ignored and leaves the view unsorted.
                    If sortMode = MasterfileSortMode.ByName Then
                        sortstr = STR_ComboName
                    Else
                        sortstr = STR_ComboCode
                    End If
                    newDT.DefaultView.Sort = sortstr + " ASC"
                Catch ex As Exception
                End Try

                'at this point, we've built a DT with the records we need for the data binding
                Dim selVal As String = ""
                ' The current selection is read before DataSource is replaced, because rebinding
                ' resets it.
                Try
                    If Not IsNothing(ctl.SelectedValue) Then
                        selVal = ctl.SelectedValue.ToString
                    End If
                Catch ex As Exception
                End Try

                Try
                    With ctl
                        .DataSource = newDT
                        If display = DisplayMode.CodeFirst Then
                            .DisplayMember = STR_DisplayCodeFirst
                        Else
                            .DisplayMember = STR_DisplayNameFirst
                        End If
                        .ValueMember = STR_ComboCode
                        ' Puts back the earlier value; it is an empty string when nothing was
                        ' selected or reading the value failed.
                        .SelectedValue = selVal
                    End With
                Catch ex As Exception
                End Try
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Finds one pay schedule by code within the linked set for the district and year. If Code
        ''' is Nothing, nothing is found or an error occurs, it returns a new, empty M_PAY_SCHEDULE.
        ''' </summary>
        Public Function GetLinkedRecordAsDLL(ByVal dist As String, ByVal year As String, ByVal Code As String) As PERPAY.M_PAY_SCHEDULE
            Dim ret As New PERPAY.M_PAY_SCHEDULE
            If IsNothing(Code) Then Return ret
            Try
                Dim lnkDt As New DataTable
                ' Linked schedules with sequence '01' only, so codes without a linked '01' row are
                ' not found even if they exist in the year cache.
                lnkDt = MasterfileDataCache.PERPAY_M_PAY_SCHEDULE_CACHE.GetLinkedPaySchedules(dist, year, False, False)
                Dim findStr As String = ""
                ' Pads the code the same way the cache stores it. With this spec "AB" becomes "AB
                ' ", while a zero-padding, left-side spec would give "0000AB".
                If Me.CodeSpecInt.CodePadRight Then
                    findStr = "ComboCode = '" + Code.PadRight(Me.CodeLength, Me.CodePaddingChar) + "'"
                Else
                    findStr = "ComboCode = '" + Code.PadLeft(Me.CodeLength, Me.CodePaddingChar) + "'"
                End If
                ' If lnkDt is Nothing because dist or year was empty, Select throws here and the
                ' Catch falls through to the empty result.
                Dim rows() As DataRow = lnkDt.Select(findStr)
                If rows.Length > 0 Then
                    ' Only the first match is used. The record is rebuilt from the text in its
                    ' STR_DllRecord column.
                    Return Me.GetDLLObjectFromString(rows(0)(STR_DllRecord).ToString)
                End If
            Catch ex As Exception
            End Try
            Return ret
        End Function
    End Class

    Public Class PERPAY_M_ABT_LV_GROUP_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY.M_ABT_LV_GROUP)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' Leave groups use two-character, space-padded codes with LvgDiNo as the district
                ' column.
                Return New MasterfileCodeSpec(2, " "c, True, "LvgCode", "LvgName", "LvgDiNo", "", "Leave Groups")
            End Get
        End Property
    End Class

    Public Class PERPAY_M_EMP_TYPE_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY.M_EMP_TYPE)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, " "c, True, "Code", "Name", "Dist", "", "Employee Types")
            End Get
        End Property
    End Class

    Public Class PERPAY_M_JOB_CAT_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY.M_JOB_CAT)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' Job categories are zero-padded to four characters, so a code such as "7" is held
                ' as "0007".
                Return New MasterfileCodeSpec(4, "0"c, False, "Code", "Name", "Dist", "", "Job Categories")
            End Get
        End Property
    End Class

    Public Class PERPAY_M_CONTROL_GROUP_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY.M_CONTROL_GROUP)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(4, " "c, True, "McgGroup", "McgName", "McgDiNo", "", "Control Groups")
            End Get
        End Property
    End Class

    Public Class PERPAY_M_REPORT_CODE_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY.M_REPORT_CODE)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' Report codes are zero-padded numeric codes, while the termination codes just
                ' below are space padded.
                Return New MasterfileCodeSpec(2, "0"c, False, "Code", "Name", "Dist", "", "Report Codes")
            End Get
        End Property
    End Class

    Public Class PERPAY_M_TERM_CODE_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY.M_TERM_CODE)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, " "c, True, "Code", "Name", "Dist", "", "Termination Codes")
            End Get
        End Property
    End Class

    Public Class PERPAY_M_PAY_CODE_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of PERPAY.M_PAY_CODE)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' Pay codes are code-driven, so there is no district or year column and every code
                ' is shared across districts.
                Return New MasterfileCodeSpec(2, "0"c, False, "No", "Name", "", "", "Pay Codes")
            End Get
        End Property
    End Class

    Public Class PERPAY_M_RET_SYSTEM_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of PERPAY.M_RET_SYSTEM)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' Retirement systems are also code-driven, with two-character, zero-padded codes
                ' in MrsCode.
                Return New MasterfileCodeSpec(2, "0"c, False, "MrsCode", "MrsName", "", "", "Retirement Systems")
            End Get
        End Property
    End Class

    Partial Public Class PERPAY_M_ETHNIC_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of PERPAY.M_ETHNIC)

    End Class

End Class
