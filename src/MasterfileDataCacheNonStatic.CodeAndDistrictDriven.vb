#Region " Option Statements "
Option Strict On
Option Explicit On
#End Region

#Region " Imports "
Imports LorroZo.TELTANORNetDatabases
Imports LorroZo.TELTANORNetBase
Imports LorroZo.TELTANORNetBase.TELTANORGlobal


#End Region

Partial Public NotInheritable Class MasterfileDataCacheNonStatic

#Region " Private Classes "

#Region " Abstract Masterfile Classes "
#Region " Code Driven Masterfiles "
    Partial Public MustInherit Class CodeDrivenMasterfileBaseClass(Of K As {IMasterfileRetriever})
        Inherits MasterfileBaseClass(Of K)

#Region " Protected Methods "

        Protected Overrides Function GetRecordsFromDatabase() As DataTable
            'Gets the records from the datase
            Dim dtReturn As DataTable = Nothing
            Dim DLLType As Type
            Dim structureTable As DataTable = Nothing

            Try
                DLLType = GetType(K)

                Dim rDLLObject As IMasterfileRetriever
                ' K must have a public constructor taking a single String. Without one,
                ' CreateInstance throws, the Catch below swallows it, and Nothing is returned.
                rDLLObject = CType(Activator.CreateInstance(DLLType, New Object() {String.Empty}), IMasterfileRetriever)

                'Build the Masterfile Code Dataset with NO RECORDS
                Dim emptyKey As String = GetAllKey()
                structureTable = GetStructureAsDataTableExpanded(rDLLObject, emptyKey)
                ' The table is registered under the all key before any records are fetched. If the
                ' fetch below throws, the Catch takes it out again, so a later call loads again.
                _internalDS.Tables.Add(structureTable)

                Dim statusMsg As String = "Masterfile Data Cache Start Get: " + DLLType.Name
                LorroZo.TELTANORNetBase.TELTANORGlobal.AddStatus(LorroZo.TELTANORNetBase.TELTANORGlobal.EnumStatusLevelType.INFORMATION, statusMsg)

                sw = Stopwatch.StartNew

                dtReturn = Me.GetMasterFileRecords("", "", structureTable, "")

                sw.Stop()
                ' For example, 1234 elapsed milliseconds print as 00:00:01.2340000.
                statusMsg = "Masterfile Data Cache End Get: " + DLLType.Name + "*************************" + TimeSpan.FromMilliseconds(sw.ElapsedMilliseconds).ToString
                LorroZo.TELTANORNetBase.TELTANORGlobal.AddStatus(LorroZo.TELTANORNetBase.TELTANORGlobal.EnumStatusLevelType.INFORMATION, statusMsg)

            Catch ex As Exception
                If _internalDS.Tables.IndexOf(structureTable) >= 0 Then _internalDS.Tables.Remove(structureTable)
            End Try

            Return dtReturn

        End Function

#End Region

