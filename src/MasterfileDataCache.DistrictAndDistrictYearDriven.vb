Imports LorroZo.TELTANORNetBase
Imports LorroZo.TELTANORNetDatabases

Partial Public NotInheritable Class MasterfileDataCache

    Partial Public MustInherit Class DistrictDrivenMasterfileBaseClass(Of T As {DistrictDrivenMasterfileBaseClass(Of T, K), New}, K As IMasterfileRetriever)
        Inherits MasterfileBaseClass(Of T, K)

#Region "Populating Combo Boxes With Custom Desc"
        ''' <summary>
        ''' Populates the list
        ''' </summary>
        ''' <param name="dist">District To Retrieve Code List For</param>
        ''' <param name="IncludeBlankLine">Includes A Blank Line If True</param>
        ''' <param name="includeZeroCode">If True, includes the No Code</param>
        ''' <param name="sortMode">Indiciates the sort order of codes and names</param>
        ''' <param name="display">Indicates how to display the labels on the screen</param>
        ''' <param name="customDescField">This would be the flag name of the file that holds the custom description of this school flag.
        ''' An example would be election districts.  We want 01- Paul Brown Stadium, Cincinnat, OH.  The customDescField field 
        ''' should hold Cincinnat in the example.</param>
        Public Shared Sub PopulateComboBoxCustomDesc(ByVal dist As String, ByVal IncludeBlankLine As Boolean, ByVal includeZeroCode As Boolean, ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As GUI.Controls.TELTANORComboBox, ByVal customDescField As String)
            If Not String.IsNullOrEmpty(dist) Then
                Try
                    Dim cacheKey As String = GetDistKey(dist)
                    ' The district table is loaded on first use; later calls reuse the cached
                    ' table until ClearMasterfiles removes it.
                    If Not _mySingleton._internalDS.Tables.Contains(cacheKey) = True Then
                        _mySingleton.GetRecordsFromDatabaseForDistrict(dist)
                    End If

                    Dim retTable As New DataTable
                    ' Work on a copy so the blank row, no-code row and expression column never
                    ' reach the cached table other callers share. If the load added no table,
                    ' Tables(cacheKey) is Nothing, Copy throws, and the outer Try leaves the
                    ' control untouched.
                    retTable = _mySingleton._internalDS.Tables(cacheKey).Copy
                    Dim rowBlank As DataRow = Nothing
                    If IncludeBlankLine = True Then
                        rowBlank = retTable.NewRow()
                        ' The blank entry's value is CodeLength spaces, e.g. "   " for CodeLength
                        ' 3, not an empty string.
                        rowBlank.Item(STR_ComboCode) = New String(" "c, CodeLength)
                        rowBlank.Item(STR_ComboName) = ""
                        rowBlank.Item(STR_DisplayCodeFirst) = ""
                        rowBlank.Item(STR_DisplayNameFirst) = ""
                        retTable.Rows.Add(rowBlank)
                    End If

                    'Now we need to check for the zero code
                    Dim zeroCodeRow As DataRow = Nothing
                    If includeZeroCode = True Then
                        ' The no-code value is CodeLength zeros, e.g. "000" for CodeLength 3.
                        Dim strNoCode As String = (New String("0"c, CodeLength))
                        Dim filter As String = CodeSpec.CodeFieldName & " = '" & strNoCode & "'"
                        Dim rows As DataRow() = retTable.Select(filter)
                        ' Added only when the table has no row with that code, so an existing
                        ' no-code record keeps its own name and no duplicate appears.
                        If rows Is Nothing OrElse rows.Length <= 0 Then
                            'No record exists in the code table for this record, add it.
                            zeroCodeRow = retTable.NewRow()
                            zeroCodeRow.Item(STR_ComboCode) = strNoCode
                            zeroCodeRow.Item(STR_ComboName) = STR_NOCODE
                            zeroCodeRow.Item(STR_DisplayCodeFirst) = strNoCode & " - NO CODE"
                            zeroCodeRow.Item(STR_DisplayNameFirst) = "NO CODE - (" & strNoCode & ")"
                            retTable.Rows.Add(zeroCodeRow)
                        End If
                    End If

                    'Now, add a custom description for the column, it is easier that way...
                    Dim cust As New DataColumn(STR_ComboAbbr, GetType(String), customDescField)
                    With retTable
                        ' The column is an expression evaluated per row from customDescField; a
                        ' plain column name copies that column's value. An invalid expression
                        ' throws and the outer Try leaves the control as it was.
                        .Columns.Add(cust)
                        For Each row As DataRow In .Rows
                            ' The blank and no-code rows keep the fixed display text set above;
                            ' only rows from the cache get the custom description.
                            If row IsNot rowBlank AndAlso row IsNot zeroCodeRow Then
                                Dim key As String
                                Dim abbr As String
                                key = TryCast(row.Item(STR_ComboCode), String)
                                abbr = TryCast(row.Item(STR_ComboAbbr), String)
                                ' TryCast gives Nothing for a DBNull code and Trim(Nothing) is "",
                                ' so rows whose code is null, empty or all spaces keep their
                                ' cached display text.
                                If Not String.IsNullOrEmpty(Trim(key)) Then
                                    If CodePadRight = True Then
                                        If String.IsNullOrEmpty(abbr) Then
                                            'No Custom Desc
                                            row.Item(STR_DisplayCodeFirst) = key.PadRight(CodeLength, CodePaddingChar)
                                        Else
                                            row.Item(STR_DisplayCodeFirst) = key.PadRight(CodeLength, CodePaddingChar) & " - " & abbr
                                        End If
                                        ' This runs even when abbr is empty or null: with
                                        ' CodeLength 3 and padding '0', key "7" then gives "
                                        ' (700)".
                                        row.Item(STR_DisplayNameFirst) = abbr & " (" & key.PadRight(CodeLength, CodePaddingChar) & ")"
                                    Else
                                        If String.IsNullOrEmpty(abbr) Then
                                            'No Custom Desc
                                            row.Item(STR_DisplayCodeFirst) = key.PadLeft(CodeLength, CodePaddingChar)
                                        Else
                                            ' With CodeLength 3 and padding '0', key "7" and abbr
                                            ' "North" give "007 - North".
                                            row.Item(STR_DisplayCodeFirst) = key.PadLeft(CodeLength, CodePaddingChar) & " - " & abbr
                                        End If
                                        row.Item(STR_DisplayNameFirst) = abbr & " (" & key.PadLeft(CodeLength, CodePaddingChar) & ")"
                                    End If
                                End If
                            End If
                        Next
                    End With

                    'Now we sort the thing
                    Try
                        Dim sortBy As String = ""
                        If sortMode = MasterfileSortMode.ByName Then
                            ' By-name sorting uses the custom description column, not ComboName,
                            ' so the list is ordered by what customDescField yields.
                            sortBy = STR_ComboAbbr
                        Else
                            sortBy = STR_ComboCode
                        End If
                        ' A bound DataTable is shown through its DefaultView, so setting the sort
                        ' here is enough; unlike the district/year version, no ToTable copy is
                        ' made.
                        retTable.DefaultView.Sort = sortBy & " ASC"
                    Catch exIgnore As Exception
                    End Try

                    'Now, determine what to re-select, if anything
                    Dim itmToSel As String = ""
                    Try
                        ' Read the current selection before rebinding, since assigning a new
                        ' DataSource changes the selection.
                        If Not IsNothing(ctl.SelectedValue) Then
                            itmToSel = ctl.SelectedValue.ToString
                        End If
                    Catch exIgnore As Exception
                    End Try

                    'Now we can populate the combo
                    Try
                        With ctl
                            .DataSource = retTable
                            If display = DisplayMode.CodeFirst Then
                                .DisplayMember = STR_DisplayCodeFirst
                            Else
                                .DisplayMember = STR_DisplayNameFirst
                            End If
                            .ValueMember = STR_ComboCode
                            ' Restores the earlier selection by code; itmToSel is "" when nothing
                            ' was selected before.
                            .SelectedValue = itmToSel
                        End With
                    Catch exIgnore As Exception
                    End Try
                Catch exIgnoreAll As Exception
                End Try
            End If
        End Sub
#End Region

        ''' <summary>
        ''' This nukes a particular district from the cache
        ''' </summary>
        ''' <param name="dist">The district to flush data for</param>
        Public Shared Overloads Sub ClearMasterfiles(ByVal dist As String)
            ' A null or empty dist empties the whole cache, every district and district/year
            ' table, rather than doing nothing.
            If String.IsNullOrEmpty(dist) = True Then
                _mySingleton._internalDS = New DataSet 'Nuke the ds
                Return 'No attempt to remove dist\year specific data
            End If

            'If we get here, we want to busy that district\year from the cache..
            Dim key As String = GetDistKey(dist)
            ' Removing a table by a name that is not present throws, so the check makes clearing
            ' an uncached district a no-op.
            If _mySingleton._internalDS.Tables.Contains(key) = True Then
                _mySingleton._internalDS.Tables.Remove(key)
            End If
        End Sub

        ''' <summary>
        ''' This method allows an easy way to preload a specific district\year's masterfiles.
        ''' </summary>
        ''' <remarks>
        ''' This method uses the logon information to grab the current district\year to pre-cache.
        ''' </remarks>
        Public Overloads Shared Sub PreloadRecords()
            ' Uses the logged-on district; with none, the overload returns without loading.
            PreloadRecords(GetLogonDist)
        End Sub

        ''' <summary>
        ''' Loads a district's table into the cache ahead of use. An empty dist does nothing and
        ''' load errors are swallowed, so the next fetch just checks the cache again.
        ''' </summary>
        Public Overloads Shared Sub PreloadRecords(ByVal dist As String)
            'Do no processing if we have no management unit
            If String.IsNullOrEmpty(dist) = True Then
                Return
            End If

            'Next, see if the cache has the data
            Try
                Dim key As String = GetDistKey(dist)
                If _mySingleton._internalDS.Tables.Contains(key) = False Then
                    _mySingleton.GetRecordsFromDatabaseForDistrict(dist)
                End If
            Catch ex As Exception
                'Ignore any errors, this isn't a huge deal
            End Try
        End Sub

        Public Overrides ReadOnly Property TypeOfMasterfile() As MasterfileType
            Get
                ' District-driven tables are keyed by district alone, through GetDistKey.
                Return MasterfileType.DistrictDriven
            End Get
        End Property
    End Class

    Partial Public MustInherit Class DistrictYearDrivenMasterfileBaseClass(Of T As {DistrictYearDrivenMasterfileBaseClass(Of T, K), New}, K As IMasterfileRetriever)
        Inherits MasterfileBaseClass(Of T, K)

        ''' <summary>
        ''' Shared fields of a generic class exist once per constructed type, so each masterfile T
        ''' has its own flag; GetAll sets it only while its load runs.
        ''' </summary>
        Protected Friend Shared GettingAllMasterfiles As Boolean = False

#Region "Loading Records"
        ''' <summary>
        ''' Uses the logged-on district and year, sorted by code.
        ''' </summary>
        Public Overloads Shared Function GetAllForDistrictYear() As DataTable
            Return GetAllForDistrictYear(MasterfileSortMode.ByCode)
        End Function


        Public Overloads Shared Function GetAllForDistrictYear(ByVal sortMode As MasterfileSortMode) As DataTable
            Return GetAllForDistrictYear(GetLogonDist(), GetLogonFY(), sortMode)
        End Function

        ''' <summary>
        ''' This returns all of the records for a particular district\year
        ''' </summary>
        Public Overloads Shared Function GetAllForDistrictYear(ByVal dist As String, ByVal year As String) As DataTable
            Return GetAllForDistrictYear(dist, year, MasterfileSortMode.ByCode)
        End Function

        ''' <summary>
        ''' This returns all of the records for a particular district\year
        ''' </summary>
        Public Overloads Shared Function GetAllForDistrictYear(ByVal dist As String, ByVal year As String, ByVal sortMode As MasterfileSortMode) As DataTable
            'assume no record.
            Dim toRet As DataTable = Nothing
            ' An empty dist or year returns Nothing, not an empty table, so callers must test for
            ' Nothing.
            If String.IsNullOrEmpty(dist) Then
                Return toRet
            ElseIf String.IsNullOrEmpty(year) Then
                Return toRet
            End If

            Try
                Dim key As String = GetDistFYKey(dist, year)
                If _mySingleton._internalDS.Tables.Contains(key) = False Then
                    _mySingleton.GetRecordsFromDatabaseForDistrictYear(dist, year)
                End If
                ' Copy so callers can change the result without touching the cache; if no table
                ' was loaded, Tables(key) is Nothing, this throws, and the method returns Nothing.
                toRet = _mySingleton._internalDS.Tables(key).Copy

                Try
                    Dim sortBy As String = ""
                    If sortMode = MasterfileDataCache.MasterfileSortMode.ByName Then
                        sortBy = STR_ComboName
                    Else
                        sortBy = STR_ComboCode
                    End If
                    toRet.DefaultView.Sort = sortBy & " ASC"
                    ' ToTable turns the sort into the row order of a new table, so callers reading
                    ' Rows see it sorted and not only through DefaultView.
                    toRet = toRet.DefaultView.ToTable
                Catch ex As Exception
                End Try
            Catch ex As Exception
            End Try
            Return toRet
        End Function

