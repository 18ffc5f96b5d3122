Imports System.Windows.Forms
Imports LorroZo.Databases.PERPAY
Imports LorroZo.GUI.Controls

Partial Public NotInheritable Class MasterfileDataCache

#Region "PERPAY"

    ''' CLASS: PERPAY_M_PAY_TYPE_CACHE
    ''' <summary>
    ''' Provides a cache implementation for M_PAY_TYPE
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Partial Public Class PERPAY_M_PAY_TYPE_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of PERPAY_M_PAY_TYPE_CACHE, M_PAY_TYPE)

        ''' METHOD: PopulateGridComboBox
        ''' <summary>
        ''' Populates the provided grid combobox column with this cached table
        ''' </summary>
        ''' <param name="IncludeBlankLine">True to include a blank line</param>
        ''' <param name="sortMode">Sort by name or by code</param>
        ''' <param name="display">Select code-first or name-first</param>
        ''' <param name="ctl">The grid combobox column to be populated</param>
        ''' <remarks>
        ''' </remarks>
        Public Shared Sub PopulateGridComboBox(ByVal IncludeBlankLine As Boolean, ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As DataGridViewComboBoxColumn)
            ' Any exception in this method is swallowed, so a failed load or bind leaves the
            ' column as it was from the failing step on, and no error reaches the caller.
            Try
                ' Ensure portion of database is in our cache
                Dim tableName As String = GetAllKey()
                ' The full table is loaded into the shared cache on first use under the
                ' all-records key. Later calls read only the cached copy and make no database
                ' call.
                If Not _mySingleton._internalDS.Tables.Contains(tableName) Then
                    _mySingleton.GetRecordsFromDatabase()
                End If

                Dim dt As New DataTable
                ' A copy is bound so the blank row and the sort below never touch the cached table
                ' shared by every caller.
                dt = _mySingleton._internalDS.Tables(tableName).Copy

                ' if asked, add a blank line
                If IncludeBlankLine Then
                    Dim dr As DataRow = dt.NewRow()
                    ' The blank row's code is CodeLength spaces, so it is as wide as a real code.
                    ' The linked builders below use "" for their own blank row instead.
                    dr(STR_ComboCode) = New String(" "c, CodeLength)
                    dr(STR_ComboName) = ""
                    dr(STR_DisplayCodeFirst) = ""
                    dr(STR_DisplayNameFirst) = ""
                    dt.Rows.Add(dr)
                End If

                ' Populate this control with desired sort order
                Try
                    Dim sortField As String = ""
                    If sortMode = MasterfileSortMode.ByName Then
                        sortField = STR_ComboName
                    Else
                        sortField = STR_ComboCode
                    End If

                    ' The sort is set on DefaultView, which is what the bound column reads, so the
                    ' rows in the table itself keep their order.
                    dt.DefaultView.Sort = sortField & " ASC"

                Catch ex As Exception
                End Try

                Try
                    With ctl
                        .DataSource = dt
                        If display = DisplayMode.CodeFirst Then
                            .DisplayMember = STR_DisplayCodeFirst
                        Else
                            .DisplayMember = STR_DisplayNameFirst
                        End If
                        ' SelectedValue on this column is the padded code, not the display text.
                        .ValueMember = STR_ComboCode
                    End With
                Catch ex As Exception

                End Try

            Catch ex As Exception
            End Try
        End Sub
    End Class

    ''' CLASS: PERPAY_M_BARG_UNIT_CACHE
    ''' <summary>
    ''' Provides a cache implementation for M_BARG_UNIT
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Class PERPAY_M_BARG_UNIT_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY_M_BARG_UNIT_CACHE, M_BARG_UNIT)

        ''' METHOD: CodeSpecInt
        ''' <summary>
        ''' Overrides the default implementation to provide a specific code spec for this class
        ''' </summary>
        ''' <value></value>
        ''' <remarks>
        ''' </remarks>	
        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, "0"c, False, "Code", "Name", "Dist", "", "Bargaining Units")
            End Get
        End Property
    End Class

    ''' CLASS: PERPAY_RET_EDITS_CACHE
    ''' <summary>
    ''' Provides a cache implementation for RET_EDITS
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Class PERPAY_RET_EDITS_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of PERPAY_RET_EDITS_CACHE, RET_EDITS)

        ''' METHOD: CodeSpecInt
        ''' <summary>
        ''' Overrides the default implementation to provide a specific code spec for this class
        ''' </summary>
        ''' <value></value>
        ''' <remarks>
        ''' </remarks>	
        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, "0"c, False, "Rs", "Rs", "", "", "Retirement Edits")
            End Get
        End Property

        ''' METHOD: IsACPCValid()
        ''' <summary>
        ''' Determines if a Agency/Object/Approprition code combination is valid.
        ''' </summary>
        ''' <param name="code"></param>
        ''' <param name="RetSystem"></param>
        ''' <param name="objRET_EDITS">Receives the matching record when one is found. Function will return true if acpc is valid</param>
        ''' <returns>True/False</returns>
        ''' <remarks>
        ''' Retrieval from cache (ie. no database call) will be used if the table 
        ''' is already in the cache. Otherwise, a database retrieval will be used to 
        ''' pull the table into the cache for lookup.
        ''' </remarks>
        Public Shared Function IsACPCValid(ByVal code As String, ByVal RetSystem As String, ByRef objRET_EDITS As RET_EDITS) As Boolean
            ' The result is False unless a cached row matches all four parts and its stored record
            ' parses. On False, objRET_EDITS is left as the caller passed it.
            Dim valid As Boolean = False

            ' Trim turns Nothing into "", so a null code returns False here before Length is read.
            If Trim(code) = "" Then Return False
            ' Only characters 1-2, 4-5 and 7-8 are read. Characters 3 and 6 are never checked. For
            ' example, "12-34-56" gives Ac "12", Pc "34" and Cc "56".
            If code.Length <> 8 Then Return False
            ' Ensure portion of database is in our cache
            Dim tableName As String = GetAllKey()
            If Not _mySingleton._internalDS.Tables.Contains(tableName) Then
                _mySingleton.GetRecordsFromDatabase()
            End If
            ' RetSystem is left-padded with zeros to two characters, so "5" matches Rs "05". A
            ' null RetSystem throws here, outside any Try.
            Dim filter As String = "Rs= '" & RetSystem.PadLeft(2, "0"c) & "'and Ac= '" & Mid(code, 1, 2) & "' and Pc= '" & Mid(code, 4, 2) & "' and Cc= '" & Mid(code, 7, 2) & "'"
            Dim dv As New DataView(_mySingleton._internalDS.Tables(tableName), filter, "Rs", DataViewRowState.CurrentRows)
            For Each drv As DataRowView In dv

                ' The first row whose stored record parses wins. A row that fails to parse is
                ' skipped and the next match is tried.
                Try
                    objRET_EDITS = GetDLLObjectFromString(drv(STR_DllRecord).ToString)
                    valid = True
                    Exit For
                Catch ex As System.Exception
                    ' don't do too much.  probably invalid
                End Try
            Next

            Return valid
        End Function
    End Class

    ''' <summary>
    ''' Cache for statutory deduction profiles. The linked methods keep only profiles that have a
    ''' county-link record for the district.
    ''' </summary>
    Public Class PERPAY_M_STA_DED_PROFLE_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of PERPAY_M_STA_DED_PROFLE_CACHE, M_STA_DED_PROFLE)
