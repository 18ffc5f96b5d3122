' Keeps in-memory lookup tables of payroll and personnel code records, such as salary schedules,
' positions, ranges, contract types, retirement edits and deduction profiles, held in a shared
' DataSet (_internalDS) under keys made by GetDistFYKey or GetAllKey. Most classes only supply a
' MasterfileCodeSpec and leave loading, keying and binding to their generic base classes. The
' lookup and populate methods share one sequence: load the keyed table if it is missing, copy or
' filter its rows with a DataTable expression, then bind the result or rebuild a record object
' from the packed string kept in each row. ProcessGetScheduleRecords is the reply handler that
' turns fixed-size packed records from the server into rows of _resultDT.
Imports System.Reflection
Imports LorroZo.TELTANORNetBase.TELTANORSocketProxy
Imports System.Runtime.InteropServices
Imports LorroZo.TELTANORNetBase.SocketHelpers
Imports LorroZo.TELTANORNetBase.QSSNETExceptionHandler
Imports LorroZo.MasterfileConstants
Imports LorroZo.TELTANORNetBase.DataCollectionHelpers
Imports LorroZo.QSSNETShared
Imports LorroZo.Databases
Imports LorroZo.Databases.QSSDLLContainer


Partial Public NotInheritable Class MasterfileDataCacheNonStatic

#Region "Child Classes"

