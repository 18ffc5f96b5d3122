' Nested cache classes supply deduction masterfile lists filtered to one district: statutory
' deduction profiles and codes, voluntary deductions and their frequencies, deduction schedules,
' county links and GODFATHER cross-reference rows. GetLinkedVolDeds and GetLinkedDedSchedule copy
' the columns of a full table cached in _internalDS, empty the copy, and import only the rows that
' a linking table ties to the district. For voluntary deductions and frequencies the linking table
' is GODFATHER; for deduction schedules it is M_COUNTY_LINK. The PopulateLinkedComboBox overloads
' call the matching Get-linked method through MasterfileDataCache, can add a blank row and an
' all-zero NO CODE row, set a sort, and rebind the control while trying to keep its old selection.
' Most steps sit in Try blocks with empty Catch clauses, so a failure leaves a result or control
' partly built rather than raising.
Imports LorroZo.Databases.PERPAY

Partial Public NotInheritable Class MasterfileDataCacheNonStatic
    Partial Public Class PERPAY_M_STA_DED_PROFLE_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of M_STA_DED_PROFLE)

        ''' <summary>
        ''' Forwards with includeZeroCode False, so this overload never adds the NO CODE row.
        ''' </summary>
        Public Sub PopulateLinkedComboBox(ByVal dist As String, ByVal IncludeBlankLine As Boolean, ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As GUI.Controls.TELTANORComboBox)
            PopulateLinkedComboBox(dist, IncludeBlankLine, False, sortMode, display, ctl)
        End Sub
        ''' <summary>
        ''' Rebuilds ctl from the statutory deduction profiles linked to dist. An empty or Nothing
        ''' dist skips everything and leaves the control as it was. Any exception is swallowed, so a
        ''' failure part way through can leave the control on its old list.
        ''' </summary>
        Public Sub PopulateLinkedComboBox(ByVal dist As String, ByVal IncludeBlankLine As Boolean, ByVal includeZeroCode As Boolean, ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As GUI.Controls.TELTANORComboBox)
            If String.IsNullOrEmpty(dist) = False Then
                Try
                    Dim dtStadedprofile As New DataTable
                    ' The rows come from GetLinkedStaDedProfile on the MasterfileDataCache profile
                    ' cache rather than this instance, and they replace the New DataTable at once.
                    dtStadedprofile = MasterfileDataCache.PERPAY_M_STA_DED_PROFLE_CACHE.GetLinkedStaDedProfile(dist, False, False)
                    If IncludeBlankLine = True Then
                        Dim drBlank As DataRow = dtStadedprofile.NewRow
                        ' The blank row's code is CodeLength spaces rather than an empty string,
                        ' giving it the width of a padded code; with CodeLength 6 it is six
                        ' spaces. Its empty display columns show as a blank entry.
                        drBlank(STR_ComboCode) = New String(" "c, CodeLength)
                        drBlank(STR_ComboName) = ""
                        drBlank(STR_DisplayCodeFirst) = ""
                        drBlank(STR_DisplayNameFirst) = ""
                        dtStadedprofile.Rows.Add(drBlank)
                    End If
                    'begin QA Update insert 
                    If includeZeroCode = True Then
                        ' The zero row is added only when the list lacks one. With CodeLength 2,
                        ' zeroCode is "00", the filter is "<code field> = '00'", and the new row
                        ' shows as "00 - NO CODE" or "NO CODE - (00)", depending on display mode.
                        Dim zeroCode As String = New String("0"c, CodeLength)
                        Dim Selstr As String = CodeSpec.CodeFieldName & " = '" & zeroCode & "'"
                        Dim drs() As DataRow = dtStadedprofile.Select(Selstr)
                        ' DataTable.Select returns an empty array when nothing matches, so the
                        ' Length test is the one that decides.
                        If drs Is Nothing OrElse drs.Length <= 0 Then
                            Dim drBlank As DataRow = dtStadedprofile.NewRow
                            drBlank(STR_ComboCode) = zeroCode
                            drBlank(STR_ComboName) = STR_NOCODE
                            drBlank(STR_DisplayCodeFirst) = zeroCode & " - NO CODE"
                            drBlank(STR_DisplayNameFirst) = "NO CODE - (" & zeroCode & ")"
                            dtStadedprofile.Rows.Add(drBlank)
                        End If
                    End If
                    'end of QA Update insert

                    Try
                        ' Blank and zero rows are appended at the end of the table, so any other
                        ' order comes only from this DefaultView sort. ByName sorts by name and
                        ' every other mode sorts by code. If setting the sort fails, the error is
                        ' ignored and table order stays.
                        Dim SortCol As String = ""
                        If sortMode = MasterfileSortMode.ByName Then
                            SortCol = STR_ComboName
                        Else
                            SortCol = STR_ComboCode
                        End If
                        dtStadedprofile.DefaultView.Sort = SortCol & " ASC"
                    Catch ex As Exception

                    End Try
                    ' The current selection is read before DataSource is replaced, because
                    ' rebinding resets it. A Nothing value or an error leaves strSelValue empty.
                    Dim strSelValue As String = ""
                    Try
                        If IsNothing(ctl.SelectedValue) Then
                            'do nothing
                        Else
                            strSelValue = ctl.SelectedValue.ToString
                        End If
                    Catch ex As Exception

                    End Try

                    Try
                        With ctl
                            ' DataSource is set first and SelectedValue last, so the old code is
                            ' looked up among the new rows. If the new list lacks that code, the
                            ' old selection cannot come back.
                            .DataSource = dtStadedprofile
                            ' CodeFirst shows the code-first text column; any other DisplayMode
                            ' shows the name-first column.
                            If display = DisplayMode.CodeFirst Then
                                .DisplayMember = STR_DisplayCodeFirst
                            Else
                                .DisplayMember = STR_DisplayNameFirst
                            End If
                            .ValueMember = STR_ComboCode
                            .SelectedValue = strSelValue
                        End With
                    Catch ex As Exception

                    End Try
                Catch ex As Exception

                End Try
            End If
        End Sub
        ''' <summary>
        ''' Returns the profile object for Code among dist's linked profiles. It returns Nothing
        ''' when Code is Nothing, when no row matches, or when any step throws.
        ''' </summary>
        Public Function GetLinkedRecordAsDLL(ByVal dist As String, ByVal Code As String) As M_STA_DED_PROFLE
            Dim retObj As M_STA_DED_PROFLE = Nothing
            If IsNothing(Code) Then
                Return retObj
            Else

            End If
            Try
                Dim dtProfiles As New DataTable
                dtProfiles = MasterfileDataCache.PERPAY_M_STA_DED_PROFLE_CACHE.GetLinkedStaDedProfile(dist, False, False)
                Dim strFilter As String = ""
                ' Code is padded to CodeLength on the side CodeSpecInt gives. With CodeLength 4,
                ' padding char "0" and left padding, "7" becomes "0007"; with right padding and a
                ' space, "AB" becomes "AB  ". A Code longer than CodeLength is not cut, so it
                ' matches only an equally long stored code.
                If CodeSpecInt.CodePadRight = True Then
                    strFilter = "ComboCode = '" & Code.PadRight(CodeLength, CodePaddingChar) & "'"
                Else
                    strFilter = "ComboCode = '" & Code.PadLeft(CodeLength, CodePaddingChar) & "'"
                End If
                ' Only the first match is used. The object is rebuilt from the text in that row's
                ' STR_DllRecord column by GetDLLObjectFromString.
                Dim drs() As DataRow = dtProfiles.Select(strFilter)
                If drs.Length > 0 Then
                    retObj = GetDLLObjectFromString(drs(0).Item(STR_DllRecord).ToString)

                End If
            Catch ex As Exception

            End Try
            Return retObj
        End Function

    End Class
    ''' <summary>
    ''' Code-driven cache of statutory deduction codes; apart from its code spec it adds no members.
    ''' </summary>
    Public Class PERPAY_M_STA_DEDUCTIONS_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of M_STA_DEDUCTIONS)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' Six-character MsdStaDedCode codes padded with spaces, with names in
                ' MsdStaDedName. Across the specs in this file, district-driven caches fill the
                ' sixth argument (DiNo, MdsDiNo) and year-driven ones also the seventh (YrNo,
                ' MdsYrNo), while code-driven caches leave both empty as here.
                Return New MasterfileCodeSpec(6, " "c, True, "MsdStaDedCode", "MsdStaDedName", "", "", _
                                              "Statutory Deduction Codes")
            End Get
        End Property

    End Class

    ''' <summary>
    ''' District-driven cache of GODFATHER cross-reference rows. In the methods below, RecID picks
    ''' the kind of link ('VF' for frequencies, 'VD' for voluntary deductions) and XxNo carries the
    ''' linked code.
    ''' </summary>
    Public Class PERPAY_GODFATHER_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of GODFATHER)
        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' Code column RecId, two characters wide, matching the two-letter 'VF' and 'VD'
                ' values filtered on below. XxNo is the name column and DiNo the district column.
                Return New MasterfileCodeSpec(2, " "c, True, "RecId", "XxNo", "DiNo", "", _
                                              "Godfather")
            End Get
        End Property

    End Class

    Public Class PERPAY_VOLDED_FREQ_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of VOLDED_FREQ)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' Two-character Freq codes with "0" as padding char. That width matches the two
                ' characters GetLinkedVolDeds cuts from each GODFATHER XxNo.
                Return New MasterfileCodeSpec(2, "0"c, False, "Freq", "Name", "", "", _
                                              "Vol-ded Frequency Codes")

            End Get
        End Property

        ''' <summary>
        ''' Returns a copy of the full frequency table holding only the frequencies GODFATHER links
        ''' to dist, or Nothing when dist is empty. If an exception occurs, it returns whatever dt
        ''' holds by then, which is a table with no columns if the copy was never made.
        ''' </summary>
        Public Function GetLinkedVolDeds(ByVal dist As String, ByVal IncludeBlankLine As Boolean) As DataTable
            Dim dt As New DataTable
            Try
                Dim AllVolDedsKey As String = GetAllKey()
                ' The full table is loaded into _internalDS once; later calls reuse it under the
                ' same key.
                If _internalDS.Tables.Contains(AllVolDedsKey) = False Then
                    ' request all records from the database
                    GetRecordsFromDatabase()
                End If
                Dim dtReturn As DataTable = Nothing
                ' This check runs after the load, so an empty dist still fills the cache before
                ' Nothing is returned.
                If String.IsNullOrEmpty(dist) = True Then
                    Return dtReturn
                End If
                ' Copying keeps the cached table unchanged. Clear drops the copied rows but keeps
                ' every column, combo display columns included. The copy is then renamed to the
                ' district key.
                dt = _internalDS.Tables(AllVolDedsKey).Copy
                dt.Clear()
                dt.TableName = GetDistKey(dist)
                ' This blank row has an empty code. PopulateLinkedComboBox passes False here and
                ' adds its own space-filled blank instead.
                If IncludeBlankLine = True Then
                    Dim drBlank As DataRow = dt.NewRow
                    drBlank.Item(STR_ComboCode) = ""
                    drBlank.Item(STR_ComboName) = ""
                    drBlank.Item(STR_DisplayCodeFirst) = ""
                    drBlank.Item(STR_DisplayNameFirst) = ""
                    dt.Rows.Add(drBlank)
                End If
                'get all voldeds in godfather for selected district
                Dim godfather As New DataTable
                godfather = MasterfileDataCache.PERPAY_GODFATHER_CACHE.GetAllForDistrict(dist)
                ' dist is padded to two digits, so "5" and "05" both match DiNo "05". Only RecID
                ' 'VF' rows are kept.
                Dim gfilter As String = "DiNo= '" & dist.PadLeft(2, "0"c) & "'and RecID= 'VF'"
                Dim gview As New DataView(godfather, gfilter, "RecID", DataViewRowState.CurrentRows)
                AllVolDedsKey = GetAllKey()
                For Each drv As DataRowView In gview
                    ' The frequency code is characters 3 and 4 of XxNo: for XxNo "ab12", Mid gives
                    ' "12" and the filter is "Freq= '12'". An XxNo shorter than three characters
                    ' gives an empty code that matches nothing.
                    Dim selString As String = "Freq= '" & Mid(drv("XxNo").ToString, 3, 2) & "'"
                    Dim drs() As DataRow = _internalDS.Tables(AllVolDedsKey).Select(selString)
                    For Each dr As DataRow In drs
                        Try
                            ' ImportRow copies the row into dt, so the cached table is not
                            ' touched. A row that fails to import is skipped. A frequency named by
                            ' two GODFATHER rows is imported twice.
                            dt.ImportRow(dr)
                        Catch ex As Exception

                        End Try
                    Next
                Next
            Catch ex As Exception

            End Try
            Return dt
        End Function

        ''' <summary>
        ''' Forwards with includeZeroCode False.
        ''' </summary>
        Public Sub PopulateLinkedComboBox(ByVal dist As String, ByVal IncludeBlankLine As Boolean, ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As GUI.Controls.TELTANORComboBox)
            PopulateLinkedComboBox(dist, IncludeBlankLine, False, sortMode, display, ctl)
        End Sub
        ''' <summary>
        ''' Follows the same steps as the profile overload, fed by GetLinkedVolDeds on the
        ''' MasterfileDataCache frequency cache with that method's own blank line turned off.
        ''' </summary>
        Public Sub PopulateLinkedComboBox(ByVal dist As String, ByVal IncludeBlankLine As Boolean, ByVal includeZeroCode As Boolean, ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As GUI.Controls.TELTANORComboBox)
            If String.IsNullOrEmpty(dist) = False Then
                Try
                    Dim dtVolDeds As New DataTable
                    ' If GetLinkedVolDeds fails before copying, the table it returns has no combo
                    ' columns. When a blank or zero row is requested, the first column write then
                    ' throws and the outer Catch leaves ctl unchanged.
                    dtVolDeds = MasterfileDataCache.PERPAY_VOLDED_FREQ_CACHE.GetLinkedVolDeds(dist, False)
                    If IncludeBlankLine = True Then
                        Dim drBlank As DataRow = dtVolDeds.NewRow
                        drBlank(STR_ComboCode) = New String(" "c, CodeLength)
                        drBlank(STR_ComboName) = ""
                        drBlank(STR_DisplayCodeFirst) = ""
                        drBlank(STR_DisplayNameFirst) = ""
                        dtVolDeds.Rows.Add(drBlank)
                    End If
                    'begin QA Update insert 
                    If includeZeroCode = True Then
                        Dim zeroCode As String = New String("0"c, CodeLength)
                        ' An existing zero code is looked for in CodeSpec.CodeFieldName, while the
                        ' added row puts its code in STR_ComboCode.
                        Dim Selstr As String = CodeSpec.CodeFieldName & " = '" & zeroCode & "'"
                        Dim drs() As DataRow = dtVolDeds.Select(Selstr)
                        If drs Is Nothing OrElse drs.Length <= 0 Then
                            Dim drBlank As DataRow = dtVolDeds.NewRow
                            drBlank(STR_ComboCode) = zeroCode
                            drBlank(STR_ComboName) = STR_NOCODE
                            drBlank(STR_DisplayCodeFirst) = zeroCode & " - NO CODE"
                            drBlank(STR_DisplayNameFirst) = "NO CODE - (" & zeroCode & ")"
                            dtVolDeds.Rows.Add(drBlank)
                        End If
                    End If
                    'end of QA Update insert

                    Try
                        Dim SortCol As String = ""
                        If sortMode = MasterfileSortMode.ByName Then
                            SortCol = STR_ComboName
                        Else
                            SortCol = STR_ComboCode
                        End If
                        ' The sort is applied after both optional rows are added, so a blank or NO
                        ' CODE row is placed by its code or name like any other row.
                        dtVolDeds.DefaultView.Sort = SortCol & " ASC"
                    Catch ex As Exception

                    End Try
                    Dim strSelValue As String = ""
                    Try
                        If IsNothing(ctl.SelectedValue) Then
                            'do nothing
                        Else
                            strSelValue = ctl.SelectedValue.ToString
                        End If
                    Catch ex As Exception

                    End Try

                    Try
                        With ctl
                            .DataSource = dtVolDeds
                            If display = DisplayMode.CodeFirst Then
                                .DisplayMember = STR_DisplayCodeFirst
                            Else
                                .DisplayMember = STR_DisplayNameFirst
                            End If
                            .ValueMember = STR_ComboCode
                            ' Restoring by value means the selection survives only if the same
                            ' frequency code is in the new district's list.
                            .SelectedValue = strSelValue
                        End With
                    Catch ex As Exception

                    End Try
                Catch ex As Exception

                End Try
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Code-driven cache of voluntary deductions, linked to districts through GODFATHER 'VD' rows.
    ''' </summary>
    Public Class PERPAY_VOL_DEDS_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of VOL_DEDS)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' Four-character No codes with "0" as padding char. GetLinkedVolDeds compares the
                ' whole XxNo against No, so XxNo must hold the code exactly as stored.
                Return New MasterfileCodeSpec(4, "0"c, False, "No", "Name", "", "", _
                                              "Voluntary Deductions")
            End Get
        End Property

        ''' <summary>
        ''' Same steps as the frequency version, but it keeps RecID 'VD' rows and matches No against
        ''' the full XxNo rather than two characters of it.
        ''' </summary>
        Public Function GetLinkedVolDeds(ByVal dist As String, ByVal IncludeBlankLine As Boolean) As DataTable
            Dim dt As New DataTable
            Try
                Dim AllVolDedsKey As String = GetAllKey()
                If _internalDS.Tables.Contains(AllVolDedsKey) = False Then
                    ' request all records from the database
                    GetRecordsFromDatabase()
                End If
                Dim dtReturn As DataTable = Nothing
                ' As with frequencies, the cache is loaded before this check, so an empty dist
                ' still fills it before Nothing is returned.
                If String.IsNullOrEmpty(dist) = True Then
                    Return dtReturn
                End If
                dt = _internalDS.Tables(AllVolDedsKey).Copy
                dt.Clear()
                dt.TableName = GetDistKey(dist)
                If IncludeBlankLine = True Then
                    Dim drBlank As DataRow = dt.NewRow
                    drBlank.Item(STR_ComboCode) = ""
                    drBlank.Item(STR_ComboName) = ""
                    drBlank.Item(STR_DisplayCodeFirst) = ""
                    drBlank.Item(STR_DisplayNameFirst) = ""
                    dt.Rows.Add(drBlank)
                End If
                'get all voldeds in godfather for selected district
                Dim godfather As New DataTable
                godfather = MasterfileDataCache.PERPAY_GODFATHER_CACHE.GetAllForDistrict(dist)
                ' For example, dist "3" gives the filter DiNo= '03' and RecID= 'VD'.
                Dim gfilter As String = "DiNo= '" & dist.PadLeft(2, "0"c) & "'and RecID= 'VD'"
                Dim gview As New DataView(godfather, gfilter, "RecID", DataViewRowState.CurrentRows)
                AllVolDedsKey = GetAllKey()
                For Each drv As DataRowView In gview
                    Dim selString As String = "No= '" & drv("XxNo").ToString & "'"
                    Dim drs() As DataRow = _internalDS.Tables(AllVolDedsKey).Select(selString)
                    For Each dr As DataRow In drs
                        Try
                            ' Every GODFATHER row naming the same No imports that deduction again,
                            ' so duplicate links give duplicate rows.
                            dt.ImportRow(dr)
                        Catch ex As Exception

                        End Try
                    Next
                Next
            Catch ex As Exception

            End Try
            Return dt
        End Function

        Public Sub PopulateLinkedComboBox(ByVal dist As String, ByVal IncludeBlankLine As Boolean, ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As GUI.Controls.TELTANORComboBox)
            PopulateLinkedComboBox(dist, IncludeBlankLine, False, sortMode, display, ctl)
        End Sub
        Public Sub PopulateLinkedComboBox(ByVal dist As String, ByVal IncludeBlankLine As Boolean, ByVal includeZeroCode As Boolean, ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As GUI.Controls.TELTANORComboBox)
            If String.IsNullOrEmpty(dist) = False Then
                Try
                    Dim dtVolDeds As New DataTable
                    ' The rows come from the voluntary deduction cache on MasterfileDataCache,
                    ' asked for no blank line of its own.
                    dtVolDeds = MasterfileDataCache.PERPAY_VOL_DEDS_CACHE.GetLinkedVolDeds(dist, False)
                    If IncludeBlankLine = True Then
                        Dim drBlank As DataRow = dtVolDeds.NewRow
                        drBlank(STR_ComboCode) = New String(" "c, CodeLength)
                        drBlank(STR_ComboName) = ""
                        drBlank(STR_DisplayCodeFirst) = ""
                        drBlank(STR_DisplayNameFirst) = ""
                        dtVolDeds.Rows.Add(drBlank)
                    End If
                    'begin QA Update insert 
                    If includeZeroCode = True Then
                        Dim zeroCode As String = New String("0"c, CodeLength)
                        ' With CodeLength 4, the zero code looked for and added is "0000".
                        Dim Selstr As String = CodeSpec.CodeFieldName & " = '" & zeroCode & "'"
                        Dim drs() As DataRow = dtVolDeds.Select(Selstr)
                        If drs Is Nothing OrElse drs.Length <= 0 Then
                            Dim drBlank As DataRow = dtVolDeds.NewRow
                            drBlank(STR_ComboCode) = zeroCode
                            drBlank(STR_ComboName) = STR_NOCODE
                            drBlank(STR_DisplayCodeFirst) = zeroCode & " - NO CODE"
                            drBlank(STR_DisplayNameFirst) = "NO CODE - (" & zeroCode & ")"
                            dtVolDeds.Rows.Add(drBlank)
                        End If
                    End If
                    'end of QA Update insert

                    Try
                        Dim SortCol As String = ""
                        If sortMode = MasterfileSortMode.ByName Then
                            SortCol = STR_ComboName
                        Else
                            SortCol = STR_ComboCode
                        End If
                        dtVolDeds.DefaultView.Sort = SortCol & " ASC"
                    Catch ex As Exception

                    End Try
                    Dim strSelValue As String = ""
                    Try
                        If IsNothing(ctl.SelectedValue) Then
                            'do nothing
                        Else
                            strSelValue = ctl.SelectedValue.ToString
                        End If
                    Catch ex As Exception

                    End Try

                    Try
                        With ctl
                            .DataSource = dtVolDeds
                            If display = DisplayMode.CodeFirst Then
                                .DisplayMember = STR_DisplayCodeFirst
                            Else
                                .DisplayMember = STR_DisplayNameFirst
                            End If
                            .ValueMember = STR_ComboCode
                            ' The old selection comes back only when the same deduction code is
                            ' linked to the new district.
                            .SelectedValue = strSelValue
                        End With
                    Catch ex As Exception

                    End Try
                Catch ex As Exception

                End Try
            End If
        End Sub

    End Class

    ''' <summary>
    ''' District- and year-driven cache of M_COUNTY_LINK rows. GetLinkedDedSchedule reads its RecID
    ''' 'DS' rows, whose XxNo holds a schedule code padded to eight characters with spaces.
    ''' </summary>
    Public Class PERPAY_M_COUNTY_LINK_CACHE
        Inherits DistrictYearDrivenMasterfileBaseClass(Of M_COUNTY_LINK)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' Same column layout as GODFATHER (RecId, XxNo, DiNo), plus YrNo as the year
                ' column.
                Return New MasterfileCodeSpec(2, " "c, True, "RecId", "XxNo", _
                                              "DiNo", "YrNo", "County Link")
            End Get
        End Property
    End Class
    ''' <summary>
    ''' District- and year-driven cache of deduction schedules. Schedules are read from district
    ''' "00" and tied to real districts only through county links.
    ''' </summary>
    Public Class PERPAY_M_DED_SCHEDULE_CACHE
        Inherits DistrictYearDrivenMasterfileBaseClass(Of M_DED_SCHEDULE)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' MdsDedSched is the code column, MdsDedSchedDesc the name, and MdsDiNo and
                ' MdsYrNo the district and year columns.
                Return New MasterfileCodeSpec(2, " "c, True, "MdsDedSched", "MdsDedSchedDesc", _
                                              "MdsDiNo", "MdsYrNo", _
                                              "Deduction Schedules")
            End Get
        End Property

        ''' <summary>
        ''' Returns the schedules for year that county links tie to dist. It returns Nothing if dist
        ''' or year is empty, and on an exception whatever dt holds by then. SendAll chooses between
        ''' sequence '01' rows only and every sequence row.
        ''' </summary>
        Public Function GetLinkedDedSchedule(ByVal dist As String, ByVal year As String, ByVal IncludeBlankLine As Boolean, ByVal SendAll As Boolean) As DataTable
            Dim dt As New DataTable
            Try
                Dim dtReturn As DataTable = Nothing
                If String.IsNullOrEmpty(dist) = True Then
                    Return dtReturn
                End If
                If String.IsNullOrEmpty(year) = True Then
                    Return dtReturn
                End If
                ' The key and the load both use district "00", whatever dist is; dist enters only
                ' through the county-link check below. For example, year "24" loads the table
                ' keyed by "00" and "24" once and reuses it.
                Dim strKey As String = GetDistFYKey("00", year)
                If _internalDS.Tables.Contains(strKey) = False Then
                    ' request the year driven distaff value 
                    GetRecordsFromDatabaseForDistrictYear("00", year)
                End If
                ' The copy is emptied so its columns can be filled only with linked schedules,
                ' leaving the cached table intact.
                dt = _internalDS.Tables(strKey).Copy
                dt.Clear()
                dt.TableName = GetDistFYKey("00", year)
                If IncludeBlankLine = True Then
                    Dim drBlank As DataRow = dt.NewRow
                    drBlank.Item(STR_ComboCode) = ""
                    drBlank.Item(STR_ComboName) = ""
                    drBlank.Item(STR_DisplayCodeFirst) = ""
                    drBlank.Item(STR_DisplayNameFirst) = ""
                    dt.Rows.Add(drBlank)
                End If
                ' When SendAll is False, only rows with MdsSeqNo '01' are kept. When it is True,
                ' every sequence row for the year is kept.
                Dim ilinks As String = "MdsYrNo='" & year & "' and MdsDiNo='00'"
                If SendAll = False Then
                    ilinks = ilinks & " and MdsSeqNo='01'"
                End If
                Dim drLinks() As DataRow = _internalDS.Tables(strKey).Select(ilinks)
                'now spin through the icounty links that met the conditions ..to make sure they are linked to the requested dist
                Dim dtCountylinks As New DataTable
                ' Gets the county links for the requested dist and year, which decide which "00"
                ' schedules are kept.
                dtCountylinks = MasterfileDataCache.PERPAY_M_COUNTY_LINK_CACHE.GetAllForDistrictYear(dist, year)
                Dim linkF As String
                Dim linkview As DataView
                For Each drLink As DataRow In drLinks
                    Try
                        ' The schedule code is padded right to eight spaces ("A1" becomes "A1
                        ' "), and dist and year are padded left with zeros ("5" becomes "05"). A
                        ' schedule is kept when at least one matching 'DS' link row exists.
                        linkF = "DiNo= '" & dist.PadLeft(2, "0"c) & "' and YrNo= '" & year.PadLeft(2, "0"c) & "' and XxNo= '" & drLink.Item("MdsDedSched").ToString.PadRight(8, " "c) & "' and RecID= 'DS'"
                        linkview = New DataView(dtCountylinks, linkF, "RecID", DataViewRowState.CurrentRows)
                        If linkview.Count > 0 Then
                            ' Each schedule row is imported at most once, however many link rows
                            ' match it.
                            dt.ImportRow(drLink)
                        End If
                    Catch ex As Exception

                    End Try
                Next
            Catch ex As Exception

            End Try
            Return dt
        End Function

        Public Sub PopulateLinkedComboBox(ByVal dist As String, ByVal year As String, ByVal IncludeBlankLine As Boolean, ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As GUI.Controls.TELTANORComboBox)
            ' Forwards with includeZeroCode False.
            PopulateLinkedComboBox(dist, year, IncludeBlankLine, False, sortMode, display, ctl)
        End Sub
        ''' <summary>
        ''' Same steps as the profile overload, with year passed through. With an empty year,
        ''' GetLinkedDedSchedule returns Nothing. If a blank or zero row is requested, the outer
        ''' Catch leaves ctl unchanged; otherwise ctl.DataSource is set to Nothing and the list
        ''' empties.
        ''' </summary>
        Public Sub PopulateLinkedComboBox(ByVal dist As String, ByVal year As String, ByVal IncludeBlankLine As Boolean, ByVal includeZeroCode As Boolean, ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As GUI.Controls.TELTANORComboBox)
            If String.IsNullOrEmpty(dist) = False Then
                Try
                    Dim dtDedSchedules As New DataTable
                    ' SendAll is False, so the combo lists only sequence '01' schedule rows.
                    dtDedSchedules = MasterfileDataCache.PERPAY_M_DED_SCHEDULE_CACHE.GetLinkedDedSchedule(dist, year, False, False)
                    If IncludeBlankLine = True Then
                        Dim drBlank As DataRow = dtDedSchedules.NewRow
                        drBlank(STR_ComboCode) = New String(" "c, CodeLength)
                        drBlank(STR_ComboName) = ""
                        drBlank(STR_DisplayCodeFirst) = ""
                        drBlank(STR_DisplayNameFirst) = ""
                        dtDedSchedules.Rows.Add(drBlank)
                    End If
                    'begin QA Update insert 
                    If includeZeroCode = True Then
                        Dim zeroCode As String = New String("0"c, CodeLength)
                        Dim Selstr As String = CodeSpec.CodeFieldName & " = '" & zeroCode & "'"
                        Dim drs() As DataRow = dtDedSchedules.Select(Selstr)
                        If drs Is Nothing OrElse drs.Length <= 0 Then
                            Dim drBlank As DataRow = dtDedSchedules.NewRow
                            drBlank(STR_ComboCode) = zeroCode
                            drBlank(STR_ComboName) = STR_NOCODE
                            drBlank(STR_DisplayCodeFirst) = zeroCode & " - NO CODE"
                            drBlank(STR_DisplayNameFirst) = "NO CODE - (" & zeroCode & ")"
                            dtDedSchedules.Rows.Add(drBlank)
                        End If
                    End If
                    'end of QA Update insert

                    Try
                        Dim SortCol As String = ""
                        If sortMode = MasterfileSortMode.ByName Then
                            SortCol = STR_ComboName
                        Else
                            SortCol = STR_ComboCode
                        End If
                        dtDedSchedules.DefaultView.Sort = SortCol & " ASC"
                    Catch ex As Exception

                    End Try
                    Dim strSelValue As String = ""
                    Try
                        If IsNothing(ctl.SelectedValue) Then
                            'do nothing
                        Else
                            strSelValue = ctl.SelectedValue.ToString
                        End If
                    Catch ex As Exception

                    End Try

                    Try
                        With ctl
                            .DataSource = dtDedSchedules
                            If display = DisplayMode.CodeFirst Then
                                .DisplayMember = STR_DisplayCodeFirst
                            Else
                                .DisplayMember = STR_DisplayNameFirst
                            End If
                            .ValueMember = STR_ComboCode
                            ' The selection comes back only if the same schedule code is linked to
                            ' the new district and year.
                            .SelectedValue = strSelValue
                        End With
                    Catch ex As Exception

                    End Try
                Catch ex As Exception

                End Try
            End If
        End Sub

    End Class

    Partial Public Class PERPAY_M_PAY_DED_RULE_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of M_PAY_DED_RULE)

    End Class

End Class