#Region "not conditional"
        ''' METHOD: CodeSpecInt
        ''' <summary>
        ''' Overrides the default implementation to provide a specific code spec for this class
        ''' </summary>
        ''' <value></value>
        ''' <remarks>
        ''' </remarks>	
        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(6, " "c, True, "MspProfile", "MspName", "", "", "Statutory Deduction Profiles")
            End Get
        End Property

#End Region


#Region "district Linked Controls"
        ''' METHOD: GetLinkedStaDedProfile
        ''' <summary>
        ''' Get the records for linking
        ''' </summary>
        ''' <param name="dist">The dist to get the stat records for</param>
        ''' <param name="IncludeBlankLine">True to include a blank line as first record</param>
        ''' <returns></returns>
        ''' <remarks>
        '''  Unlike the method GetLinkedRecordAsDataTable, we DONOT add in a non-standard rows here.
        ''' </remarks>
        Public Shared Function GetLinkedStaDedProfile(ByVal dist As String, ByVal IncludeBlankLine As Boolean, ByVal SendAll As Boolean) As DataTable
            ' The blank row, if asked for, goes in before any imported rows. Any exception returns
            ' Nothing.
            Dim dt As New DataTable
            Try
                ' A null or empty dist returns Nothing, not an empty table, and does so before the
                ' cache is loaded.
                If String.IsNullOrEmpty(dist) Then Return Nothing

                ' Ensure portion of database is in our cache
                Dim tableName As String = GetAllKey()
                If Not _mySingleton._internalDS.Tables.Contains(tableName) Then
                    _mySingleton.GetRecordsFromDatabase()
                End If

                ' By default return the correct type of table in case IncludeBlankLine = True
                ' but we don't have any records.
                dt = _mySingleton._internalDS.Tables(tableName).Copy
                ' Clear keeps the columns of the cached table, so an empty result still has the
                ' combo fields and ImportRow below can copy rows across.
                dt.Clear()
                dt.TableName = tableName

                If IncludeBlankLine Then
                    Dim dr As DataRow = dt.NewRow()
                    dr(STR_ComboCode) = ""
                    dr(STR_ComboName) = ""
                    dr(STR_DisplayCodeFirst) = ""
                    dr(STR_DisplayNameFirst) = ""
                    dt.Rows.Add(dr)
                End If
                ' Only rows with MspDiNo '00' are candidates. Unless SendAll is set, only sequence
                ' '01' is kept, which gives at most one row per sequence-01 profile.
                Dim stSelectFilter As String = "MspDiNo='00'"
                If SendAll = False Then
                    stSelectFilter = stSelectFilter & " and MspSeqNo ='01'"
                End If
                'ONLY RETRIEVE THE STATUTORY RECORDS WITHOUT THE SEQUENCE NUMBER
                Dim StatRecords() As DataRow = _mySingleton._internalDS.Tables(tableName).Select(stSelectFilter)
                Dim tempCountyRecs As New DataTable
                ' County-link rows for the district and year "XX" are fetched once, outside the
                ' loop.
                tempCountyRecs = PERPAY_M_COUNTY_LINK_CACHE.GetAllForDistrictYear(dist, "XX")
                For Each drRecs As DataRow In StatRecords
                    Try
                        ' XxNo is compared against the profile right-padded with spaces to 8, so
                        ' "ABC" becomes "ABC     ". dist is left-padded with zeros, so "7" becomes
                        ' "07".
                        Dim selFilter As String = "DiNo= '" & dist.PadLeft(2, "0"c) & "' and YrNo= 'XX'" & " and XxNo= '" & drRecs("MspProfile").ToString.PadRight(8, " "c) & "'" & " and RecID= '" & "SP" & "'"
                        Dim dvStaProf As New DataView(tempCountyRecs, selFilter, "RecID", DataViewRowState.CurrentRows)
                        If dvStaProf.Count > 0 Then
                            ' A profile is kept only if at least one 'SP' link row matches it. A
                            ' row that throws is skipped and the rest are still checked.
                            dt.ImportRow(drRecs)
                        End If
                    Catch ex As Exception

                    End Try
                Next
            Catch ex As Exception
                Return Nothing
            End Try
            Return dt
        End Function

        ''' METHOD: PopulateLinkedComboBox
        ''' <summary>
        ''' Populates the provided combobox with this cached table by district for the given year
        ''' </summary>
        ''' <param name="dist">The district to be used</param>
        ''' <param name="IncludeBlankLine">True to include a blank 1st line</param>
        ''' <param name="sortMode">Sort by name or by code</param>
        ''' <param name="display">Select code-first or name-first</param>
        ''' <param name="ctl">The TELTANORComboBox control to be populated</param>
        ''' <remarks>
        ''' This calls an internal method that will allow us to populate using the dist with a blank line or 000 being NO CODE
        ''' </remarks>
        Public Overloads Shared Sub PopulateLinkedComboBox(ByVal dist As String, ByVal IncludeBlankLine As Boolean, ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As TELTANORComboBox)
            ' includeZeroCode is False, so no NO CODE row is added.
            PopulateLinkedComboBox(dist, IncludeBlankLine, False, sortMode, display, ctl)
        End Sub

        Public Overloads Shared Sub PopulateLinkedComboBox(ByVal dist As String, ByVal IncludeBlankLine As Boolean, ByVal includeZeroCode As Boolean, ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As TELTANORComboBox)
            ' An empty district leaves the control exactly as it was.
            If String.IsNullOrEmpty(dist) Then Exit Sub
            Try

                Dim LinkedTable As New DataTable
                ' The blank row is added here, not by GetLinkedStaDedProfile, so that its code is
                ' space-padded to CodeLength. SendAll is False, so only sequence '01' profiles are
                ' listed.
                LinkedTable = GetLinkedStaDedProfile(dist, False, False)

                ' if asked, add a blank line
                Dim dr As DataRow
                If IncludeBlankLine Then
                    dr = LinkedTable.NewRow()
                    dr(STR_ComboCode) = New String(" "c, CodeLength)
                    dr(STR_ComboName) = ""
                    dr(STR_DisplayCodeFirst) = ""
                    dr(STR_DisplayNameFirst) = ""
                    LinkedTable.Rows.Add(dr)
                End If

                ' If asked, include a "NO CODE" line
                If includeZeroCode Then
                    ' The key is CodeLength zeros, for example "000000" when CodeLength is 6. The
                    ' row is added only when no row already has that code, so the list never holds
                    ' it twice.
                    Dim noCodeKey As String = New String("0"c, CodeLength)
                    Dim selFilter As String = CodeSpec.CodeFieldName & " = '" & noCodeKey & "'"
                    Dim results() As DataRow = LinkedTable.Select(selFilter)
                    If results Is Nothing OrElse results.Length <= 0 Then
                        dr = LinkedTable.NewRow()
                        dr(STR_ComboCode) = noCodeKey
                        dr(STR_ComboName) = STR_NOCODE
                        dr(STR_DisplayCodeFirst) = noCodeKey & " - NO CODE"
                        dr(STR_DisplayNameFirst) = "NO CODE - (" & noCodeKey & ")"
                        LinkedTable.Rows.Add(dr)
                    End If
                End If

                ' Populate this control with desired sort order
                Try
                    Dim sortField As String = ""
                    If sortMode = MasterfileSortMode.ByName Then
                        sortField = STR_ComboName
                    Else
                        sortField = STR_ComboCode
                    End If

                    LinkedTable.DefaultView.Sort = sortField & " ASC"

                Catch ex As Exception
                End Try

                ' Remember if we had a prior selection to reset at end
                Dim selValue As String = ""
                Try
                    If Not IsNothing(ctl.SelectedValue) Then selValue = ctl.SelectedValue.ToString
                Catch ex As Exception
                    ' Lots of ways for this to not work and really is just fine
                End Try

                Try
                    With ctl
                        .DataSource = LinkedTable
                        If display = DisplayMode.CodeFirst Then
                            .DisplayMember = STR_DisplayCodeFirst
                        Else
                            .DisplayMember = STR_DisplayNameFirst
                        End If
                        .ValueMember = STR_ComboCode
                        ' ValueMember is set before this line so the saved code is matched against
                        ' the code column. When nothing was selected, "" is applied.
                        .SelectedValue = selValue ' reset selection if possible
                    End With
                Catch ex As Exception

                End Try

            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Gets the linked statutory deduction profile record for the given code
        ''' </summary>
        ''' <param name="Code">The profile code to look up</param>
        ''' <param name="dist">The district to be used</param>
        ''' <returns>The matching record, or an empty record if none is found</returns>
        ''' <remarks></remarks>
        Public Shared Function GetLinkedRecordAsDLL(ByVal dist As String, ByVal Code As String) As M_STA_DED_PROFLE
            ' Every miss or failure below returns this same unassigned record.
            Dim emptyRecord As M_STA_DED_PROFLE
            ' A null or empty dist makes GetLinkedStaDedProfile return Nothing. Select then
            ' throws, the catch absorbs it, and the empty record comes back.
            If IsNothing(Code) Then Return emptyRecord

            Try
                Dim tempdt As New DataTable
                tempdt = GetLinkedStaDedProfile(dist, False, False)
                Dim foundFilter As String = ""
                ' The code is padded the same way the code spec pads stored codes, so a short key
                ' matches. For example, with CodeLength 6 and space padding on the right, "AB"
                ' becomes "AB    ".
                If _mySingleton.CodeSpecInt.CodePadRight Then
                    'If the code in the record is padded on the RIGHT
                    foundFilter = "ComboCode = '" & Code.PadRight(CodeLength, CodePaddingChar) & "'"
                Else
                    'If the code in the record is padded on the LEFT
                    foundFilter = "ComboCode = '" & Code.PadLeft(CodeLength, CodePaddingChar) & "'"
                End If

                Dim SelRows() As DataRow = tempdt.Select(foundFilter)
                If SelRows.Length > 0 Then

                    ' Only the first matching row is used. GetLinkedStaDedProfile is called with
                    ' SendAll False, so only sequence '01' profiles can be found.
                    Return GetDLLObjectFromString(SelRows(0)(STR_DllRecord).ToString)

                End If
            Catch ex As Exception

            End Try
            Return emptyRecord
        End Function

