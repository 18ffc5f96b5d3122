' Fills lookup tables of salary schedule records for two PERPAY cache classes by sending a keyed
' lookup request to the server and parsing the fixed-width records it returns. GetScheduleRecords
' builds an 89-character key from the district and year, stores the target table in the shared
' _resultDT and sends the request with ProcessGetScheduleRecords as callback. The callback appends
' one row per accepted record to _resultDT. In the standard cache, a district/year request is
' answered from an already loaded all-districts table when there is one. Otherwise an empty
' expanded table is registered in the cache dataset and filled through GetScheduleRecords.
Option Strict On
Imports System.Reflection
Imports LorroZo.TELTANORNetBase
Imports LorroZo.Sockets
Imports LorroZo.Databases
Imports System.Runtime.Serialization.Formatters.Binary

Partial Public NotInheritable Class MasterfileDataCache
    Partial Public Class PERPAY_D_PC_SCHEDULE_ENHANCED_CACHE
        Inherits DistrictYearDrivenMasterfileBaseClass(Of PERPAY_D_PC_SCHEDULE_ENHANCED_CACHE, PERPAY.D_PC_SCHEDULE)


        ''' <summary>
        ''' Builds the request key, points the shared _resultDT at newDataTable so the callback
        ''' fills it, and sends the lookup. Returns the filled table, or Nothing if
        ''' SendLookupCommand reports failure.
        ''' </summary>
        Private Shared Function GetScheduleRecords(ByVal District As String, ByVal Year As String, ByRef newDataTable As DataTable) As DataTable
            Dim key As String = ""
            ' Any exception while building the key, such as a Nothing district or year, is
            ' swallowed, and the request is still sent with whatever key was built so far.
            Try

                ' The key starts as 89 spaces. The district goes in positions 81-82 and the year
                ' in 87-88, depending on how the masterfile is keyed, so positions that are not
                ' used stay blank.
                key = key.PadRight(89, " "c)
                If _mySingleton.TypeOfMasterfile = MasterfileType.DistrictDriven Then
                    ' A three-character district keeps its last two characters ("012" becomes
                    ' "12"). A shorter one is zero-padded on the left ("5" becomes "05").
                    If District.Length = 3 Then
                        Mid(key, 81, 2) = Mid(District, 2, 2)
                    Else
                        Mid(key, 81, 2) = District.PadLeft(2, "0"c)
                    End If
                End If
                If _mySingleton.TypeOfMasterfile = MasterfileType.DistrictYearDriven Then
                    If District.Length = 3 Then
                        Mid(key, 81, 2) = Mid(District, 2, 2)
                    Else
                        Mid(key, 81, 2) = District.PadLeft(2, "0"c)
                    End If
                    ' A four-character year contributes its third and fourth characters. Any other
                    ' year is written as it is, and the Mid statement copies at most two of its
                    ' characters.
                    If Year.Length = 4 Then
                        Mid(key, 87, 2) = Mid(Year, 3, 2)
                    Else
                        Mid(key, 87, 2) = Year
                    End If
                End If
                If _mySingleton.TypeOfMasterfile = MasterfileType.YearDriven Then
                    If Year.Length = 4 Then
                        Mid(key, 87, 2) = Mid(Year, 3, 2)
                    Else
                        Mid(key, 87, 2) = Year
                    End If
                End If
                Mid(key, 89, 2) = "00"
            Catch ex As Exception

            End Try


            _resultDT = newDataTable
            ' The module and section names sent to the server come from the record type: the name
            ' of the type that declares D_PC_SCHEDULE, and its own name.
            Dim module_level As String = GetType(LorroZo.Databases.PERPAY.D_PC_SCHEDULE).DeclaringType.Name
            Dim section_name As String = GetType(LorroZo.Databases.PERPAY.D_PC_SCHEDULE).Name
            ' Nothing when the request failed.
            If Not MasterfileCommands.SendLookupCommand(MasterfileCommands.ServerApps.QQCC, MasterfileCommands.ServerModules.QCC, MasterfileCommands.ServerTasks.XDS, "05", "01", "00", key,
                              module_level, section_name, _resultDT, AddressOf ProcessGetScheduleRecords) Then Return Nothing

            Return _resultDT
        End Function

        ''' <summary>
        ''' Callback for server replies. Status 02 carries Num_Recs fixed-size records back to back
        ''' in msg.Message. Statuses 00 and 01 are ignored, and 03, 04 and every other status clear
        ''' the socket busy flag.
        ''' </summary>
        Private Shared Sub ProcessGetScheduleRecords(ByVal sender As QSSTCPClientProxy, ByVal msg As TELTANORCommandPacket)
            Dim index As Integer = Nothing
            Dim dataline As String = Nothing
            Dim newReco As Databases.PERPAY.D_PC_SCHEDULE = Nothing
            Dim newrow As DataRow = Nothing
            Dim numrecs As Integer = Nothing
            Select Case msg.Status
                Case "00", "01"
                Case "02"
                    index = 1       ' init to include initial delimiter
                    numrecs = CInt(msg.CommandInfo.Num_Recs)
                    If numrecs > 0 Then
                        ' Record i is read from 1-based offset 1 + (i-1)*RecordSize. With a
                        ' RecordSize of 100, the third record starts at 201.
                        For i As Integer = 1 To numrecs
                            dataline = Mid(msg.Message, index, PERPAY_D_PC_SCHEDULE_ENHANCED_CACHE.RecordSize)
                            newReco = PERPAY_D_PC_SCHEDULE_ENHANCED_CACHE.GetDLLObjectFromString(dataline)
                            ' Only records whose ModelNo is "00" become rows. Other records are
                            ' skipped, but the offset still advances at the end of the loop, so
                            ' later records stay aligned.
                            If newReco.ModelNo = "00" Then

                                newrow = _resultDT.NewRow
                                ' The code and description are read by reflection using the field
                                ' names from CodeSpec. The district and year are read only when
                                ' CodeSpec names those fields; otherwise, like any Nothing value,
                                ' they become empty strings.
                                Dim fldval1 As Object = newReco.GetType().GetField(CodeSpec.CodeFieldName).GetValue(newReco)
                                Dim fldval2 As Object = newReco.GetType().GetField(CodeSpec.DescFieldName).GetValue(newReco)

                                Dim fldvalDist As Object = Nothing
                                If CodeSpec.DistFieldName <> "" Then
                                    fldvalDist = newReco.GetType().GetField(CodeSpec.DistFieldName).GetValue(newReco)
                                End If
                                Dim fldvalYear As Object = Nothing
                                If CodeSpec.YearFieldName <> "" Then
                                    fldvalYear = newReco.GetType().GetField(CodeSpec.YearFieldName).GetValue(newReco)
                                End If
                                Dim fld1 As String = String.Empty
                                Dim fld2 As String = String.Empty
                                Dim fldDist As String = String.Empty
                                Dim fldYear As String = String.Empty

                                If fldval1 IsNot Nothing Then
                                    fld1 = fldval1.ToString
                                End If
                                If fldval2 IsNot Nothing Then
                                    fld2 = fldval2.ToString
                                End If
                                If fldvalDist IsNot Nothing Then
                                    fldDist = fldvalDist.ToString
                                End If
                                If fldvalYear IsNot Nothing Then
                                    fldYear = fldvalYear.ToString
                                End If


                                ' The code is padded to CodeLength with CodePaddingChar on the
                                ' side that CodePadRight selects. For example, code "5" with
                                ' length 2, pad "0" and left padding gives "05", so the code-first
                                ' display reads "05 - name", while the name-first display uses the
                                ' unpadded code, "name (5)".
                                If CodePadRight = True Then
                                    newrow.Item(STR_ComboCode) = fld1.PadRight(CodeLength, CodePaddingChar)
                                    newrow.Item(STR_DisplayCodeFirst) = fld1.PadRight(CodeLength, CodePaddingChar) & " - " & fld2
                                Else
                                    newrow.Item(STR_ComboCode) = fld1.PadLeft(CodeLength, CodePaddingChar)
                                    newrow.Item(STR_DisplayCodeFirst) = fld1.PadLeft(CodeLength, CodePaddingChar) & " - " & fld2
                                End If

                                newrow.Item(STR_ComboName) = fld2
                                newrow.Item(STR_DisplayNameFirst) = fld2 & " (" & fld1 & ")"
                                newrow.Item(STR_GetAllDist) = fldDist
                                newrow.Item(STR_GetAllYear) = fldYear

                                ' The raw fixed-width record text is kept in its own column
                                ' alongside the parsed values.
                                newrow.Item(STR_DllRecord) = dataline
                                ' now add all other fields in this row
                                Dim fields As FieldInfo() = RecordDataType.GetFields
                                If fields IsNot Nothing Then
                                    For Each dllfield As FieldInfo In fields
                                        ' Tag, ExtraData and IsDirty are not copied. Every other
                                        ' field of RecordDataType goes into the column of the same
                                        ' name.
                                        If dllfield.Name = "Tag" Then Continue For
                                        If dllfield.Name = "ExtraData" Then Continue For
                                        If dllfield.Name = "IsDirty" Then Continue For
                                        ' Array fields are spread over numbered columns: Name_1,
                                        ' Name_2 and so on. Any failure while copying an array,
                                        ' such as a Nothing value or a missing column, stops
                                        ' copying that array without failing the row.
                                        If dllfield.FieldType.IsArray Then
                                            Try
                                                Dim aryvals As System.Array = CType(dllfield.GetValue(newReco), Array)
                                                For kk As Integer = 0 To aryvals.Length - 1
                                                    newrow.Item(dllfield.Name & "_" & (kk + 1).ToString) = aryvals.GetValue(kk)
                                                Next
                                            Catch ex As Exception

                                            End Try
                                        Else
                                            newrow.Item(dllfield.Name) = dllfield.GetValue(newReco)
                                        End If
                                    Next
                                End If
                                ' The row is appended only after all of its columns are set.
                                _resultDT.Rows.Add(newrow)
                            End If
                            index += PERPAY_D_PC_SCHEDULE_ENHANCED_CACHE.RecordSize
                        Next
                    End If
                Case "03"
                    Try
                        ' Takes the 16 characters starting at zero-based offset 64 as the
                        ' timestamp. A shorter message throws, which leaves DateTimeStamp
                        ' unchanged, and the busy flag is still cleared.
                        DateTimeStamp = msg.Message.Substring(64, 16)
                    Catch ex As Exception

                    End Try


                    MasterfileCommands._socketBusy = False
                Case "04"
                    MasterfileCommands._socketBusy = False
                Case Else
                    MasterfileCommands._socketBusy = False
            End Select
        End Sub


    End Class
    Partial Public Class PERPAY_D_PC_SCHEDULE_STANDARD_CACHE
        Inherits DistrictYearDrivenMasterfileBaseClass(Of PERPAY_D_PC_SCHEDULE_STANDARD_CACHE, PERPAY.D_PC_SCHEDULE)


        ''' <summary>
        ''' Shared table that GetScheduleRecords passes to the lookup and returns to its caller.
        ''' </summary>
        Private Shared _resultDT As DataTable = Nothing

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' Code spec for this cache, naming the record fields "No", "Name", "DiNo" and
                ' "YrNo" and the caption "Salary Schedules/STD".
                Return New MasterfileCodeSpec(2, "0"c, False, "No", "Name", "DiNo", "YrNo", "Salary Schedules/STD")
            End Get
        End Property

        ''' <summary>
        ''' Returns the table for one district and year. It is cut from the all-districts table when
        ''' that table is loaded, and requested from the server otherwise. Any exception is
        ''' swallowed, which leaves Nothing as the result.
        ''' </summary>
        Protected Overrides Function GetRecordsFromDatabaseForDistrictYear(ByVal dist As String, ByVal year As String) As DataTable

            Dim ret_val As DataTable = Nothing

            Try
                If _internalDS.Tables.Contains(GetAllKey) Then
                    ' see if anything in the dataset
                    Dim Table As DataTable = New DataTable
                    ' Copy followed by Clear keeps the all-districts schema with no rows. The
                    ' table is renamed to the district/year key so it can sit in the same dataset.
                    Table = _mySingleton._internalDS.Tables(GetAllKey).Copy
                    Table.Clear()
                    Table.TableName = GetDistFYKey(dist, year)
                    ' Single quotes are doubled for the DataTable filter syntax, so a district of
                    ' O'X is matched as 'O''X'.
                    Dim filter As String = CodeSpec.DistFieldName & " = '" & Replace(dist, "'", "''") & "' AND " & CodeSpec.YearFieldName & " = '" & Replace(year, "'", "''") & "'"

                    Dim rSelected As DataRow() = _mySingleton._internalDS.Tables(GetAllKey).Select(filter)
                    For Each r As DataRow In rSelected
                        Try
                            ' Rows that fail to import are skipped silently.
                            Table.ImportRow(r)
                        Catch ex As Exception

                        End Try

                    Next
                    ' The new subset table is cached in the dataset under its district/year key
                    ' before it is returned.
                    _internalDS.Tables.Add(Table)
                    Return Table
                End If

            Catch ex As Exception

            End Try
            Try
                ' An instance of the record type, built with a single empty-string argument,
                ' supplies the structure for the expanded table.
                Dim tempDatabase As IMasterfileRetriever = DirectCast(Activator.CreateInstance(GetType(PERPAY.D_PC_SCHEDULE), New Object() {String.Empty}), IMasterfileRetriever)
                Dim mstable As DataTable

                Dim mstablekey As String = GetDistFYKey(dist, year)
                ' While all masterfiles are being loaded, the table is built under the
                ' all-districts key instead. That is the table the first branch later filters.
                If DistrictYearDrivenMasterfileBaseClass(Of PERPAY_D_PC_SCHEDULE_STANDARD_CACHE, PERPAY.D_PC_SCHEDULE).GettingAllMasterfiles Then
                    mstablekey = GetAllKey()
                End If
                mstable = GetStructureAsDataTableExpanded(tempDatabase, mstablekey)
                ' The table is registered before it is filled, because rows arrive through the
                ' callback, and taken out again if the request fails.
                _internalDS.Tables.Add(mstable)

                ret_val = GetScheduleRecords(dist, year, mstable)
                If ret_val Is Nothing Then _internalDS.Tables.Remove(mstable)


            Catch ex As Exception

            End Try
            ' Nothing when the request failed or an exception occurred.
            Return ret_val
        End Function

        ''' <summary>
        ''' Builds the same 89-character key and sends it with this class's _resultDT as the target.
        ''' Here the module and section names come from D_SCHEDULE.
        ''' </summary>
        Private Shared Function GetScheduleRecords(ByVal District As String, ByVal Year As String, ByRef newDataTable As DataTable) As DataTable
            Dim key As String = ""
            Try

                key = key.PadRight(89, " "c)
                If _mySingleton.TypeOfMasterfile = MasterfileType.DistrictDriven Then
                    If District.Length = 3 Then
                        Mid(key, 81, 2) = Mid(District, 2, 2)
                    Else
                        Mid(key, 81, 2) = District.PadLeft(2, "0"c)
                    End If
                End If
                ' For district-and-year keyed masterfiles, both the district (81-82) and the year
                ' (87-88) are written. The district-only and year-only types each write just one
                ' of them.
                If _mySingleton.TypeOfMasterfile = MasterfileType.DistrictYearDriven Then
                    If District.Length = 3 Then
                        Mid(key, 81, 2) = Mid(District, 2, 2)
                    Else
                        Mid(key, 81, 2) = District.PadLeft(2, "0"c)
                    End If
                    If Year.Length = 4 Then
                        Mid(key, 87, 2) = Mid(Year, 3, 2)
                    Else
                        Mid(key, 87, 2) = Year
                    End If
                End If
                If _mySingleton.TypeOfMasterfile = MasterfileType.YearDriven Then
                    If Year.Length = 4 Then
                        Mid(key, 87, 2) = Mid(Year, 3, 2)
                    Else
                        Mid(key, 87, 2) = Year
                    End If
                End If
                Mid(key, 89, 2) = "00"
            Catch ex As Exception

            End Try


            ' _resultDT is set before sending and returned afterwards, so the rows the callback
            ' adds to it are what the caller receives.
            _resultDT = newDataTable
            Dim module_level As String = GetType(LorroZo.Databases.PERPAY.D_SCHEDULE).DeclaringType.Name
            Dim section_name As String = GetType(LorroZo.Databases.PERPAY.D_SCHEDULE).Name
            ' Nothing when the request failed.
            If Not MasterfileCommands.SendLookupCommand(MasterfileCommands.ServerApps.QQCC, MasterfileCommands.ServerModules.QCC, MasterfileCommands.ServerTasks.XDS, "05", "01", "00", key,
                              module_level, section_name, _resultDT, AddressOf ProcessGetScheduleRecords) Then Return Nothing

            Return _resultDT
        End Function
    End Class
End Class
