' Defines the cache classes for pay-related masterfiles, each wrapping a record type in a
' district-driven, district-year-driven or code-driven base class and describing its code field,
' description field, district field and year field through a MasterfileCodeSpec. The schedule
' cache parses fixed-width records from socket response packets into the shared result table. It
' keeps only model "00" rows and releases the command socket when the closing status arrives. The
' range-definition and schedule-matrix caches add combo box loaders that filter a cached
' district/year table by salary schedule and model. The schedule-matrix cache can also rebuild a
' single record from the raw string stored in its row.
Imports LorroZo.Sockets

Imports LorroZo.Databases
Imports LorroZo.Databases.perpay
Imports LorroZo.Databases.Payroll
Imports LorroZo.Databases.Budget
Imports LorroZo.Databases.Insurance

Imports TELTANORNetBase
Imports TELTANORNetControls

Imports System.Reflection

#Region "Class Declarations"
Partial Public NotInheritable Class MasterfileDataCache

#Region "Master Code File - Perpay"

    '#### MASTER FILE CODE TEMPLATE
    '#### Template code must be incorporated in Master File Data Cache Wrapper

#Region "D_PC_SCHEDULE"
    Partial Public Class PERPAY_D_PC_SCHEDULE_STANDARD_CACHE
        Inherits DistrictYearDrivenMasterfileBaseClass(Of PERPAY_D_PC_SCHEDULE_STANDARD_CACHE, D_PC_SCHEDULE)

        ''' <summary>
        ''' Handles one response packet per call. Status "02" carries data and leaves _socketBusy
        ''' untouched, so further packets are still expected. "03" records the time stamp and frees
        ''' the socket. "04" and any unknown status only free the socket. "00" and "01" are ignored.
        ''' </summary>
        Private Shared Sub ProcessGetScheduleRecords(ByVal sender As QSSTCPClientProxy, ByVal msg As TELTANORCommandPacket)

            Select Case msg.Status
                Case "00", "01"
                Case "02"
                    '--- Start by reading response and processing it
                    Dim pos As Integer = 1
                    ' Records are fixed-width slices of RecordSize characters read with the
                    ' 1-based Mid; with RecordSize 120 and Num_Recs 3, they start at positions 1,
                    ' 121 and 241.
                    For i = 1 To CInt(msg.CommandInfo.Num_Recs)

                        Dim sDLL As String = Mid(msg.Message, pos, RecordSize)
                        Dim NewDLLObject As D_PC_SCHEDULE = GetDLLObjectFromString(sDLL)

                        'THIS HAS TO BE THE 0 MODEL ONLY
                        If NewDLLObject.ModelNo = "00" Then

                            Dim NewResultRecord As DataRow = _resultDT.NewRow

                            ' The CodeSpec names are looked up with GetField, so they must be
                            ' exact public field names on the record type.
                            Dim ComboCode As Object = NewDLLObject.GetType.GetField(CodeSpec.CodeFieldName).GetValue(NewDLLObject)
                            Dim ComboName As Object = NewDLLObject.GetType.GetField(CodeSpec.DescFieldName).GetValue(NewDLLObject)
                            Dim GetAllDist As Object = Nothing
                            ' An empty district or year field name skips the reflection lookup and
                            ' leaves that column as an empty string.
                            If CodeSpec.DistFieldName <> "" Then
                                GetAllDist = NewDLLObject.GetType.GetField(CodeSpec.DistFieldName).GetValue(NewDLLObject)
                            End If
                            Dim GetAllYear As Object = Nothing
                            If CodeSpec.YearFieldName <> "" Then
                                GetAllYear = NewDLLObject.GetType.GetField(CodeSpec.YearFieldName).GetValue(NewDLLObject)
                            End If

                            Dim sComboCode As String = String.Empty
                            Dim sComboName As String = String.Empty
                            Dim sGetAllDist As String = String.Empty
                            Dim sGetAllYear As String = String.Empty
                            If ComboCode IsNot Nothing Then sComboCode = ComboCode.ToString
                            If ComboName IsNot Nothing Then sComboName = ComboName.ToString
                            If GetAllDist IsNot Nothing Then sGetAllDist = GetAllDist.ToString
                            If GetAllYear IsNot Nothing Then sGetAllYear = GetAllYear.ToString

                            ' Padding only widens short codes and never truncates them. A code "7"
                            ' with length 4 and pad "0" gives "0007" on the left or "7000" on the
                            ' right, and the code-first display becomes "0007 - name".
                            If CodePadRight Then
                                NewResultRecord(STR_ComboCode) = sComboCode.PadRight(CodeLength, CodePaddingChar)
                                NewResultRecord(STR_DisplayCodeFirst) = sComboCode.PadRight(CodeLength, CodePaddingChar) & " - " & sComboName
                            Else
                                NewResultRecord(STR_ComboCode) = sComboCode.PadLeft(CodeLength, CodePaddingChar)
                                NewResultRecord(STR_DisplayCodeFirst) = sComboCode.PadLeft(CodeLength, CodePaddingChar) & " - " & sComboName
                            End If
                            NewResultRecord(STR_ComboName) = sComboName
                            ' The name-first display uses the unpadded code, for example "Payroll
                            ' (7)".
                            NewResultRecord(STR_DisplayNameFirst) = sComboName & " (" & sComboCode & ")"
                            NewResultRecord(STR_GetAllDist) = sGetAllDist
                            NewResultRecord(STR_GetAllYear) = sGetAllYear
                            ' The raw fixed-width slice is kept so a record object can later be
                            ' rebuilt from the row, as GetARecordAsDLL does.
                            NewResultRecord(STR_DllRecord) = sDLL

                            ' Copies every public field of the record type into a column of the
                            ' same name, except Tag, ExtraData and IsDirty. The result table must
                            ' already hold those columns.
                            Dim Arr() As System.Reflection.FieldInfo = RecordDataType.GetFields
                            If Arr IsNot Nothing Then
                                For Each fi As FieldInfo In Arr
                                    If fi.Name <> "Tag" AndAlso fi.Name <> "ExtraData" AndAlso fi.Name <> "IsDirty" Then
                                        ' An array field of length 3 named Amt fills the columns
                                        ' Amt_1, Amt_2 and Amt_3. Any error stops that array's
                                        ' copy silently, and the elements already written stay.
                                        If fi.FieldType.IsArray = True Then
                                            Try
                                                Dim a As Array = fi.GetValue(NewDLLObject)
                                                For j As Integer = 0 To a.Length - 1
                                                    NewResultRecord(fi.Name & "_" & (j + 1).ToString) = a.GetValue(j)
                                                Next
                                            Catch ex As Exception
                                            End Try
                                        Else
                                            NewResultRecord(fi.Name) = fi.GetValue(NewDLLObject)
                                        End If
                                    End If
                                Next
                            End If

                            _resultDT.Rows.Add(NewResultRecord)
                        End If

                        ' The position advances for every record, including skipped models, so
                        ' later slices stay aligned.
                        pos = pos + RecordSize
                    Next
                Case "03"
                    Try
                        ' Substring is 0-based, so this reads characters 65 through 80 of the
                        ' message. A shorter message throws, is swallowed, and leaves the previous
                        ' stamp in place.
                        DateTimeStamp = msg.Message.Substring(64, 16)
                    Catch ex As Exception
                    End Try
                    ' Clearing the flag lets the next masterfile command use the socket.
                    MasterfileCommands._socketBusy = False
                Case "04"
                    MasterfileCommands._socketBusy = False
                Case Else
                    MasterfileCommands._socketBusy = False
            End Select

        End Sub


    End Class
#End Region

#Region "M_FREEZE_SSR"
    ''' <summary>
    ''' Freeze reason codes cached per district only: a 2-wide, space-padded code with the True
    ''' flag, and no year field given.
    ''' </summary>
    Public Class PERPAY_M_FREEZE_SSR_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY_M_FREEZE_SSR_CACHE, M_FREEZE_SSR)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, " "c, True,
                                    "FsrCode", "FsrName",
                                    "FsrDiNo", "", "Freeze Placement Reasons")
            End Get
        End Property

    End Class
#End Region

#Region "D_DIST_POSITION"
    ''' <summary>
    ''' Position codes cached per district and year: 6 wide, zero-padded, with the False flag.
    ''' </summary>
    Public Class PERPAY_D_DIST_POSITION_CACHE
        Inherits DistrictYearDrivenMasterfileBaseClass(Of PERPAY_D_DIST_POSITION_CACHE, D_DIST_POSITION)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(6, "0"c, False,
                                    "Code", "Name",
                                    "Dist", "Year", "District Authorized Positions/STD")
            End Get
        End Property

    End Class