#End Region

    End Class ' PERPAY_M_STA_DED_PROFLE_CACHE

    ''' CLASS: PERPAY_M_STA_DEDUCTIONS_CACHE
    ''' <summary>
    ''' Provides a cache implementation for M_STA_DEDUCTIONS
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Class PERPAY_M_STA_DEDUCTIONS_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of PERPAY_M_STA_DEDUCTIONS_CACHE, M_STA_DEDUCTIONS)

#Region "not conditional"
        ''' METHOD: CodeSpecInt
        ''' <summary>
        ''' Overrides the default implementation to provide a specific code spec for this class
        ''' </summary>
        ''' <value></value>
        ''' <remarks>
        ''' </remarks>	
        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(6, " "c, True, "MsdStaDedCode", "MsdStaDedName", "", "", "Statutory Deduction Codes")
            End Get
        End Property
#End Region

    End Class

    ''' CLASS: PERPAY_GODFATHER_CACHE
    ''' <summary>
    ''' Provides a district dependent cache implementation for Godfather
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Class PERPAY_GODFATHER_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY_GODFATHER_CACHE, GODFATHER)

        ''' METHOD: CodeSpecInt
        ''' <summary>
        ''' Overrides the default implementation to provide a specific code spec for this class
        ''' </summary>
        ''' <value></value>
        ''' <remarks>
        ''' </remarks>	
        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, " "c, True, "RecId", "XxNo", "DiNo", "", "Godfather")
            End Get
        End Property
    End Class

    ''' CLASS: PERPAY_VOLDED_FREQ_CACHE
    ''' <summary>
    ''' Provides a cache implementation for VOLDED_FREQ
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Class PERPAY_VOLDED_FREQ_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of PERPAY_VOLDED_FREQ_CACHE, VOLDED_FREQ)

        ''' METHOD: CodeSpecInt
        ''' <summary>
        ''' Overrides the default implementation to provide a specific code spec for this class
        ''' </summary>
        ''' <value></value>
        ''' <remarks>
        ''' </remarks>	
        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, "0"c, False, "Freq", "Name", "", "", "Vol-ded Frequency Codes")
            End Get
        End Property

