Imports System.Runtime.InteropServices
Imports LorroZo.TELTANORNetBase
Imports LorroZo.TELTANORNetShared
Imports LorroZo.QSSNETDatabases
Imports LorroZo.TELTANORNetSocket
Imports LorroZo.GUI.Controls

Partial Public NotInheritable Class MasterfileDataCache


#Region "District Year Driven Masterfiles"
    Partial Public MustInherit Class DistrictYearDrivenMasterfileBaseClass(Of T As {New, DistrictYearDrivenMasterfileBaseClass(Of T, K)}, K As {IMasterfileRetriever})
        Inherits MasterfileBaseClass(Of T, K)

#Region "Clear Cache"
        Public Overloads Shared Sub ClearMasterfiles(ByVal dist As String, ByVal year As String)
            ' Does nothing unless both dist and year are set.
            If Not String.IsNullOrEmpty(dist) AndAlso Not String.IsNullOrEmpty(year) Then  'Ok Does not do anything if dist and year are not set
                Dim key As String = GetDistFYKey(dist, year)
                ' The check is needed because removing a table name that is not in the collection
                ' throws. Only this district/year table is dropped; the all-records table stays.
                If _mySingleton._internalDS.Tables.Contains(key) Then
                    _mySingleton._internalDS.Tables.Remove(key)
                End If
            End If
        End Sub
#End Region

#Region "Overridable GetAll"
        ''' <summary>
        ''' Loads the records for the district and year into the cache, based on the implementation of IMasterfileRetriever
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Sub PreloadRecords()
            PreloadRecords(GetLogonDist(), GetLogonFY())
        End Sub
        Public Shared Sub PreloadRecords(ByVal dist As String, ByVal year As String)
            ' Only dist is checked here; year is used in the key as given. Errors are ignored.
            If Not String.IsNullOrEmpty(dist) Then  'Ok Does not do anything if dist is not set
                Try
                    'Preload only loads particular year
                    Dim key As String = GetDistFYKey(dist, year)

                    ' Tables already cached are not reloaded. To refresh one, call
                    ' ClearMasterfiles first.
                    If Not _mySingleton._internalDS.Tables.Contains(key) Then
                        _mySingleton.GetRecordsFromDatabaseForDistrictYear(dist, year)
                    End If
                Catch ex As System.Exception
                End Try
            End If
        End Sub

        ''' <summary>
        ''' The base fetch is routed to the logon district and year.
        ''' </summary>
        Protected Overrides Function GetRecordsFromDatabase() As DataTable
            Return GetRecordsFromDatabaseForDistrictYear(GetLogonDist, GetLogonFY)
        End Function

        ''' <summary>
        ''' Gets Records of the current masterfile type from the underlying database.
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overridable Overloads Function GetRecordsFromDatabaseForDistrictYear(ByVal dist As String, ByVal year As String) As DataTable
            Try
                ' Same as the year-driven version: if the all-records table is cached, build the
                ' district/year table from it instead of reading the database.
                If _internalDS.Tables.Contains(GetAllKey) Then
                    Dim t As New DataTable
                    t = _mySingleton._internalDS.Tables(GetAllKey).Copy
                    t.Clear()
                    t.TableName = GetDistFYKey(dist, year)
                    Dim filter As String = CodeSpec.DistFieldName & " = '" & dist & "' AND " & CodeSpec.YearFieldName & " = '" & year & "'"
                    For Each row As DataRow In _mySingleton._internalDS.Tables(GetAllKey).Select(filter)
                        Try
                            ' Rows that fail to import are dropped without notice.
                            t.ImportRow(row)
                        Catch ex As System.Exception

                        End Try
                    Next
                    _internalDS.Tables.Add(t)

                    Return t
                End If
            Catch ex As System.Exception
            End Try

            Dim dt As DataTable = Nothing
            Try


                Dim kType As Type = GetType(K)
                ' K must have a public constructor taking a single String, or this throws. The
                ' catch then returns Nothing and caches nothing.
                Dim ymf As IMasterfileRetriever = CType(Activator.CreateInstance(kType, String.Empty), IMasterfileRetriever)

                ''''''Adds a Data Structure that is used as a baseline for MasterFileDT data.
                Dim key As String = GetDistFYKey(dist, year)
                ' When set, the fetched rows are stored under the all-records key instead of this
                ' district/year key.
                If GettingAllMasterfiles Then
                    key = GetAllKey()
                End If
                ' This empty structure table goes into the cache before any rows are fetched. If
                ' the fetch below fails, the table is taken out again, so a later call queries
                ' again.
                Dim MasterFileDT As DataTable = GetStructureAsDataTableExpanded(ymf, key)
                _internalDS.Tables.Add(MasterFileDT)
                Dim SB As String
                SB = "Masterfile Data Cache Start Get: " & kType.Name & " for district: " & dist & " year: " & year
                TELTANORGlobal.AddStatus(LogLevel.Info, SB)
                sw = Stopwatch.StartNew
                '''''Gets the actual Masterfile data and adds it into the Masterfile data structure 
                dt = GetMasterFileRecords(dist, year, MasterFileDT, "")
                If dt Is Nothing Then _internalDS.Tables.Remove(MasterFileDT)
                sw.Stop()
                ' The elapsed time is shown as a TimeSpan string, e.g. 1500 ms becomes
                ' "00:00:01.5000000".
                SB = "Masterfile Data Cache End Get: " & kType.Name & "*************************" & TimeSpan.FromMilliseconds(sw.ElapsedMilliseconds).ToString
                TELTANORGlobal.AddStatus(LogLevel.Info, SB)
            Catch ex As System.Exception
            End Try

            Return dt
        End Function