#Region " Public Methods "

        Public Overloads Sub PopulateComboBox(ByVal IncludeBlankLine As Boolean, _
                                ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, _
                                ByRef ctl As LorroZo.GUI.Controls.TELTANORComboBox)

            ' The zero code is left out by default.
            PopulateComboBox(IncludeBlankLine, False, sortMode, display, ctl)
        End Sub

        Public Overloads Sub PopulateComboBox(ByVal IncludeBlankLine As Boolean, _
                        ByVal includeZeroCode As Boolean, ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, _
                        ByRef ctl As LorroZo.GUI.Controls.TELTANORComboBox)
            'Fills a TELTANORComboBox (uses WinControls)

            Try
                'just return the one table
                Dim emptyKey As String = GetAllKey()
                'Make sure we have a table build
                If Not _internalDS.Tables.Contains(emptyKey) Then GetRecordsFromDatabase()

                'Clone the table so that we can modify it to add the Desired
                ' default display column and default an empty row to top if necessary
                Dim dtDisplay As New DataTable
                ' Copy gives a detached table, so the blank and zero rows added below never reach
                ' the cache.
                dtDisplay = _internalDS.Tables(emptyKey).Copy

                If IncludeBlankLine Then
                    'Add the blank line to the table
                    Dim dr As DataRow = dtDisplay.NewRow
                    ' The blank row holds CodeLength spaces, so it is still a CodeLength-wide
                    ' value under STR_ComboCode. With CodeLength 3 it is "   ". The row is added
                    ' last, and only the sort places it.
                    dr(STR_ComboCode) = New String(" "c, CodeLength)
                    dr(STR_ComboName) = ""
                    dr(STR_DisplayCodeFirst) = ""
                    dr(STR_DisplayNameFirst) = ""
                    dtDisplay.Rows.Add(dr)
                End If

                If includeZeroCode Then
                    ' With CodeLength 4 this is "0000", shown as "0000 - NO CODE" or "NO CODE -
                    ' (0000)".
                    Dim noCodeCode As String = New String("0"c, CodeLength) 'Code with the 0's. 
                    'var will be utilized a few times here...
                    Dim filterExp As String = CodeSpec.CodeFieldName & " = '" & noCodeCode & "'"
                    Dim drs() As DataRow = dtDisplay.Select(filterExp)
                    If drs IsNot Nothing AndAlso drs.Length > 0 Then
                        'Code with '0's is already in the mf; don't add the duplicate
                    Else
                        'code has not yet been added..add it
                        Dim dr As DataRow = dtDisplay.NewRow
                        dr(STR_ComboCode) = noCodeCode
                        dr(STR_ComboName) = STR_NOCODE
                        dr(STR_DisplayCodeFirst) = noCodeCode & " - NO CODE"
                        dr(STR_DisplayNameFirst) = "NO CODE" & " - " & "(" & noCodeCode & ")"
                        dtDisplay.Rows.Add(dr)
                    End If

                End If


                'SORT THE DATATABLE
                Try
                    Dim sortExp As String = ""
                    If sortMode = MasterfileSortMode.ByName Then
                        'sort by description
                        sortExp = STR_ComboName
                    Else
                        'default
                        sortExp = STR_ComboCode
                    End If
                    'DEFAULT CODE SORT
                    dtDisplay.DefaultView.Sort = sortExp & " " & "ASC"
                Catch ex As Exception

                End Try

                'preserve the selected value before setting the data source
                Dim selectedCmbValue As String = ""
                ' The current value is read before DataSource changes. Rebinding replaces the
                ' list, and the old selection would otherwise be lost.
                Try
                    If Not IsNothing(ctl.SelectedValue) Then
                        selectedCmbValue = ctl.SelectedValue.ToString
                    End If
                Catch ex As Exception
                End Try

                'Fill the combobox
                Try
                    With ctl
                        .DataSource = dtDisplay

                        If display = DisplayMode.CodeFirst Then
                            .DisplayMember = STR_DisplayCodeFirst
                        Else
                            .DisplayMember = STR_DisplayNameFirst
                        End If
                        ' SelectedValue is the padded code in STR_ComboCode, not the displayed
                        ' text.
                        .ValueMember = STR_ComboCode
                        ' The old value is reapplied after ValueMember is set, so a rebuild keeps
                        ' the user's choice when that code is still in the list.
                        .SelectedValue = selectedCmbValue
                    End With
                Catch ex As Exception

                End Try

            Catch ex As Exception

            End Try

        End Sub

        Public Overloads Sub PopulateComboBoxCustomDesc(ByVal IncludeBlankLine As Boolean, _
                                ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, _
                                ByRef ctl As LorroZo.GUI.Controls.TELTANORComboBox, ByVal customDescField As String)

            ' The zero code is left out by default.
            PopulateComboBoxCustomDesc(IncludeBlankLine, False, sortMode, display, ctl, customDescField)

        End Sub

        Public Overloads Sub PopulateComboBoxCustomDesc(ByVal includeBlankLine As Boolean, _
                        ByVal includeZeroCode As Boolean, _
                        ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, _
                        ByRef ctl As LorroZo.GUI.Controls.TELTANORComboBox, _
                        ByVal customDescField As String)

            Try
                'just return the one table
                Dim emptyKey As String = GetAllKey()
                'Make sure we have a table build
                If Not _internalDS.Tables.Contains(emptyKey) Then GetRecordsFromDatabase()

                'Clone the table so that we can modify it to add the Desired
                ' default display column and default an empty row to top if necessary
                Dim dtDisplay As New DataTable
                dtDisplay = _internalDS.Tables(emptyKey).Copy

                If includeBlankLine Then
                    'Add the blank line to the table
                    Dim dr1 As DataRow = dtDisplay.NewRow
                    dr1(STR_ComboCode) = New String(" "c, CodeLength)
                    dr1(STR_ComboName) = ""
                    dr1(STR_DisplayCodeFirst) = ""
                    dr1(STR_DisplayNameFirst) = ""
                    dtDisplay.Rows.Add(dr1)
                End If

                If includeZeroCode Then
                    Dim noCodeCode As String = New String("0"c, CodeLength) 'Code with the 0's. 
                    'var will be utilized a few times here...
                    Dim filterExp As String = CodeSpec.CodeFieldName & " = '" & noCodeCode & "'"
                    Dim drs() As DataRow = dtDisplay.Select(filterExp)
                    If drs IsNot Nothing AndAlso drs.Length > 0 Then
                        'Code with '0's is already in the mf; don't add the duplicate
                    Else
                        'code has not yet been added..add it
                        Dim dr As DataRow = dtDisplay.NewRow
                        dr(STR_ComboCode) = noCodeCode
                        dr(STR_ComboName) = STR_NOCODE
                        dr(STR_DisplayCodeFirst) = noCodeCode & " - NO CODE"
                        dr(STR_DisplayNameFirst) = "NO CODE" & " - " & "(" & noCodeCode & ")"
                        dtDisplay.Rows.Add(dr)
                    End If

                End If

                'Add the Custom Display Column to the Table.
                Dim custDescCol As New DataColumn(STR_ComboAbbr, GetType(String), customDescField)

                With dtDisplay
                    .Columns.Add(custDescCol)

                    Dim dr As DataRow
                    For Each dr In .Rows
                        Dim dCode As String = TryCast(dr(STR_ComboCode), String)
                        Dim customDesc As String = TryCast(dr(STR_ComboAbbr), String)
                        ' The blank row's code is all spaces, so Trim leaves it empty and it keeps
                        ' its empty display text. The zero-code row has a non-blank code, so its
                        ' "NO CODE" text is replaced here by the custom description.
                        If Not String.IsNullOrEmpty(Trim(dCode)) Then
                            'we have a code
                            'Assign the Custom Description
                            If CodePadRight Then
                                If String.IsNullOrEmpty(customDesc) Then
                                    dr(STR_DisplayCodeFirst) = dCode.PadRight(CodeLength, CodePaddingChar)
                                Else
                                    dr(STR_DisplayCodeFirst) = dCode.PadRight(CodeLength, CodePaddingChar) & " " & "-" & " " & customDesc
                                End If
                                dr(STR_DisplayNameFirst) = customDesc & " " & "(" & dCode.PadRight(CodeLength, CodePaddingChar) & ")"
                            Else
                                If String.IsNullOrEmpty(customDesc) Then
                                    dr(STR_DisplayCodeFirst) = dCode.PadLeft(CodeLength, CodePaddingChar)
                                Else
                                    dr(STR_DisplayCodeFirst) = dCode.PadLeft(CodeLength, CodePaddingChar) & " " & "-" & " " & customDesc
                                End If
                                dr(STR_DisplayNameFirst) = customDesc & " " & "(" & dCode.PadLeft(CodeLength, CodePaddingChar) & ")"
                            End If
                        End If
                    Next
                    'next dr
                End With

                'SORT THE DATATABLE
                Try
                    Dim sortExp As String = ""
                    If sortMode = MasterfileSortMode.ByName Then
                        'sort by description
                        sortExp = STR_ComboAbbr
                    Else
                        'default
                        sortExp = STR_ComboCode
                    End If
                    'DEFAULT CODE SORT
                    dtDisplay.DefaultView.Sort = sortExp & " " & "ASC"
                Catch ex As Exception

                End Try

                'preserve the selected value before setting the data source
                Dim selectedCmbValue As String = ""
                Try
                    If Not IsNothing(ctl.SelectedValue) Then
                        selectedCmbValue = ctl.SelectedValue.ToString
                    End If
                Catch ex As Exception
                End Try

                'Fill the combobox
                Try
                    With ctl
                        .DataSource = dtDisplay

                        If display = DisplayMode.CodeFirst Then
                            .DisplayMember = STR_DisplayCodeFirst
                        Else
                            .DisplayMember = STR_DisplayNameFirst
                        End If
                        .ValueMember = STR_ComboCode
                        .SelectedValue = selectedCmbValue
                    End With
                Catch ex As Exception

                End Try

            Catch ex As Exception

            End Try

        End Sub

