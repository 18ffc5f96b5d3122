' Caches masterfile records from a server in DataTables and answers shared lookups over them.
' MasterfileBaseClass takes the record name, database name and code formatting from type K and
' from _mySingleton's CodeSpecInt. It builds a fixed-width filter, sends it through
' MasterfileCommands.SendLookupCommand, and lets _MF01CB_DataReceived turn each incoming record
' slice into a row of the shared _resultDT. CodeDrivenMasterfileBaseClass loads lazily: each
' lookup first checks _internalDS for the table named by GetAllKey and, if it is missing, calls
' GetRecordsFromDatabase, which adds an empty table and fills it through GetMasterFileRecords.
' Because _resultDT is a single shared field, the callback fills whichever table the latest
' GetMasterFileRecords call set.
Imports System.Reflection
Imports LorroZo.GUI.Controls
Imports LorroZo.TELTANORNetBase
Imports LorroZo.Sockets

Partial Public NotInheritable Class MasterfileDataCache

#Region "Collections Implementation"

    Partial Public MustInherit Class MasterfileBaseClass(Of T As {MasterfileBaseClass(Of T, K), New},
                                                            K As IMasterfileRetriever)
        Implements IMasterfileDataCache

#Region "MasterfileBaseClass: Members for the Classes that Inherit from this BaseClass"