#End Region

        Public Overrides ReadOnly Property TypeOfMasterfile() As MasterfileType
            Get
                Return MasterfileType.DistrictYearDriven
            End Get
        End Property

    End Class
#End Region

#Region "Year Driven Masterfiles"

    ''' <summary>
    '''    Implementation of YearDriven Masterfile 
    ''' </summary>
    ''' <typeparam name="T">Pass in the class type of the inheriting class so that it can be instanciated.</typeparam>
    ''' <typeparam name="K">Pass in the Class that Implements IMasterfileRetriever to be used with with this object.  See other masterfiles for examples</typeparam>
    ''' <remarks></remarks>
    Partial Public MustInherit Class YearDrivenMasterfileBaseClass(Of T As {New, YearDrivenMasterfileBaseClass(Of T, K)}, K As {IMasterfileRetriever})
        Inherits MasterfileBaseClass(Of T, K)

        ''' <summary>
        ''' Shared in a generic class, so each closed T/K type has its own flag. GetAll sets it only
        ''' around its fetch, so GetRecordsFromDatabaseForYear stores the result under the
        ''' all-records key instead of a year key.
        ''' </summary>
        Private Shared GettingAllMasterfiles As Boolean = False

        Protected Sub New()
        End Sub

#Region "Overridable GetAll"
        ''' <summary>
        ''' Returns all objects for the logon year accessible as a DataTable based on the implementation of IMasterfileRetriever
        ''' </summary>
        ''' <returns>DataTable where all rows are populated by objects of type K</returns>
        ''' <remarks></remarks>
        Public Overloads Shared Function GetAllForYear(ByVal sortMode As MasterfileSortMode) As DataTable
            Return GetAllForYear(GetLogonFY, sortMode)
        End Function
        ''' <summary>
        '''  Sets the year and calls GetAll
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overloads Shared Function GetAllForYear() As DataTable
            Return GetAllForYear(GetLogonFY, MasterfileSortMode.ByCode)
        End Function
        ''' <summary>
        ''' Sets the year and calls GetAll
        ''' </summary>
        ''' <param name="year"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overloads Shared Function GetAllForYear(ByVal year As String) As DataTable
            Return GetAllForYear(year, MasterfileSortMode.ByCode)
        End Function

        ''' <summary>
        '''    Returns all objects accessible as a DataTable based on the implementation of IMasterfileRetriever
        ''' </summary>
        ''' <returns>DataTable where all rows are populated by objects of type K</returns>
        ''' <remarks></remarks>
        Public Overloads Shared Function GetAllForYear(ByVal year As String, ByVal sortMode As MasterfileSortMode) As DataTable
            Dim result As DataTable = Nothing
            ' An empty year gives Nothing, not an empty table.
            If String.IsNullOrEmpty(year) Then
                'Dont do anything, there is no logon year
                Return result
            Else
                Try
                    Dim key As String = GetYearKey(year)

                    If Not _mySingleton._internalDS.Tables.Contains(key) Then
                        _mySingleton.GetRecordsFromDatabaseForYear(year)
                    End If
                    ' Copy so that sorting or changes by the caller never reach the cached table.
                    ' If loading failed and no table exists, this throws, and Nothing is returned.
                    result = _mySingleton._internalDS.Tables(key).Copy

                    Try
                        Dim SF As String = ""
                        If sortMode = MasterfileSortMode.ByName Then
                            SF = STR_ComboName
                        Else
                            SF = STR_ComboCode
                        End If
                        result.DefaultView.Sort = SF & " ASC"
                        ' ToTable fixes the sorted order in a new table. If the sort fails, the
                        ' unsorted copy is returned.
                        result = result.DefaultView.ToTable
                    Catch ex As System.Exception
                    End Try
                Catch ex As System.Exception
                End Try
                Return result
            End If
        End Function
        Public Shared Function GetAll() As DataTable
            Return GetAll(MasterfileSortMode.ByCode)
        End Function

        Public Shared Function GetAll(ByVal sortMode As MasterfileSortMode) As DataTable
            Dim result As DataTable = Nothing
            Try
                Dim key As String = GetAllKey()
                ' The all-records table is loaded once and then reused for every later call and
                ' every year table built from it.
                If Not _mySingleton._internalDS.Tables.Contains(key) Then
                    Try
                        GettingAllMasterfiles = True
                        ' The year is passed as empty. The flag set above decides that the result
                        ' is stored under the all-records key.
                        _mySingleton.GetRecordsFromDatabaseForYear(String.Empty)
                    Catch ex As System.Exception
                    Finally
                        ' Reset in Finally so a failed fetch cannot leave the flag set. Otherwise
                        ' later year loads would be stored under the all-records key.
                        GettingAllMasterfiles = False
                    End Try
                End If
                ' If the load above failed, no table exists under the key. The exception is caught
                ' and Nothing is returned.
                result = _mySingleton._internalDS.Tables(key).Copy

                Try
                    Dim SF As String = ""
                    If sortMode = MasterfileSortMode.ByName Then
                        SF = STR_ComboName
                    Else
                        SF = STR_ComboCode
                    End If
                    result.DefaultView.Sort = SF & " ASC"
                    result = result.DefaultView.ToTable
                Catch ex As System.Exception
                End Try
            Catch ex As System.Exception
            End Try
            Return result
        End Function


        ''' <summary>
        ''' Returns Nothing for an empty year, a Nothing code, no match or any error. An empty code
        ''' is padded to all pad chars.
        ''' </summary>
        Public Overloads Shared Function GetARecordAsDLL(ByVal year As String, ByVal Code As String) As K
            Dim RecAsK As K = Nothing
            If String.IsNullOrEmpty(year) Then
                Return RecAsK
            ElseIf IsNothing(Code) Then
                Return RecAsK
            Else
                Try
                    'first we have to get the Year Sorted Table
                    Dim key As String = GetYearKey(year)
                    Dim ds As DataSet = _mySingleton._internalDS

                    If Not ds.Tables.Contains(key) Then
                        _mySingleton.GetRecordsFromDatabaseForYear(year)
                    End If

                    'Now we have the table we need to get the row out that corresponds to the code
                    Dim SF As String = ""
                    ' The code is padded to match the stored ComboCode, e.g. with CodeLength 4 and
                    ' pad char "0" on the left, "7" becomes "0007". Padding never truncates, so a
                    ' longer code is left as is and will not match.
                    If _mySingleton.CodeSpecInt.CodePadRight Then
                        SF = "ComboCode = '" & Code.PadRight(CodeLength, CodePaddingChar) & "'"
                    Else
                        SF = "ComboCode = '" & Code.PadLeft(CodeLength, CodePaddingChar) & "'"
                    End If

                    ' If several rows share the code, only the first is used.
                    Dim DRS() As DataRow = ds.Tables(key).Select(SF)
                    If DRS.Length > 0 Then
                        ' The record is kept as a string in the row and rebuilt into a K object
                        ' here.
                        RecAsK = GetDLLObjectFromString(DRS(0).Item(STR_DllRecord).ToString)
                        Return RecAsK
                    End If

                Catch ex As System.Exception
                End Try
                Return RecAsK
            End If
        End Function
        Public Overloads Shared Function GetARecordAsRow(ByVal year As String, ByVal Code As String) As DataRowView

            Dim DRV As DataRowView = Nothing
            If String.IsNullOrEmpty(year) Then
                Return DRV
            ElseIf IsNothing(Code) Then
                Return DRV
            Else
                Try
                    'first we have to get the Year Sorted Table
                    Dim key As String = GetYearKey(year)
                    If Not _mySingleton._internalDS.Tables.Contains(key) Then
                        _mySingleton.GetRecordsFromDatabaseForYear(year)
                    End If

                    'Now we have the table we need to get the row out that corresponds to the code
                    Dim DV As New DataView(_mySingleton._internalDS.Tables(key))
                    ' Padding must match how ComboCode is stored, or no row is found.
                    If CodePadRight Then
                        DV.RowFilter = "ComboCode = '" & Code.PadRight(CodeLength, CodePaddingChar) & "'"
                    Else
                        DV.RowFilter = "ComboCode = '" & Code.PadLeft(CodeLength, CodePaddingChar) & "'"
                    End If

                    If DV.Count > 0 Then
                        ' The view is over the cached table itself, not a copy, so any edit made
                        ' through the returned row changes the cache for every later caller.
                        DRV = DV.Item(0)
                        Return DRV
                    End If
                Catch ex As System.Exception
                End Try
                Return DRV
            End If
        End Function

#End Region

#Region "GetRecordsFromDatabase"

        ''' <summary>
        ''' The base fetch is routed to the logon fiscal year.
        ''' </summary>
        Protected Overrides Function GetRecordsFromDatabase() As DataTable
            Return GetRecordsFromDatabaseForYear(GetLogonFY)
        End Function

        ''' <summary>
        ''' Gets the records for the year, from the cached table of all records if it is loaded, otherwise from the database
        ''' </summary>
        ''' <remarks></remarks>
        Protected Function GetRecordsFromDatabaseForYear(ByVal year As String) As DataTable
            Dim dt As DataTable = Nothing
            Try
                ' Once the all-records table is cached, year tables are built by filtering it
                ' rather than querying the database again.
                If _internalDS.Tables.Contains(GetAllKey) Then
                    Dim t As New DataTable
                    ' Copy then Clear keeps the column schema without the rows. The table is
                    ' renamed because the DataSet finds tables by name, and callers look it up by
                    ' the year key.
                    t = _mySingleton._internalDS.Tables(GetAllKey).Copy
                    t.Clear()
                    t.TableName = GetYearKey(year)
                    Dim filter As String = CodeSpec.YearFieldName & " = '" & year & "'"
                    For Each row As DataRow In _mySingleton._internalDS.Tables(GetAllKey).Select(filter)
                        Try
                            ' A row that fails to import is skipped, so the year table can hold
                            ' fewer rows than the filter matched.
                            t.ImportRow(row)
                        Catch ex As System.Exception

                        End Try
                    Next
                    _internalDS.Tables.Add(t)

                    Return t
                End If
            Catch ex As System.Exception
            End Try

            Try
                Dim kType As Type = GetType(K)
                ' K must have a public constructor taking a single String, or this throws. The
                ' catch then returns Nothing and caches nothing.
                Dim ymf As IMasterfileRetriever = CType(Activator.CreateInstance(kType, String.Empty), IMasterfileRetriever)

                ''''''Adds a Data Structure that is used as a baseline for MasterFileDT data.
                Dim Key As String = GetYearKey(year)
                If GettingAllMasterfiles Then
                    Key = GetAllKey()
                End If

                ' The structure table is cached before the fetch. If GetMasterFileRecords fails,
                ' the table is taken out again, so a later call queries again.
                Dim MasterFileDT As DataTable = GetStructureAsDataTableExpanded(ymf, Key)
                _internalDS.Tables.Add(MasterFileDT)
                Dim SB As String
                SB = "Masterfile Data Cache Start Get: " & kType.Name & " for year: " & year
                TELTANORGlobal.AddStatus(LogLevel.Info, SB)
                sw = Stopwatch.StartNew
                '''''Gets the actual Masterfile data and adds it into the Masterfile data structure 
                dt = GetMasterFileRecords(String.Empty, year, MasterFileDT, "")
                If dt Is Nothing Then _internalDS.Tables.Remove(MasterFileDT)
                sw.Stop()
                SB = "Masterfile Data Cache End Get: " & kType.Name & "*************************" & TimeSpan.FromMilliseconds(sw.ElapsedMilliseconds).ToString
                TELTANORGlobal.AddStatus(LogLevel.Info, SB)
            Catch ex As System.Exception

            End Try

            Return dt
        End Function
#End Region

#Region "Populate Controls and Datagrids"

        ''' <summary>
        '''  Overridable version of retrieving all and populating a combo box with name and code
        ''' </summary>
        ''' <param name="ctl"></param>
        ''' <remarks></remarks>
        Public Overloads Shared Sub PopulateComboBox(ByVal IncludeBlankLine As Boolean, ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As TELTANORComboBox)
            PopulateComboBox(GetLogonFY, IncludeBlankLine, sortMode, display, ctl)
        End Sub

        ''' <summary>
        '''  Overridable version of retrieving all for the fiscal year passed in and populating a combo box with name and code
        ''' </summary>
        ''' <param name="ctl"></param>
        ''' <remarks></remarks>
        Public Overloads Shared Sub PopulateComboBox(ByVal year As String, ByVal IncludeBlankLine As Boolean, ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As TELTANORComboBox)
            PopulateComboBox(year, IncludeBlankLine, False, sortMode, display, ctl)
        End Sub

        ''' <summary>
        ''' Overridable version of retrieving all for the fiscal year passed in and populating a combo box with name and code
        ''' </summary>
        ''' <param name="year">School Year</param>
        ''' <param name="IncludeBlankLine">If Blank Line should be included in list</param>
        ''' <param name="includeZeroCode">If Zero Code "0" Should be Injected and Named no Code as options to chose from in the templates</param>
        ''' <param name="sortMode">Enumeration that tells how the list should be sorted</param>
        ''' <param name="ctl">Combobox which is being populated</param>
        ''' <remarks></remarks>
        Public Overloads Shared Sub PopulateComboBox(ByVal year As String, ByVal IncludeBlankLine As Boolean, ByVal includeZeroCode As Boolean, ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As TELTANORComboBox)
            ' Nothing is bound when the year is empty, so the control keeps its current list.
            If Not String.IsNullOrEmpty(year) Then
                Try
                    Dim key As String = GetYearKey(year)

                    If Not _mySingleton._internalDS.Tables.Contains(key) Then
                        _mySingleton.GetRecordsFromDatabaseForYear(year)
                    End If
                    Dim dt As New DataTable
                    dt = _mySingleton._internalDS.Tables(key).Copy
                    Dim BlankDR As DataRow = Nothing
                    If IncludeBlankLine Then
                        BlankDR = dt.NewRow
                        ' The blank row's code is CodeLength spaces so it has the same width as
                        ' real codes. It is added to the copy only, never to the cache.
                        BlankDR.Item(STR_ComboCode) = New String(" "c, CodeLength)
                        BlankDR.Item(STR_ComboName) = ""
                        BlankDR.Item(STR_DisplayCodeFirst) = ""
                        BlankDR.Item(STR_DisplayNameFirst) = ""
                        dt.Rows.Add(BlankDR)
                    End If

                    Dim NoCodeDR As DataRow = Nothing
                    If includeZeroCode Then
                        ' E.g. with CodeLength 3 the zero code is "000".
                        Dim ZeroCode As String = New String("0"c, CodeLength)
                        Dim filter As String = CodeSpec.CodeFieldName & " = '" & ZeroCode & "'"
                        Dim ZeroCodeRows As DataRow() = dt.Select(filter)
                        ' The "no code" row is added only when no row with the zero code exists,
                        ' so the list never shows it twice.
                        If ZeroCodeRows Is Nothing OrElse ZeroCodeRows.Length <= 0 Then
                            NoCodeDR = dt.NewRow
                            NoCodeDR.Item(STR_ComboCode) = ZeroCode
                            NoCodeDR.Item(STR_ComboName) = STR_NOCODE
                            NoCodeDR.Item(STR_DisplayCodeFirst) = ZeroCode & " - NO CODE"
                            NoCodeDR.Item(STR_DisplayNameFirst) = "NO CODE - (" & ZeroCode & ")"
                            dt.Rows.Add(NoCodeDR)
                        End If
                    End If

                    Try
                        Dim SF As String = ""
                        If sortMode = MasterfileSortMode.ByName Then
                            SF = STR_ComboName
                        Else
                            SF = STR_ComboCode
                        End If
                        dt.DefaultView.Sort = SF & " ASC"
                        dt = dt.DefaultView.ToTable
                    Catch ex As System.Exception
                    End Try

                    ' The current selection is saved because rebinding the DataSource resets it.
                    ' It is restored after the new list is bound.
                    Dim CurValue As String = ""
                    Try
                        If Not IsNothing(ctl.SelectedValue) Then CurValue = ctl.SelectedValue.ToString
                    Catch ex As System.Exception
                    End Try

                    '''''Dont Populate Data until we are happy with sort, code and everythign else
                    'use a try catch here because there has been ocassion when the value member was not populated and caused an execption
                    Try
                        With ctl
                            ' The list is bound only after the blank and "no code" rows are added
                            ' and the sort is done, so the control never shows a partial list.
                            .DataSource = dt
                            If display = DisplayMode.CodeFirst Then
                                .DisplayMember = STR_DisplayCodeFirst
                            Else
                                .DisplayMember = STR_DisplayNameFirst
                            End If
                            .ValueMember = STR_ComboCode
                            .SelectedValue = CurValue
                        End With
                    Catch ex As System.Exception
                        ''Dont catch this exception, it is a known problem that is the result of an error in the datasource between the 
                        'user controls datasource and ctl data source. We need a cleaner way to fix this
                    End Try
                Catch ex As System.Exception
                End Try
            End If
        End Sub


        ''' <summary>
        '''  Overridable version of retrieving all and populating a combo box with a custom description and code
        ''' </summary>
        ''' <param name="ctl"></param>
        ''' <remarks></remarks>
        Public Overloads Shared Sub PopulateComboBoxCustomDesc(ByVal IncludeBlankLine As Boolean, ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As TELTANORComboBox, ByVal customDescField As String)
            PopulateComboBoxCustomDesc(GetLogonFY, IncludeBlankLine, sortMode, display, ctl, customDescField)
        End Sub

        ''' <summary>
        '''  Overridable version of retrieving all for the fiscal year passed in and populating a combo box with a custom description and code
        ''' </summary>
        ''' <param name="ctl"></param>
        ''' <remarks></remarks>
        Public Overloads Shared Sub PopulateComboBoxCustomDesc(ByVal year As String, ByVal IncludeBlankLine As Boolean, ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As TELTANORComboBox, ByVal customDescField As String)
            PopulateComboBoxCustomDesc(year, IncludeBlankLine, False, sortMode, display, ctl, customDescField)
        End Sub

        ''' <summary>
        ''' Overridable version of retrieving all for the fiscal year passed in and populating a combo box with a custom description and code
        ''' </summary>
        ''' <param name="year">School Year</param>
        ''' <param name="IncludeBlankLine">If Blank Line should be included in list</param>
        ''' <param name="includeZeroCode">If Zero Code "0" Should be Injected and Named no Code as options to chose from in the templates</param>
        ''' <param name="sortMode">Enumeration that tells how the list should be sorted</param>
        ''' <param name="ctl">Combobox which is being populated</param>
        ''' <remarks></remarks>
        Public Overloads Shared Sub PopulateComboBoxCustomDesc(ByVal year As String, ByVal IncludeBlankLine As Boolean, ByVal includeZeroCode As Boolean, ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As TELTANORComboBox, ByVal customDescField As String)
            ' Nothing is bound when the year is empty, so the control keeps its current list.
            If Not String.IsNullOrEmpty(year) Then
                Try
                    Dim key As String = GetYearKey(year)

                    If Not _mySingleton._internalDS.Tables.Contains(key) Then
                        _mySingleton.GetRecordsFromDatabaseForYear(year)
                    End If
                    Dim dt As New DataTable
                    ' Work on a copy so that the added rows and the computed column never reach
                    ' the cached table.
                    dt = _mySingleton._internalDS.Tables(key).Copy
                    Dim BlankDR As DataRow = Nothing
                    If IncludeBlankLine Then
                        BlankDR = dt.NewRow
                        BlankDR.Item(STR_ComboCode) = New String(" "c, CodeLength)
                        BlankDR.Item(STR_ComboName) = ""
                        BlankDR.Item(STR_DisplayCodeFirst) = ""
                        BlankDR.Item(STR_DisplayNameFirst) = ""
                        dt.Rows.Add(BlankDR)
                    End If

                    Dim NoCodeDR As DataRow = Nothing
                    If includeZeroCode Then
                        Dim ZeroCode As String = New String("0"c, CodeLength)
                        Dim filter As String = CodeSpec.CodeFieldName & " = '" & ZeroCode & "'"
                        Dim ZeroCodeRows As DataRow() = dt.Select(filter)
                        If ZeroCodeRows Is Nothing OrElse ZeroCodeRows.Length <= 0 Then
                            NoCodeDR = dt.NewRow
                            NoCodeDR.Item(STR_ComboCode) = ZeroCode
                            NoCodeDR.Item(STR_ComboName) = STR_NOCODE
                            NoCodeDR.Item(STR_DisplayCodeFirst) = ZeroCode & " - NO CODE"
                            NoCodeDR.Item(STR_DisplayNameFirst) = "NO CODE - (" & ZeroCode & ")"
                            dt.Rows.Add(NoCodeDR)
                        End If
                    End If

                    ' This is a computed column built from the expression in customDescField. A
                    ' bad expression throws, and the outer catch then leaves the control
                    ' unchanged.
                    Dim col As New DataColumn(STR_ComboAbbr, GetType(System.String), customDescField)

                    With dt
                        .Columns.Add(col)
                        For Each rowData As DataRow In .Rows
                            'if we are not on the first row, not the "No Code" row
                            If Not rowData Is BlankDR AndAlso Not rowData Is NoCodeDR Then
                                Dim _code As String = TryCast(rowData.Item(STR_ComboCode), String)
                                Dim _name As String = TryCast(rowData.Item(STR_ComboAbbr), String)
                                ' Rows with a blank code keep their existing display text.
                                If Not String.IsNullOrEmpty(Trim(_code)) Then
                                    If CodePadRight Then
                                        If String.IsNullOrEmpty(_name) Then
                                            rowData.Item(STR_DisplayCodeFirst) = _code.PadRight(CodeLength, CodePaddingChar)
                                        Else
                                            ' E.g. with code "12", CodeLength 4 and pad char "0"
                                            ' on the left, the text is "0012 - ABC", and the
                                            ' name-first form is "ABC (0012)".
                                            rowData.Item(STR_DisplayCodeFirst) = _code.PadRight(CodeLength, CodePaddingChar) & " - " & _name
                                        End If
                                        rowData.Item(STR_DisplayNameFirst) = _name & " (" & _code.PadRight(CodeLength, CodePaddingChar) & ")"
                                    Else
                                        If String.IsNullOrEmpty(_name) Then
                                            rowData.Item(STR_DisplayCodeFirst) = _code.PadLeft(CodeLength, CodePaddingChar)
                                        Else
                                            rowData.Item(STR_DisplayCodeFirst) = _code.PadLeft(CodeLength, CodePaddingChar) & " - " & _name
                                        End If
                                        rowData.Item(STR_DisplayNameFirst) = _name & " (" & _code.PadLeft(CodeLength, CodePaddingChar) & ")"
                                    End If
                                End If
                            End If
                        Next
                    End With

                    Try
                        Dim SF As String = ""
                        If sortMode = MasterfileSortMode.ByName Then
                            ' Sorting by name uses the custom description column, not the stored
                            ' name.
                            SF = STR_ComboAbbr
                        Else
                            SF = STR_ComboCode
                        End If
                        dt.DefaultView.Sort = SF & " ASC"
                        dt = dt.DefaultView.ToTable
                    Catch ex As System.Exception
                    End Try

                    Dim CurValue As String = ""
                    Try
                        If Not IsNothing(ctl.SelectedValue) Then CurValue = ctl.SelectedValue.ToString
                    Catch ex As System.Exception
                    End Try

                    '''''Dont Populate Data until we are happy with sort, code and everythign else
                    'use a try catch here because there has been ocassion when the value member was not populated and caused an execption
                    Try
                        With ctl
                            ' The list is bound after the display text is built and the sort is
                            ' done.
                            .DataSource = dt
                            If display = DisplayMode.CodeFirst Then
                                .DisplayMember = STR_DisplayCodeFirst
                            Else
                                .DisplayMember = STR_DisplayNameFirst
                            End If
                            .ValueMember = STR_ComboCode
                            ' Restores the selection saved before rebinding.
                            .SelectedValue = CurValue
                        End With
                    Catch ex As System.Exception
                        ''Dont catch this exception, it is a known problem that is the result of an error in the datasource between the 
                        'user controls datasource and ctl data source. We need a cleaner way to fix this
                    End Try
                Catch ex As System.Exception
                End Try
            End If
        End Sub

#End Region

    End Class
#End Region

End Class