#End Region

#Region "D_PC_POSITION"
    ''' <summary>
    ''' Uses the same spec shape as the district position cache, on a different record type and
    ''' caption.
    ''' </summary>
    Public Class PERPAY_D_PC_POSITION_CACHE
        Inherits DistrictYearDrivenMasterfileBaseClass(Of PERPAY_D_PC_POSITION_CACHE, D_PC_POSITION)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(6, "0"c, False,
                                                          "Code", "Name",
                                                          "Dist", "Year", "District Authorized Positions/ENH")
            End Get
        End Property

    End Class
#End Region

#Region "D_PC_RANGE_DEF"
    ''' <summary>
    ''' Range codes are 4 wide and space-padded. The class adds a loader that narrows the list to
    ''' one salary schedule and model.
    ''' </summary>
    Public Class PERPAY_D_PC_RANGE_DEF_CACHE
        Inherits DistrictYearDrivenMasterfileBaseClass(Of PERPAY_D_PC_RANGE_DEF_CACHE, D_PC_RANGE_DEF)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(4, " "c, True,
                                    "PraRange", "PraName",
                                    "PraDist", "PraYrNo", "Salary Schedule Ranges/ENH")
            End Get
        End Property

        '106956: MasterfileDataCache doesn't support ComboBox SSModel and SSRange
        Public Overloads Shared Sub PopulateComboBox(
                dist As String, year As String,
                SalarySchedule As String,
                ModelNo As String,
                IncludeBlankLine As Boolean, sortMode As MasterfileSortMode, display As DisplayMode,
                ByRef ctl As LorroZo.GUI.Controls.TELTANORComboBox)
            '--- If dist and year are empty then do nothing
            If String.IsNullOrEmpty(dist) Then Exit Sub
            ' Both district and year are needed to build the cache key, so an empty value leaves
            ' the control untouched.
            If String.IsNullOrEmpty(year) Then Exit Sub

            ' Any failure anywhere below is swallowed, and the control keeps whatever it had
            ' before.
            Try
                Dim key As String = GetDistFYKey(dist, year)
                '--- If The year is not yet cached into memory then add it
                If _mySingleton._internalDS.Tables.Contains(key) = False Then
                    ' Loads the whole district/year table on first use. Later calls for the same
                    ' key reuse it from memory.
                    _mySingleton.GetRecordsFromDatabaseForDistrictYear(dist, year)
                End If

                '--- copy the whole FY table into the combobox table
                Dim cbTable As New DataTable
                ' Copy then Clear gives an empty table with the cached table's columns, ready to
                ' receive only the matching rows.
                cbTable = _mySingleton._internalDS.Tables(key).Copy

                cbTable.Clear()

                '-- Added the search for the Salary Schedule 
                '-- 106956: MasterfileDataCache doesn't support ComboBox SSModel and SSRange
                Dim SearchStr As String = "PraDiNo= '" & dist & "'and PraYrNo= '" & year & "' and PraSsNo= '" & SalarySchedule & "' and PraModelNo= '" & ModelNo & "'"
                Dim Ret() As DataRow = _mySingleton._internalDS.Tables(key).Select(SearchStr)
                For Each r As DataRow In Ret
                    Try
                        ' Import failures skip just that row.
                        cbTable.ImportRow(r)
                    Catch ex As Exception
                    End Try
                Next

                ' The blank row sets only the four combo columns, so its other columns stay
                ' DBNull. It is sorted with the rest, so an empty code or name sorts first.
                If IncludeBlankLine Then
                    Dim l As DataRow = cbTable.NewRow()
                    l(STR_ComboCode) = ""
                    l(STR_ComboName) = ""
                    l(STR_DisplayCodeFirst) = ""
                    l(STR_DisplayNameFirst) = ""
                    cbTable.Rows.Add(l)
                End If

                Try
                    Dim sortExpr As String = ""
                    If sortMode = MasterfileSortMode.ByName Then
                        sortExpr = STR_ComboName
                    Else
                        sortExpr = STR_ComboCode
                    End If
                    ' Sorting the default view is enough, because binding to the table shows its
                    ' default view.
                    cbTable.DefaultView.Sort = sortExpr & " ASC"
                Catch ex As Exception
                End Try

                '--- Remember the current selection
                Dim selKey As String = ""
                Try
                    ' The current value is captured before the data source is replaced, because
                    ' rebinding changes the selection.
                    If Not IsNothing(ctl.SelectedValue) Then
                        selKey = ctl.SelectedValue.ToString
                    End If
                Catch ex As Exception
                End Try

                Try
                    With ctl
                        '--- finally assign
                        .DataSource = cbTable
                        If display = DisplayMode.CodeFirst Then
                            .DisplayMember = STR_DisplayCodeFirst
                        Else
                            .DisplayMember = STR_DisplayNameFirst
                        End If
                        ' Binding uses the padded code as the value, so callers comparing
                        ' SelectedValue must use the padded form.
                        .ValueMember = STR_ComboCode
                        '--- Reset to the previous selected value
                        .SelectedValue = selKey
                    End With
                Catch ex As Exception
                End Try
            Catch ex As Exception
            End Try


        End Sub

    End Class