#Region "Salary Schedule General Records"

    Partial Public Class PERPAY_D_PC_SCHEDULE_STANDARD_CACHE
        Inherits DistrictYearDrivenMasterfileBaseClass(Of PERPAY.D_PC_SCHEDULE)

        ''' <summary>
        ''' Handles each server reply by MH.strStatus. "00" and "01" mark the load as running,
        ''' and "02" carries a batch of packed records. "03" ends the load and carries a
        ''' timestamp, while "04" or any other status also ends it. _IsProcessing stays True
        ''' until one of the ending statuses arrives or the request times out.
        ''' </summary>
        Private Sub ProcessGetScheduleRecords(ByVal sender As Object, ByRef MH As MessageHeaderNET, ByVal strInfo As String, ByVal ServerReqStatus As ServerRequestStatus)
            ' Statuses are two-character strings, so an unexpected or empty status falls to Case
            ' Else and ends the load rather than leaving _IsProcessing set.
            Select Case MH.strStatus
                Case "00"
                    _IsProcessing = True
                Case "01"
                    _IsProcessing = True

                Case "02"
                    ' Pos is 1-based because Mid$ counts from 1. With RecordSize 200, record 1
                    ' starts at 1 and record 3 starts at 401.
                    Dim Pos As Integer = 1
                    Dim NumOfRec As Integer = CInt(MH.strNum_Recs)
                    ' A count of zero or less adds no rows, and the load keeps running until an
                    ' ending status arrives.
                    If NumOfRec <= 0 Then Exit Select

                    For i As Integer = 1 To NumOfRec
                        ' Mid$ returns a shorter string rather than failing when strInfo ends
                        ' before a full record, so a truncated last record still reaches
                        ' GetDLLObjectFromString.
                        Dim s As String = Mid$(strInfo, Pos, RecordSize)
                        Dim objDLLPERPAY = GetDLLObjectFromString(s)
                        ' Only model "00" records become rows. Records of other models are
                        ' skipped, but Pos still advances below so the following records stay
                        ' aligned.
                        If objDLLPERPAY.ModelNo = "00" Then
                            Dim newDR As DataRow
                            newDR = _resultDT.NewRow()
                            ' The code and description fields are read by name through reflection.
                            ' This lets one handler serve any record type whose field names the
                            ' CodeSpec supplies.
                            Dim ComboCodeField As Object = objDLLPERPAY.GetType().GetField(CodeSpec.CodeFieldName).GetValue(objDLLPERPAY)
                            Dim ComboNameField As Object = objDLLPERPAY.GetType().GetField(CodeSpec.DescFieldName).GetValue(objDLLPERPAY)
                            Dim DistField As Object = Nothing
                            ' District and year are optional in the spec; an empty name leaves
                            ' that value Nothing, and the column is filled with an empty string
                            ' below.
                            If CodeSpec.DistFieldName <> "" Then
                                DistField = objDLLPERPAY.GetType().GetField(CodeSpec.DistFieldName).GetValue(objDLLPERPAY)
                            End If
                            Dim YearField As Object = Nothing
                            If CodeSpec.YearFieldName <> "" Then
                                YearField = objDLLPERPAY.GetType().GetField(CodeSpec.YearFieldName).GetValue(objDLLPERPAY)
                            End If
                            Dim comboCode As String = String.Empty
                            Dim comboName As String = String.Empty
                            Dim distValue As String = String.Empty
                            Dim yearValue As String = String.Empty

                            ' Each Nothing value becomes an empty string, so the combo columns
                            ' never hold DBNull from this path.
                            If ComboCodeField IsNot Nothing Then
                                comboCode = ComboCodeField.ToString()
                            End If
                            If ComboNameField IsNot Nothing Then
                                comboName = ComboNameField.ToString()
                            End If
                            If DistField IsNot Nothing Then
                                distValue = DistField.ToString()
                            End If
                            If YearField IsNot Nothing Then
                                yearValue = YearField.ToString()
                            End If

                            ' The code is padded to CodeLength on the side the spec chooses. With
                            ' length 4, a space and pad-right, "AB" becomes "AB  " and displays as
                            ' "AB   - Name". With length 6, "0" and pad-left, "123" becomes
                            ' "000123".
                            If CodePadRight Then
                                newDR(STR_ComboCode) = comboCode.PadRight(CodeLength, CodePaddingChar)
                                newDR(STR_DisplayCodeFirst) = comboCode.PadRight(CodeLength, CodePaddingChar) & " - " & comboName
                            Else
                                newDR(STR_ComboCode) = comboCode.PadLeft(CodeLength, CodePaddingChar)
                                newDR(STR_DisplayCodeFirst) = comboCode.PadLeft(CodeLength, CodePaddingChar) & " - " & comboName
                            End If
                            newDR(STR_ComboName) = comboName
                            ' The name-first display uses the raw, unpadded code, for example
                            ' "Name (AB)".
                            newDR(STR_DisplayNameFirst) = comboName & " (" & comboCode & ")"
                            newDR(STR_GetAllDist) = distValue
                            newDR(STR_GetAllYear) = yearValue
                            ' The packed record string is kept so lookups such as GetARecordAsDLL
                            ' can rebuild the full object later without another server call.
                            newDR(STR_DllRecord) = s

                            ' Every field of the record type is also copied into a column of the
                            ' same name, so _resultDT must already have a column for each field or
                            ' the assignment throws.
                            Dim fields As FieldInfo() = RecordDataType.GetFields()
                            If fields IsNot Nothing Then
                                For Each fld As FieldInfo In fields
                                    Dim tmp As String = fld.Name
                                    ' These three names are skipped and get no column.
                                    If tmp <> "Tag" AndAlso tmp <> "ExtraData" AndAlso tmp <> "IsDirty" Then
                                        ' An array field is spread over numbered columns starting
                                        ' at 1. A three-element array Amt fills Amt_1, Amt_2 and
                                        ' Amt_3. A failure drops the rest of that array but keeps
                                        ' the row.
                                        If fld.FieldType.IsArray Then
                                            Try
                                                Dim a As Array = fld.GetValue(objDLLPERPAY)
                                                For j As Integer = 0 To a.Length - 1
                                                    newDR(fld.Name & "_" & (j + 1).ToString) = a.GetValue(j)
                                                Next
                                            Catch ex As Exception
                                                'Kill the error and keep going - shouldn't happen anyway
                                            End Try
                                        Else
                                            ' Scalar fields are stored as their boxed value, so
                                            ' the column type must accept the field's type.
                                            newDR(fld.Name) = fld.GetValue(objDLLPERPAY)
                                        End If
                                    End If
                                Next
                            End If
                            _resultDT.Rows.Add(newDR)
                        End If
                        ' Advancing by RecordSize assumes every record in the batch has the same
                        ' fixed length.
                        Pos = Pos + RecordSize
                    Next
                Case "03"
                    Try
                        ' Substring(64, 16) takes the 16 characters starting at zero-based index
                        ' 64, which are characters 65 to 80. A shorter strInfo throws and leaves
                        ' DateTimeStamp unchanged.
                        DateTimeStamp = strInfo.Substring(64, 16)
                    Catch ex As Exception
                        'nothing to do - should not happen
                    End Try
                    _IsProcessing = False
                Case "04"
                    _IsProcessing = False
                Case Else
                    _IsProcessing = False
            End Select
        End Sub
        ''' <summary>
        ''' Timeout callback. Because it is Shared, the _IsProcessing it clears is shared, so a
        ''' timeout on any request ends the wait for all of them.
        ''' </summary>
        Private Shared Sub HandleScheduleTimeout(ByVal sender As Object)
            _IsProcessing = False
        End Sub
    End Class

    Public Class PERPAY_M_FREEZE_SSR_CACHE
        Inherits MasterfileDataCacheNonStatic.DistrictDrivenMasterfileBaseClass(Of PERPAY.M_FREEZE_SSR)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' Freeze reasons are keyed by district only, because the year field name is empty,
                ' and use two-character codes padded right with spaces.
                Return New MasterfileCodeSpec(2, " "c, True, "FsrCode", "FsrName", "FsrDiNo", "", "Freeze Placement Reasons")
            End Get
        End Property

    End Class

    Public Class PERPAY_D_DIST_POSITION_CACHE
        Inherits MasterfileDataCacheNonStatic.DistrictYearDrivenMasterfileBaseClass(Of PERPAY.D_DIST_POSITION)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' Positions use six-character codes padded left with zeros, so "42" is stored and
                ' shown as "000042".
                Return New MasterfileCodeSpec(6, "0"c, False, "Code", "Name", "Dist", "Year", "District Authorized Positions/STD")
            End Get
        End Property

    End Class

    Public Class PERPAY_D_PC_POSITION_CACHE
        Inherits MasterfileDataCacheNonStatic.DistrictYearDrivenMasterfileBaseClass(Of PERPAY.D_PC_POSITION)


        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(6, "0"c, False, "Code", "Name", "Dist", "Year", "District Authorized Positions/ENH")
            End Get
        End Property


    End Class

    Public Class PERPAY_D_PC_RANGE_DEF_CACHE
        Inherits MasterfileDataCacheNonStatic.DistrictYearDrivenMasterfileBaseClass(Of PERPAY.D_PC_RANGE_DEF)


        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' Ranges use four-character codes padded right with spaces; GetARecordAsDLL in the
                ' matrix cache pads its range the same way before matching.
                Return New MasterfileCodeSpec(4, " "c, True, "PraRange", "PraName", "PraDist", "PraYrNo", "Salary Schedule Ranges/ENH")
            End Get
        End Property

        ''' <summary>
        ''' Narrows the district/year table to one salary schedule and model before binding. An
        ''' empty district or year returns with the control left untouched.
        ''' </summary>
        Public Overloads Sub PopulateComboBox(dist As String, year As String, SalarySchedule As String, ModelNo As String, IncludeBlankLine As Boolean, sortMode As MasterfileSortMode, display As DisplayMode, ByRef ctl As LorroZo.GUI.Controls.TELTANORComboBox)
            If String.IsNullOrEmpty(dist) OrElse String.IsNullOrEmpty(year) Then
                Exit Sub
            End If

            Try
                Dim key As String = GetDistFYKey(dist, year)
                ' The table for this district and year is loaded on first use. Later calls reuse
                ' the cached copy until it is removed elsewhere.
                If Not _internalDS.Tables.Contains(key) Then
                    GetRecordsFromDatabaseForDistrictYear(dist, year)
                End If

                Dim ResultTable As New DataTable
                ' Copy followed by Clear gives an empty table with the cached schema, so the combo
                ' gets its own rows and sorting it cannot disturb the cache.
                ResultTable = _internalDS.Tables(key).Copy()
                ResultTable.Clear()
                ' The values are inserted as given, with no padding, so they must already match
                ' the stored column text exactly.
                Dim comboFilter As String = "PraDiNo= '" & dist & "'" _
                                            & "and PraYrNo= '" & year & "'" _
                                            & " and PraSsNo= '" & SalarySchedule & "'" _
                                            & " and PraModelNo= '" & ModelNo & "'"

                For Each dr As DataRow In _internalDS.Tables(key).Select(comboFilter)
                    Try
                        ' A failed import skips only that row.
                        ResultTable.ImportRow(dr)
                    Catch ex As Exception
                        'Kill the error and keep going - probably duplicate row in the selected set.
                    End Try
                Next

                ' The blank row has an empty code. An ascending code sort places it ahead of real
                ' codes.
                If IncludeBlankLine Then
                    Dim newDR As DataRow = ResultTable.NewRow()
                    newDR(STR_ComboCode) = ""
                    newDR(STR_ComboName) = ""
                    newDR(STR_DisplayCodeFirst) = ""
                    newDR(STR_DisplayNameFirst) = ""
                    ResultTable.Rows.Add(newDR)
                End If

                Try
                    Dim comboSortMember As String = ""
                    If sortMode = MasterfileSortMode.ByName Then
                        comboSortMember = STR_ComboName
                    Else
                        comboSortMember = STR_ComboCode
                    End If
                    ' Only the view is sorted. The rows keep insertion order, and the control
                    ' shows the sorted view because it binds through DefaultView.
                    ResultTable.DefaultView.Sort = comboSortMember & " ASC"
                Catch ex As Exception
                    'Should not happen - but kill the error anyway
                End Try

                ' The current selection is read before DataSource is replaced, so the same code
                ' can be reselected if it is still in the new list.
                Dim selectedString As String = ""
                Try
                    If Not IsNothing(ctl.SelectedValue) Then
                        selectedString = ctl.SelectedValue.ToString
                    End If
                Catch ex As Exception
                    'kill the error and keep going.  It's better to have no initial selection than to crash.
                End Try

                Try
                    With ctl
                        .DataSource = ResultTable
                        If display = DisplayMode.CodeFirst Then
                            .DisplayMember = STR_DisplayCodeFirst
                        Else
                            .DisplayMember = STR_DisplayNameFirst
                        End If
                        .ValueMember = STR_ComboCode
                        ' If the old value is absent from the new rows, nothing ends up selected.
                        .SelectedValue = selectedString
                    End With
                Catch ex As Exception
                    'Should not happen - but kill the error and keep going.
                End Try

            Catch ex As Exception
                'Kill the error and keep going.
            End Try

        End Sub
    End Class

    Public Class PERPAY_D_PC_CELL_VALUE_CACHE
        Inherits MasterfileDataCacheNonStatic.DistrictYearDrivenMasterfileBaseClass(Of PERPAY.D_PC_CELL_VALUE)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' Steps are keyed by district only, because the year field name is empty, and use
                ' two-character codes padded left with zeros.
                Return New MasterfileCodeSpec(2, "0"c, False, "PstStepC", "", "PstDiNo", "", "Salary Schedule Steps/ENH")
            End Get
        End Property

    End Class

    Public Class PERPAY_D_SCHED_MATRIX_CACHE
        Inherits MasterfileDataCacheNonStatic.DistrictYearDrivenMasterfileBaseClass(Of PERPAY.D_SCHED_MATRIX)


        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' Matrix entries have no description field, and their four-character range codes
                ' are padded right with spaces.
                Return New MasterfileCodeSpec(4, " "c, True, "SsRange", "", "DiNo", "YrNo", "Salary Schedule Ranges/STD")
            End Get
        End Property
        ''' <summary>
        ''' Same flow as the range definition version, but filtered on the matrix columns SsDiNo,
        ''' SsYrNo, SsNo and SsModelNo.
        ''' </summary>
        Public Overloads Sub PopulateComboBox(dist As String, year As String, SalarySchedule As String, ModelNo As String, IncludeBlankLine As Boolean, sortMode As MasterfileSortMode, display As DisplayMode, ByRef ctl As LorroZo.GUI.Controls.TELTANORComboBox)
            If String.IsNullOrEmpty(dist) OrElse String.IsNullOrEmpty(year) Then
                Exit Sub
            End If

            Try
                Dim key As String = GetDistFYKey(dist, year)
                If Not _internalDS.Tables.Contains(key) Then
                    GetRecordsFromDatabaseForDistrictYear(dist, year)
                End If

                Dim ResultTable As New DataTable
                ResultTable = _internalDS.Tables(key).Copy()
                ResultTable.Clear()
                Dim comboFilter As String = "SsDiNo= '" & dist & "'" _
                                            & "and SsYrNo= '" & year & "'" _
                                            & " and SsNo= '" & SalarySchedule & "'" _
                                            & " and SsModelNo= '" & ModelNo & "'"

                For Each dr As DataRow In _internalDS.Tables(key).Select(comboFilter)
                    Try
                        ResultTable.ImportRow(dr)
                    Catch ex As Exception
                        'Kill the error and keep going - probably duplicate row in the selected set.
                    End Try
                Next

                If IncludeBlankLine Then
                    Dim newDR As DataRow = ResultTable.NewRow()
                    newDR(STR_ComboCode) = ""
                    newDR(STR_ComboName) = ""
                    newDR(STR_DisplayCodeFirst) = ""
                    newDR(STR_DisplayNameFirst) = ""
                    ResultTable.Rows.Add(newDR)
                End If

                Try
                    Dim comboSortMember As String = ""
                    If sortMode = MasterfileSortMode.ByName Then
                        comboSortMember = STR_ComboName
                    Else
                        comboSortMember = STR_ComboCode
                    End If
                    ResultTable.DefaultView.Sort = comboSortMember & " ASC"
                Catch ex As Exception
                    'Should not happen - but kill the error anyway
                End Try

                Dim selectedString As String = ""
                Try
                    If Not IsNothing(ctl.SelectedValue) Then
                        selectedString = ctl.SelectedValue.ToString
                    End If
                Catch ex As Exception
                    'kill the error and keep going.  It's better to have no initial selection than to crash.
                End Try

                Try
                    With ctl
                        .DataSource = ResultTable
                        If display = DisplayMode.CodeFirst Then
                            .DisplayMember = STR_DisplayCodeFirst
                        Else
                            .DisplayMember = STR_DisplayNameFirst
                        End If
                        .ValueMember = STR_ComboCode
                        .SelectedValue = selectedString
                    End With
                Catch ex As Exception
                    'Should not happen - but kill the error and keep going.
                End Try

            Catch ex As Exception
                'Kill the error and keep going.
            End Try

        End Sub
        ''' <summary>
        ''' Returns the first matrix record for the given district, year, schedule, range and model,
        ''' rebuilt from its stored packed string. It returns Nothing when a key is empty, no row
        ''' matches or any step throws.
        ''' </summary>
        Public Function GetARecordAsDLL(ByVal dist As String, ByVal year As String, SalarySchedule As String, Range As String, ModelNo As String) As PERPAY.D_SCHED_MATRIX

            ' Range is not among these checks. A Nothing range makes PadRight throw below, and the
            ' Catch turns that into Nothing.
            If String.IsNullOrEmpty(dist) Then
                Return Nothing
            ElseIf String.IsNullOrEmpty(year) Then
                Return Nothing
            ElseIf String.IsNullOrEmpty(SalarySchedule) Then
                Return Nothing
            ElseIf String.IsNullOrEmpty(ModelNo) Then
                Return Nothing
            End If

            Try

                Dim key As String = GetDistFYKey(dist, year)
                With _internalDS
                    If Not .Tables.Contains(key) Then
                        GetRecordsFromDatabaseForDistrictYear(dist, year)
                    End If

                    ' The range is padded to the stored four-character form, so "12" matches "12
                    ' ".
                    Dim filter As String = "SsDiNo= '" & dist & "'" _
                                           & "and SsYrNo= '" & year & "'" _
                                           & " and SsNo= '" & SalarySchedule & "'" _
                                           & " and SSRange= '" & Range.PadRight(4, " "c) & "'" _
                                           & " and SsModelNo= '" & ModelNo & "'"
                    Dim rows As DataRow() = .Tables(key).Select(filter)
                    If rows.Length > 0 Then
                        ' Only the first match is used even if the filter selects several rows.
                        Return GetDLLObjectFromString(rows(0)(STR_DllRecord).ToString)
                    End If
                End With

            Catch ex As Exception
                'kill the error and keep going
            End Try
            Return Nothing

        End Function
    End Class

#End Region

#Region "DB - Contantly Used"

    Public Class PERPAY_M_CONTRACT_TYPE_CACHE
        Inherits MasterfileDataCacheNonStatic.DistrictDrivenMasterfileBaseClass(Of PERPAY.M_CONTRACT_TYPE)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' Contract types are district-keyed with two-character codes padded right with
                ' spaces.
                Return New MasterfileCodeSpec(2, " "c, True, "Code", "Name", "Dist", "", "Contract Types")
            End Get
        End Property

    End Class

    Public Class PERPAY_M_SEN_CLASS_CACHE
        Inherits MasterfileDataCacheNonStatic.DistrictDrivenMasterfileBaseClass(Of PERPAY.M_SEN_CLASS)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, " "c, True, "Code", "Name", "Dist", "", "Seniority Class")
            End Get
        End Property

    End Class

    Public Class PERPAY_M_PAF_CODES_CACHE
        Inherits MasterfileDataCacheNonStatic.DistrictDrivenMasterfileBaseClass(Of PERPAY.M_PAF_CODES)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' PAF actions use four-character codes and read the district from the DiNo field.
                Return New MasterfileCodeSpec(4, " "c, True, "Code", "Name", "DiNo", "", "PAF Actions")
            End Get
        End Property

    End Class

    Public Class PERPAY_M_PAY_TYPE_CACHE
        Inherits MasterfileDataCacheNonStatic.CodeDrivenMasterfileBaseClass(Of PERPAY.M_PAY_TYPE)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' Pay types have neither district nor year field, so the whole set lives under the
                ' single key from GetAllKey.
                Return New MasterfileCodeSpec(4, " "c, True, "Code", "Name", "", "", "Pay Types")
            End Get
        End Property

        ''' <summary>
        ''' Binds every pay type to a grid combo column. There is no filter and no selection to
        ''' restore, because grid cells keep their own values.
        ''' </summary>
        Public Sub PopulateGridComboBox(IncludeBlankLine As Boolean, sortMode As MasterfileSortMode, display As DisplayMode, ByRef ctl As DataGridViewComboBoxColumn)
            Try

                ' One table holds all pay types, loaded on first use.
                Dim key As String = MasterfileDataCacheNonStatic.GetAllKey()
                If Not _internalDS.Tables.Contains(key) Then
                    GetRecordsFromDatabase()
                End If

                Dim ResultTable As New DataTable
                ' Copy without Clear keeps every row, unlike the filtered populate methods.
                ResultTable = _internalDS.Tables(key).Copy()

                If IncludeBlankLine Then
                    Dim newDR As DataRow = ResultTable.NewRow()
                    ' The blank item's value is CodeLength spaces (four here) instead of an empty
                    ' string, so a cell holding an all-blank padded code still matches an item.
                    newDR(STR_ComboCode) = New String(" "c, CodeLength)
                    newDR(STR_ComboName) = ""
                    newDR(STR_DisplayCodeFirst) = ""
                    newDR(STR_DisplayNameFirst) = ""
                    ResultTable.Rows.Add(newDR)
                End If

                Try
                    Dim comboSortMember As String = ""
                    If sortMode = MasterfileSortMode.ByName Then
                        comboSortMember = STR_ComboName
                    Else
                        comboSortMember = STR_ComboCode
                    End If
                    ' A failed sort setting leaves the rows in load order.
                    ResultTable.DefaultView.Sort = comboSortMember & " ASC"
                Catch ex As Exception
                    'Should not happen - but kill the error anyway
                End Try

                Try
                    With ctl
                        .DataSource = ResultTable
                        If display = DisplayMode.CodeFirst Then
                            .DisplayMember = STR_DisplayCodeFirst
                        Else
                            .DisplayMember = STR_DisplayNameFirst
                        End If
                        ' No DataPropertyName is set here; that binding is left to the caller.
                        .ValueMember = STR_ComboCode
                    End With
                Catch ex As Exception
                    'Should not happen - but kill the error and keep going.
                End Try

            Catch ex As Exception
                'Kill the error and keep going.
            End Try
        End Sub

    End Class

    Public Class PERPAY_M_BARG_UNIT_CACHE
        Inherits MasterfileDataCacheNonStatic.DistrictDrivenMasterfileBaseClass(Of PERPAY.M_BARG_UNIT)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' Bargaining units are district-keyed with two-character codes padded left with
                ' zeros.
                Return New MasterfileCodeSpec(2, "0"c, False, "Code", "Name", "Dist", "", "Bargaining Units")
            End Get
        End Property

    End Class

#End Region

#Region "RETIREMENT"

    Public Class PERPAY_RET_EDITS_CACHE
        Inherits MasterfileDataCacheNonStatic.CodeDrivenMasterfileBaseClass(Of PERPAY.RET_EDITS)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' Code and name both read the Rs field, so name-first display shows the code
                ' twice.
                Return New MasterfileCodeSpec(2, "0"c, False, "Rs", "Rs", "", "", "Retirement Edits")
            End Get
        End Property

        ''' <summary>
        ''' Checks an 8-character code against the retirement edits for one retirement system. On a
        ''' match it returns True and fills objRET_EDITS with the first matching record. Otherwise
        ''' objRET_EDITS keeps whatever the caller passed.
        ''' </summary>
        Public Function IsACPCValid(ByVal code As String, RetSystem As String, ByRef objRET_EDITS As PERPAY.RET_EDITS
                                    ) As Boolean

            '|Ac||Pc||Cc|
            Dim bReturn As Boolean = False
            ' Blank and wrong-length codes are rejected before any load, so an invalid code never
            ' triggers a database read.
            If Trim(code) = "" Then Return False
            If code.Length <> 8 Then Return False
            'get all and put it in a dataview .
            Dim key As String = GetAllKey()
            If Not _internalDS.Tables.Contains(key) Then
                GetRecordsFromDatabase()

            End If

            ' Characters 3 and 6 act as separators and are ignored, so "01-23-45" yields Ac "01",
            ' Pc "23" and Cc "45". The system is zero-padded, so "5" becomes "05".
            Dim ACPCFilter As String = "Rs= '" & RetSystem.PadLeft(2, "0"c) & "'" _
                                        & "and Ac= '" & Mid(code, 1, 2) & "'" _
                                        & " and Pc= '" & Mid(code, 4, 2) & "'" _
                                        & " and Cc= '" & Mid(code, 7, 2) & "'"
            ' creates a dataview and qsscombobox does not take dataview as the datasoure.
            Dim ValidACPC As New DataView(_internalDS.Tables(key), ACPCFilter, "Rs", DataViewRowState.CurrentRows)
            ' The loop stops at the first row that parses. A row whose stored string fails to
            ' convert is skipped and the next is tried.
            For Each dr As DataRowView In ValidACPC
                Try
                    objRET_EDITS = GetDLLObjectFromString(dr(STR_DllRecord).ToString)
                    bReturn = True
                    Exit For
                Catch ex As Exception
                    'Kill the error and keep going.
                End Try
            Next
            ' False means no row matched or none could be converted.
            Return bReturn
        End Function


    End Class

