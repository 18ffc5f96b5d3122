' Keeps masterfile lookup tables in a shared DataSet and hands them out as tables, single records
' or combo box contents, for two kinds of masterfile: those keyed only by code and those split by
' district. Each read looks up a cached table under the all key or a district key, loads it on a
' miss, and then works on a copy so that added rows and sorting leave the cache untouched. A
' district table is cut from the cached all table when that exists; otherwise it is fetched
' through a new retriever of type K. The shared flag GettingAllMasterfiles sends one fetch to the
' all key instead of a district key. The combo fillers read the control's selected value before
' rebinding and set it back afterwards.
Option Explicit On
Imports LorroZo.TELTANORNetBase
Imports LorroZo.DataAccess
Imports LorroZo.WCFServices.Services.GeneralFunctions
Imports LorroZo.WCFServices.Services.Messaging
Imports LorroZo.WCFServices.Services.Generic
Imports System.ServiceModel
Imports System.Data.SqlClient

Partial Public NotInheritable Class MasterfileDataCache

#Region "Methodology:  CodeDriven Masterfiles"
    'Theory:
    '   The basic Theory is that each Masterfile is a singleton.  That is accomplished by
    '   having a SingleTon Class, but having all the properties of the object static within
    '   the class object.  The GetInstance Method is the Singleton Class for instancing..  
    '   Each specific Masterfile will be a subclass from one of the two Generic MasterfileBaseClass Classes
    '   defined below.  In the subclasses, they will implement the level of access to the internal
    '   Masterfile tables.  When the subclass is fully populated (i.e. it look like a real Masterfile
    '   like County), then the internal DataSet will be used to the subclasses properties and functions
    '   to manipulate it.

    Partial Public MustInherit Class CodeDrivenMasterfileBaseClass(Of T As {New, CodeDrivenMasterfileBaseClass(Of T, K)}, K As IMasterfileRetriever)
        Inherits MasterfileBaseClass(Of T, K)