#End Region

#Region "D_PC_CELL_VALUE"
    Public Class PERPAY_D_PC_CELL_VALUE_CACHE
        Inherits DistrictYearDrivenMasterfileBaseClass(Of PERPAY_D_PC_CELL_VALUE_CACHE, D_PC_CELL_VALUE)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, "0"c, False,
                                    "PstStepC", "",
                                    "PstDiNo", "", "Salary Schedule Steps/ENH")
            End Get
        End Property

    End Class
#End Region

#Region "D_SCHED_MATRIX"
    Public Class PERPAY_D_SCHED_MATRIX_CACHE
        Inherits DistrictYearDrivenMasterfileBaseClass(Of PERPAY_D_SCHED_MATRIX_CACHE, D_SCHED_MATRIX)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(4, " "c, True,
                                    "SsRange", "",
                                    "DiNo", "YrNo", "Salary Schedule Ranges/STD")
            End Get
        End Property

        ''' <summary>
        ''' Follows the same flow as the range-definition loader, including lazy loading, the schema
        ''' copy, the blank row, the sort and the selection restore. It filters on the SsDiNo,
        ''' SsYrNo, SsNo and SsModelNo columns instead.
        ''' </summary>
        Public Overloads Shared Sub PopulateComboBox(
                dist As String, year As String,
                SalarySchedule As String,
                ModelNo As String,
                IncludeBlankLine As Boolean, sortMode As MasterfileSortMode, display As DisplayMode,
                ByRef ctl As LorroZo.GUI.Controls.TELTANORComboBox)

            '--- If dist and year are empty then do nothing
            If String.IsNullOrEmpty(dist) Then Exit Sub
            If String.IsNullOrEmpty(year) Then Exit Sub

            Try
                Dim key As String = GetDistFYKey(dist, year)
                '--- If The year is not yet cached into memory then add it
                If _mySingleton._internalDS.Tables.Contains(key) = False Then
                    _mySingleton.GetRecordsFromDatabaseForDistrictYear(dist, year)
                End If

                '--- copy the whole FY table into the combobox table
                Dim cbTable As New DataTable
                cbTable = _mySingleton._internalDS.Tables(key).Copy

                cbTable.Clear()

                '-- Added the search for the Salary Schedule 
                '-- 106956: MasterfileDataCache doesn't support ComboBox SSModel and SSRange
                Dim SearchStr As String = "SsDiNo= '" & dist & "'and SsYrNo= '" & year & "' and SsNo= '" & SalarySchedule & "' and SsModelNo= '" & ModelNo & "'"
                Dim Ret() As DataRow = _mySingleton._internalDS.Tables(key).Select(SearchStr)
                For Each r As DataRow In Ret
                    Try
                        cbTable.ImportRow(r)
                    Catch ex As Exception
                    End Try
                Next

                If IncludeBlankLine Then
                    Dim l As DataRow = cbTable.NewRow()
                    l(STR_ComboCode) = ""
                    l(STR_ComboName) = ""
                    l(STR_DisplayCodeFirst) = ""
                    l(STR_DisplayNameFirst) = ""
                    cbTable.Rows.Add(l)
                End If

                Try
                    Dim sortExpr As String = ""
                    If sortMode = MasterfileSortMode.ByName Then
                        sortExpr = STR_ComboName
                    Else
                        sortExpr = STR_ComboCode
                    End If
                    cbTable.DefaultView.Sort = sortExpr & " ASC"
                Catch ex As Exception
                End Try

                '--- Remember the current selection
                Dim selKey As String = ""
                Try
                    If Not IsNothing(ctl.SelectedValue) Then
                        selKey = ctl.SelectedValue.ToString
                    End If
                Catch ex As Exception
                End Try

                Try
                    With ctl
                        '--- finally assign
                        .DataSource = cbTable
                        If display = DisplayMode.CodeFirst Then
                            .DisplayMember = STR_DisplayCodeFirst
                        Else
                            .DisplayMember = STR_DisplayNameFirst
                        End If
                        .ValueMember = STR_ComboCode
                        '--- Reset to the previous selected value
                        .SelectedValue = selKey
                    End With
                Catch ex As Exception
                End Try
            Catch ex As Exception
            End Try


        End Sub

        ''' <summary>
        ''' Never returns Nothing. A fresh empty D_SCHED_MATRIX comes back when a required argument
        ''' is empty, when no row matches, or when any step throws, including a Nothing Range.
        ''' Callers can't tell "not found" from "error".
        ''' </summary>
        Public Shared Function GetARecordAsDLL(dist As String, year As String, SalarySchedule As String, Range As String, ModelNo As String) As D_SCHED_MATRIX
            '--- If dist and year are empty then do nothing
            Dim RetDLL As New D_SCHED_MATRIX
            If String.IsNullOrEmpty(dist) Then Return RetDLL
            If String.IsNullOrEmpty(year) Then Return RetDLL
            If String.IsNullOrEmpty(SalarySchedule) Then Return RetDLL
            If String.IsNullOrEmpty(ModelNo) Then Return RetDLL

            ' Range isn't checked for empty here; an empty string pads to four spaces and is
            ' searched like any other value.
            Try
                Dim key As String = GetDistFYKey(dist, year)

                With _mySingleton._internalDS
                    '--- If The year is not yet cached into memory then add it
                    If .Tables.Contains(key) = False Then
                        _mySingleton.GetRecordsFromDatabaseForDistrictYear(dist, year)
                    End If

                    ' Range is padded to four characters to match the stored width, so "A" is
                    ' searched as "A" followed by three spaces.
                    Dim SearchStr As String = "SsDiNo= '" & dist & "'and SsYrNo= '" & year & "' and SsNo= '" & SalarySchedule & "' and SSRange= '" & Range.PadRight(4) & "' and SsModelNo= '" & ModelNo & "'"
                    Dim Ret() As DataRow = .Tables(key).Select(SearchStr)
                    If Ret.Length > 0 Then
                        ' Only the first match is used. The object is rebuilt from the stored raw
                        ' record string, not from the individual columns.
                        RetDLL = GetDLLObjectFromString(Ret(0).Item(STR_DllRecord).ToString)
                    End If
                End With
            Catch ex As Exception
            End Try

            Return RetDLL
        End Function

    End Class
