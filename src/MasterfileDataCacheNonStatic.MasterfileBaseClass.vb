' Caches master file records for one record type K in a DataSet. It loads them from the server
' over the socket proxy, and it saves or restores the whole cache as an encrypted text file. Code
' layout and field names come from TELTANORDataSpecAttribute on the concrete class, read through
' CodeSpecInt. GetMasterFileRecords sends a request, and ProcessMasterfileRecords turns each reply
' batch into rows of the shared _resultDT. The outer class's _IsProcessing flag lets only one
' request run at a time across all master files. The code-driven subclass finds single records by
' padded code in the table stored under GetAllKey, calling GetRecordsFromDatabase first when that
' table is absent.
Imports System.IO
Imports LorroZo.TELTANORNetBase
Imports LorroZo.TELTANORNetBase.TELTANORSocketProxy
Imports LorroZo.TELTANORNetBase.Shared
Imports LorroZo.QSSNET.Controls

Partial Public NotInheritable Class MasterfileDataCacheNonStatic

    Public MustInherit Class MasterfileBaseClass(Of K As LorroZo.TELTANORNetBase.IMasterfileRetriever)
        Implements IMasterfileDataCache

        ''' <summary>
        ''' Per-instance store, named after K in the constructor. Lookups expect a table under
        ''' GetAllKey, while BuildKeys reads the other tables' names by character position.
        ''' </summary>
        Protected _internalDS As DataSet
        ''' <summary>
        ''' Shared per constructed type, so every instance with the same K sees one timestamp. It is
        ''' set from a status 03 reply or a restored file header, and it is written as the
        ''' 16-character file header.
        ''' </summary>
        Private Shared _dateTimeStamp As String
        ''' <summary>
        ''' Shared per K: the table the current request fills. GetMasterFileRecords points it at the
        ''' caller's table and the status 02 handler adds rows to it. Because _IsProcessing allows
        ''' one request at a time, there is one target at a time.
        ''' </summary>
        Private Shared _resultDT As DataTable = Nothing

        Protected Sub New()

            _internalDS = New DataSet(GetType(K).Name)

        End Sub

        ''' <summary>
        ''' Read by reflection on every access. The concrete class must carry
        ''' TELTANORDataSpecAttribute; without it, indexing (0) throws, Nothing is returned, and
        ''' CodeLength and the other members that read it then throw.
        ''' </summary>
        Protected Overridable ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                Dim cd As MasterfileCodeSpec = Nothing
                Try
                    Dim IC As Type = Me.GetType
                    Dim DataSpec = CType(IC.GetCustomAttributes(GetType(LorroZo.TELTANORNetBase.TELTANORDataSpecAttribute), False)(0), LorroZo.TELTANORNetBase.TELTANORDataSpecAttribute)
                    Dim y As Collections.Generic.IList(Of System.Reflection.CustomAttributeData) = IC.GetCustomAttributesData()
                    Dim x As IEnumerable(Of Reflection.CustomAttributeData) = (From attrib In y Where attrib.GetType() Is GetType(LorroZo.TELTANORNetBase.TELTANORDataSpecAttribute))
                    cd = New LorroZo.WCFServices.Services.MasterfileDataCacheNonStatic.MasterfileCodeSpec(codeLen:=DataSpec.CodeLength,
                                                                                                           paddingChar:=DataSpec.CodePaddingChar,
                                                                                                           padRight:=DataSpec.CodePadRight,
                                                                                                           codeFieldName:=DataSpec.CodeFieldName,
                                                                                                           descFieldName:=DataSpec.DescFieldName,
                                                                                                           DistFieldName:=DataSpec.DistFieldName,
                                                                                                           YearFieldName:=DataSpec.YearFieldName,
                                                                                                           MasterFileDisplayName:=DataSpec.MasterFileDisplayName)
                Catch ex As Exception

                End Try
                Return (cd)
            End Get
        End Property

        Private Shared Function CheckAttribute(parm As System.Reflection.CustomAttributeData) As Boolean

            System.Diagnostics.Debugger.Break()
            Return (True)
        End Function
        Public Function GetAllInCache() As DataSet

            ' DataSet.Copy duplicates structure and rows, so callers can change the result without
            ' touching the cache.
            Return (_internalDS.Copy)

        End Function
        Public Sub ClearMasterfiles()

            _internalDS = New DataSet
            ' The timestamp is shared, so clearing it here also clears it for every other instance
            ' with the same K.
            DateTimeStamp = String.Empty

        End Sub

        Public Sub PreloadRecords()

            ' Loads only when the GetAllKey table is absent. Any error is swallowed, so a failed
            ' preload leaves the cache as it was.
            Try
                'populate the lists if not already there

                If Not _internalDS.Tables.Contains(MasterfileDataCacheNonStatic.GetAllKey) Then GetRecordsFromDatabase()

            Catch ex As Exception
            End Try

        End Sub
        ''' <summary>
        ''' Callers here ignore the returned table and index _internalDS afterwards, so the override
        ''' must also place its table in _internalDS under GetAllKey.
        ''' </summary>
        Protected MustOverride Function GetRecordsFromDatabase() As DataTable
        Public Function GetDLLObjectFromString(str As String) As K

            Dim ret As K = Nothing
            Try

                If String.IsNullOrEmpty(str) Then
                    Return (ret)
                End If

                ' Short strings are padded to full record length so fixed-position parsing finds
                ' every field; a RecordSize of 120 and a 90-character string gives 30 trailing
                ' spaces. Longer strings are left as they are.
                str = str.PadRight(RecordSize)
                ' Conversion runs on a freshly built instance; any exception leaves the result
                ' Nothing.
                ret = UninitializedTypedDLLObjectInterface.StringToObject(str, MasterfileDataCacheNonStatic.GetServerDataType)

            Catch ex As Exception

            End Try

            Return (ret)

        End Function

        Public Sub CreateSerializedFile(FileName As String)

            ' With no tables nothing is written, and any file already on disk is left untouched.
            If _internalDS Is Nothing OrElse _internalDS.Tables.Count = 0 Then Return

            Try
                Dim strDS As String = MasterfileDataCacheNonStatic.SerializeObject(_internalDS)

                ' RestoreSerializedFile builds the same path, so both must be given the same
                ' FileName.
                Dim path As String = LorroZo.TELTANORNetBase.TELTANORGlobal.TELTANORPathDataIXSARIXUser & "\MasterFiles\" & FileName & ".txt"
                If IO.File.Exists(path) Then IO.File.Delete(path)
                Using outputFile = New StreamWriter(path)
                    Try
                        ' The header must be exactly 16 characters: the timestamp padded with
                        ' spaces, or 16 spaces when there is none. A stamp longer than 16 would be
                        ' written whole and push the body past character 17, where
                        ' RestoreSerializedFile starts decrypting.
                        If IsNothing(DateTimeStamp) Then
                            outputFile.Write(Space(16))
                        Else
                            outputFile.Write(DateTimeStamp.PadRight(16, " "))
                        End If
                    Catch ex As Exception
                        outputFile.Write(Space(16))

                    End Try
                    ' The body is the serialized DataSet, encrypted; RestoreSerializedFile
                    ' decrypts everything after character 16 with the same key string.
                    outputFile.Write(CryptoZ.Encrypt(strDS, "CHANGE_ME_CACHE_KEY"))
                End Using
            Catch ex As Exception

            End Try


        End Sub

        Public Sub RestoreSerializedFile(FileName As String)

            Try
                Dim str As String = ""
                Dim path As String = LorroZo.TELTANORNetBase.TELTANORGlobal.TELTANORPathDataIXSARIXUser & "\MasterFiles\" & FileName & ".txt"
                If IO.File.Exists(path) Then
                    Using InputFile = New StreamReader(path)
                        str = InputFile.ReadToEnd
                    End Using
                    ' The stamp is stored before validation and is reset below only when the file
                    ' is stale. On a file shorter than 16 characters, Mid returns what exists.
                    DateTimeStamp = Mid(str, 1, 16)
                    str = CryptoZ.Decrypt(Mid(str, 17), "CHANGE_ME_CACHE_KEY")
                    ' A Nothing result from Decrypt marks the file unreadable. It is deleted so
                    ' later calls do not retry it, and the cache is left unchanged.
                    If IsNothing(str) Then
                        IO.File.Delete(path)
                    Else
                        ' A stale file leaves the cache unchanged and empties the timestamp; only
                        ' a current file replaces _internalDS wholesale.
                        If FileIsOutOfDate(FileName:=FileName, DateTime:=DateTimeStamp) Then
                            DateTimeStamp = ""
                        Else
                            _internalDS = DeserializeObject(str)
                        End If
                    End If
                End If
            Catch ex As Exception

            End Try

        End Sub

        Public Shared Function FileIsOutOfDate(FileName As String, DateTime As String) As Boolean

            Try
                ' Quotes are doubled for the filter syntax, so A'B becomes 'A''B'.
                Dim filter As String = "FileName = '" & Replace(FileName, "'", "''") & "'"
                Dim dv As DataView = New DataView(_MasterfileRecs, filter, "FileName", DataViewRowState.CurrentRows)

                ' A file is stale only when a row exists and its DateTime text differs. The
                ' comparison is exact, so a stored "X" against a header read as "X" padded with 15
                ' spaces counts as different.
                If dv.Count Then
                    If dv(0).Item("DateTime").ToString <> DateTime Then Return (True)
                End If
            Catch ex As Exception
                ' Errors count as up to date, as does a file name with no row.
                Return (False)
            End Try
            Return (False)

        End Function
        Public ReadOnly Property RecordName As String
            Get
                Return (GetType(K).Name)
            End Get
        End Property
        Public ReadOnly Property DatabaseName As String
            Get
                ' K must be nested inside another type, otherwise DeclaringType is Nothing and
                ' this throws. The value is sent with each request as Database.
                Return (GetType(K).DeclaringType.Name)
            End Get
        End Property
        Public Shared ReadOnly Property RecordDataType As Type
            Get
                Return (GetType(K))
            End Get
        End Property
        ''' <summary>
        ''' Each of these reads rebuilds the spec by reflection, so a loop that calls them repeats
        ''' the attribute lookup every time.
        ''' </summary>
        Public ReadOnly Property CodeLength As Integer
            Get
                Return (CodeSpecInt.CodeLength)
            End Get
        End Property
        Public ReadOnly Property CodePaddingChar As Char
            Get
                Return (CodeSpecInt.CodePaddingChar)
            End Get
        End Property
        Public ReadOnly Property CodePadRight As Boolean
            Get
                Return (CodeSpecInt.CodePadRight)
            End Get
        End Property
        Public ReadOnly Property CodeSpec As MasterfileCodeSpec
            Get
                Return (CodeSpecInt)
            End Get
        End Property

        Public ReadOnly Property MasterFileDisplayName As String
            Get
                Return (CodeSpecInt.MasterFileDisplayName)

            End Get
        End Property

        Public MustOverride ReadOnly Property TypeOfMasterfile As MasterfileType

        Public ReadOnly Property MasterfileRecordType As MasterfileType
            Get
                Return (TypeOfMasterfile)

            End Get
        End Property

        Public ReadOnly Property UninitializedTypedDLLObject As K
            Get
                ' Each read builds a new instance through K's constructor that takes one String
                ' argument. A K without such a constructor makes this throw
                ' MissingMethodException.
                Return (CType(Activator.CreateInstance(RecordDataType, {String.Empty}), K))
            End Get
        End Property
        Public ReadOnly Property UninitializedTypedDLLObjectInterface As LorroZo.TELTANORNetBase.IMasterfileRetriever
            Get
                Return (CType(UninitializedTypedDLLObject, LorroZo.TELTANORNetBase.IMasterfileRetriever))
            End Get
        End Property
        Public ReadOnly Property RecordSize As Integer
            Get
                ' Calls GetSize by reflection on a fresh instance, passing GetServerDataType. It
                ' is evaluated on every read, so ProcessMasterfileRecords pays for it several
                ' times per record.
                Return (CInt(RecordDataType.InvokeMember("GetSize", System.Reflection.BindingFlags.InvokeMethod,
                                                    Nothing, UninitializedTypedDLLObject, {GetServerDataType})))

            End Get
        End Property

        Public Shared Property DateTimeStamp As String
            Get
                Return (_dateTimeStamp)

            End Get
            Protected Set(ByVal value As String)
                _dateTimeStamp = value

            End Set
        End Property

        Public ReadOnly Property TableCount As Integer Implements IMasterfileDataCache.TableCount
            Get
                Dim Ret As Integer = 0
                Try
                    ' If _internalDS is Nothing, the exception is caught and 0 is returned.
                    Ret = _internalDS.Tables.Count
                Catch ex As Exception

                End Try
                Return (Ret)
            End Get
        End Property

        Public ReadOnly Property Keys As String
            Get
                Return (BuildKeys)
            End Get
        End Property

        '--------------------------------------------------------------------------
        'Returns all keys of existing driven/type
        '--------------------------------------------------------------------------
        Private Function BuildKeys() As String
            Dim Ret As String = ""

            Try

                Select Case MasterfileRecordType
                    Case MasterfileType.CodeDriven
                        Return ("")
                    Case MasterfileType.DistrictDriven
                        Dim first As Boolean = True
                        For Each dt As DataTable In _internalDS.Tables
                            Try
                                ' "AllRecords" is skipped by exact name; any other table name is
                                ' cut by position. Mid returns short or empty parts, not errors,
                                ' for names shorter than those positions.
                                If dt.TableName = "AllRecords" Then Continue For
                                ' The district is characters 5 to 7, so "Dist012" gives "012";
                                ' parts are joined with ", ".
                                Dim KeyDist = Mid(dt.TableName, 5, 3)
                                If first Then
                                    Ret &= KeyDist
                                    first = False
                                Else
                                    Ret &= ", " & KeyDist
                                End If
                            Catch ex As Exception

                            End Try
                        Next
                    Case MasterfileType.DistrictYearDriven
                        Dim first As Boolean = True
                        For Each dt As DataTable In _internalDS.Tables
                            Try
                                If dt.TableName = "AllRecords" Then Continue For
                                ' The district is characters 7 to 9 and the year is characters 10
                                ' to 13, joined as district/year. A name whose characters 7 to 13
                                ' read "0121234" gives "012/1234".
                                Dim KeyDist As String = Mid(dt.TableName, 7, 3)
                                Dim KeyYear As String = Mid(dt.TableName, 10, 4)
                                If first Then
                                    Ret &= KeyDist & "/" & KeyYear
                                    first = False
                                Else
                                    Ret &= ", " & KeyDist & "/" & KeyYear
                                End If
                            Catch ex As Exception

                            End Try
                        Next
                    Case MasterfileType.YearDriven

                        Dim first As Boolean = True
                        For Each dt As DataTable In _internalDS.Tables
                            Try
                                If dt.TableName = "AllRecords" Then Continue For
                                ' The year is characters 3 to 6 of the table name.
                                Dim KeyYear As String = Mid(dt.TableName, 3, 4)

                                If first Then
                                    Ret &= KeyYear
                                    first = False
                                Else
                                    Ret &= ", " & KeyYear
                                End If
                            Catch ex As Exception

                            End Try
                        Next
                    Case Else
                        Return ("")
                End Select

            Catch ex As Exception

            End Try

            Return (Ret)

        End Function

        ''' <summary>
        ''' Waits while another request on any master file holds the shared flag, pumping
        ''' messages so replies and the UI keep running, then claims the flag. The flag is
        ''' cleared by status 03, 04 or an unknown status in ProcessMasterfileRecords, by the
        ''' timeout, or here when the request cannot be sent (the error is then passed on).
        ''' </summary>
        Protected Function GetMasterFileRecords(District As String, Year As String, ByRef newDataTable As DataTable, Optional AdditionalParms As String = "") As DataTable

            Do While MasterfileDataCacheNonStatic._IsProcessing
                System.Windows.Forms.Application.DoEvents()
            Loop

            MasterfileDataCacheNonStatic._IsProcessing = True
            Dim strAllRecords As String = ""
            Try
                ' A request of 89 spaces: positions 81 to 82 hold the district, 87 to 88 the year,
                ' and extra parameters start at 89.
                strAllRecords = strAllRecords.PadRight(89, " ")

                ' Length is used as a Boolean, so nonzero means entered. A Nothing District throws
                ' here; the catch skips the rest of the building and the request still goes out as
                ' filled so far.
                If (TypeOfMasterfile() = MasterfileType.DistrictDriven AndAlso District.Length) Then   ' Store the district number if entered...
                    If District.Length = 3 Then
                        ' A three-character district keeps its last two characters, so "012" gives
                        ' "12". Shorter ones are left-padded with zeros, so "7" gives "07". Mid$
                        ' writes at most two characters, so longer ones contribute only their
                        ' first two.
                        Mid$(strAllRecords, 81, 2) = Mid$(District, 2, 2)
                    Else
                        Mid$(strAllRecords, 81, 2) = District.PadLeft(2, "0")
                    End If
                End If
                If (TypeOfMasterfile() = MasterfileType.DistrictYearDriven) Then
                    If District.Length Then
                        If District.Length = 3 Then
                            Mid$(strAllRecords, 81, 2) = Mid$(District, 2, 2)
                        Else
                            Mid$(strAllRecords, 81, 2) = District.PadLeft(2, "0")
                        End If
                    End If
                    If Year.Length Then   ' Store the Year if entered...
                        If Year.Length = 4 Then
                            ' A four-character year keeps its last two characters, so "1234" gives
                            ' "34". Other lengths go in unchanged, with at most two characters
                            ' written.
                            Mid$(strAllRecords, 87, 2) = Mid$(Year, 3, 2)
                        Else
                            Mid$(strAllRecords, 87, 2) = Year
                        End If
                    End If
                End If
                If (TypeOfMasterfile() = MasterfileType.YearDriven AndAlso Year.Length) Then  ' Store the Year if entered...
                    If Year.Length = 4 Then
                        Mid$(strAllRecords, 87, 2) = Mid$(Year, 3, 2)
                    Else
                        Mid$(strAllRecords, 87, 2) = Year
                    End If
                End If
                ' A Mid$ statement never lengthens the string, so extra parameters widen it to 108 first.
                If AdditionalParms <> "" Then strAllRecords = strAllRecords.PadRight(108, " ")
                ' With no extra parameters the string stays 89 characters, so this writes a single
                ' space at position 89.
                Mid$(strAllRecords, 89, 20) = AdditionalParms.PadRight(20, " ")
            Catch ex As Exception

            End Try

            ' The caller's table becomes the shared target and must already have every column
            ' ProcessMasterfileRecords writes. The same object is returned, holding whatever rows
            ' replies have added by the time SendCommand returns.
            _resultDT = newDataTable
            Try
                ' Replies go to ProcessMasterfileRecords and a timeout goes to
                ' HandleMasterFileTimeout; Database and RecordName identify the record type being
                ' fetched.
                Entrypoint._MySocketProxy.SendCommand(Entrypoint._MySocketProxy.TaskInfo, New LorroZo.ConstantsAndStructures.TELTANORDataStructures.ServerCommandInfo(Entrypoint._MySocketProxy.TaskInfo, "05", "01", "00", "N", strAllRecords) With {.Database = DatabaseName, .RecordName = RecordName}, AddressOf ProcessMasterfileRecords, AddressOf HandleMasterFileTimeout)
            Catch ex As Exception
                ' No request went out, so no reply will clear the flag.
                _IsProcessing = False
                Throw
            End Try

            Return (_resultDT)

        End Function

        Private Sub ProcessMasterfileRecords(sender As Object, ByRef MH As LorroZo.TELTANORNetBase.TELTANORSocketProxy.MessageHeaderNET, strInfo As String, ServerReqStatus As LorroZo.TELTANORNetBase.TELTANORSocketProxy.ServerRequestStatus)

            'Begin Processing Return code passed back from server (From type: LorroZo.TELTANORNetBase.TELTANORSocketProxy.ServerRequestStatus)...

            'From the MessageHeaderNET.strStatus
            Select Case MH.strStatus
                Case "00"       ' Everything OK

                    ' Statuses 00 and 01 keep the flag set, so other requests keep waiting for
                    ' later replies.
                    _IsProcessing = True

                    Exit Sub

                Case "01"       ' Still Processing Entered Master File Code file...

                    _IsProcessing = True
                    Exit Sub

                Case "02"       ' More Records Exist...

                    ' The strNum_Recs records sit back to back in strInfo, each RecordSize
                    ' characters long. With size 100 and count 3 they are characters 1 to 100, 101
                    ' to 200 and 201 to 300. A count of 0 adds nothing, and status 02 leaves the
                    ' flag untouched.
                    Dim nJ As Integer = 1
                    Dim nI As Integer = CInt(MH.strNum_Recs)
                    If (nI > 0) Then

                        For nK As Integer = 1 To nI
                            Dim dllStr As String = Mid(strInfo, nJ, RecordSize)
                            Dim dllObj = GetDLLObjectFromString(dllStr)
                            Dim newRow As DataRow = _resultDT.NewRow
                            ' Spec names must match public fields of K, because GetField returns
                            ' Nothing for an unknown name and the next GetValue throws out of this
                            ' handler. Only CodeFieldName is required; empty Desc, Dist and Year
                            ' names are skipped.
                            Dim code As Object = dllObj.GetType.GetField(CodeSpec.CodeFieldName).GetValue(dllObj)
                            Dim desc As Object = Nothing
                            If CodeSpec.DescFieldName <> "" Then
                                desc = dllObj.GetType.GetField(CodeSpec.DescFieldName).GetValue(dllObj)
                            End If
                            Dim dist As Object = Nothing
                            If CodeSpec.DistFieldName <> "" Then
                                dist = dllObj.GetType.GetField(CodeSpec.DistFieldName).GetValue(dllObj)
                            End If
                            Dim year As Object = Nothing
                            If CodeSpec.YearFieldName <> "" Then
                                year = dllObj.GetType.GetField(CodeSpec.YearFieldName).GetValue(dllObj)
                            End If

                            Dim codeStr As String = String.Empty
                            Dim descStr As String = String.Empty
                            Dim distStr As String = String.Empty
                            Dim yearStr As String = String.Empty

                            If Not (code Is Nothing) Then codeStr = code.ToString()
                            If Not (desc Is Nothing) Then descStr = desc.ToString()
                            If Not (dist Is Nothing) Then distStr = dist.ToString()
                            If Not (year Is Nothing) Then yearStr = year.ToString()

                            ' Take CodeLength 4, padding "0", left padding, code "12" and
                            ' description "Alpha". This gives ComboCode "0012", DisplayCodeFirst
                            ' "0012 - Alpha", ComboName "Alpha" and DisplayNameFirst "Alpha
                            ' (0012)". Without a description, DisplayCodeFirst is the padded code
                            ' alone and DisplayNameFirst is " (0012)".
                            If CodePadRight Then
                                newRow.Item(STR_ComboCode) = codeStr.PadRight(CodeLength, CodePaddingChar)
                                If (descStr = String.Empty) Then
                                    newRow.Item(STR_DisplayCodeFirst) = codeStr.PadRight(CodeLength, CodePaddingChar)
                                Else
                                    newRow.Item(STR_DisplayCodeFirst) = codeStr.PadRight(CodeLength, CodePaddingChar) & " - " & descStr
                                End If
                            Else
                                newRow.Item(STR_ComboCode) = codeStr.PadLeft(CodeLength, CodePaddingChar)
                                If (descStr = String.Empty) Then
                                    newRow.Item(STR_DisplayCodeFirst) = codeStr.PadLeft(CodeLength, CodePaddingChar)
                                Else
                                    newRow.Item(STR_DisplayCodeFirst) = codeStr.PadLeft(CodeLength, CodePaddingChar) & " - " & descStr
                                End If
                            End If

                            newRow.Item(STR_ComboName) = descStr

                            If CodePadRight Then
                                newRow.Item(STR_DisplayNameFirst) = descStr & " (" & codeStr.PadRight(CodeLength, CodePaddingChar) & ")"
                            Else
                                newRow.Item(STR_DisplayNameFirst) = descStr & " (" & codeStr.PadLeft(CodeLength, CodePaddingChar) & ")"
                            End If

                            newRow.Item(STR_GetAllDist) = distStr
                            newRow.Item(STR_GetAllYear) = yearStr
                            ' The raw record text is kept so lookups can rebuild K through
                            ' GetDLLObjectFromString.
                            newRow.Item(STR_DllRecord) = dllStr  'The actual record typically tagged as 'TTypedDLLObject'
                            ' Every public field of K except Tag, ExtraData and IsDirty goes to a
                            ' column of the same name. A three-element array Amt fills Amt_1 to
                            ' Amt_3. A missing scalar column throws, while array errors are
                            ' swallowed and leave the rest of that array unwritten.
                            Dim flds() As System.Reflection.FieldInfo = RecordDataType.GetFields
                            If Not (flds Is Nothing) Then
                                For Each xfld As System.Reflection.FieldInfo In flds
                                    If (xfld.Name = "Tag" OrElse
                                xfld.Name = "ExtraData" OrElse
                                xfld.Name = "IsDirty") Then
                                        Continue For
                                    End If

                                    If (xfld.FieldType.IsArray) Then
                                        Try
                                            Dim ar As Array = CType(xfld.GetValue(dllObj), Array)
                                            For c = 0 To ar.Length - 1
                                                newRow.Item(xfld.Name() & "_" & (c + 1).ToString) = ar.GetValue(c)
                                            Next
                                        Catch ex1 As Exception
                                        End Try
                                    Else
                                        newRow.Item(xfld.Name()) = xfld.GetValue(dllObj)
                                    End If
                                Next
                            End If
                            _resultDT.Rows.Add(newRow)
                            nJ += RecordSize
                        Next
                    End If


                Case "03"       ' Associate DateTimeStamp...
                    Try
                        ' The stamp is characters 65 to 80 of strInfo, and a shorter reply gives
                        ' 16 spaces. Clearing the flag ends the request.
                        DateTimeStamp = strInfo.Substring(64, 16)
                    Catch ex As Exception
                        DateTimeStamp = Space(16)
                    End Try
                    _IsProcessing = False
                    Exit Sub

                ' Status 04 and unknown statuses end the request without setting a timestamp.
                Case "04"       ' File is not in Sync and must be rebuilt...

                    _IsProcessing = False
                    Exit Sub

                Case Else

                    _IsProcessing = False
                    Exit Sub

            End Select

        End Sub

        ''' <summary>
        ''' Clears the flag so requests waiting in GetMasterFileRecords can proceed when no closing
        ''' reply arrives.
        ''' </summary>
        Private Shared Sub HandleMasterFileTimeout(sender As Object)

            _IsProcessing = False

        End Sub

    End Class

    Partial Public MustInherit Class CodeDrivenMasterfileBaseClass(Of K As LorroZo.TELTANORNetBase.IMasterfileRetriever)
        Inherits MasterfileBaseClass(Of K)

        Protected Sub New()

            MyBase.New()

        End Sub
        Public Function GetAll() As DataTable

            ' The default sort is by code.
            Return (GetAll(MasterfileDataCacheNonStatic.MasterfileSortMode.ByCode))

        End Function
        Public Function GetAll(sortMode As MasterfileSortMode) As DataTable
            Dim result As DataTable = Nothing
            Try
                Dim key As String = MasterfileDataCacheNonStatic.GetAllKey()
                If Not _internalDS.Tables.Contains(key) Then GetRecordsFromDatabase()

                ' The result is a copy, so sorting it or changing it leaves the cache alone. If
                ' the table is still absent after loading, the copy fails and Nothing is returned.
                result = _internalDS.Tables(key).Copy()
                Try
                    Dim sortBy As String = ""
                    If sortMode = MasterfileSortMode.ByName Then
                        sortBy = STR_ComboName
                    Else
                        sortBy = STR_ComboCode
                    End If
                    ' Only the copy's DefaultView is sorted; its rows stay in stored order, so
                    ' callers must read through DefaultView to see them sorted.
                    result.DefaultView.Sort = sortBy & " ASC"
                Catch ex As Exception
                End Try
            Catch ex As Exception
            End Try
            Return (result)

        End Function

        Public Function GetARecordAsDLL(Code As String) As K

            ' A Nothing code returns Nothing; an empty code is still padded and searched.
            If IsNothing(Code) Then Return Nothing

            Try
                Dim allKeyName As String = MasterfileDataCacheNonStatic.GetAllKey
                Dim ds As DataSet = _internalDS
                If Not ds.Tables.Contains(allKeyName) Then GetRecordsFromDatabase()

                Dim strCriteria As String = ""

                ' The code is padded the same way ComboCode was built, so "12" matches a stored
                ' "0012"; quotes are doubled for the filter.
                If CodeSpecInt.CodePadRight Then
                    strCriteria = "ComboCode = " & "'" & Code.PadRight(CodeLength, CodePaddingChar).Replace("'", "''") & "'"
                Else
                    strCriteria = "ComboCode = " & "'" & Code.PadLeft(CodeLength, CodePaddingChar).Replace("'", "''") & "'"
                End If
                Dim rows As DataRow() = ds.Tables(allKeyName).Select(strCriteria)
                ' Only the first match is used, so a duplicate code returns its first row.
                If rows.Length > 0 Then
                    Return (GetDLLObjectFromString(rows(0).Item(STR_DllRecord).ToString))
                Else
                    Return Nothing
                End If

            Catch ex As Exception

            End Try

            Return Nothing

        End Function
        Public Function GetARecordAsDataRow(Code As String) As DataRowView

            Dim Row As DataRowView = Nothing

            If IsNothing(Code) Then Return (Row)

            Try
                Dim allKeyName As String = MasterfileDataCacheNonStatic.GetAllKey
                If Not _internalDS.Tables.Contains(allKeyName) Then GetRecordsFromDatabase()

                ' A DataRowView wraps the cached row itself, so edits made through the returned
                ' view change the cache.
                Dim dv As DataView = New DataView(_internalDS.Tables(allKeyName))

                If CodePadRight Then
                    dv.RowFilter = "ComboCode = " & "'" & Code.PadRight(CodeLength, CodePaddingChar).Replace("'", "''") & "'"
                Else
                    dv.RowFilter = "ComboCode = " & "'" & Code.PadLeft(CodeLength, CodePaddingChar).Replace("'", "''") & "'"
                End If
                If dv.Count Then Return (dv(0))

            Catch ex As Exception

            End Try

            Return (Row)

        End Function

    End Class

End Class