#End Region

#Region " Public Properties "

        ''' <summary>
        ''' This marks the masterfile as keyed by code only, not by district.
        ''' </summary>
        Public Overrides ReadOnly Property TypeOfMasterfile() As LorroZo.WCFServices.Services.MasterfileDataCacheNonStatic.MasterfileType
            Get
                Return MasterfileType.CodeDriven
            End Get
        End Property

#End Region

    End Class
#End Region
#Region " District Driven Masterfiles "
    Partial Public MustInherit Class DistrictDrivenMasterfileBaseClass(Of K As {IMasterfileRetriever})
        Inherits MasterfileBaseClass(Of K)

#Region " Shared Constructors "
        ''' <summary>
        ''' Shared in a generic class means one flag per closed type K, shared by every instance for
        ''' that K. When it is True, GetRecordsFromDatabaseForDistrict files its result under the
        ''' all key instead of a district key.
        ''' </summary>
        Private Shared GettingAllMasterfiles As Boolean = False
#End Region

#Region " Constructors "

        Protected Sub New()
            MyBase.New()
        End Sub

#End Region

#Region " Public Methods "

        Public Function GetAllForDistrict() As DataTable
            Return GetAllForDistrict(MasterfileSortMode.ByCode)
        End Function

        Public Function GetAllForDistrict(ByVal sortMode As MasterfileSortMode) As DataTable
            ' The logon district is used when none is given, and the sort defaults to code.
            Return GetAllForDistrict(GetLogonDist(), sortMode)
        End Function

        Public Function GetAllForDistrict(ByVal dist As String) As DataTable
            Return GetAllForDistrict(dist, MasterfileSortMode.ByCode)
        End Function

        Public Function GetAllForDistrict(ByVal dist As String, ByVal sortMode As MasterfileSortMode) As DataTable
            'Returns all records for the specified district
            Dim dtReturn As DataTable = Nothing

            'Do we have a valid district ?
            If String.IsNullOrEmpty(dist) Then Return dtReturn

            Try
                'does the datatable exist?
                Dim distKey As String = GetDistKey(dist)
                If Not _internalDS.Tables.Contains(distKey) Then GetRecordsFromDatabaseForDistrict(dist)

                ' A copy is returned, so callers can change it without touching the cache.
                dtReturn = _internalDS.Tables(distKey).Copy()

                'SORT THE DATATABLE
                Try
                    Dim sortExp As String = ""
                    If sortMode = MasterfileSortMode.ByName Then
                        'sort by description
                        sortExp = STR_ComboName
                    Else
                        'default
                        sortExp = STR_ComboCode
                    End If
                    'DEFAULT CODE SORT
                    dtReturn.DefaultView.Sort = sortExp & " " & "ASC"
                    ' Setting DefaultView.Sort does not reorder Rows. ToTable builds a new table
                    ' in sorted order, so callers iterating Rows see the sort.
                    dtReturn = dtReturn.DefaultView.ToTable
                Catch ex As Exception

                End Try

            Catch ex As Exception

            End Try

            Return dtReturn

        End Function

        Public Function GetAll() As DataTable
            Return GetAll(MasterfileSortMode.ByCode)
        End Function

        Public Function GetAll(ByVal sortMode As MasterfileSortMode) As DataTable
            Dim dtReturn As DataTable = Nothing

            Try
                Dim emptyKey As String = GetAllKey()
                If Not _internalDS.Tables.Contains(emptyKey) Then
                    'the table doesn't exist; try reading the data

                    Try
                        GettingAllMasterfiles = True
                        ' An empty district is passed with the flag set, so the load is filed
                        ' under the all key. Later district loads can then be cut from it.
                        GetRecordsFromDatabaseForDistrict("")
                    Catch ex As Exception
                    Finally
                        ' The flag is reset in Finally so a failed load cannot leave later
                        ' district loads filed under the all key.
                        GettingAllMasterfiles = False
                    End Try


                End If
                ' If loading failed and no table exists under the key, the indexer returns
                ' Nothing. Copy then throws, and the method returns Nothing.
                dtReturn = _internalDS.Tables(emptyKey).Copy

                'SORT THE DATATABLE
                Try
                    Dim sortExp As String = ""
                    If sortMode = MasterfileSortMode.ByName Then
                        'sort by description
                        sortExp = STR_ComboName
                    Else
                        'default
                        sortExp = STR_ComboCode
                    End If
                    'DEFAULT CODE SORT
                    dtReturn.DefaultView.Sort = sortExp & " " & "ASC"
                    dtReturn = dtReturn.DefaultView.ToTable
                Catch ex As Exception

                End Try

            Catch ex As Exception

            End Try

            Return dtReturn

        End Function

        Public Function GetARecordAsDLL(ByVal dist As String, ByVal Code As String) As K
            'Returns an individual DLL for a specific code value

            'Create the DLL object
            Dim dllReturn As K = Nothing

            'Do we have a valid district ?
            If String.IsNullOrEmpty(dist) Then Return dllReturn
            'Do we have a valid code value ?
            If IsNothing(Code) Then Return dllReturn


            Try
                Dim distKey As String = GetDistKey(dist)
                Dim ds As DataSet = _internalDS

                'Check that we have the records for this district in the DS
                If Not ds.Tables.Contains(distKey) Then
                    'the records don't exist for this district; get the rows
                    GetRecordsFromDatabaseForDistrict(dist)
                End If

                'Is there a row matching the DLL value requested ?
                Dim filterExp As String = ""
                If CodeSpecInt.CodePadRight Then
                    ' For example, with CodeLength 3, pad char "0" and left padding, "7" becomes
                    ' "007". A code longer than CodeLength is not cut and simply fails to match.
                    filterExp = "ComboCode = '" & Code.PadRight(CodeLength, CodePaddingChar) & "'"
                Else
                    filterExp = "ComboCode = '" & Code.PadLeft(CodeLength, CodePaddingChar) & "'"
                End If

                Dim drs() As DataRow = ds.Tables(distKey).Select(filterExp)
                ' Only the first matching row is used.
                If drs.Length > 0 Then
                    'a matching DLL is found; Load and return
                    dllReturn = GetDLLObjectFromString(drs(0)(STR_DllRecord).ToString)
                    Return dllReturn
                End If

            Catch ex As Exception

            End Try

            'no matching DLL is found; return nothing
            Return dllReturn

        End Function

        Public Function GetARecordAsDataRow(ByVal dist As String, ByVal Code As String) As DataRowView
            'Returns an individual row for a specific code value
            Dim drReturn As DataRowView = Nothing

            'Do we have a valid district ?
            If String.IsNullOrEmpty(dist) Then Return drReturn
            'Do we have a valid District Code ?
            If IsNothing(Code) Then Return drReturn

            Try
                Dim distKey As String = GetDistKey(dist)

                'Check that we have the records for this district in the DS
                If Not _internalDS.Tables.Contains(distKey) Then
                    'the records don't exist for this district; get the rows
                    GetRecordsFromDatabaseForDistrict(dist)
                End If

                'Is there a row matching the DLL value requested ?
                'Create a view
                Dim view As New DataView(_internalDS.Tables(distKey))

                If CodePadRight Then
                    view.RowFilter = "ComboCode = '" & Code.PadRight(CodeLength, CodePaddingChar) & "'"
                Else
                    view.RowFilter = "ComboCode = '" & Code.PadLeft(CodeLength, CodePaddingChar) & "'"
                End If

                If view.Count > 0 Then
                    'a matching code has been found
                    drReturn = view.Item(0)
                    Return drReturn
                End If

            Catch ex As Exception

            End Try

            'No Matching code was found in Masterfile; return nothing
            Return drReturn
        End Function