#Region "district Linked Controls"
        ''' METHOD: GetLinkedVolDeds
        ''' <summary>
        ''' Get the records for linking
        ''' </summary>
        ''' <param name="dist">The dist to get the frequency codes for</param>
        ''' <param name="IncludeBlankLine">True to include a blank line as first record</param>
        ''' <returns></returns>
        ''' <remarks>
        ''' 
        ''' Get the GFR's for the District and get the VolDedFrequency Codes specified
        ''' in those rec's and put them in our datatable
        ''' 
        ''' Unlike the method GetLinkedRecordAsDataTable, we DONOT add in a non-standard rows here.
        ''' They are handled in the populate methods.
        ''' </remarks>
        Public Shared Function GetLinkedVolDeds(ByVal dist As String, ByVal IncludeBlankLine As Boolean) As DataTable
            ' Builds this district's frequency list from the district's 'VF' Godfather rows. Any
            ' exception returns the rows built so far.
            Dim dt As New DataTable
            Try
                ' Ensure portion of database is in our cache
                Dim tableName As String = GetAllKey()
                If Not _mySingleton._internalDS.Tables.Contains(tableName) Then
                    _mySingleton.GetRecordsFromDatabase()
                End If

                ' By default return the correct type of table in case IncludeBlankLine = True
                ' but we don't have any records.

                ' Unlike the profile version, the cache is loaded before this check, so even an
                ' empty dist pulls the table in before Nothing is returned.
                If String.IsNullOrEmpty(dist) Then Return Nothing

                dt = _mySingleton._internalDS.Tables(tableName).Copy
                dt.Clear()
                ' The table is named with the district key, not the all-records key.
                dt.TableName = GetDistKey(dist)

                If IncludeBlankLine Then
                    Dim dr As DataRow
                    dr = dt.NewRow()
                    dr(STR_ComboCode) = ""
                    dr(STR_ComboName) = ""
                    dr(STR_DisplayCodeFirst) = ""
                    dr(STR_DisplayNameFirst) = ""
                    dt.Rows.Add(dr)
                End If
                ' Get the frequency godfather records for the district
                Dim tempGFR As New DataTable
                tempGFR = PERPAY_GODFATHER_CACHE.GetAllForDistrict(dist)
                ' Set up a filter
                Dim vacStrFil As String = "DiNo= '" & dist.PadLeft(2, "0"c) & "'" & "and RecID= '" & "VF" & "'"
                Dim dvVac As New DataView(tempGFR, vacStrFil, "RecID", DataViewRowState.CurrentRows)
                tableName = GetAllKey()
                For Each vacSelRow As DataRowView In dvVac
                    ' The frequency code is characters 3-4 of XxNo. For example, "VF12" gives
                    ' "12". An XxNo shorter than 3 characters gives "" and matches only an empty
                    ' Freq.
                    Dim selFiltVol As String = "Freq= '" & Mid(vacSelRow("XxNo").ToString, 3, 2) & "'"
                    ' Every 'VF' row adds its matches, so two 'VF' rows naming the same frequency
                    ' import that row twice.
                    For Each vacLookup As DataRow In _mySingleton._internalDS.Tables(tableName).Select(selFiltVol)
                        Try
                            dt.ImportRow(vacLookup)
                        Catch ex As Exception
                        End Try
                    Next
                Next
            Catch ex As Exception

            End Try
            Return dt
        End Function

        ''' METHOD: PopulateLinkedComboBox
        ''' <summary>
        ''' Populates the provided combobox with this cached table by district for the given year
        ''' </summary>
        ''' <param name="dist">The district to be used</param>
        ''' <param name="IncludeBlankLine">True to include a blank 1st line</param>
        ''' <param name="sortMode">Sort by name or by code</param>
        ''' <param name="display">Select code-first or name-first</param>
        ''' <param name="ctl">The TELTANORComboBox control to be populated</param>
        ''' <remarks>
        ''' </remarks>
        Public Overloads Shared Sub PopulateLinkedComboBox(ByVal dist As String, ByVal IncludeBlankLine As Boolean, ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As TELTANORComboBox)
            ' includeZeroCode is False, so no NO CODE row is added.
            PopulateLinkedComboBox(dist, IncludeBlankLine, False, sortMode, display, ctl)
        End Sub

        Public Overloads Shared Sub PopulateLinkedComboBox(ByVal dist As String, ByVal IncludeBlankLine As Boolean, ByVal includeZeroCode As Boolean, ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As TELTANORComboBox)
            ' An empty district leaves the control exactly as it was.
            If String.IsNullOrEmpty(dist) Then Exit Sub
            Try

                Dim LinkedTable As New DataTable
                ' The blank row is added below with a space-padded code, not the "" that
                ' GetLinkedVolDeds would use.
                LinkedTable = GetLinkedVolDeds(dist, False)

                ' if asked, add a blank line
                Dim dr As DataRow
                If IncludeBlankLine Then
                    dr = LinkedTable.NewRow()
                    dr(STR_ComboCode) = New String(" "c, CodeLength)
                    dr(STR_ComboName) = ""
                    dr(STR_DisplayCodeFirst) = ""
                    dr(STR_DisplayNameFirst) = ""
                    LinkedTable.Rows.Add(dr)
                End If

                ' If asked, include a "NO CODE" line
                If includeZeroCode Then
                    ' The key is CodeLength zeros. The row is added only when no row already has
                    ' that code, so it never appears twice.
                    Dim noCodeKey As String = New String("0"c, CodeLength)
                    Dim selFilter As String = CodeSpec.CodeFieldName & " = '" & noCodeKey & "'"
                    Dim results() As DataRow = LinkedTable.Select(selFilter)
                    If results Is Nothing OrElse results.Length <= 0 Then
                        dr = LinkedTable.NewRow()
                        dr(STR_ComboCode) = noCodeKey
                        dr(STR_ComboName) = STR_NOCODE
                        dr(STR_DisplayCodeFirst) = noCodeKey & " - NO CODE"
                        dr(STR_DisplayNameFirst) = "NO CODE - (" & noCodeKey & ")"
                        LinkedTable.Rows.Add(dr)
                    End If
                End If

                ' Populate this control with desired sort order
                Try
                    Dim sortField As String = ""
                    If sortMode = MasterfileSortMode.ByName Then
                        sortField = STR_ComboName
                    Else
                        sortField = STR_ComboCode
                    End If

                    LinkedTable.DefaultView.Sort = sortField & " ASC"

                Catch ex As Exception
                End Try

                ' Remember if we had a prior selection to reset at end
                Dim selValue As String = ""
                ' Rebinding DataSource below resets the selection, so the current value is
                ' captured first.
                Try
                    If Not IsNothing(ctl.SelectedValue) Then selValue = ctl.SelectedValue.ToString
                Catch ex As Exception
                    ' Lots of ways for this to not work and really is just fine
                End Try

                Try
                    With ctl
                        .DataSource = LinkedTable
                        If display = DisplayMode.CodeFirst Then
                            .DisplayMember = STR_DisplayCodeFirst
                        Else
                            .DisplayMember = STR_DisplayNameFirst
                        End If
                        .ValueMember = STR_ComboCode
                        ' This runs after ValueMember is set so the saved code is matched against
                        ' the code column. When nothing was selected, "" is applied.
                        .SelectedValue = selValue ' reset selection if possible
                    End With
                Catch ex As Exception

                End Try

            Catch ex As Exception
            End Try
        End Sub
#End Region
    End Class

    ''' CLASS: PERPAY_VOL_DEDS_CACHE
    ''' <summary>
    ''' Provides a cache implementation for VOL_DEDS
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Partial Public Class PERPAY_VOL_DEDS_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of PERPAY_VOL_DEDS_CACHE, VOL_DEDS)

        ''' METHOD: CodeSpecInt
        ''' <summary>
        ''' Overrides the default implementation to provide a specific code spec for this class
        ''' </summary>
        ''' <value></value>
        ''' <remarks>
        ''' </remarks>
        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(4, "0"c, False, "No", "Name", "", "", "Voluntary Deductions")
            End Get
        End Property

    End Class

#End Region


End Class