#Region "Purposely Hiding All Records Function"
        ''' <summary>
        ''' The shadowed get all will grab all the records
        ''' </summary>
        Public Shared Shadows Function GetAll() As DataTable
            Return GetAll(MasterfileSortMode.ByCode)
        End Function

        ''' <summary>
        ''' Returns every record under GetAllKey, loaded once by calling the district/year loader
        ''' with empty dist and year while GettingAllMasterfiles is True.
        ''' </summary>
        Public Shared Shadows Function GetAll(ByVal sortMode As MasterfileSortMode) As DataTable
            Dim toRet As DataTable = Nothing
            Try
                'Check the "partial" cache first, if we need it
                Dim key As String = GetAllKey()
                If _mySingleton._internalDS.Tables.Contains(key) = False Then
                    Try
                        GettingAllMasterfiles = True
                        _mySingleton.GetRecordsFromDatabaseForDistrictYear("", "")
                    Catch ex As Exception
                    Finally
                        ' Reset in Finally so a load that throws never leaves the flag set for
                        ' later district/year loads of the same T.
                        GettingAllMasterfiles = False
                    End Try
                End If
                toRet = _mySingleton._internalDS.Tables(key).Copy
                Try
                    Dim sortBy As String = ""
                    If sortMode = MasterfileDataCache.MasterfileSortMode.ByName Then
                        sortBy = STR_ComboName
                    Else
                        sortBy = STR_ComboCode
                    End If
                    toRet.DefaultView.Sort = sortBy & " ASC"
                    toRet = toRet.DefaultView.ToTable
                Catch ex As Exception
                End Try
            Catch ex As Exception
            End Try
            Return toRet
        End Function
#End Region
        ''' <summary>
        ''' Returns the first record whose ComboCode matches Code, built from its stored
        ''' STR_DllRecord text; Nothing for an empty dist, a Nothing code, no match or any error.
        ''' </summary>
        Public Overloads Shared Function GetARecordAsDLL(ByVal dist As String, ByVal year As String, ByVal Code As String) As K
            'assume no record
            Dim toRet As K = Nothing
            If String.IsNullOrEmpty(dist) Then
                Return toRet
            ElseIf IsNothing(Code) Then
                Return toRet
            End If

            Try
                Dim distKey As String = GetDistFYKey(dist, year)
                Dim ds As DataSet = _mySingleton._internalDS
                If ds.Tables.Contains(distKey) = False Then
                    _mySingleton.GetRecordsFromDatabaseForDistrictYear(dist, year)
                End If

                'Otherwise the sub worked and we can fill the table
                'Now, select those values
                Dim sel As String = ""
                ' ComboCode is compared as an exact string, so Code is padded first: with
                ' CodeLength 3 and padding '0', "7" becomes "007" on the left or "700" on the
                ' right.
                If _mySingleton.CodeSpecInt.CodePadRight = True Then
                    sel = "ComboCode = '" & Code.PadRight(CodeLength, CodePaddingChar) & "'"
                Else
                    sel = "ComboCode = '" & Code.PadLeft(CodeLength, CodePaddingChar) & "'"
                End If
                Dim rows As DataRow() = ds.Tables(distKey).Select(sel)
                ' Only the first match is used if the code occurs more than once.
                If rows.Length > 0 Then
                    'There is a row, return the DLL object with the values filled in.
                    toRet = GetDLLObjectFromString(rows(0).Item(STR_DllRecord).ToString)
                    Return toRet
                End If
            Catch ex As Exception
            End Try
            Return toRet
        End Function

        ''' <summary>
        ''' Same lookup as GetARecordAsDLL, but returns the row as a DataRowView; Nothing when not
        ''' found or on any error.
        ''' </summary>
        Public Overloads Shared Function GetARecordAsDataRow(ByVal dist As String, ByVal year As String, ByVal Code As String) As DataRowView
            Dim toRet As DataRowView = Nothing
            'Assume Once Again, No Record
            If String.IsNullOrEmpty(dist) Then
                Return toRet
            ElseIf IsNothing(Code) Then
                Return toRet
            End If

            Try
                'First, check to see if we have this year and district combo cached. If not just force it in now.
                Dim key As String = GetDistFYKey(dist, year)
                If _mySingleton._internalDS.Tables.Contains(key) = False Then
                    _mySingleton.GetRecordsFromDatabaseForDistrictYear(dist, year)
                End If
                'From this point on, we have the data in the cache
                'Simply look for the code that was passed in and return it if there is a row
                Dim filterBase As String
                ' The view wraps the cached table itself, not a copy, so the returned DataRowView
                ' points at a cached row and any edit made through it changes what every later
                ' caller sees.
                Dim view As New DataView(_mySingleton._internalDS.Tables(key))
                If CodePadRight = True Then
                    filterBase = "ComboCode = '" & Code.PadRight(CodeLength, CodePaddingChar) & "'"
                Else
                    filterBase = "ComboCode = '" & Code.PadLeft(CodeLength, CodePaddingChar) & "'"
                End If
                view.RowFilter = filterBase
                If view.Count > 0 Then
                    toRet = view.Item(0)
                    Return toRet
                End If
            Catch ex As Exception
                'If we make it here, just return a blank record.  Shouldn't happen, but we just need to 
                '   ignore the error and return something...
            End Try
            'If we make it here, we didn't find the data. ToRet is probably empty, return it
            Return toRet
        End Function
#End Region

#Region "Populating Combo Boxes"
        ''' <summary>
        ''' This will populate the combo box with the appropriate code and name masterfile values
        ''' </summary>
        ''' <param name="IncludeBlankLine">Determines whether a blank line will be included in the combo box. The value representing the blank line in the combo box will be a string of blank characters of the appropriate length of the masterfile.</param>
        ''' <param name="sortMode">Determines whether the masterfile records will be sorted by code or name.</param>
        ''' <param name="displayStyle">Determines whether the display sequence is code-name or name-code</param>
        ''' <param name="ctl">The Windows combobox to populate</param>
        Public Overloads Shared Sub PopulateComboBox(ByVal IncludeBlankLine As Boolean, ByVal sortMode As MasterfileSortMode, ByVal displayStyle As DisplayMode, ByRef ctl As GUI.Controls.TELTANORComboBox)
            ' Uses the logged-on district and year, with no no-code entry.
            PopulateComboBox(GetLogonDist(), GetLogonFY(), IncludeBlankLine, sortMode, displayStyle, ctl)
        End Sub

        ''' <summary>
        ''' This will populate the combo box with the appropriate code and name masterfile values.
        ''' </summary>
        ''' <param name="dist">The dist to populate the combo box values with.</param>
        ''' <param name="year">The year to populate the combo box values with.</param>
        ''' <param name="IncludeBlankLine">Determines whether a blank line will be included in the combo box. The value representing the blank line in the combo box will be a string of blank characters of the appropriate length of the masterfile.</param>
        ''' <param name="sortMode">Determines whether the masterfile records will be sorted by code or name.</param>
        ''' <param name="display">Determines whether the display sequence is code-name or name-code</param>
        ''' <param name="ctl">The Windows combobox to populate</param>
        Public Overloads Shared Sub PopulateComboBox(ByVal dist As String, ByVal year As String, ByVal IncludeBlankLine As Boolean, ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As GUI.Controls.TELTANORComboBox)
            ' Passes False for includeZeroCode.
            PopulateComboBox(dist, year, IncludeBlankLine, False, sortMode, display, ctl)
        End Sub

        ''' <summary>
        ''' Populates the list
        ''' </summary>
        ''' <param name="dist">District To Retrieve Code List For</param>
        ''' <param name="year">Year To Retrieve Code List For</param>
        ''' <param name="IncludeBlankLine">Includes A Blank Line If True</param>
        ''' <param name="includeZeroCode">If True, includes the No Code</param>
        ''' <param name="sortMode">Indiciates the sort order of codes and names</param>
        ''' <param name="display">Indicates how to display the labels on the screen</param>
        Public Overloads Shared Sub PopulateComboBox(ByVal dist As String, ByVal year As String, ByVal IncludeBlankLine As Boolean, ByVal includeZeroCode As Boolean, ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As GUI.Controls.TELTANORComboBox)
            'If dist\year aren't set, no action
            If Not String.IsNullOrEmpty(dist) Then
                ' An empty dist leaves the control untouched; any failure below also leaves it as
                ' it was.
                Try
                    'Ensure the data is cached.
                    Dim cacheKey As String = GetDistFYKey(dist, year)
                    ' Loaded on first use per district/year key; later calls reuse the cached
                    ' table.
                    If _mySingleton._internalDS.Tables.Contains(cacheKey) = False Then
                        _mySingleton.GetRecordsFromDatabaseForDistrictYear(dist, year)
                    End If

                    'If we get here, the table is cached.  Grab a copy of the table from the cache and add a blank record if asked
                    Dim retTable As New DataTable
                    ' Copy keeps the added rows out of the cache; a missing table throws here and
                    ' the outer Try leaves the control untouched.
                    retTable = _mySingleton._internalDS.Tables(cacheKey).Copy
                    Dim rowBlank As DataRow
                    If IncludeBlankLine = True Then
                        rowBlank = retTable.NewRow()
                        rowBlank.Item(STR_ComboCode) = New String(" "c, CodeLength)
                        rowBlank.Item(STR_ComboName) = ""
                        rowBlank.Item(STR_DisplayCodeFirst) = ""
                        rowBlank.Item(STR_DisplayNameFirst) = ""
                        retTable.Rows.Add(rowBlank)
                    End If

                    'Now we need to check for the zero code
                    If includeZeroCode = True Then
                        Dim strNoCode As String = (New String("0"c, CodeLength))
                        Dim filter As String = CodeSpec.CodeFieldName & " = '" & strNoCode & "'"
                        Dim rows As DataRow() = retTable.Select(filter)
                        If rows Is Nothing OrElse rows.Length <= 0 Then
                            'No record exists in the code table for this record, add it.
                            Dim zeroCodeRow As DataRow = retTable.NewRow()
                            zeroCodeRow.Item(STR_ComboCode) = strNoCode
                            zeroCodeRow.Item(STR_ComboName) = STR_NOCODE
                            zeroCodeRow.Item(STR_DisplayCodeFirst) = strNoCode & " - NO CODE"
                            zeroCodeRow.Item(STR_DisplayNameFirst) = "NO CODE - (" & strNoCode & ")"
                            retTable.Rows.Add(zeroCodeRow)
                        End If
                    End If

                    'Now we sort the thing
                    Try
                        Dim sortBy As String = ""
                        If sortMode = MasterfileSortMode.ByName Then
                            ' By name, the blank row's empty name sorts ahead of every named row.
                            sortBy = STR_ComboName
                        Else
                            sortBy = STR_ComboCode
                        End If
                        retTable.DefaultView.Sort = sortBy & " ASC"
                        ' Rebinding to the ToTable result fixes the sorted order in the rows
                        ' themselves.
                        retTable = retTable.DefaultView.ToTable
                    Catch exIgnore As Exception
                    End Try

                    'Now, determine what to re-select, if anything
                    Dim itmToSel As String = ""
                    Try
                        If Not IsNothing(ctl.SelectedValue) Then
                            itmToSel = ctl.SelectedValue.ToString
                        End If
                    Catch exIgnore As Exception
                    End Try

                    'Now we can populate the combo
                    Try
                        With ctl
                            .DataSource = retTable
                            If display = DisplayMode.CodeFirst Then
                                .DisplayMember = STR_DisplayCodeFirst
                            Else
                                .DisplayMember = STR_DisplayNameFirst
                            End If
                            .ValueMember = STR_ComboCode
                            .SelectedValue = itmToSel
                        End With
                    Catch exIgnore As Exception
                    End Try
                Catch exIgnoreAll As Exception
                End Try
            End If
        End Sub

        ''' <summary>
        ''' This will populate the combo box with the appropriate code and name masterfile values.
        ''' This function will determine the dist/year based on the values saved for the user in application settings
        ''' </summary>
        ''' <param name="IncludeBlankLine">Determines whether a blank line will be included in the combo box. The value representing the blank line in the combo box will be a string of blank characters of the appropriate length of the masterfile.</param>
        ''' <param name="sortMode">Determines whether the masterfile records will be sorted by code or name.</param>
        ''' <param name="display">Determines whether the display sequence is code-name or name-code</param>
        ''' <param name="ctl">The Windows combobox to populate</param>
        ''' <param name="customDescField">This would be the flag name of the file that holds the custom description of this school flag.
        ''' An example would be election districts.  We want 01- Paul Brown Stadium, Cincinnat, OH.  The customDescField field 
        ''' should hold Cincinnat in the example.</param>
        Public Overloads Shared Sub PopulateComboBoxCustomDesc(ByVal IncludeBlankLine As Boolean, ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As GUI.Controls.TELTANORComboBox, ByVal customDescField As String)
            ' Uses the logged-on district and year.
            PopulateComboBoxCustomDesc(GetLogonDist(), GetLogonFY(), IncludeBlankLine, sortMode, display, ctl, customDescField)
        End Sub

        ''' <summary>
        ''' This will populate the combo box with the appropriate code and name masterfile values.
        ''' </summary>
        ''' <param name="dist">The dist to populate the combo box values with.</param>
        ''' <param name="year">The year to populate the combo box values with.</param>
        ''' <param name="IncludeBlankLine">Determines whether a blank line will be included in the combo box. The value representing the blank line in the combo box will be a string of blank characters of the appropriate length of the masterfile.</param>
        ''' <param name="sortMode">Determines whether the masterfile records will be sorted by code or name.</param>
        ''' <param name="display">Determines whether the display sequence is code-name or name-code</param>
        ''' <param name="ctl">The Windows combobox to populate</param>
        ''' <param name="customDescField">This would be the flag name of the file that holds the custom description of this school flag.
        ''' An example would be election districts.  We want 01- Paul Brown Stadium, Cincinnat, OH.  The customDescField field 
        ''' should hold Cincinnat in the example.</param>
        Public Overloads Shared Sub PopulateComboBoxCustomDesc(ByVal dist As String, ByVal year As String, ByVal IncludeBlankLine As Boolean, ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As GUI.Controls.TELTANORComboBox, ByVal customDescField As String)
            ' Passes False for includeZeroCode.
            PopulateComboBoxCustomDesc(dist, year, IncludeBlankLine, False, sortMode, display, ctl, customDescField)
        End Sub

        ''' <summary>
        ''' Populates the list
        ''' </summary>
        ''' <param name="dist">District To Retrieve Code List For</param>
        ''' <param name="year">Year To Retrieve Code List For</param>
        ''' <param name="IncludeBlankLine">Includes A Blank Line If True</param>
        ''' <param name="includeZeroCode">If True, includes the No Code</param>
        ''' <param name="sortMode">Indiciates the sort order of codes and names</param>
        ''' <param name="display">Indicates how to display the labels on the screen</param>
        ''' <param name="customDescField">This would be the flag name of the file that holds the custom description of this school flag.
        ''' An example would be election districts.  We want 01- Paul Brown Stadium, Cincinnat, OH.  The customDescField field 
        ''' should hold Cincinnat in the example.</param>
        Public Overloads Shared Sub PopulateComboBoxCustomDesc(ByVal dist As String, ByVal year As String, ByVal IncludeBlankLine As Boolean, ByVal includeZeroCode As Boolean, ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As GUI.Controls.TELTANORComboBox, ByVal customDescField As String)
            ' An empty dist leaves the control untouched.
            If Not String.IsNullOrEmpty(dist) Then
                Try
                    Dim cacheKey As String = GetDistFYKey(dist, year)
                    If _mySingleton._internalDS.Tables.Contains(cacheKey) = False Then
                        _mySingleton.GetRecordsFromDatabaseForDistrictYear(dist, year)
                    End If

                    Dim retTable As New DataTable
                    ' Copy keeps the added rows and the expression column out of the cached table.
                    retTable = _mySingleton._internalDS.Tables(cacheKey).Copy
                    Dim rowBlank As DataRow = Nothing
                    If IncludeBlankLine = True Then
                        rowBlank = retTable.NewRow()
                        rowBlank.Item(STR_ComboCode) = New String(" "c, CodeLength)
                        rowBlank.Item(STR_ComboName) = ""
                        rowBlank.Item(STR_DisplayCodeFirst) = ""
                        rowBlank.Item(STR_DisplayNameFirst) = ""
                        retTable.Rows.Add(rowBlank)
                    End If

                    'Now we need to check for the zero code
                    Dim zeroCodeRow As DataRow = Nothing
                    If includeZeroCode = True Then
                        Dim strNoCode As String = (New String("0"c, CodeLength))
                        Dim filter As String = CodeSpec.CodeFieldName & " = '" & strNoCode & "'"
                        Dim rows As DataRow() = retTable.Select(filter)
                        If rows Is Nothing OrElse rows.Length <= 0 Then
                            'No record exists in the code table for this record, add it.
                            zeroCodeRow = retTable.NewRow()
                            zeroCodeRow.Item(STR_ComboCode) = strNoCode
                            zeroCodeRow.Item(STR_ComboName) = STR_NOCODE
                            zeroCodeRow.Item(STR_DisplayCodeFirst) = strNoCode & " - NO CODE"
                            zeroCodeRow.Item(STR_DisplayNameFirst) = "NO CODE - (" & strNoCode & ")"
                            retTable.Rows.Add(zeroCodeRow)
                        End If
                    End If

                    'Now, add a custom description for the column, it is easier that way...
                    Dim cust As New DataColumn(STR_ComboAbbr, GetType(String), customDescField)
                    With retTable
                        ' The expression column is evaluated per row from customDescField; an
                        ' invalid expression throws and the outer Try leaves the control as it
                        ' was.
                        .Columns.Add(cust)
                        For Each row As DataRow In .Rows
                            ' The blank and no-code rows keep their fixed display text; only
                            ' cached rows get the custom description.
                            If row IsNot rowBlank AndAlso row IsNot zeroCodeRow Then
                                Dim key As String
                                Dim abbr As String
                                key = TryCast(row.Item(STR_ComboCode), String)
                                abbr = TryCast(row.Item(STR_ComboAbbr), String)
                                ' Rows whose code is null, empty or all spaces keep their cached
                                ' display text.
                                If Not String.IsNullOrEmpty(Trim(key)) Then
                                    If CodePadRight = True Then
                                        If String.IsNullOrEmpty(abbr) Then
                                            'No Custom Desc
                                            row.Item(STR_DisplayCodeFirst) = key.PadRight(CodeLength, CodePaddingChar)
                                        Else
                                            row.Item(STR_DisplayCodeFirst) = key.PadRight(CodeLength, CodePaddingChar) & " - " & abbr
                                        End If
                                        ' Runs even when abbr is empty: with CodeLength 3 and
                                        ' padding '0', key "7" gives " (700)".
                                        row.Item(STR_DisplayNameFirst) = abbr & " (" & key.PadRight(CodeLength, CodePaddingChar) & ")"
                                    Else
                                        If String.IsNullOrEmpty(abbr) Then
                                            'No Custom Desc
                                            row.Item(STR_DisplayCodeFirst) = key.PadLeft(CodeLength, CodePaddingChar)
                                        Else
                                            row.Item(STR_DisplayCodeFirst) = key.PadLeft(CodeLength, CodePaddingChar) & " - " & abbr
                                        End If
                                        row.Item(STR_DisplayNameFirst) = abbr & " (" & key.PadLeft(CodeLength, CodePaddingChar) & ")"
                                    End If
                                End If
                            End If
                        Next
                    End With

                    'Now we sort the thing
                    Try
                        Dim sortBy As String = ""
                        If sortMode = MasterfileSortMode.ByName Then
                            ' By-name sorting uses the custom description column, not ComboName.
                            sortBy = STR_ComboAbbr
                        Else
                            sortBy = STR_ComboCode
                        End If
                        retTable.DefaultView.Sort = sortBy & " ASC"
                        ' Rebinding to the ToTable result fixes the sorted order in the rows
                        ' themselves.
                        retTable = retTable.DefaultView.ToTable
                    Catch exIgnore As Exception
                    End Try

                    'Now, determine what to re-select, if anything
                    Dim itmToSel As String = ""
                    Try
                        ' Read before rebinding, since assigning a new DataSource changes the
                        ' selection.
                        If Not IsNothing(ctl.SelectedValue) Then
                            itmToSel = ctl.SelectedValue.ToString
                        End If
                    Catch exIgnore As Exception
                    End Try

                    'Now we can populate the combo
                    Try
                        With ctl
                            .DataSource = retTable
                            If display = DisplayMode.CodeFirst Then
                                .DisplayMember = STR_DisplayCodeFirst
                            Else
                                .DisplayMember = STR_DisplayNameFirst
                            End If
                            .ValueMember = STR_ComboCode
                            ' Restores the earlier selection by code; "" when nothing was
                            ' selected.
                            .SelectedValue = itmToSel
                        End With
                    Catch exIgnore As Exception
                    End Try
                Catch exIgnoreAll As Exception
                End Try
            End If
        End Sub
#End Region

    End Class
End Class