#Region "Static Functionality (PopulateComboBox)"
        ''' <summary>
        ''' Fills ctl with every code of this masterfile, plus an optional blank row and an optional
        ''' zero-code row. Any exception is swallowed, so on failure the control keeps whatever it
        ''' was bound to before.
        ''' </summary>
        Public Shared Sub PopulateComboBox(ByVal IncludeBlankLine As Boolean, ByVal includeZeroCode As Boolean, ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As GUI.Controls.TELTANORComboBox)
            Try
                'first get all the records=========================================
                Dim AllTableName As String = GetAllKey()
                ' The all table is loaded only on the first call. Later calls reuse the cached
                ' copy until something removes it from the DataSet.
                If Not (_mySingleton._internalDS.Tables.Contains(AllTableName)) Then
                    _mySingleton.GetRecordsFromDatabase()  'get all the records and put them in the AllTableName
                End If
                '==================================================================

                Dim dt As New DataTable
                ' Copy gives a separate table, so the blank and zero rows added below never reach
                ' the cached data other callers read.
                dt = _mySingleton._internalDS.Tables.Item(AllTableName).Copy

                If IncludeBlankLine Then
                    Dim dRow As DataRow = dt.NewRow
                    ' The blank row's code is CodeLength spaces rather than an empty string. For a
                    ' CodeLength of 3 its value is "   ", and selecting it gives the control a
                    ' value of that length.
                    dRow(STR_ComboCode) = New String(" "c, CodeLength) 'set to blank
                    dRow.Item(STR_ComboName) = ""
                    dRow.Item(STR_DisplayCodeFirst) = ""
                    dRow.Item(STR_DisplayNameFirst) = ""
                    dt.Rows.Add(dRow)
                End If
                If includeZeroCode Then
                    ' For a CodeLength of 3 this is "000". The row then shows as "000 - NO CODE"
                    ' code first, or "NO CODE - (000)" name first.
                    Dim strZeroValue As String = New String("0"c, CodeLength) 'set to zero
                    Dim strFilter As String = CodeSpec.CodeFieldName + " = '" + strZeroValue + "'"
                    ' The match is made on the spec's code column, not on the combo code column.
                    ' The synthetic zero row is added only when no existing row already has the
                    ' all-zero code, so it never duplicates a real one.
                    Dim dr As DataRow() = dt.Select(strFilter)
                    If dr Is Nothing OrElse (dr.Length() <= 0) Then
                        Dim dRow2 As DataRow = dt.NewRow
                        dRow2.Item(STR_ComboCode) = strZeroValue
                        dRow2.Item(STR_ComboName) = STR_NOCODE
                        dRow2.Item(STR_DisplayCodeFirst) = strZeroValue + " - NO CODE"
                        dRow2.Item(STR_DisplayNameFirst) = "NO CODE - (" + strZeroValue + ")"
                        dt.Rows.Add(dRow2)
                    End If
                End If

                Try
                    Dim stSortField As String = ""
                    If (sortMode = MasterfileSortMode.ByName) Then
                        stSortField = STR_ComboName
                    Else
                        stSortField = STR_ComboCode
                    End If
                    ' Only the DefaultView is sorted and the table is not rebuilt. Binding a
                    ' DataTable as a DataSource shows its DefaultView, so the sort order still
                    ' reaches the list.
                    dt.DefaultView.Sort = stSortField + " ASC"
                Catch ex As Exception
                End Try

                'now get what was selected in cbo before
                Dim strWasSelected As String = ""
                Try
                    ' The previous value is read before DataSource is replaced, because rebinding
                    ' resets the control's selection.
                    If Not IsNothing(ctl.SelectedValue) Then
                        strWasSelected = ctl.SelectedValue.ToString
                    End If
                Catch ex As Exception
                End Try
                '----------------------------------------------------------------------
                Try
                    With ctl
                        .DataSource = dt
                        If (display = DisplayMode.CodeFirst) Then
                            .DisplayMember = STR_DisplayCodeFirst
                        Else
                            .DisplayMember = STR_DisplayNameFirst
                        End If
                        .ValueMember = STR_ComboCode
                        ' The selection is set back by value, not by position, so it survives the
                        ' added rows and the new sort order.
                        .SelectedValue = strWasSelected
                    End With
                Catch ex As Exception
                End Try
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Same as the next overload, but with no zero-code row.
        ''' </summary>
        Public Shared Sub PopulateComboBoxCustomDesc(ByVal IncludeBlankLine As Boolean, ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As GUI.Controls.TELTANORComboBox, ByVal customDescField As String)
            PopulateComboBoxCustomDesc(IncludeBlankLine, False, sortMode, display, ctl, customDescField)
        End Sub

        ''' <summary>
        ''' Like PopulateComboBox, except the name part of each display string comes from
        ''' customDescField, evaluated per row. In name sort mode, rows are ordered by that computed
        ''' text instead of the stored name.
        ''' </summary>
        Public Shared Sub PopulateComboBoxCustomDesc(ByVal includeBlankLine As Boolean, ByVal includeZeroCode As Boolean, sortMode As MasterfileSortMode, display As DisplayMode, ByRef ctl As GUI.Controls.TELTANORComboBox, customDescField As String)
            Try
                'first get all the records
                Dim AllTableName As String = GetAllKey()
                If Not (_mySingleton._internalDS.Tables.Contains(AllTableName)) Then
                    _mySingleton.GetRecordsFromDatabase()  'get all the records and put them in the AllTableName
                End If
                '==================================================================

                Dim dt As New DataTable
                dt = _mySingleton._internalDS.Tables.Item(AllTableName).Copy

                If includeBlankLine Then
                    Dim dRow As DataRow = dt.NewRow
                    dRow.Item(STR_ComboCode) = New String(" "c, CodeLength) 'set to blank
                    dRow.Item(STR_ComboName) = ""
                    dRow.Item(STR_DisplayCodeFirst) = ""
                    dRow.Item(STR_DisplayNameFirst) = ""
                    dt.Rows.Add(dRow)
                End If
                If includeZeroCode Then
                    Dim strZeroValue As String = New String("0"c, CodeLength) 'set to zero
                    Dim strFilter As String = CodeSpec.CodeFieldName + " = '" + strZeroValue + "'"
                    Dim dr As DataRow() = dt.Select(strFilter)
                    If dr Is Nothing OrElse (dr.Length() <= 0) Then
                        Dim dRow As DataRow = dt.NewRow
                        dRow.Item(STR_ComboCode) = strZeroValue
                        dRow.Item(STR_ComboName) = STR_NOCODE
                        dRow.Item(STR_DisplayCodeFirst) = strZeroValue + " - NO CODE"
                        dRow.Item(STR_DisplayNameFirst) = "NO CODE - (" + strZeroValue + ")"
                        dt.Rows.Add(dRow)
                    End If
                End If

                ' The third constructor argument is a DataColumn expression, so customDescField
                ' can be a column name or any expression over the row. Its value is computed on
                ' read and stays in step with the row.
                Dim dcAbbr As New DataColumn(STR_ComboAbbr, System.Type.GetType("System.String"), customDescField)
                With dt
                    .Columns.Add(dcAbbr)
                    For Each myrow As DataRow In .Rows
                        Dim tempCode As String = TryCast(myrow.Item(STR_ComboCode), String)
                        Dim tempAbbr As String = TryCast(myrow.Item(STR_ComboAbbr), String)

                        ' Rows whose code trims to empty, such as the blank row, keep their empty
                        ' display strings. The zero row is not blank, so its "NO CODE" text is
                        ' replaced here by its code plus the computed description.
                        If Not String.IsNullOrEmpty(Trim(tempCode)) Then
                            If (CodePadRight) Then
                                If String.IsNullOrEmpty(tempAbbr) Then
                                    ' If the spec pads on the right, the padding goes after the
                                    ' code. The left-padding branch below is the mirror: for code
                                    ' "7", CodeLength 3 and padding character "0", the result is
                                    ' "007", or "007 - ABC" when the description is "ABC".
                                    myrow.Item(STR_DisplayCodeFirst) = tempCode.PadRight(CodeLength, CodePaddingChar)
                                Else
                                    myrow.Item(STR_DisplayCodeFirst) = tempCode.PadRight(CodeLength, CodePaddingChar) + " - " + tempAbbr
                                End If
                                ' When the expression yields DBNull, TryCast gives Nothing, so the
                                ' name-first text starts with the bracket, for example " (007)".
                                myrow.Item(STR_DisplayNameFirst) = tempAbbr + " (" + tempCode.PadRight(CodeLength, CodePaddingChar) + ")"
                            Else
                                If String.IsNullOrEmpty(tempAbbr) Then
                                    myrow.Item(STR_DisplayCodeFirst) = tempCode.PadLeft(CodeLength, CodePaddingChar)
                                Else
                                    myrow.Item(STR_DisplayCodeFirst) = tempCode.PadLeft(CodeLength, CodePaddingChar) + " - " + tempAbbr
                                End If
                                myrow.Item(STR_DisplayNameFirst) = tempAbbr + " (" + tempCode.PadLeft(CodeLength, CodePaddingChar) + ")"
                            End If
                        End If
                    Next
                End With

                Try
                    Dim stSortField As String = ""
                    If (sortMode = MasterfileSortMode.ByName) Then
                        ' Name ordering uses the computed description, so the list order matches
                        ' the name-first text the user sees.
                        stSortField = STR_ComboAbbr
                    Else
                        stSortField = STR_ComboCode
                    End If
                    dt.DefaultView.Sort = stSortField + " ASC"

                Catch ex As Exception
                End Try
                'now get what was selected in cbo before
                Dim strWasSelected As String = ""
                Try
                    If Not IsNothing(ctl.SelectedValue) Then
                        strWasSelected = ctl.SelectedValue.ToString
                    End If
                Catch ex As Exception
                End Try
                '----------------------------------------------------------------------
                Try
                    With ctl
                        .DataSource = dt
                        If (display = DisplayMode.CodeFirst) Then
                            .DisplayMember = STR_DisplayCodeFirst
                        Else
                            .DisplayMember = STR_DisplayNameFirst
                        End If
                        .ValueMember = STR_ComboCode
                        .SelectedValue = strWasSelected
                    End With
                Catch ex As Exception
                End Try
            Catch ex As Exception
            End Try
        End Sub
#End Region

        ''' <summary>
        ''' Lets shared base-class code tell code-only masterfiles apart from district ones.
        ''' </summary>
        Public Overrides ReadOnly Property TypeOfMasterfile() As MasterfileType
            Get
                Return MasterfileType.CodeDriven
            End Get
        End Property
    End Class

    Partial Public MustInherit Class DistrictDrivenMasterfileBaseClass(Of T As {New, DistrictDrivenMasterfileBaseClass(Of T, K)}, K As IMasterfileRetriever)
        Inherits MasterfileBaseClass(Of T, K)

        ''' <summary>
        ''' This is a shared field of a generic class, so each closed type (each concrete
        ''' masterfile) has its own flag. While it is True, a database fetch is stored under the all
        ''' key instead of the district key.
        ''' </summary>
        Private Shared GettingAllMasterfiles As Boolean = False
        Protected Sub New()
        End Sub

#Region "Static Functionality (GetAll)"
        ''' <summary>
        ''' Uses the logon district and code order.
        ''' </summary>
        Public Shared Function GetAllForDistrict() As DataTable
            Return GetAllForDistrict(MasterfileSortMode.ByCode)
        End Function

        ''' <summary>
        ''' Uses the logon district given by GetLogonDist.
        ''' </summary>
        Public Shared Function GetAllForDistrict(ByVal sortMode As MasterfileSortMode) As DataTable
            Return DistrictDrivenMasterfileBaseClass(Of T, K).GetAllForDistrict(GetLogonDist, sortMode)
        End Function

        ''' <summary>
        ''' Uses code order for the given district.
        ''' </summary>
        Public Shared Function GetAllForDistrict(ByVal dist As String) As DataTable
            Return MasterfileDataCache.DistrictDrivenMasterfileBaseClass(Of T, K).GetAllForDistrict(dist, MasterfileDataCache.MasterfileSortMode.ByCode)
        End Function

        ''' <summary>
        ''' Returns a sorted copy of one district's cached table, loading it on a miss. Returns
        ''' Nothing for an empty district or on any failure.
        ''' </summary>
        Public Shared Function GetAllForDistrict(ByVal dist As String, ByVal sortMode As MasterfileSortMode) As DataTable
            Dim dT As DataTable = Nothing

            ' In VB a string compared with "" is also equal when it is Nothing, so a null district
            ' is rejected here too.
            If dist = "" Then
                Return dT
            End If

            Try
                Dim TableName As String = GetDistKey(dist)
                If Not (_mySingleton._internalDS.Tables.Contains(TableName)) Then
                    _mySingleton.GetRecordsFromDatabaseForDistrict(dist)  'get the records for the district
                End If
                ' If the load failed, Tables.Item yields Nothing and Copy throws. The outer Catch
                ' then leaves dT as Nothing.
                dT = _mySingleton._internalDS.Tables.Item(TableName).Copy
                Try
                    Dim stSortField As String = ""
                    If (sortMode = MasterfileSortMode.ByName) Then
                        stSortField = STR_ComboName
                    Else
                        stSortField = STR_ComboCode
                    End If
                    dT.DefaultView.Sort = stSortField + " ASC"
                    ' ToTable builds a new table whose rows are physically in sort order, so
                    ' callers walking Rows see that order and not just a sorted view.
                    dT = dT.DefaultView.ToTable
                Catch ex As Exception
                End Try
            Catch ex As Exception
            End Try

            Return dT
        End Function
        Public Shared Function GetAll() As datatable
            Return GetAll(MasterfileSortMode.ByCode)
        End Function

        ''' <summary>
        ''' Returns a sorted copy of the whole masterfile across all districts. It is loaded once
        ''' through the district fetch with an empty district while GettingAllMasterfiles is set.
        ''' </summary>
        Public Shared Function GetAll(ByVal sortMode As MasterfileSortMode) As DataTable
            Dim dT As DataTable = Nothing

            Try
                Dim TableName As String = GetAllKey()
                If Not (_mySingleton._internalDS.Tables.Contains(TableName)) Then
                    Try
                        ' With the flag set, the fetch below stores its table under GetAllKey.
                        ' Finally clears the flag even when the fetch throws, so later district
                        ' loads are not sent to the all key.
                        DistrictDrivenMasterfileBaseClass(Of T, K).GettingAllMasterfiles = True
                        _mySingleton.GetRecordsFromDatabaseForDistrict("")  'get all the records and put them in the AllTableName
                    Catch ex As Exception

                    Finally
                        DistrictDrivenMasterfileBaseClass(Of T, K).GettingAllMasterfiles = False
                    End Try

                End If
                ' This throws if the table is still missing after a failed load. The exception is
                ' swallowed and the caller gets Nothing.
                dT = _mySingleton._internalDS.Tables.Item(TableName).Copy
                Try
                    Dim stSortField As String = ""
                    If (sortMode = MasterfileSortMode.ByName) Then
                        stSortField = STR_ComboName
                    Else
                        stSortField = STR_ComboCode
                    End If
                    dT.DefaultView.Sort = stSortField + " ASC"
                    dT = dT.DefaultView.ToTable
                Catch ex As Exception
                End Try

            Catch ex As Exception
            End Try
            Return dT
        End Function
#End Region

#Region "Static Functionality for returning one record (GetARecordAs.......)"
        ''' <summary>
        ''' Finds one record by district and code and returns it as a K built by
        ''' GetDLLObjectFromString from the row's stored record string. Loads the district table
        ''' first if it is not cached.
        ''' </summary>
        Public Shared Function GetARecordAsDLL(ByVal dist As String, ByVal Code As String) As K
            ' Left at K's default, so a missing district, a null code, no match or any exception
            ' gives Nothing for a reference-type K.
            Dim result As K
            If String.IsNullOrEmpty(dist) then
                Return result
            End If
            If IsNothing(Code) Then
                Return result
            End If
            Try
                Dim TableName As String = GetDistKey(dist)
                Dim ds As DataSet = _mySingleton._internalDS
                If Not (ds.Tables.Contains(TableName)) Then
                    _mySingleton.GetRecordsFromDatabaseForDistrict(dist)  'get the records for the district
                End If
                Dim strFilter As String = ""
                ' Codes are stored padded to CodeLength, so the search value is padded the same
                ' way. With CodeLength 3, left padding and "0", a Code of "7" becomes "007" and
                ' matches a stored "007".
                If _mySingleton.CodeSpecInt.CodePadRight Then
                    strFilter = "ComboCode = '" + Code.PadRight(CodeLength, CodePaddingChar) + "'"   'need to pad the code per spec
                Else
                    strFilter = "ComboCode = '" + Code.PadLeft(CodeLength, CodePaddingChar) + "'"   'need to pad the code per spec
                End If
                Dim dr As DataRow() = ds.Tables.Item(TableName).Select(strFilter)
                If dr.Length > 0 Then
                    ' Only the first matching row is used. If a code appears more than once in a
                    ' district, the others are ignored.
                    Return GetDLLObjectFromString(dr(0).Item(STR_DllRecord).ToString)
                End If
            Catch ex As Exception
            End Try
            Return result
        End Function

        ''' <summary>
        ''' The returned DataRowView is over the cached table itself, not a copy. Edits made through
        ''' a bound form change the cached row that every later caller sees.
        ''' </summary>
        Public Shared Function GetARecordAsDataRow(ByVal dist As String, ByVal Code As String) As DataRowView  'this is to allow the binding of a record to a form
            If dist = "" Then
                Return Nothing
            End If
            If IsNothing(Code) Then
                Return Nothing
            End If
            Try
                Dim TableName As String = GetDistKey(dist)

                If Not (_mySingleton._internalDS.Tables.Contains(TableName)) Then
                    _mySingleton.GetRecordsFromDatabaseForDistrict(dist)  'get the records for the district
                End If
                ' A DataView with a RowFilter is used so the match can be returned as a
                ' DataRowView ready for binding.
                Dim dv As New DataView(_mySingleton._internalDS.Tables.Item(TableName))
                If CodePadRight Then
                    dv.RowFilter = "ComboCode = '" + Code.PadRight(CodeLength, CodePaddingChar) + "'"   'need to pad the code per spec
                Else
                    dv.RowFilter = "ComboCode = '" + Code.PadLeft(CodeLength, CodePaddingChar) + "'"   'need to pad the code per spec
                End If
                If dv.Count > 0 Then
                    Return dv.Item(0)
                End If
            Catch ex As Exception
            End Try
            Return Nothing
        End Function
#End Region

        ''' <summary>
        ''' The base class's load hook is routed to the logon district.
        ''' </summary>
        Protected Overrides Function GetRecordsFromDatabase() As DataTable
            Return GetRecordsFromDatabaseForDistrict(GetLogonDist)
        End Function

        ''' <summary>
        ''' Adds the district's table to the cache and returns it. Returns Nothing when the fetch
        ''' gives no data or throws.
        ''' </summary>
        Protected Function GetRecordsFromDatabaseForDistrict(ByVal dist As String) As DataTable
            Dim dt As DataTable = Nothing
            Try
                'now if Alldt exists in the local ds, pull for the specified dist
                If (_internalDS.Tables.Contains(GetAllKey)) Then
                    Dim tempdt As New DataTable

                    ' Copy followed by Clear keeps the all table's columns and drops its rows.
                    ' This gives an empty table with the same layout, renamed to the district key.
                    tempdt = _mySingleton._internalDS.Tables.Item(GetAllKey).Copy
                    tempdt.Clear()
                    tempdt.TableName = GetDistKey(dist)
                    ' Selecting from the cached all table lets a district be served without a
                    ' database round trip once the all table is loaded.
                    Dim filter As String = CodeSpec.DistFieldName + " = '" + dist + "'"
                    Dim dr As DataRow() = _mySingleton._internalDS.Tables.Item(GetAllKey).Select(filter)

                    For Each drow As DataRow In dr
                        Try
                            ' A row that cannot be imported is skipped, and the rest of the
                            ' district's rows are still added.
                            tempdt.ImportRow(drow)
                        Catch
                        End Try
                    Next
                    ' Once added, the table is found by Tables.Contains on the next call, so this
                    ' path runs once per district.
                    _internalDS.Tables.Add(tempdt)
                    Return tempdt
                End If
            Catch ex As Exception
            End Try

            Try
                Dim srvCon As IMasterfileRetriever  'have to cast into the interface to get the function
                Dim cltType As Type = GetType(K)
                ' The retriever is built from K with a single empty-string constructor argument.
                ' Any K used here must have a constructor that takes one string.
                srvCon = DirectCast(Activator.CreateInstance(cltType, String.Empty), TELTANORNetBase.IMasterfileRetriever)
                Dim strTableName As String = GetDistKey(dist)
                ' GetAll sets this flag when it calls with an empty district, so the result is
                ' cached as the all table that the branch above later slices by district.
                If GettingAllMasterfiles Then
                    strTableName = GetAllKey()
                End If

                ' The empty structure is added to the cache before the fetch. If the fetch
                ' fails, the table is taken out again, so a later call loads it again.
                Dim tempdt As DataTable = GetStructureAsDataTableExpanded(srvCon, strTableName)
                _internalDS.Tables.Add(tempdt)
                Dim tempstmt As String = "Masterfile Data Cache Start Get: " + cltType.Name + " for district: " + dist
                TELTANORGlobal.AddStatus(LogLevel.Info, tempstmt)
                ' The elapsed time covers only GetMasterFileRecords, not the structure build that
                ' comes before it.
                sw = Stopwatch.StartNew()

                dt = GetMasterFileRecords(dist, "", tempdt, "")
                If dt Is Nothing Then _internalDS.Tables.Remove(tempdt)

                sw.Stop()
                ' The elapsed time is written as a TimeSpan, so a fetch of 1500 ms logs as
                ' "00:00:01.5000000".
                tempstmt = "Masterfile Data Cache End Get: " + cltType.Name + "*************************" + TimeSpan.FromMilliseconds(sw.ElapsedMilliseconds).ToString
                TELTANORGlobal.AddStatus(LogLevel.Info, tempstmt)
            Catch ex As Exception
            End Try
            ' dt stays Nothing when the fetch failed or returned nothing, which tells the caller
            ' the load did not succeed.
            Return dt
        End Function

#Region "Static Functionality (PopulateComboBox)"
        ''' <summary>
        ''' Uses the logon district.
        ''' </summary>
        Public Shared Sub PopulateComboBox(ByVal IncludeBlankLine As Boolean, ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As GUI.Controls.TELTANORComboBox)
            DistrictDrivenMasterfileBaseClass(Of T, K).PopulateComboBox(GetLogonDist, IncludeBlankLine, sortMode, display, ctl)
        End Sub

        ''' <summary>
        ''' Uses the given district with no zero-code row.
        ''' </summary>
        Public Shared Sub PopulateComboBox(ByVal dist As String, ByVal IncludeBlankLine As Boolean, ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As GUI.Controls.TELTANORComboBox)
            PopulateComboBox(dist, IncludeBlankLine, False, sortMode, display, ctl)
        End Sub

        ''' <summary>
        ''' District version of the combo filler. It works on a copy of the district's cached table
        ''' with the same blank row, zero-code row and selection handling as the code-driven
        ''' version.
        ''' </summary>
        Public Shared Sub PopulateComboBox(ByVal dist As String, ByVal IncludeBlankLine As Boolean, ByVal includeZeroCode As Boolean, ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As GUI.Controls.TELTANORComboBox)
            ' An empty district returns at once and leaves the control exactly as it was.
            If String.IsNullOrEmpty(dist) Then
                Return
            End If
            Try
                'first get all the records=========================================
                Dim tableName As String = GetDistKey(dist)
                If Not (_mySingleton._internalDS.Tables.Contains(tableName)) Then
                    _mySingleton.GetRecordsFromDatabaseForDistrict(dist)  'get the records for the district
                End If
                '==================================================================

                Dim dt As New DataTable
                dt = _mySingleton._internalDS.Tables.Item(tableName).Copy
                If IncludeBlankLine Then
                    Dim dRow As DataRow = dt.NewRow
                    dRow.Item(STR_ComboCode) = New String(" "c, CodeLength) 'set to blank
                    dRow.Item(STR_ComboName) = ""
                    dRow.Item(STR_DisplayCodeFirst) = ""
                    dRow.Item(STR_DisplayNameFirst) = ""
                    dt.Rows.Add(dRow)
                End If

                If includeZeroCode Then
                    Dim strZeroValue As String = New String("0"c, CodeLength) 'set to zero
                    Dim strFilter As String = CodeSpec.CodeFieldName + " = '" + strZeroValue + "'"
                    Dim dr As DataRow() = dt.Select(strFilter)
                    If dr Is Nothing OrElse (dr.Length() <= 0) Then
                        Dim dRow2 As DataRow = dt.NewRow
                        dRow2.Item(STR_ComboCode) = strZeroValue
                        dRow2.Item(STR_ComboName) = STR_NOCODE
                        dRow2.Item(STR_DisplayCodeFirst) = strZeroValue + " - NO CODE"
                        dRow2.Item(STR_DisplayNameFirst) = "NO CODE - (" + strZeroValue + ")"
                        dt.Rows.Add(dRow2)
                    End If
                End If
                Try
                    Dim stSortField As String = ""
                    If (sortMode = MasterfileSortMode.ByName) Then
                        stSortField = STR_ComboName
                    Else
                        stSortField = STR_ComboCode
                    End If
                    dt.DefaultView.Sort = stSortField + " ASC"
                    ' The sorted rows are turned into a new table before binding, so the control's
                    ' DataSource is already in order.
                    dt = dt.DefaultView.ToTable
                Catch ex As Exception
                End Try
                'now get what was selected in cbo before
                Dim strWasSelected As String = ""
                Try
                    If Not IsNothing(ctl.SelectedValue) Then
                        strWasSelected = ctl.SelectedValue.ToString
                    End If
                Catch ex As Exception
                End Try
                '----------------------------------------------------------------------
                Try
                    With ctl
                        .DataSource = dt
                        If (display = DisplayMode.CodeFirst) Then
                            .DisplayMember = STR_DisplayCodeFirst
                        Else
                            .DisplayMember = STR_DisplayNameFirst
                        End If
                        .ValueMember = STR_ComboCode
                        .SelectedValue = strWasSelected
                    End With
                Catch ex As Exception
                End Try
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Fills the control for the logon district.
        ''' </summary>
        Public Shared Sub PopulateComboBoxCustomDesc(ByVal IncludeBlankLine As Boolean, ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As GUI.Controls.TELTANORComboBox, ByVal customDescField As String)
            DistrictDrivenMasterfileBaseClass(Of T, K).PopulateComboBoxCustomDesc(GetLogonDist, IncludeBlankLine, sortMode, display, ctl, customDescField)
        End Sub

        ''' <summary>
        ''' Uses the given district with no zero-code row.
        ''' </summary>
        Public Shared Sub PopulateComboBoxCustomDesc(ByVal dist As String, ByVal IncludeBlankLine As Boolean, ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As GUI.Controls.TELTANORComboBox, ByVal customDescField As String)
            PopulateComboBoxCustomDesc(dist, IncludeBlankLine, False, sortMode, display, ctl, customDescField)
        End Sub

#End Region
    End Class
#End Region

End Class