#End Region

#Region "M_CONTRACT_TYPE"
    ''' <summary>
    ''' Contract type codes cached per district, 2 wide and space-padded.
    ''' </summary>
    Public Class PERPAY_M_CONTRACT_TYPE_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY_M_CONTRACT_TYPE_CACHE, M_CONTRACT_TYPE)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, " "c, True,
                                    "Code", "Name",
                                    "Dist", "", "Contract Types")
            End Get
        End Property

    End Class
#End Region

#Region "M_SEN_CLASS"
    ''' <summary>
    ''' Seniority class codes cached per district, using the same spec shape as contract types.
    ''' </summary>
    Public Class PERPAY_M_SEN_CLASS_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY_M_SEN_CLASS_CACHE, M_SEN_CLASS)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, " "c, True,
                                    "Code", "Name",
                                    "Dist", "", "Seniority Class")
            End Get
        End Property

    End Class
#End Region

#Region "M_PAF_CODES"
    ''' <summary>
    ''' PAF action codes cached per district, 4 wide and space-padded, with "DiNo" as the district
    ''' field.
    ''' </summary>
    Public Class PERPAY_M_PAF_CODES_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY_M_PAF_CODES_CACHE, M_PAF_CODES)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(4, " "c, True,
                                    "Code", "Name",
                                    "DiNo", "", "PAF Actions")
            End Get
        End Property

    End Class
#End Region

#Region "M_PAY_TYPE"
    Partial Public Class PERPAY_M_PAY_TYPE_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of PERPAY_M_PAY_TYPE_CACHE, M_PAY_TYPE)

        ''' <summary>
        ''' Pay types are keyed by code alone, so both the district and year field names are empty.
        ''' </summary>
        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(4, " "c, True,
                                    "Code", "Name",
                                    "", "", "Pay Types")
            End Get
        End Property

    End Class
#End Region


#End Region

End Class
#End Region