#End Region

#Region "Deduction"

    Partial Public Class PERPAY_M_STA_DED_PROFLE_CACHE
        Inherits MasterfileDataCacheNonStatic.CodeDrivenMasterfileBaseClass(Of PERPAY.M_STA_DED_PROFLE)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' Deduction profiles use six-character codes padded right with spaces and are held
                ' under a single all-records key.
                Return New MasterfileCodeSpec(6, " "c, True, "MspProfile", "MspName", "", "", "Statutory Deduction Profiles")
            End Get
        End Property

        ''' <summary>
        ''' Returns the profiles that have a county link row for the given district. SendAll False
        ''' keeps only sequence "01" rows. An empty district returns Nothing rather than an empty
        ''' table.
        ''' </summary>
        Public Function GetLinkedStaDedProfile(dist As String, IncludeBlankLine As Boolean, SendAll As Boolean) As DataTable
            Dim ResultTable As New DataTable
            Try

                If String.IsNullOrEmpty(dist) Then
                    Return Nothing
                End If
                Dim key As String = GetAllKey()
                If Not _internalDS.Tables.Contains(key) Then
                    GetRecordsFromDatabase()


                End If

                ' The result is an empty copy of the cached schema. Its name is set to the cache
                ' key so it matches the source table's name.
                ResultTable = _internalDS.Tables(key).Copy()
                ResultTable.Clear()
                ResultTable.TableName = key
                ' The blank row is added before any profile rows and is not sorted, so it stays
                ' first in row order.
                If IncludeBlankLine Then
                    Dim newDR As DataRow = ResultTable.NewRow()
                    newDR(STR_ComboCode) = ""
                    newDR(STR_ComboName) = ""
                    newDR(STR_DisplayCodeFirst) = ""
                    newDR(STR_DisplayNameFirst) = ""
                    ResultTable.Rows.Add(newDR)
                End If
                ' Only profiles stored under district "00" are considered.
                Dim comboFilter As String = "MspDiNo='00'"
                If Not SendAll Then
                    comboFilter += " and MspSeqNo ='01'"
                End If
                Dim rows As DataRow() = _internalDS.Tables(key).Select(comboFilter)
                ' If the county link is present for the distrct.
                ' Only such profile will be displayed 
                Dim M_county_link As New DataTable
                ' County links come from the static MasterfileDataCache, not this instance's
                ' cache, and are fetched with the year value "XX".
                M_county_link = MasterfileDataCache.PERPAY_M_COUNTY_LINK_CACHE.GetAllForDistrictYear(dist, "XX")
                For Each dr As DataRow In rows
                    Try
                        ' The district is zero-padded to 2 and the profile code space-padded to 8
                        ' to match the link table's stored widths. For example, district "7" and
                        ' profile "AB" look for DiNo "07" and XxNo "AB      " with RecID "SP".
                        Dim dvfilter As String = "DiNo= '" & dist.PadLeft(2, "0"c) & "' and YrNo= '" & "XX" & "' and XxNo= '" & dr("MspProfile").ToString.PadRight(8, " "c) & "' and RecID= '" & "SP" & "'"
                        Dim dvCountyLink As New DataView(M_county_link, dvfilter, "RecID", DataViewRowState.CurrentRows)
                        ' A profile with at least one link row is imported. Any error for one
                        ' profile skips just that profile.
                        If dvCountyLink.Count > 0 Then
                            ResultTable.ImportRow(dr)
                        End If
                    Catch ex As Exception
                    End Try
                Next


            Catch ex As Exception
                'Kill the error and keep going.
            End Try
            ' An exception after the copy returns whatever rows were gathered so far. If it
            ' happens before the copy, an empty table with no columns is returned.
            Return ResultTable
        End Function

    End Class

#End Region

#End Region


End Class