#End Region

#Region " Protected Methods "

        ''' <summary>
        ''' The default load is for the logon district.
        ''' </summary>
        Protected Overrides Function GetRecordsFromDatabase() As DataTable

            'Gets the records from the datase
            Return GetRecordsFromDatabaseForDistrict(MasterfileDataCache.GetLogonDist)
        End Function

        Protected Function GetRecordsFromDatabaseForDistrict(ByVal dist As String) As DataTable
            'Gets the records from the datase
            Dim dtReturn As DataTable = Nothing

            Try
                ' When the all-records table is already cached, the district table is cut from it
                ' and the database is not queried. A district with no matching rows still gets an
                ' empty table, and later calls will not query the database for it.
                If _internalDS.Tables.Contains(GetAllKey()) Then
                    'We have all the records; simply get the records for this district by copying from ALL-MF
                    ' This reduces the number of database queries

                    Dim dtAdd As New DataTable
                    dtAdd = _internalDS.Tables(GetAllKey()).Copy
                    ' Copy then Clear keeps the full column schema, including the expanded
                    ' columns, but drops every row, so ImportRow below lands on identical columns.
                    dtAdd.Clear()
                    ' The name must be set before Tables.Add. The Contains(GetDistKey(dist))
                    ' checks in the lookup methods find the table by this name.
                    dtAdd.TableName = GetDistKey(dist)

                    Dim filterExp As String = CodeSpec.DistFieldName & " = '" & dist & "'"
                    Dim drs() As DataRow = _internalDS.Tables(GetAllKey()).Select(filterExp)

                    For Each dr As DataRow In drs
                        Try
                            ' A row that fails to import is left out on its own, and the rest of
                            ' the district is still cached.
                            dtAdd.ImportRow(dr)
                        Catch ex As Exception

                        End Try
                    Next
                    _internalDS.Tables.Add(dtAdd)
                    Return dtAdd
                End If
            Catch ex As Exception

            End Try

            'We don't have the ALL Records; call the DLL to get the records
            Dim structureTable As DataTable = Nothing
            Try
                Dim DLLType As Type

                DLLType = GetType(K)

                Dim rDLLObject As IMasterfileRetriever
                rDLLObject = CType(Activator.CreateInstance(DLLType, New Object() {String.Empty}), IMasterfileRetriever)

                'Build the Masterfile Code Dataset with NO RECORDS
                Dim distKey As String = GetDistKey(dist)
                ' The flag is set only while GetAll loads, and it sends this load to the all key.
                If GettingAllMasterfiles = True Then
                    'we are getting the all code list; use the empty key
                    distKey = GetAllKey()
                End If
                structureTable = GetStructureAsDataTableExpanded(rDLLObject, distKey)
                _internalDS.Tables.Add(structureTable)


                Dim statusMsg As String = "Masterfile Data Cache Start Get: " + DLLType.Name + " for district: " + dist
                LorroZo.TELTANORNetBase.TELTANORGlobal.AddStatus(LorroZo.TELTANORNetBase.TELTANORGlobal.EnumStatusLevelType.INFORMATION, statusMsg)

                sw = Stopwatch.StartNew

                ' Records are requested for the given district, with an empty district while
                ' GetAll loads.
                dtReturn = Me.GetMasterFileRecords(dist, "", structureTable, "")

                sw.Stop()
                statusMsg = "Masterfile Data Cache End Get: " + DLLType.Name + "*************************" + TimeSpan.FromMilliseconds(sw.ElapsedMilliseconds).ToString
                LorroZo.TELTANORNetBase.TELTANORGlobal.AddStatus(LorroZo.TELTANORNetBase.TELTANORGlobal.EnumStatusLevelType.INFORMATION, statusMsg)

            Catch ex As Exception
                ' A failed fetch takes its empty table out again, so a later call asks the server again.
                If _internalDS.Tables.IndexOf(structureTable) >= 0 Then _internalDS.Tables.Remove(structureTable)
            End Try

            Return dtReturn

        End Function

#End Region

#Region " Public Methods "

        Public Overloads Sub PopulateComboBox(ByVal IncludeBlankLine As Boolean, _
                        ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, _
                        ByRef ctl As LorroZo.GUI.Controls.TELTANORComboBox)

            ' The logon district is used when none is given.
            PopulateComboBox(GetLogonDist(), IncludeBlankLine, sortMode, display, ctl)

        End Sub


        Public Overloads Sub PopulateComboBox(ByVal dist As String, ByVal IncludeBlankLine As Boolean, _
                        ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, _
                        ByRef ctl As LorroZo.GUI.Controls.TELTANORComboBox)
            'Fills a TELTANORComboBox (uses WinControls)

            PopulateComboBox(dist, IncludeBlankLine, False, sortMode, display, ctl)

        End Sub

        Public Overloads Sub PopulateComboBox(ByVal dist As String, _
                        ByVal IncludeBlankLine As Boolean, ByVal includeZeroCode As Boolean, _
                        ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, _
                        ByRef ctl As LorroZo.GUI.Controls.TELTANORComboBox)
            'Fills a TELTANORComboBox (uses WinControls)

            'Do we have a valid district ?
            If String.IsNullOrEmpty(dist) Then Exit Sub

            Try
                'just return the one table
                Dim distKey As String = GetDistKey(dist)
                'Make sure we have a table build
                If Not _internalDS.Tables.Contains(distKey) Then GetRecordsFromDatabaseForDistrict(dist)

                'Clone the table so that we can modify it to add the Desired
                ' default display column and default an empty row to top if necessary
                Dim dtDisplay As New DataTable
                dtDisplay = _internalDS.Tables(distKey).Copy

                If IncludeBlankLine Then
                    'Add the blank line to the table
                    Dim dr As DataRow = dtDisplay.NewRow
                    dr(STR_ComboCode) = New String(" "c, CodeLength)
                    dr(STR_ComboName) = ""
                    dr(STR_DisplayCodeFirst) = ""
                    dr(STR_DisplayNameFirst) = ""
                    dtDisplay.Rows.Add(dr)
                End If


                If includeZeroCode Then
                    Dim noCodeCode As String = New String("0"c, CodeLength) 'Code with the 0's. 
                    'var will be utilized a few times here...
                    Dim filterExp As String = CodeSpec.CodeFieldName & " = '" & noCodeCode & "'"
                    Dim drs() As DataRow = dtDisplay.Select(filterExp)
                    If drs IsNot Nothing AndAlso drs.Length > 0 Then
                        'Code with '0's is already in the mf; don't add the duplicate
                    Else
                        'code has not yet been added..add it
                        Dim dr As DataRow = dtDisplay.NewRow
                        dr(STR_ComboCode) = noCodeCode
                        dr(STR_ComboName) = STR_NOCODE
                        dr(STR_DisplayCodeFirst) = noCodeCode & " - NO CODE"
                        dr(STR_DisplayNameFirst) = "NO CODE" & " - " & "(" & noCodeCode & ")"
                        dtDisplay.Rows.Add(dr)
                    End If

                End If

                'SORT THE DATATABLE
                Try
                    Dim sortExp As String = ""
                    If sortMode = MasterfileSortMode.ByName Then
                        'sort by description
                        sortExp = STR_ComboName
                    Else
                        'default
                        sortExp = STR_ComboCode
                    End If
                    'DEFAULT CODE SORT
                    dtDisplay.DefaultView.Sort = sortExp & " " & "ASC"
                    ' The combo is bound to the sorted new table, not the copy's view.
                    dtDisplay = dtDisplay.DefaultView.ToTable
                Catch ex As Exception

                End Try

                'preserve the selected value before setting the data source
                Dim selectedCmbValue As String = ""
                Try
                    If Not IsNothing(ctl.SelectedValue) Then
                        selectedCmbValue = ctl.SelectedValue.ToString
                    End If
                Catch ex As Exception
                End Try

                'Fill the combobox
                Try
                    With ctl
                        .DataSource = dtDisplay

                        If display = DisplayMode.CodeFirst Then
                            .DisplayMember = STR_DisplayCodeFirst
                        Else
                            .DisplayMember = STR_DisplayNameFirst
                        End If
                        .ValueMember = STR_ComboCode
                        .SelectedValue = selectedCmbValue
                    End With
                Catch ex As Exception

                End Try

            Catch ex As Exception

            End Try

        End Sub

        Public Overloads Sub PopulateComboBoxCustomDesc(ByVal IncludeBlankLine As Boolean, _
                        ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, _
                        ByRef ctl As LorroZo.GUI.Controls.TELTANORComboBox, _
                        ByVal customDescField As String)

            ' The logon district is used when none is given.
            PopulateComboBoxCustomDesc(GetLogonDist(), IncludeBlankLine, sortMode, display, ctl, customDescField)
        End Sub

        Public Overloads Sub PopulateComboBoxCustomDesc(ByVal dist As String, ByVal IncludeBlankLine As Boolean, _
                        ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, _
                        ByRef ctl As LorroZo.GUI.Controls.TELTANORComboBox, _
                        ByVal customDescField As String)

            ' False is passed for the zero-code option.
            PopulateComboBoxCustomDesc(dist, IncludeBlankLine, False, sortMode, display, ctl, customDescField)

        End Sub

#End Region

    End Class
#End Region
#End Region

#End Region

End Class