#End Region

        ''' <summary>
        ''' Returns True only when _MasterfileRecs has a row for FileName whose DateTime text
        ''' differs from the given value. No matching row, or any exception while filtering, gives
        ''' False.
        ''' </summary>
        Public Shared Function FileIsOutOfDate(FileName As String, DateTime As String) As Boolean
            Try
                Dim strFilter As String = "FileName = '" & FileName & "'"
                ' The filter and sort both use FileName, so when names repeat, Item(0) is the
                ' first of those rows in name order.
                Dim Masterfiles As New DataView(_MasterfileRecs, strFilter, "FileName", DataViewRowState.CurrentRows)

                ' DateTime is compared as plain text, so two strings for the same moment in
                ' different formats count as out of date.
                If Masterfiles.Count <> 0 AndAlso Not Masterfiles.Item(0)("DateTime").ToString() = DateTime Then
                    Return True
                End If
            Catch ex As Exception
                Return False
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Returns the Name of the File that this Object holds... 
        ''' This is calculated from the Type Parameter passed into this Class
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared ReadOnly Property RecordName() As String
            Get
                ' For example, a K type named "Xyz" gives "Xyz"; the name is the bare type name,
                ' without namespace or declaring type.
                Return (GetType(K)).Name
            End Get
        End Property

        ''' <summary>
        ''' Returns the Name of the Database that this Object holds... 
        ''' This is calculated from the Assembly Parameter passed into this Class
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared ReadOnly Property DatabaseName() As String
            Get
                ' K must be a nested type: for a top-level type DeclaringType is Nothing and this
                ' getter throws a NullReferenceException.
                Return (GetType(K)).DeclaringType.Name
            End Get
        End Property

        ''' <summary>
        ''' Returns the Type of the Class that this Object holds...
        ''' This is passed in to the Class via the Type Parameter
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared ReadOnly Property RecordDataType() As Type
            Get
                Return GetType(K)
            End Get
        End Property

        ''' <summary>
        ''' This property and the four after it read straight from _mySingleton.CodeSpecInt; the row
        ''' builder and the lookups use them to pad codes the same way.
        ''' </summary>
        Public Shared ReadOnly Property CodeLength() As Integer
            Get
                Return _mySingleton.CodeSpecInt.CodeLength
            End Get
        End Property

        Public Shared ReadOnly Property CodePaddingChar() As Char
            Get
                Return _mySingleton.CodeSpecInt.CodePaddingChar
            End Get
        End Property

        Public Shared ReadOnly Property CodePadRight() As Boolean
            Get
                Return _mySingleton.CodeSpecInt.CodePadRight
            End Get
        End Property

        Public Shared ReadOnly Property CodeSpec() As MasterfileCodeSpec
            Get
                Return _mySingleton.CodeSpecInt
            End Get
        End Property

        Public Shared ReadOnly Property MasterFileDisplayName() As String
            Get
                Return _mySingleton.CodeSpecInt.MasterFileDisplayName
            End Get
        End Property

        Public Shared ReadOnly Property MasterfileRecordType() As MasterfileType
            Get
                ' BuildKeys and GetMasterFileRecords branch on this value to decide which key
                ' parts apply.
                Return _mySingleton.TypeOfMasterfile
            End Get
        End Property

        ''' <summary>
        ''' This function will create an instance of a Class of type K and initialize it's data to
        ''' it's default state.  It will then return that object.  It will not contain any data from
        ''' the database.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared ReadOnly Property UninitializedTypedDLLObject() As K
            Get
                ' K needs a constructor that accepts a single String; each read creates a new
                ' instance.
                Return CType(Activator.CreateInstance(RecordDataType, {String.Empty}), K)
            End Get
        End Property

        ''' <summary>
        ''' This function will create an instance of a Class of type K and initialize it's data to
        ''' it's default state.  It will then return that object.  It will not contain any data from
        ''' the database.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared ReadOnly Property UninitializedTypedDLLObjectInterface() As IMasterfileRetriever
            Get
                Return CType(UninitializedTypedDLLObject, IMasterfileRetriever)
            End Get
        End Property

        Public Shared ReadOnly Property RecordSize() As Integer
            Get
                ' Calls K's GetSize by reflection on a fresh instance, with GetServerDataType() as
                ' its only argument, so every read builds another K.
                Return CType(RecordDataType.InvokeMember("GetSize", Reflection.BindingFlags.InvokeMethod, Nothing,
                                                         UninitializedTypedDLLObject, New String() {GetServerDataType()}), Integer)
            End Get
        End Property

        ''' <summary>
        ''' When querying a masterfile, it will tell you what date/time the file was last updated.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public Shared Property DateTimeStamp() As String
            Get
                Return _dateTimeStamp
            End Get
            Protected Set(value As String)
                ' The setter is Protected; within this code it is written only by the footer
                ' branch of _MF01CB_DataReceived.
                _dateTimeStamp = value
            End Set
        End Property

        ''' <summary>
        ''' This property returns how many internal DataTables exist within this class.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property TableCount() As Integer Implements IMasterfileDataCache.TableCount
            Get
                ' Starts at zero so that a missing singleton or DataSet, which throws below,
                ' reports 0 tables instead of failing.
                Dim iCount As Integer = 0
                Try
                    iCount = _mySingleton._internalDS.Tables.Count
                Catch ex As Exception

                End Try
                Return iCount
            End Get
        End Property

        ''' <summary>
        ''' This property simply returns a string that tells you what kind of keys exist for this
        ''' masterfile.  It's useful for debugging.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Keys() As String
            Get
                Return BuildKeys()
            End Get
        End Property

        ''' <summary>
        ''' Lists the key parts of every cached table except "AllRecords", cut from fixed positions
        ''' of each table name and joined with ", ". Code-driven and unknown types give an empty
        ''' string.
        ''' </summary>
        Private Function BuildKeys() As String
            Dim strResult As String = ""
            Try
                Dim thisType As MasterfileType = MasterfileRecordType
                Select Case thisType
                    Case MasterfileType.CodeDriven
                        Return ""
                    Case MasterfileType.YearDriven
                        Dim chFirst As Boolean = True
                        For Each dt As DataTable In _mySingleton._internalDS.Tables
                            Try
                                ' The "AllRecords" table has no key in its name, so it is skipped
                                ' in every branch.
                                If dt.TableName = "AllRecords" Then Continue For
                                ' Mid is 1-based and returns "" when the start lies past the end,
                                ' so a table named "AB2011" gives "2011" and a short name gives ""
                                ' instead of throwing.
                                Dim strThisYear As String = Mid(dt.TableName, 3, 4)
                                If chFirst Then
                                    strResult = strResult & strThisYear
                                    chFirst = False
                                Else
                                    strResult = strResult & ", " & strThisYear
                                End If
                            Catch ex As Exception

                            End Try
                        Next
                    Case MasterfileType.DistrictDriven
                        Dim chFirst As Boolean = True
                        For Each dt As DataTable In _mySingleton._internalDS.Tables
                            Try
                                If dt.TableName = "AllRecords" Then Continue For
                                ' Takes characters 5 to 7 of the table name as the district.
                                Dim strThisDist As String = Mid(dt.TableName, 5, 3)
                                If chFirst Then
                                    strResult = strResult & strThisDist
                                    chFirst = False
                                Else
                                    strResult = strResult & ", " & strThisDist
                                End If
                            Catch ex As Exception

                            End Try
                        Next
                    Case MasterfileType.DistrictYearDriven
                        Dim chFirst As Boolean = True
                        For Each dt As DataTable In _mySingleton._internalDS.Tables
                            Try
                                If dt.TableName = "AllRecords" Then Continue For
                                ' District is characters 7 to 9 and year is characters 10 to 13;
                                ' each table adds "dist/year" to the list.
                                Dim strThisDist As String = Mid(dt.TableName, 7, 3)
                                Dim strThisYear As String = Mid(dt.TableName, 10, 4)
                                If chFirst Then
                                    strResult = strResult & strThisDist & "/" & strThisYear
                                    chFirst = False
                                Else
                                    strResult = strResult & ", " & strThisDist & "/" & strThisYear
                                End If
                            Catch ex As Exception

                            End Try
                        Next
                    ' Any other type returns at once; the loops above also end up at the final
                    ' Return.
                    Case Else
                        Return ""
                End Select
            Catch ex As Exception

            End Try
            Return strResult
        End Function

        ''' <summary>
        ''' Builds the fixed-width filter, points _resultDT at newDataTable, and sends the lookup,
        ''' whose callback appends rows to that table. District and Year are used only for the
        ''' district- or year-driven types that match.
        ''' </summary>
        Protected Shared Function GetMasterFileRecords(District As String, Year As String, ByRef newDataTable As DataTable,
                                                       Optional AdditionalParms As String = "") As DataTable
            Dim strFilter As String = ""
            Try
                ' The filter is a fixed-width field of 89 spaces: district at positions 81-82,
                ' year at 87-88, extra parameters from 89. A Mid$ statement only overwrites
                ' and never changes the string's length, so the field is widened to 108 for
                ' extra parameters.
                strFilter = strFilter.PadRight(89, " "c)
                ' Only non-empty districts are written, so an empty one leaves spaces at positions
                ' 81-82.
                If _mySingleton.TypeOfMasterfile = MasterfileType.DistrictDriven AndAlso District.Length <> 0 Then
                    If District.Length = 3 Then
                        ' A 3-character district keeps its last two characters: "012" gives "12".
                        Mid$(strFilter, 81, 2) = Mid(District, 2, 2)
                    Else
                        ' Shorter districts are zero-padded: "5" gives "05". A Mid$ statement
                        ' writes at most 2 characters here, so "1234" writes "12".
                        Mid$(strFilter, 81, 2) = District.PadLeft(2, "0"c)
                    End If
                End If
                If _mySingleton.TypeOfMasterfile = MasterfileType.DistrictYearDriven Then
                    If District.Length <> 0 Then
                        If District.Length = 3 Then
                            Mid$(strFilter, 81, 2) = Mid(District, 2, 2)
                        Else
                            Mid$(strFilter, 81, 2) = District.PadLeft(2, "0"c)
                        End If
                    End If
                    If Year.Length <> 0 Then
                        If Year.Length = 4 Then
                            'We have a Year:  xx"2011"
                            Mid$(strFilter, 87, 2) = Mid(Year, 3, 2)
                        Else
                            ' A 2-character year goes in as is; a 1-character year writes position
                            ' 87 only and leaves 88 a space.
                            Mid$(strFilter, 87, 2) = Year
                        End If
                    End If
                End If
                If _mySingleton.TypeOfMasterfile = MasterfileType.YearDriven Then
                    If Year.Length <> 0 Then
                        If Year.Length = 4 Then
                            'We have a Year:  xx"2011"
                            Mid$(strFilter, 87, 2) = Mid(Year, 3, 2)
                        Else
                            Mid$(strFilter, 87, 2) = Year
                        End If
                    End If
                End If
                ' With no extra parameters the filter stays 89 long, and the next line only
                ' rewrites position 89 with a space.
                If AdditionalParms <> "" Then strFilter = strFilter.PadRight(108, " "c)
                ' PadRight never shortens, but the Mid$ statement writes at most 20 characters, so
                ' longer extra parameters are cut to their first 20. Any exception while building
                ' the filter is swallowed, and the request is still sent with what was built.
                Mid$(strFilter, 89, 20) = AdditionalParms.PadRight(20, " "c)
            Catch ex As Exception

            End Try

            ' This must be set before the command is sent, because _MF01CB_DataReceived adds every
            ' row to _resultDT and not to the argument.
            _resultDT = newDataTable

            Dim myCmd As New Action(Of QSSTCPClientProxy, TELTANORCommandPacket)(AddressOf _MF01CB_DataReceived)
            ' A False return from SendLookupCommand means the request failed;
            ' GetRecordsFromDatabase then takes the empty table back out of the DataSet.
            If Not MasterfileCommands.SendLookupCommand(MasterfileCommands.ServerApps.QQCC, MasterfileCommands.ServerModules.QCC,
                                                 MasterfileCommands.ServerTasks.XDS, "05", "01", "00", strFilter,
                                                 DatabaseName, RecordName, _MasterfileRecs, myCmd) Then Return Nothing

            ' This returns the same table that was passed in, or Nothing when the request failed. It
            ' holds only the rows that _MF01CB_DataReceived has added by the time SendLookupCommand returns.
            Return _resultDT
        End Function

        ''' <summary>
        ''' Handles each packet of a lookup reply. Only Cmd "05" with Opt "00" is acted on, and
        ''' Status picks the kind of packet that the labels below name. Any exception drops the rest
        ''' of that packet silently; rows already added stay in _resultDT.
        ''' </summary>
        Private Shared Sub _MF01CB_DataReceived(sender As QSSTCPClientProxy, msg As TELTANORCommandPacket)
            Try
                ' A Rec_Size that cannot be converted throws here, so the whole packet is ignored.
                Dim iRecSize As Integer = CInt(msg.CommandInfo.Rec_Size)
                Dim iNumRecs As Integer = 0
                ' A non-numeric Num_Recs counts as zero records, so a records packet then adds
                ' nothing.
                If IsNumeric(msg.CommandInfo.Num_Recs) Then
                    iNumRecs = CInt(msg.CommandInfo.Num_Recs)
                End If

                Select Case msg.Cmd
                    Case "05"
                        Select Case msg.Opt
                            Case "00"
                                Select Case msg.Status
                                    ' Statuses "00", "01" and "02" leave
                                    ' MasterfileCommands._socketBusy as it is; only "03", "04" and
                                    ' unknown statuses clear it.
                                    Case "00"
                                        'No Records Found
                                    Case "01"
                                        'Header
                                    Case "02"
                                        'Records
                                        Dim i As Integer = 1
                                        If iNumRecs > 0 Then
                                            For x As Integer = 1 To iNumRecs
                                                ' i is the 1-based start of each record: with
                                                ' Rec_Size 120 and 3 records the slices are 1-120,
                                                ' 121-240 and 241-360. Mid gives a shorter slice if
                                                ' the message ends early.
                                                Dim dllRecord As String = Mid(msg.Message, i, iRecSize)
                                                Dim dllObject As K = GetDLLObjectFromString(dllRecord)

                                                ' Specific Implementation
                                                Dim newDataRow As DataRow = _resultDT.NewRow

                                                'Get the code to use in the Combo Code

                                                Dim objCode As Object = dllObject.GetType().GetField(CodeSpec.CodeFieldName).GetValue(dllObject)
                                                Dim objDesc As Object = Nothing
                                                ' The code field is always read, while description,
                                                ' district and year are read only when CodeSpec
                                                ' names a field for them. A field name that K lacks
                                                ' makes GetField return Nothing, and the GetValue
                                                ' call then throws.
                                                If CodeSpec.DescFieldName <> "" Then objDesc = dllObject.GetType().GetField(CodeSpec.DescFieldName).GetValue(dllObject)
                                                Dim objDist As Object = Nothing
                                                If CodeSpec.DistFieldName <> "" Then objDist = dllObject.GetType().GetField(CodeSpec.DistFieldName).GetValue(dllObject)
                                                Dim objYear As Object = Nothing
                                                If CodeSpec.YearFieldName <> "" Then objYear = dllObject.GetType().GetField(CodeSpec.YearFieldName).GetValue(dllObject)

                                                Dim strCode As String = String.Empty
                                                Dim strLongDesc As String = String.Empty
                                                Dim strDist As String = String.Empty
                                                Dim strYear As String = String.Empty

                                                If objCode IsNot Nothing Then strCode = objCode.ToString
                                                If objDesc IsNot Nothing Then strLongDesc = objDesc.ToString
                                                If objDist IsNot Nothing Then strDist = objDist.ToString
                                                If objYear IsNot Nothing Then strYear = objYear.ToString

                                                ' With CodeLength 4, padding '0', left padding, code
                                                ' "7" and description "Main": ComboCode is "0007"
                                                ' and DisplayCodeFirst is "0007 - Main". A code
                                                ' longer than CodeLength is kept whole.
                                                If CodePadRight Then
                                                    newDataRow.Item(STR_ComboCode) = strCode.PadRight(CodeLength, CodePaddingChar)
                                                    If strLongDesc = String.Empty Then
                                                        newDataRow.Item(STR_DisplayCodeFirst) =
                                                            strCode.PadRight(CodeLength, CodePaddingChar)
                                                    Else
                                                        newDataRow.Item(STR_DisplayCodeFirst) =
                                                            strCode.PadRight(CodeLength, CodePaddingChar) &
                                                            " - " & strLongDesc
                                                    End If
                                                Else
                                                    newDataRow.Item(STR_ComboCode) = strCode.PadLeft(CodeLength, CodePaddingChar)
                                                    If strLongDesc = String.Empty Then
                                                        newDataRow.Item(STR_DisplayCodeFirst) =
                                                            strCode.PadLeft(CodeLength, CodePaddingChar)
                                                    Else
                                                        newDataRow.Item(STR_DisplayCodeFirst) =
                                                            strCode.PadLeft(CodeLength, CodePaddingChar) &
                                                            " - " & strLongDesc
                                                    End If
                                                End If

                                                ' DisplayNameFirst is built even when the
                                                ' description is empty, giving " (0007)" for the
                                                ' example above.
                                                newDataRow.Item(STR_ComboName) = strLongDesc
                                                If CodePadRight Then
                                                    newDataRow.Item(STR_DisplayNameFirst) =
                                                        strLongDesc & " (" &
                                                        strCode.PadRight(CodeLength, CodePaddingChar) & ")"
                                                Else
                                                    newDataRow.Item(STR_DisplayNameFirst) =
                                                        strLongDesc & " (" &
                                                            strCode.PadLeft(CodeLength, CodePaddingChar) &
                                                            ")"
                                                End If
                                                newDataRow.Item(STR_GetAllDist) = strDist
                                                newDataRow.Item(STR_GetAllYear) = strYear

                                                ' The raw record text is kept so that
                                                ' GetARecordAsDLL can rebuild a K from the cached
                                                ' row later.
                                                newDataRow.Item(STR_DllRecord) = dllRecord

                                                ' Copies every public field of K except Tag,
                                                ' ExtraData and IsDirty into a column of the same
                                                ' name, so the target table must already have those
                                                ' columns.
                                                For Each fld As FieldInfo In RecordDataType.GetFields
                                                    If fld.Name <> "Tag" AndAlso fld.Name <> "ExtraData" AndAlso
                                                       fld.Name <> "IsDirty" Then
                                                        If fld.FieldType.IsArray Then
                                                            Try
                                                                Dim FldAry As Array = CType(fld.GetValue(dllObject), Array)
                                                                For ary1 As Integer = 0 To FldAry.Length - 1
                                                                    ' Array elements go to 1-based numbered columns: a
                                                                    ' 3-element field Amt fills Amt_1, Amt_2 and Amt_3.
                                                                    ' A failure here skips only that field.
                                                                    newDataRow.Item(fld.Name & "_" & (ary1 + 1).ToString) = FldAry.GetValue(ary1)
                                                                Next
                                                            Catch ex As Exception

                                                            End Try
                                                        Else
                                                            ' A missing column for a non-array field throws and
                                                            ' ends the whole packet, unlike the array case.
                                                            newDataRow.Item(fld.Name) = fld.GetValue(dllObject)
                                                        End If
                                                    End If
                                                Next

                                                _resultDT.Rows.Add(newDataRow)
                                                ' Moves to the next record's start after the row is
                                                ' added.
                                                i += iRecSize
                                            Next
                                        End If
                                    Case "03"
                                        'Footer
                                        Try
                                            ' The stamp is the 16 characters at zero-based offsets
                                            ' 64 to 79; a shorter message stores 16 spaces
                                            ' instead.
                                            DateTimeStamp = msg.Message.Substring(64, 16)
                                        Catch ex As Exception
                                            DateTimeStamp = Space(16)
                                        End Try
                                        ' Clearing the busy flag on the footer, or on any other
                                        ' status, marks the lookup as finished.
                                        MasterfileCommands._socketBusy = False
                                    Case "04"
                                        MasterfileCommands._socketBusy = False
                                    Case Else
                                        MasterfileCommands._socketBusy = False
                                End Select
                            Case Else
                                'Do Nothing
                        End Select
                    Case Else
                        'Do Nothing
                End Select
            Catch ex As Exception

            End Try
        End Sub

    End Class

    Partial Public MustInherit Class CodeDrivenMasterfileBaseClass(Of T As {CodeDrivenMasterfileBaseClass(Of T, K), New},
                                                                   K As IMasterfileRetriever)
        Inherits MasterfileBaseClass(Of T, K)

        ''' <summary>
        ''' Sorts by code by default.
        ''' </summary>
        Public Shared Function GetAll() As DataTable
            Return GetAll(MasterfileSortMode.ByCode)
        End Function

        ''' <summary>
        ''' Protected, so only derived classes construct it; the New constraint on T is met by the
        ''' derived type's own public constructor.
        ''' </summary>
        Protected Sub New()
        End Sub

        ''' <summary>
        ''' This Function Returns A DataTable Containing The Descriptions Of 
        ''' The Codes That Exist In This Table
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetAll(sortMode As MasterfileSortMode) As DataTable
            ' Stays Nothing when anything below throws, including the case where the fetch failed
            ' and the key table was removed again.
            GetAll = Nothing
            Try
                Dim strKey As String = GetAllKey()
                ' Fetches only on first use; later calls reuse the cached table, even an empty
                ' one.
                If Not _mySingleton._internalDS.Tables.Contains(strKey) Then
                    _mySingleton.GetRecordsFromDatabase()
                End If
                ' Returns a copy, so callers can change the result without touching the cache.
                GetAll = _mySingleton._internalDS.Tables(strKey).Copy

                Try
                    Dim sSortField As String = ""
                    If sortMode = MasterfileSortMode.ByName Then
                        sSortField = STR_ComboName
                    Else
                        sSortField = STR_ComboCode
                    End If
                    ' Only the copy's DefaultView is sorted; its Rows collection keeps the order
                    ' in which the callback added them.
                    GetAll.DefaultView.Sort = sSortField & " ASC"
                Catch ex As Exception

                End Try
            Catch ex As Exception

            End Try
        End Function

        ''' <summary>
        ''' Finds the cached row whose ComboCode matches Code after the same padding the callback
        ''' used, and rebuilds a K from its stored record text. No match, a Nothing code or any
        ''' exception gives Nothing.
        ''' </summary>
        Public Shared Function GetARecordAsDLL(Code As String) As K
            GetARecordAsDLL = Nothing
            If IsNothing(Code) Then Return GetARecordAsDLL
            Try
                Dim strKey As String = GetAllKey()
                Dim ds As DataSet = _mySingleton._internalDS
                If Not ds.Tables.Contains(strKey) Then
                    _mySingleton.GetRecordsFromDatabase()
                End If
                Dim strFind As String = ""
                ' Padding the search key to match the stored ComboCode is what lets a short code
                ' find its row: "7" is searched as "0007" in the earlier example.
                If _mySingleton.CodeSpecInt.CodePadRight Then
                    strFind = "ComboCode = '" & Code.PadRight(CodeLength, CodePaddingChar) &
                              "'"
                Else
                    strFind = "ComboCode = '" & Code.PadLeft(CodeLength, CodePaddingChar) &
                              "'"
                End If
                Dim rows() As DataRow = ds.Tables(strKey).Select(strFind)
                If rows.Length > 0 Then
                    ' Only the first matching row is used if several share a code.
                    Return GetDLLObjectFromString(rows(0)(STR_DllRecord).ToString)
                End If
            Catch ex As Exception

            End Try

        End Function

        ''' <summary>
        ''' Same lookup as GetARecordAsDLL, but it returns a view of the cached row itself and not a
        ''' copy, so editing the result changes the cache.
        ''' </summary>
        Public Shared Function GetARecordAsDataRow(Code As String) As DataRowView
            GetARecordAsDataRow = Nothing
            If IsNothing(Code) Then Return GetARecordAsDataRow
            Try
                Dim strKey As String = GetAllKey()
                If Not _mySingleton._internalDS.Tables.Contains(strKey) Then
                    _mySingleton.GetRecordsFromDatabase()
                End If
                ' The view is built straight over the cached table, with no copy.
                Dim dvAll As DataView = New DataView(_mySingleton._internalDS.Tables(strKey))
                If CodePadRight Then
                    dvAll.RowFilter = "ComboCode = '" & Code.PadRight(CodeLength, CodePaddingChar) & "'"
                Else
                    dvAll.RowFilter = "ComboCode = '" & Code.PadLeft(CodeLength, CodePaddingChar) & "'"
                End If
                If dvAll.Count > 0 Then
                    Return dvAll.Item(0)
                End If
            Catch ex As Exception

            End Try

        End Function

        ''' <summary>
        ''' Creates an empty K to shape the table, adds the table to _internalDS under the GetAllKey
        ''' name, requests every record with no district, year or extra parameters, and logs start
        ''' and end with the time taken. Any exception returns Nothing.
        ''' </summary>
        Protected Overrides Function GetRecordsFromDatabase() As DataTable
            GetRecordsFromDatabase = Nothing
            Try
                Dim recordType As Type = GetType(K)
                ' Adding a table whose name already exists throws, and the Catch then returns
                ' Nothing; the callers avoid this by checking Contains first.
                Dim item As IMasterfileRetriever = CType(Activator.CreateInstance(recordType, {String.Empty}), IMasterfileRetriever)
                Dim strKey As String = GetAllKey()
                Dim newDataTable As DataTable = GetStructureAsDataTableExpanded(item, strKey)
                ' The key table is added before the request is sent. The callers only fetch
                ' when the table is missing, so they will not ask again even if no records
                ' came back; a failed request takes it out again, so a later call retries.
                _internalDS.Tables.Add(newDataTable)

                Dim Msg As String = "Masterfile Data Cache Start Get: " & recordType.Name
                TELTANORGlobal.AddStatus(LogLevel.Info, Msg)

                ' sw is assigned from outside this method, so it holds the timing of the most
                ' recent fetch.
                sw = Stopwatch.StartNew()
                GetRecordsFromDatabase = GetMasterFileRecords("", "", newDataTable)
                ' Taking the table out again lets the next lookup retry the fetch.
                If GetRecordsFromDatabase Is Nothing Then _internalDS.Tables.Remove(newDataTable)
                sw.Stop()

                ' The elapsed time prints as a TimeSpan, so 1500 ms shows as "00:00:01.5000000".
                Msg = "Masterfile Data Cache End Get: " & recordType.Name & "*************************" & TimeSpan.FromMilliseconds(sw.ElapsedMilliseconds).ToString
                TELTANORGlobal.AddStatus(LogLevel.Info, Msg)
            Catch ex As Exception

            End Try
        End Function

        Public Shared Sub PopulateComboBox(IncludeBlankLine As Boolean, sortMode As MasterfileSortMode,
                                           display As DisplayMode, ByRef ctl As TELTANORComboBox)
            ' Forwards to the five-argument overload, passing False for its second flag.
            PopulateComboBox(IncludeBlankLine, False, sortMode, display, ctl)
        End Sub

    End Class

#End Region

End Class
