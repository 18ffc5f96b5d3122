Imports System.Data.SqlClient
Imports LorroZo.TELTANORNetBase
Imports LorroZo.TELTANORNetBase.TELTANORSocketProxy
Imports System.Reflection
Imports System.Windows.Forms

Imports LorroZo.Databases
Imports LorroZo.Databases.PERPAY

Imports LorroZo.WCFServices.Services.ServicesCommon
Imports LorroZo.WCFServices.Services.ServicesCommon.GeneralServiceFuncs

Partial Public NotInheritable Class MasterfileDataCacheNonStatic

    ''' <summary>
    ''' Perpay Ethnic cache class.
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class PERPAY_M_ETHNIC_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of M_ETHNIC)

        ''' <summary>
        ''' Empty district and year field names mean these codes are filtered by neither
        ''' district nor year.
        ''' </summary>
        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                'Code, Name, DistFieldName, YearFieldName, FileDescription
                Return New MasterfileCodeSpec(2, Constants.vbSpace, True, "Code", "Name", "", "", "Ethnic Codes")
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Perpay Payroll Name cache class.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class PERPAY_M_PAY_NAME_CACHE
        Inherits YearDrivenMasterfileBaseClass(Of M_PAY_NAME)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                'Code, Name, DistFieldName, YearFieldName, FileDescription
                Dim msg As New Databases.PERPAY.M_PAY_NAME(String.Empty)
                ' Only a year field is named, matching the year-driven base class; no
                ' description field is given.
                Return New MasterfileCodeSpec(6, Constants.vbSpace, True, "Paynam", String.Empty, String.Empty, "Yr", "Payroll Name")
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing for an empty or null year. Otherwise only rows whose SeqNo is the
        ''' string "00" are returned, and rows that fail to import are skipped.
        ''' </summary>
        Public Function GetAllForYearSeqNo00Only(ByVal year As String, ByVal sortMode As MasterfileSortMode) As DataTable
            Dim dt As DataTable = Nothing

            If String.IsNullOrEmpty(year) Then Return dt

            Try
                Dim strYear As String = GetYearKey(year)
                ' The year table is loaded on first use only. If that load does not add a
                ' table under this key, the next line throws and the method returns Nothing.
                If Not _internalDS.Tables.Contains(strYear) Then
                    'force a call to get all records for the passed year
                    GetRecordsFromDatabaseForYear(year)

                End If

                ' Copy followed by Clear gives the cached schema with no rows. The filtered
                ' result is a separate table, so later changes to it do not touch the cache.
                Dim newDataTable As DataTable = _internalDS.Tables(strYear).Copy()
                newDataTable.Clear()
                Dim filterLine As String = "SeqNo = '00'"

                For Each dr In _internalDS.Tables(strYear).Select(filterLine)
                    Try
                        newDataTable.ImportRow(dr)
                    Catch ex As Exception
                    End Try
                Next
                ' dt is assigned only after the loop, so an exception before this point
                ' returns Nothing rather than a partial table.
                dt = newDataTable

                Try
                    Dim sortLine As String = ""
                    If sortMode = MasterfileSortMode.ByName Then
                        sortLine = STR_ComboName
                    Else
                        sortLine = STR_ComboCode
                    End If
                    ' Only the DefaultView is sorted, and the rows themselves stay in filter
                    ' order. A sort failure is swallowed and the unsorted table is still
                    ' returned.
                    dt.DefaultView.Sort = sortLine & " ASC"

                Catch ex As Exception
                End Try
            Catch ex As Exception
                'nothing found
            End Try

            Return dt

        End Function


    End Class

    ''' <summary>
    ''' Perpay Country/State cache class.
    ''' </summary>
    Public Class PERPAY_M_COUNTRY_STATE_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of M_COUNTRY_STATE)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                'Code, Name, DistFieldName, YearFieldName, FileDescription
                Return New MasterfileCodeSpec(2, Constants.vbSpace, True, "Code", "Name", "", "", "Country/State Codes")
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Perpay Language cache class.
    ''' </summary>
    Public Class PERPAY_M_LANGUAGE_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of M_LANGUAGE)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                'Code, Name, DistFieldName, YearFieldName, FileDescription
                Return New MasterfileCodeSpec(2, Constants.vbSpace, True, "Code", "Name", "Dist", "", "Language Codes")
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Perpay Pending Ret-Code cache class.
    ''' </summary>
    Public Class PERPAY_M_PEND_RET_CODE_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of M_PEND_RET_CODE)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                'Code, Name, DistFieldName, YearFieldName, FileDescription
                Return New MasterfileCodeSpec(2, "0"c, False, "PrsCode", "PrsName", "PrsDiNo", "", "Pending Ret-Codes")
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Perpay Job Code cache class.
    ''' </summary>
    Public Class PERPAY_M_JOB_CODE_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of M_JOB_CODE)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                'Code, Name, DistFieldName, YearFieldName, FileDescription
                Return New MasterfileCodeSpec(6, "0"c, False, "Code", "Name", "Dist", "", "Job Codes")
            End Get
        End Property

    End Class

    Public Class PERPAY_LOCATION_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of LOCATION)


        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                'Code, Name, DistFieldName, YearFieldName, FileDescription
                Return New MasterfileCodeSpec(4, "0"c, False, "No", "Name", "DiNo", "", "Locations")
            End Get
        End Property
    End Class

    Public Class PERPAY_D_PC_SCHEDULE_ENHANCED_CACHE
        Inherits DistrictYearDrivenMasterfileBaseClass(Of D_PC_SCHEDULE)


        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                'Code, Name, DistFieldName, YearFieldName, FileDescription
                Return New MasterfileCodeSpec(2, "0"c, False, "No", "Name", "DiNo", "YrNo", "Salary Schedules/ENH")
            End Get
        End Property

        ''' <summary>
        ''' Serves a dist/year subset out of the get-all table when it is cached. Otherwise it
        ''' builds an empty expanded structure table and fills it from the schedule records.
        ''' Returns Nothing if both paths fail.
        ''' </summary>
        Protected Overrides Function GetRecordsFromDatabaseForDistrictYear(ByVal dist As String, ByVal year As String) As DataTable
            Dim newTable As DataTable = Nothing

            Try
                'see if we have any results in our custom DS...if so build a custom table and return 
                If _internalDS.Tables.Contains(GetAllKey) Then
                    Dim myDT As New DataTable
                    myDT = _internalDS.Tables(GetAllKey).Copy()
                    myDT.Clear()
                    myDT.TableName = GetDistFYKey(dist, year)

                    ' Dist and year are compared as exact strings, so they must be passed in
                    ' the same form as stored in the DiNo and YrNo columns; "5" does not match
                    ' "05".
                    Dim filterLine As String = CodeSpec.DistFieldName & " = '" & dist & "' AND " & CodeSpec.YearFieldName & " = '" & year & "'"

                    For Each dr In _internalDS.Tables(GetAllKey).Select(filterLine)
                        Try
                            myDT.ImportRow(dr)
                        Catch ex As Exception
                        End Try
                    Next
                    ' DataTableCollection.Add throws if a table with this dist/year key
                    ' already exists. The outer Catch then drops to the database path, which
                    ' adds the same name again.
                    _internalDS.Tables.Add(myDT)
                    Return myDT
                End If
            Catch ex As Exception
                'empty dataset... don't try to create
            End Try

            Dim structureTable As DataTable = Nothing
            Try
                ' This instance is used only to describe the record structure. D_PC_SCHEDULE
                ' must have a constructor taking one string.
                Dim retrieverObject As IMasterfileRetriever = CType(Activator.CreateInstance(GetType(D_PC_SCHEDULE), New Object() {String.Empty}), IMasterfileRetriever)
                Dim tblName As String = GetDistFYKey(dist, year)

                ' While every masterfile is being loaded, the structure table is stored under
                ' the get-all key. Later dist/year calls then take the filter branch above
                ' instead of building a new table.
                If GettingAllMasterfiles Then tblName = GetAllKey()

                structureTable = GetStructureAsDataTableExpanded(retrieverObject, tblName)
                _internalDS.Tables.Add(structureTable)
                newTable = GetScheduleRecords(dist, year, structureTable)
            Catch ex As Exception
                ' A failed fetch takes its empty table out again, so a later call asks the server again.
                If _internalDS.Tables.IndexOf(structureTable) >= 0 Then _internalDS.Tables.Remove(structureTable)
            End Try

            Return newTable
        End Function

        ''' <summary>
        ''' Shared by every instance of this class, so the handler appends rows to whichever
        ''' table was set last. Only one schedule fetch per class can be filled at a time.
        ''' </summary>
        Private Shared _resultDT As DataTable = Nothing

        ''' <summary>
        ''' Builds a 89-character request prefix: district at positions 81-82 and year at 87-88,
        ''' blank where the masterfile type does not use them. A 3-character district such as
        ''' "105" keeps its last two characters ("05"), and a shorter one is zero-padded ("5"
        ''' becomes "05"). A 4-character year also keeps its last two characters.
        ''' </summary>
        Private Function GetScheduleRecords(ByVal District As String, ByVal Year As String, ByRef newDataTable As DataTable) As DataTable

            Dim recprefix As String = ""

            Try
                recprefix = recprefix.PadRight(89, Constants.vbSpace)


                ' Only one of the three type branches applies. A district-driven file leaves
                ' the year positions blank, and a year-driven file leaves the district
                ' positions blank.
                If TypeOfMasterfile = MasterfileType.DistrictDriven Then
                    'test to see if thedistrict is a 2 or 3 char variable
                    If District.Length = 3 Then  'something is wrong since it's getting passed a MID file number even though it's supposed to be districtdriven
                        Mid(recprefix, 81, 2) = Mid(District, 2, 2)
                    Else
                        Mid(recprefix, 81, 2) = District.PadLeft(2, "0"c)
                    End If
                End If
                If TypeOfMasterfile = MasterfileType.DistrictYearDriven Then
                    'test to see if thedistrict is a 2 or 3 char variable
                    If District.Length = 3 Then  'something is wrong since it's getting passed a MID file number even though it's supposed to be districtdriven
                        Mid(recprefix, 81, 2) = Mid(District, 2, 2)
                    Else
                        Mid(recprefix, 81, 2) = District.PadLeft(2, "0"c)
                    End If

                    If Year.Length = 4 Then
                        Mid(recprefix, 87, 2) = Mid(Year, 3, 2)
                    Else
                        Mid(recprefix, 87, 2) = Year
                    End If

                End If
                If TypeOfMasterfile = MasterfileType.YearDriven Then
                    If Year.Length = 4 Then
                        Mid(recprefix, 87, 2) = Mid(Year, 3, 2)
                    Else
                        Mid(recprefix, 87, 2) = Year
                    End If

                End If
                Mid(recprefix, 89, 2) = "00"
            Catch ex As Exception
            End Try

            ' Returns the same table object that was passed in and already added to
            ' _internalDS, so rows appended later by the handler appear in the cached table.
            _resultDT = newDataTable
            Dim myAssembly As String = GetType(D_PC_SCHEDULE).DeclaringType().Name()
            Dim myKlass As String = GetType(D_PC_SCHEDULE).Name()
            Entrypoint._MySocketProxy.SendCommand(Entrypoint._MySocketProxy.TaskInfo, New LorroZo.ConstantsAndStructures.TELTANORDataStructures.ServerCommandInfo(Entrypoint._MySocketProxy.TaskInfo, "05", "01", "00", "N", recprefix) With {.Database = myAssembly, .RecordName = myKlass}, AddressOf ProcessGetScheduleRecords, AddressOf HandleScheduleTimeout)

            Return _resultDT
        End Function

        Private Sub ProcessGetScheduleRecords(ByVal sender As Object, _
                                         ByRef MH As TELTANORSocketProxy.MessageHeaderNET, _
                                         ByVal strInfo As String,
                                         ByVal ServerReqStatus As TELTANORSocketProxy.ServerRequestStatus)

            Select Case MH.strStatus
                Case "00"
                    _IsProcessing = True
                    Exit Sub
                Case "01"
                    _IsProcessing = True
                    Exit Sub
                Case "02"
                    Dim ptr As Integer = 1
                    ' CInt throws on a non-numeric record count, and that exception leaves the
                    ' handler. A zero or negative count adds nothing.
                    Dim numRecs As Integer = CInt(MH.strNum_Recs)
                    If numRecs <= 0 Then
                        Exit Sub
                    End If
                    ' Records arrive back to back at RecordSize each and are read with 1-based
                    ' Mid. With a RecordSize of 200, record 3 starts at ptr 401.
                    For I = 1 To numRecs
                        Dim rec As String = Mid(strInfo, ptr, RecordSize)
                        Dim dd As D_PC_SCHEDULE = GetDLLObjectFromString(rec)
                        'build our own DL record  for only sequence 00 records
                        If dd.ModelNo = "00" Then
                            Dim newRow As DataRow = _resultDT.NewRow()

                            'get values for what we want as code/name/dist/year

                            Dim Code As Object = dd.GetType().GetField(CodeSpec.CodeFieldName).GetValue(dd)
                            ' Type.GetField returns Nothing for an unknown name, so the code
                            ' and description field names in CodeSpec must be public fields of
                            ' D_PC_SCHEDULE, or GetValue throws.
                            Dim Name As Object = dd.GetType().GetField(CodeSpec.DescFieldName).GetValue(dd)
                            Dim Dist As Object = Nothing
                            If CodeSpec.DistFieldName <> "" Then
                                Dist = dd.GetType().GetField(CodeSpec.DistFieldName).GetValue(dd)
                            End If
                            Dim Year As Object = Nothing
                            If CodeSpec.YearFieldName <> "" Then
                                Year = dd.GetType().GetField(CodeSpec.YearFieldName).GetValue(dd)
                            End If
                            Dim sCode As String = String.Empty
                            Dim sName As String = String.Empty
                            Dim sDist As String = String.Empty
                            Dim sYear As String = String.Empty
                            If Code IsNot Nothing Then sCode = Code.ToString()
                            If Name IsNot Nothing Then sName = Name.ToString()
                            If Dist IsNot Nothing Then sDist = Dist.ToString()
                            If Year IsNot Nothing Then sYear = Year.ToString()


                            'value it!

                            'name field
                            If CodePadRight Then
                                ' PadLeft and PadRight never truncate. With length 2 and
                                ' padding "0", code "5" becomes "05" and the display is "05 -
                                ' name", while a longer code is left as is.
                                newRow(STR_ComboCode) = sCode.PadRight(CodeLength, CodePaddingChar)
                                newRow(STR_DisplayCodeFirst) = sCode.PadRight(CodeLength, CodePaddingChar) & " - " & sName
                            Else
                                newRow(STR_ComboCode) = sCode.PadLeft(CodeLength, CodePaddingChar)
                                newRow(STR_DisplayCodeFirst) = sCode.PadLeft(CodeLength, CodePaddingChar) & " - " & sName
                            End If

                            newRow(STR_ComboName) = sName
                            ' The name-first display uses the unpadded code, for example "name
                            ' (5)".
                            newRow(STR_DisplayNameFirst) = sName & " (" & sCode & ")"
                            newRow(STR_GetAllDist) = sDist
                            newRow(STR_GetAllYear) = sYear
                            newRow(STR_DllRecord) = rec

                            'get all fields in object and create fields with those names and assign values to them so they can be used to export, etc

                            Dim flds() As FieldInfo = RecordDataType.GetFields()
                            If flds Is Nothing = False Then
                                For Each fld As FieldInfo In flds
                                    If fld.Name <> "Tag" AndAlso fld.Name <> "ExtraData" AndAlso fld.Name <> "IsDirty" Then

                                        If fld.FieldType.IsArray Then
                                            Try
                                                Dim arr As Array = fld.GetValue(dd)
                                                For arrIndex As Integer = 0 To arr.Length - 1
                                                    ' Array fields are spread into 1-based columns: a
                                                    ' 3-element field Amt fills Amt_1, Amt_2 and Amt_3.
                                                    ' Any failure here is swallowed, leaving the rest of
                                                    ' that array unset.
                                                    newRow(fld.Name & "_" & (arrIndex + 1).ToString()) = arr.GetValue(arrIndex)
                                                Next arrIndex
                                            Catch ex As Exception
                                                'do nothing
                                            End Try
                                        Else
                                            newRow(fld.Name) = fld.GetValue(dd)
                                        End If
                                    End If
                                Next
                            End If
                            'add it
                            _resultDT.Rows.Add(newRow)
                        End If
                        ' This advance must stay outside the ModelNo test so that skipped
                        ' records still move the pointer to the next fixed-size record.
                        ptr += RecordSize
                    Next
                    Exit Sub
                Case "03"
                    Try
                        ' Takes the 16 characters starting at the 65th. If strInfo is shorter,
                        ' DateTimeStamp keeps its previous value and the flag is still
                        ' cleared.
                        DateTimeStamp = strInfo.Substring(64, 16)
                    Catch ex As Exception

                    End Try

                    _IsProcessing = False

                    Exit Sub
                Case "04"  'prompting for master file maintenance complete
                    _IsProcessing = False

                    Exit Sub
                Case Else

                    'made to error here so we should set this flag and get out
                    _IsProcessing = False

                    Exit Sub
            End Select
        End Sub

        Private Shared Sub HandleScheduleTimeout(ByVal sender As Object)
            'things are setup to allow errors to cancel out of subsequent seq # calls
            'so.... 
            'only release the busy flag set by a 00/01 reply....
            'calling program will have to retry...but that should be ok unless some other erro occurs on the server after that point
            _IsProcessing = False
        End Sub
    End Class

    ''' <summary>
    ''' Perpay standard salary schedule cache class.
    ''' </summary>
    Partial Public Class PERPAY_D_PC_SCHEDULE_STANDARD_CACHE
        Inherits DistrictYearDrivenMasterfileBaseClass(Of D_PC_SCHEDULE)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                'Code, Name, DistFieldName, YearFieldName, FileDescription
                Return New MasterfileCodeSpec(2, "0"c, False, "No", "Name", "DiNo", "YrNo", "Salary Schedules/STD")
            End Get
        End Property

        Protected Overrides Function GetRecordsFromDatabaseForDistrictYear(ByVal dist As String, ByVal year As String) As DataTable
            Dim newTable As DataTable = Nothing

            Try
                'see if we have any results in our custom DS...if so build a custom table and return 
                If _internalDS.Tables.Contains(GetAllKey) Then
                    Dim myDT As New DataTable
                    myDT = _internalDS.Tables(GetAllKey).Copy()
                    myDT.Clear()
                    myDT.TableName = GetDistFYKey(dist, year)

                    Dim filterLine As String = CodeSpec.DistFieldName & " = '" & dist & "' AND " & CodeSpec.YearFieldName & " = '" & year & "'"

                    For Each dr In _internalDS.Tables(GetAllKey).Select(filterLine)
                        Try
                            myDT.ImportRow(dr)
                        Catch ex As Exception
                        End Try
                    Next
                    _internalDS.Tables.Add(myDT)
                    Return myDT
                End If
            Catch ex As Exception
                'empty dataset... don't try to create
            End Try

            Dim structureTable As DataTable = Nothing
            Try
                Dim retrieverObject As IMasterfileRetriever = CType(Activator.CreateInstance(GetType(D_PC_SCHEDULE), New Object() {String.Empty}), IMasterfileRetriever)
                Dim tblName As String = GetDistFYKey(dist, year)

                If GettingAllMasterfiles Then tblName = GetAllKey()

                structureTable = GetStructureAsDataTableExpanded(retrieverObject, tblName)
                _internalDS.Tables.Add(structureTable)
                newTable = GetScheduleRecords(dist, year, structureTable)
            Catch ex As Exception
                ' A failed fetch takes its empty table out again, so a later call asks the server again.
                If _internalDS.Tables.IndexOf(structureTable) >= 0 Then _internalDS.Tables.Remove(structureTable)
            End Try

            Return newTable
        End Function

        ''' <summary>
        ''' This is a separate shared table from the enhanced class's one, but it is likewise
        ''' one per class.
        ''' </summary>
        Private Shared _resultDT As DataTable = Nothing

        Private Function GetScheduleRecords(ByVal District As String, ByVal Year As String, ByRef newDataTable As DataTable) As DataTable

            ' Blocks while another fetch has _IsProcessing set. DoEvents keeps pumping window
            ' messages in the meantime so that other handlers can run and clear the flag.
            ' Calling this off the thread that owns the message loop would spin without that
            ' help.
            While _IsProcessing
                Application.DoEvents()
            End While

            ' Set before the request is built so that a second caller waits in the loop above.
            _IsProcessing = True

            Dim recprefix As String = ""

            Try
                recprefix = recprefix.PadRight(89, Constants.vbSpace)


                If TypeOfMasterfile = MasterfileType.DistrictDriven Then
                    'test to see if thedistrict is a 2 or 3 char variable
                    If District.Length = 3 Then  'something is wrong since it's getting passed a MID file number even though it's supposed to be districtdriven
                        Mid(recprefix, 81, 2) = Mid(District, 2, 2)
                    Else
                        Mid(recprefix, 81, 2) = District.PadLeft(2, "0"c)
                    End If
                End If
                If TypeOfMasterfile = MasterfileType.DistrictYearDriven Then
                    'test to see if thedistrict is a 2 or 3 char variable
                    If District.Length = 3 Then  'something is wrong since it's getting passed a MID file number even though it's supposed to be districtdriven
                        Mid(recprefix, 81, 2) = Mid(District, 2, 2)
                    Else
                        Mid(recprefix, 81, 2) = District.PadLeft(2, "0"c)
                    End If

                    If Year.Length = 4 Then
                        Mid(recprefix, 87, 2) = Mid(Year, 3, 2)
                    Else
                        Mid(recprefix, 87, 2) = Year
                    End If

                End If
                If TypeOfMasterfile = MasterfileType.YearDriven Then
                    If Year.Length = 4 Then
                        Mid(recprefix, 87, 2) = Mid(Year, 3, 2)
                    Else
                        Mid(recprefix, 87, 2) = Year
                    End If

                End If
                Mid(recprefix, 89, 2) = "00"
            Catch ex As Exception
            End Try


            _resultDT = newDataTable
            Dim myAssembly As String = GetType(D_SCHEDULE).DeclaringType().Name()
            Dim myKlass As String = GetType(D_SCHEDULE).Name()
            Try
                Entrypoint._MySocketProxy.SendCommand(Entrypoint._MySocketProxy.TaskInfo, New LorroZo.ConstantsAndStructures.TELTANORDataStructures.ServerCommandInfo(Entrypoint._MySocketProxy.TaskInfo, "05", "01", "00", "N", recprefix) With {.Database = myAssembly, .RecordName = myKlass}, AddressOf ProcessGetScheduleRecords, AddressOf HandleScheduleTimeout)
            Catch ex As Exception
                ' No request went out, so no reply will clear the flag.
                _IsProcessing = False
                Throw
            End Try

            Return _resultDT


        End Function

    End Class
End Class
