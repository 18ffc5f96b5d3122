Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports System.Reflection
Imports LorroZo.TELTANORNetBase
Imports LorroZo.Databases.SYSCTL
Imports LorroZo.Databases

Partial Public NotInheritable Class MasterfileDataCache

    ''' <summary>
    ''' Shared timer restarted by StoreCache, RestoreCache and RefreshCache, so only elapsed times
    ''' within one of those runs are meaningful in their log messages.
    ''' </summary>
    Private Shared sw As Stopwatch
    ''' <summary>
    ''' Column names that GetStructureAsDataTableExact and GetStructureAsDataTableExpanded always
    ''' put first in every table they build, ahead of the record's own fields.
    ''' </summary>
    Public Const STR_ComboCode As String = "ComboCode"
    Public Const STR_ComboName As String = "ComboName"
    Public Const STR_ComboAbbr As String = "ComboAbbr"
    Public Const STR_DisplayCodeFirst As String = "DisplayCodeFirst"
    Public Const STR_DisplayNameFirst As String = "DisplayNameFirst"
    Public Const STR_GetAllDist As String = "GetAllDist"
    Public Const STR_GetAllYear As String = "GetAllYear"
    Public Const STR_DllRecord As String = "DllRecord"
    Public Const STR_NOCODE As String = "NO CODE"
    ''' <summary>
    ''' Private constructor: every member of the outer class is Shared, so it is used only through
    ''' the type name.
    ''' </summary>
    Private Sub New()
    End Sub
    ''' <summary>
    ''' List of cached masterfile names with their server timestamps, rebuilt by
    ''' MasterfileMasterRecords and filtered by RefreshCache when it compares timestamps.
    ''' </summary>
    Private Shared _MasterfileRecs As DataTable

    Private _holdMasterfileData As MasterfileCommands = New MasterfileCommands

#Region " Initializations "
    ''' <summary>
    ''' These three getters read the current logon's district, fiscal year and server data type from
    ''' the shared socket info; the data type is what record strings are parsed with.
    ''' </summary>
    Public Shared Function GetLogonDist() As String
        Return SocketManager.GlobalSocketInfo.UserDiNo
    End Function
    Public Shared Function GetLogonFY() As String
        Return SocketManager.GlobalSocketInfo.UserYear
    End Function
    Public Shared Function GetServerDataType() As String
        Return SocketManager.GlobalSocketInfo.ServerDataType
    End Function
    ''' <summary>
    ''' Calls GetAll on every public nested member whose name ends in "CACHE"; a cache type that
    ''' fails to construct or has no GetAll is silently skipped.
    ''' </summary>
    Public Shared Sub IntializeAllRecords()
        ' GetMembers returns only public members, nested types included, so a cache class must be
        ' public and nested here to be found.
        Dim Records As System.Reflection.MemberInfo() = GetType(MasterfileDataCache).GetMembers()
        For Each MasterFileRec As System.Reflection.MemberInfo In Records
            If MasterFileRec.GetType().IsClass = True Then
                Dim len = MasterFileRec.Name.Length
                ' Mid is 1-based, so starting at len - 4 yields the last five characters; for
                ' "X_CACHE" (length 7) Mid(name, 3) gives "CACHE".
                If Mid(MasterFileRec.Name, len - 4) = "CACHE" Then
                    Try
                        ' The nested type is resolved by its runtime name with "+" and a new
                        ' instance is made, because CallByName needs an object; the work is done
                        ' by the shared singleton behind it, not by this throwaway instance.
                        CallByName(Type.GetType("LorroZo.WCFServices.Services.MasterfileDataCache+" + MasterFileRec.Name).GetConstructor(Type.EmptyTypes).Invoke(New Object() {}), "GetAll", CallType.Method)
                    Catch ex As Exception

                    End Try
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Writes each cache's dataset to disk by calling CreateSerializedFile with the cache type's
    ''' own name as the file name, so RestoreCache and RefreshCache can find the same file again.
    ''' </summary>
    Public Shared Sub StoreCache()
        sw = Stopwatch.StartNew
        Dim tMsg As String = "Masterfile Data Cache Start Serialize masterfiles*************************" & TimeSpan.FromMilliseconds(sw.ElapsedMilliseconds).ToString
        TELTANORGlobal.AddStatus(LogLevel.Info, tMsg)

        Dim Records As System.Reflection.MemberInfo() = GetType(MasterfileDataCache).GetMembers()
        For Each MasterFileRec As System.Reflection.MemberInfo In Records
            If MasterFileRec.GetType().IsClass Then
                Dim len = MasterFileRec.Name.Length
                ' Here the suffix test starts at len - 5 and so needs the full "_CACHE": for
                ' "X_CACHE", Mid(name, 2) gives "_CACHE".
                If Mid(MasterFileRec.Name, len - 5) = "_CACHE" Then
                    Try
                        ' Failures per cache are swallowed, so one unreadable or unserializable
                        ' cache does not stop the rest being written.
                        CallByName(Type.GetType("LorroZo.WCFServices.Services.MasterfileDataCache+" + MasterFileRec.Name).GetConstructor(Type.EmptyTypes).Invoke(New Object() {}), "CreateSerializedFile", CallType.Method, MasterFileRec.Name)
                    Catch ex As Exception

                    End Try
                End If
            End If
        Next
        tMsg = "Masterfile Data Cache Finish Serialize masterfiles*************************" & TimeSpan.FromMilliseconds(sw.ElapsedMilliseconds).ToString
        TELTANORGlobal.AddStatus(LogLevel.Info, tMsg)
        sw.Stop()
    End Sub
    ''' <summary>
    ''' Loads each cache's dataset back from its file through RestoreSerializedFile, which keeps the
    ''' stored data only when it is not out of date.
    ''' </summary>
    Public Shared Sub RestoreCache()
        sw = Stopwatch.StartNew
        Dim tMsg As String = "Masterfile Data Cache Start Serialize masterfiles*************************" & TimeSpan.FromMilliseconds(sw.ElapsedMilliseconds).ToString
        TELTANORGlobal.AddStatus(LogLevel.Info, tMsg)

        ' The server's masterfile list is requested first, so the timestamp list is rebuilt before
        ' any cache is restored.
        MasterfileMasterRecords()
        Dim Records As System.Reflection.MemberInfo() = GetType(MasterfileDataCache).GetMembers()
        For Each MasterFileRec As System.Reflection.MemberInfo In Records
            If MasterFileRec.GetType().IsClass Then
                Dim len = MasterFileRec.Name.Length
                If Mid(MasterFileRec.Name, len - 5) = "_CACHE" Then
                    Try
                        CallByName(Type.GetType("LorroZo.WCFServices.Services.MasterfileDataCache+" + MasterFileRec.Name).GetConstructor(Type.EmptyTypes).Invoke(New Object() {}), "RestoreSerializedFile", CallType.Method, MasterFileRec.Name)
                    Catch ex As Exception

                    End Try
                End If
            End If
        Next
        tMsg = "Masterfile Data Cache Finish Serialize masterfiles*************************" & TimeSpan.FromMilliseconds(sw.ElapsedMilliseconds).ToString
        TELTANORGlobal.AddStatus(LogLevel.Info, tMsg)
        sw.Stop()

    End Sub
    Public Shared Sub RefreshCache()
        sw = Stopwatch.StartNew
        Dim tMsg As String = "Masterfile Refresh Data Cache *************************" & TimeSpan.FromMilliseconds(sw.ElapsedMilliseconds).ToString
        TELTANORGlobal.AddStatus(LogLevel.Info, tMsg)
        'currently only getting a list of cached files from the server then verifying the file is the same
        ' on the client.  This logic will force a file reload if the file data is not the same as what is stored on the client.

        'get master masterfile records
        MasterfileMasterRecords()
        ' Walks every nested "_CACHE" type and clears the ones whose stored timestamp differs from
        ' the server's timestamp for that file name.
        Dim Records As System.Reflection.MemberInfo() = GetType(MasterfileDataCache).GetMembers()
        For Each CacheRec As System.Reflection.MemberInfo In Records
            If CacheRec.GetType().IsClass Then
                Dim len = CacheRec.Name.Length
                If Mid(CacheRec.Name, len - 5) = "_CACHE" Then
                    Try
                        ' One instance is kept here because both the DateTimeStamp read and the
                        ' possible ClearMasterfiles call go through it.
                        Dim tCacheItemInstance = Type.GetType("LorroZo.WCFServices.Services.MasterfileDataCache+" + CacheRec.Name).GetConstructor(Type.EmptyTypes).Invoke(New Object() {})

                        ' A cache with no timestamp has nothing loaded to compare, so it is
                        ' skipped.
                        Dim tDateTimeStamp = CallByName(tCacheItemInstance, "DateTimeStamp", CallType.Get)
                        If IsNothing(tDateTimeStamp) Then Continue For

                        'Check to see if the file timestamp is the same as the cache version.
                        Dim tFilterString = "FileName = '" + CacheRec.Name + "'"
                        ' Rows are matched on the cache type name; MasterfileMasterRecords already
                        ' turned each server key into that name, e.g. "A.B" into "A_B_CACHE".
                        Dim dv As New DataView(_MasterfileRecs, tFilterString, "FileName", DataViewRowState.CurrentRows)
                        ' A cache missing from the server list is left as is; only a listed file
                        ' whose timestamp text differs is cleared. The stamp is compared as read,
                        ' trailing padding included.
                        If dv.Count <> 0 AndAlso Not dv(0).Item("DateTime").ToString = DirectCast(tDateTimeStamp, String) Then
                            'Clear any masterfiles so that they will be forced to reload when client asks for the data again
                            CallByName(tCacheItemInstance, "ClearMasterfiles", CallType.Method)
                            ' Removing the file as well stops RestoreCache from bringing the stale
                            ' data back on the next start.
                            Dim tFileName As String = TELTANORGlobal.TELTANORPathDataQCCUser & "\MasterFiles\" + CacheRec.Name & ".txt"
                            If File.Exists(tFileName) Then

                                File.Delete(tFileName)
                            End If
                            'Go on to the next cache, so every out-of-date masterfile is cleared
                            Continue For
                        End If
                    Catch ex As Exception
                    End Try
                End If
            End If
        Next
        tMsg = "Masterfile Data Refresh Cache Finish*************************" & TimeSpan.FromMilliseconds(sw.ElapsedMilliseconds).ToString
        TELTANORGlobal.AddStatus(LogLevel.Info, tMsg)
        sw.Stop()
    End Sub
    ''' <summary>
    ''' Unconditionally empties every "_CACHE" dataset and deletes its file, unlike RefreshCache,
    ''' which clears only mismatched ones.
    ''' </summary>
    Public Shared Sub ClearAllRecords()
        Try
            Dim Records As System.Reflection.MemberInfo() = GetType(MasterfileDataCache).GetMembers()
            For Each record As System.Reflection.MemberInfo In Records
                If record.GetType().IsClass Then
                    Dim len = record.Name.Length
                    If Mid(record.Name, len - 5) = "_CACHE" Then
                        Try
                            ' Clearing comes before the file delete, so a failed delete still
                            ' leaves the in-memory cache empty.
                            CallByName(Type.GetType("LorroZo.WCFServices.Services.MasterfileDataCache+" + record.Name).GetConstructor(Type.EmptyTypes).Invoke(New Object() {}), "ClearMasterfiles", CallType.Method)
                            Dim tFileName As String = TELTANORGlobal.TELTANORPathDataQCCUser & "\MasterFiles\" + record.Name & ".txt"
                            If File.Exists(tFileName) Then

                                File.Delete(tFileName)
                            End If
                        Catch ex As Exception

                        End Try
                    End If
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Builds a one-row table from a single record object: seven string combo columns, then one
    ''' column per public field other than Tag, ExtraData and IsDirty, typed as the field.
    ''' </summary>
    Private Shared Function GetStructureAsDataTableExact(obj As Object) As DataTable
        Dim tObjType As Type
        tObjType = obj.GetType()
        Dim fieldType As Type = Nothing
        ' Use reflection to access the field objects in a class.
        Dim fields As Reflection.FieldInfo() = tObjType.GetFields()

        ' The table is named after the record's runtime type.
        Dim tDT As New DataTable(obj.GetType.Name)
        ' The record's values follow the seven combo columns.
        Dim tRecValues(fields.Length + 6) As Object
        '*****************ALL DATATABLES NEED THESE FIELDS FIRST**********
        tDT.Columns.Add(STR_ComboCode, System.Type.GetType("System.String"))
        tDT.Columns.Add(STR_ComboName, System.Type.GetType("System.String"))
        tDT.Columns.Add(STR_DisplayCodeFirst, System.Type.GetType("System.String"))
        tDT.Columns.Add(STR_DisplayNameFirst, System.Type.GetType("System.String"))
        tDT.Columns.Add(STR_GetAllDist, System.Type.GetType("System.String"))
        tDT.Columns.Add(STR_GetAllYear, System.Type.GetType("System.String"))
        tDT.Columns.Add(STR_DllRecord, System.Type.GetType("System.String"))
        If fields IsNot Nothing Then
            ' Values start at index 7 so that each lines up with its column after the seven combo
            ' columns, which stay Nothing in the row.
            Dim tCounter As Integer = 7
            For Each member As FieldInfo In fields

                If member.Name <> "Tag" _
                    AndAlso member.Name <> "ExtraData" _
                                    AndAlso member.Name <> "IsDirty" Then
                    '***************************************************************************
                    fieldType = member.FieldType
                    tDT.Columns.Add(member.Name, fieldType)
                    ' GetValue reads the field from the passed record, giving the row the record's
                    ' current values.
                    tRecValues(tCounter) = member.GetValue(obj)
                    tCounter += 1
                End If
            Next
            ' Trims the array to the columns actually added: with 5 fields of which one is Tag,
            ' tCounter ends at 11, so indices 0 to 10 remain, 7 combo plus 4 values.
            ReDim Preserve tRecValues(tCounter - 1)
            tDT.Rows.Add(tRecValues)
        End If
        Return tDT
    End Function
    ''' <summary>
    ''' Builds the same combo columns as the Exact version but names the table after the Key
    ''' argument and turns each array field into one column per element.
    ''' </summary>
    Private Shared Function GetStructureAsDataTableExpanded(obj As Object, Key As String) As DataTable
        Dim tObjType As Type
        tObjType = obj.GetType()
        Dim fieldType As Type = Nothing
        ' Use reflection to access the field objects in a class.
        Dim fields As Reflection.FieldInfo() = tObjType.GetFields()

        Dim tDT As New DataTable(Key)
        Dim tRecValues() As Object = Nothing
        '*****************ALL DATATABLES NEED THESE FIELDS FIRST**********
        tDT.Columns.Add(STR_ComboCode, System.Type.GetType("System.String"))
        tDT.Columns.Add(STR_ComboName, System.Type.GetType("System.String"))
        tDT.Columns.Add(STR_DisplayCodeFirst, System.Type.GetType("System.String"))
        tDT.Columns.Add(STR_DisplayNameFirst, System.Type.GetType("System.String"))
        tDT.Columns.Add(STR_GetAllDist, System.Type.GetType("System.String"))
        tDT.Columns.Add(STR_GetAllYear, System.Type.GetType("System.String"))
        tDT.Columns.Add(STR_DllRecord, System.Type.GetType("System.String"))
        If fields IsNot Nothing Then
            ' Unlike the Exact version, values are collected from index 0, with the array grown
            ' one slot per added column.
            Dim tCounter As Integer = 0
            For Each member As FieldInfo In fields

                If member.Name <> "Tag" _
                    AndAlso member.Name <> "ExtraData" _
                                    AndAlso member.Name <> "IsDirty" Then
                    '***************************************************************************
                    '**********************ARRAYS arrays are saved in datatables with an _ underscore 
                    ' then an array index value starting with 1
                    fieldType = member.FieldType
                    ' An array field named Codes holding three elements becomes columns Codes_1,
                    ' Codes_2 and Codes_3, each of the element type; a null array throws inside
                    ' the Try and adds no columns.
                    If fieldType.IsArray Then
                        Try
                            Dim eType As Type = fieldType.GetElementType()
                            Dim tCArray As Array = DirectCast(member.GetValue(obj), Array)
                            For tIndex As Integer = 0 To tCArray.Length - 1
                                tDT.Columns.Add(member.Name + "_" + (tIndex + 1).ToString, eType)

                                ReDim Preserve tRecValues(tCounter)

                                tRecValues(tCounter) = tCArray.GetValue(tIndex)
                                tCounter += 1
                            Next
                        Catch ex As Exception
                        End Try
                    Else
                        tDT.Columns.Add(member.Name, fieldType)
                        ReDim Preserve tRecValues(tCounter)
                        tRecValues(tCounter) = member.GetValue(obj)
                        tCounter += 1
                    End If
                End If
            Next
        End If
        Return tDT
    End Function
    ''' <summary>
    ''' These key helpers give the table names used inside a cache's dataset: GetAllKey is fixed,
    ''' GetDistKey("7") gives "Dist007", and a district longer than three characters is not cut.
    ''' </summary>
    Private Shared Function GetAllKey() As String
        Return "AllRecords"
    End Function
    Private Shared Function GetDistKey(dist As String) As String
        Return "Dist" & dist.PadLeft(3, "0"c)
    End Function
    ''' <summary>
    ''' The district is zero-padded to three digits and followed by a four-character year as given;
    ''' any other length is widened by getFullYear. So district "7" gives "DistFY007" plus the year.
    ''' </summary>
    Private Shared Function GetDistFYKey(dist As String, FY As String) As String
        Dim tKey As String
        tKey = "DistFY" & dist.PadLeft(3, "0"c)
        If FY.Length = 4 Then
            tKey += FY
        Else
            tKey += getFullYear(FY)
        End If
        Return tKey
    End Function
    ''' <summary>
    ''' Same year rule as GetDistFYKey, with the prefix "FY" and no district.
    ''' </summary>
    Private Shared Function GetYearKey(FY As String) As String
        Dim tKey As String
        tKey = "FY"
        If FY.Length = 4 Then
            tKey += FY
        Else
            tKey += getFullYear(FY)
        End If
        Return tKey
    End Function
    ''' <summary>
    ''' Returns Nothing for a type not marked serializable; otherwise it gives the BinaryFormatter
    ''' bytes as Base64 text, the form CreateSerializedFile encrypts and writes.
    ''' </summary>
    Public Shared Function SerializeObject(o As Object) As String
        If Not o.[GetType]().IsSerializable Then
            Return Nothing
        End If

        Using ms As New MemoryStream()
            Dim formatter = New BinaryFormatter()
            formatter.Serialize(ms, o)
            Return Convert.ToBase64String(ms.ToArray())
        End Using
    End Function
    ''' <summary>
    ''' Reverses SerializeObject: Base64 text back to bytes, then BinaryFormatter back to the
    ''' object; bad Base64 throws FormatException to the caller.
    ''' </summary>
    Private Shared Function DeserializeObject(str As String) As Object
        Dim bytes = Convert.FromBase64String(str)

        Using ms As New MemoryStream(bytes)
            Dim formatter = New BinaryFormatter()
            Return formatter.Deserialize(ms)
        End Using
    End Function


    ''' <summary>
    ''' Replaces the timestamp list with an empty two-column table and asks the server for its
    ''' M_MASTERFILES records; rows are added by _MF01CBDataCache_DataReceived.
    ''' </summary>
    Private Shared Sub MasterfileMasterRecords()
        _MasterfileRecs = Nothing
        _MasterfileRecs = New DataTable
        _MasterfileRecs.Columns.Add("FileName", System.Type.GetType("System.String"))
        _MasterfileRecs.Columns.Add("DateTime", System.Type.GetType("System.String"))
        ' The table is passed along with the request, and the callback fills the shared
        ' _MasterfileRecs field directly.
        MasterfileCommands.SendLookupCommand(MasterfileCommands.ServerApps.QQCC, MasterfileCommands.ServerModules.QCC, MasterfileCommands.ServerTasks.XDS, "05", "01", "00", "", "SYSCTL", "M_MASTERFILES", _MasterfileRecs, AddressOf _MF01CBDataCache_DataReceived)
    End Sub

    ''' <summary>
    ''' Handles replies to the masterfile list request by command, option and status; only status
    ''' "02" carries records, and any exception, including a non-numeric Rec_Size, is swallowed.
    ''' </summary>
    Private Shared Sub _MF01CBDataCache_DataReceived(sender As Sockets.QSSTCPClientProxy, msg As Sockets.TELTANORCommandPacket)
        Try
            Dim recSize As Integer = CInt(msg.CommandInfo.Rec_Size)
            ' A missing or non-numeric record count is read as one record.
            Dim _NumRecs As Integer = 1
            If IsNumeric(msg.CommandInfo.Num_Recs) Then _NumRecs = CInt(msg.CommandInfo.Num_Recs)
            Select Case msg.Cmd
                Case "05"
                    Select Case msg.Opt
                        Case "00"
                            Select Case msg.Status
                                ' Statuses "00" and "01" are taken with no action.
                                Case "00", "01"
                                Case "02"
                                    'got response
                                    Dim ctr As Integer = 1
                                    ' The message holds fixed-width records back to back: with
                                    ' recSize 40 and three records, slices start at characters 1,
                                    ' 41 and 81.
                                    For i As Integer = 1 To _NumRecs
                                        ' A record that fails to parse is skipped, but ctr still
                                        ' advances, so the following records stay aligned.
                                        Dim MFRec As String = Mid(msg.Message, ctr, recSize)
                                        Try
                                            'Create Record
                                            Dim tRec As M_MASTERFILES = New M_MASTERFILES
                                            tRec = tRec.FromString(MFRec, SocketManager.GlobalSocketInfo.ServerDataType)
                                            Dim newPTRec As DataRow = _MasterfileRecs.NewRow
                                            ' The server key becomes a cache type name: "A.B"
                                            ' turns into "A_B_CACHE", unless SpecialMasterFile
                                            ' gives a different name for it.
                                            Dim templateFileName As String = tRec.Mfkey.Replace(".", "_")
                                            templateFileName = templateFileName + "_CACHE"

                                            If MasterfileCommands.SpecialMasterFile(templateFileName) <> "" Then templateFileName = MasterfileCommands.SpecialMasterFile(templateFileName)

                                            newPTRec("FileName") = templateFileName
                                            newPTRec("DateTime") = tRec.DateTime

                                            _MasterfileRecs.Rows.Add(newPTRec)
                                        Catch

                                        End Try
                                        ctr += recSize
                                    Next
                                ' Statuses "03", "04" and any other value release the shared busy
                                ' flag; status "02" leaves it unchanged.
                                Case "03"
                                    MasterfileCommands._socketBusy = False
                                Case "04"
                                    MasterfileCommands._socketBusy = False

                                Case Else
                                    MasterfileCommands._socketBusy = False
                            End Select
                        Case Else
                    End Select
                Case Else
            End Select
        Catch

        End Try
    End Sub
#End Region

    Partial Public MustInherit Class MasterfileBaseClass(Of T As {New, MasterfileBaseClass(Of T, K)}, K As IMasterfileRetriever)
        Implements IMasterfileDataCache

#Region "Derived classes need to implement these"
        ''' <summary>
        ''' Gets all of the records from the database based on the date time stampe provided in the record table aka M_MASTERFILES DATE and TIME
        ''' </summary>
        ''' <remarks>The record will always replace any record stored in the cache under the same key.</remarks>
        Protected MustOverride Function GetRecordsFromDatabase() As DataTable

        Protected MustOverride ReadOnly Property CodeSpecInt As MasterfileCodeSpec

        Public MustOverride ReadOnly Property TypeOfMasterfile As MasterfileDataCache.MasterfileType

#End Region

        ''' <summary>
        ''' Shared fields of a generic class exist once per constructed type, so each cache class T
        ''' has its own singleton and dataset; the New constraint lets Activator build it.
        ''' </summary>
        Protected Shared _mySingleton As T = Activator.CreateInstance(Of T)()
        Private Shared _resultDT As DataTable = Nothing

        'This is the one to retrieve from external code
        Public Shared Function GetAllInCache() As DataSet
            ' Callers get a copy of the dataset, so changes they make do not reach the cache.
            Return _mySingleton._internalDS.Copy
        End Function

        'This is done only one time upon first logon or the first processing of a DLL masterfile command
        Protected Sub New()
            'create an empty dataset named after the DLL object interface, only one will ever be created
            'THE DATABASE CACHED IS IN THE DATASET THAT IS STORED IN _internalDs
            _internalDS = New DataSet(GetType(K).Name)
        End Sub

        ''' <summary>
        ''' Holds the cached tables, looked up by name; PreloadRecords, for one, checks the table
        ''' named by GetAllKey.
        ''' </summary>
        Protected _internalDS As DataSet
#Region "Key Functions"
        ''' <summary>
        ''' Swaps in an empty, unnamed dataset and clears the timestamp; RefreshCache then skips
        ''' this cache only if DateTimeStamp returns Nothing for it.
        ''' </summary>
        Public Shared Sub ClearMasterfiles()
            _mySingleton._internalDS = New DataSet
            DateTimeStamp = String.Empty
        End Sub
#End Region

#Region "Overall caches calls"
#Region "Record Mgnt"
        ''' <summary>
        ''' Does nothing when the "AllRecords" table is already cached; otherwise calls the derived
        ''' GetRecordsFromDatabase, whose returned table is not used here, and swallows any failure.
        ''' </summary>
        Public Shared Sub PreloadRecords()
            Try
                ''Since the cache can be preloaded on logon the records should be preloaded regardless
                ''if the records are preloaded then everything is loaded, adn these lookups will become
                ''faster based on how many additional keys are stored in the local cache
                Dim key As String = MasterfileDataCache.GetAllKey()
                If _mySingleton._internalDS.Tables.Contains(key) Then Exit Sub
                _mySingleton.GetRecordsFromDatabase()
            Catch ex As Exception

            End Try
        End Sub

#End Region

#Region "DLL"
        ''' <summary>
        ''' Turns one fixed-width record string into a K object using the server data type; on
        ''' failure the result is the default of K.
        ''' </summary>
        Public Shared Function GetDLLObjectFromString(str As String) As K
            Dim result As K = Nothing
            Try
                ' A null or empty string returns the default of K at once, with no parse
                ' attempted.
                If String.IsNullOrEmpty(str) Then Return result 'verify that a zero length string is passed in
                ' A short string is padded with spaces to RecordSize, so the parser always gets a
                ' full-width record.
                str = str.PadRight(RecordSize)
                result = CType(UninitializedTypedDLLObjectInterface.StringToObject(str, GetServerDataType), K)
            Catch ex As Exception

            End Try
            Return result
        End Function

#End Region

#End Region


#Region "Properties"
        Private Shared _dateTimeStamp As String
#End Region

#Region "Generic string cache "
        ''' <summary>
        ''' File layout: a 16-character timestamp field, then the encrypted Base64 serialized
        ''' dataset; RestoreSerializedFile splits at character 17.
        ''' </summary>
        Public Shared Sub CreateSerializedFile(FileName As String)
            If _mySingleton._internalDS Is Nothing Then Return
            ' An empty dataset writes no file, and an older file for it is kept.
            If _mySingleton._internalDS.Tables.Count = 0 Then Return
            Try
                Dim tStr = MasterfileDataCache.SerializeObject(_mySingleton._internalDS)
                ' The file name is the cache type name passed in by StoreCache, under the
                ' MasterFiles folder of the user data path.
                Dim tFileName As String = TELTANORGlobal.TELTANORPathDataQCCUser & "\MasterFiles\" + FileName & ".txt"
                If File.Exists(tFileName) Then

                    File.Delete(tFileName)
                End If

                Using sw As New StreamWriter(tFileName)
                    Try
                        ' A missing timestamp, or one that fails to pad, is written as 16 spaces
                        ' so the field stays 16 characters wide.
                        If IsNothing(DateTimeStamp) Then
                            sw.Write(Space(16))
                        Else
                            sw.Write(DateTimeStamp.PadRight(16, " "c))
                        End If
                    Catch ex As Exception
                        sw.Write(Space(16))
                    End Try
                    ' The cached data is encrypted before writing, and RestoreSerializedFile
                    ' decrypts it the same way.
                    sw.Write(CryptoZ.Encrypt(tStr, "MASTERFILE-CACHE-KEY-PLACEHOLDER"))
                End Using
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Loads the timestamp and dataset written by CreateSerializedFile; a missing file leaves
        ''' the cache unchanged, and all errors are swallowed.
        ''' </summary>
        Public Shared Sub RestoreSerializedFile(FileName As String)
            Try
                Dim tStr = String.Empty
                Dim tFileName As String = TELTANORGlobal.TELTANORPathDataQCCUser & "\MasterFiles\" + FileName & ".txt"
                If File.Exists(tFileName) Then

                    Using sr As New StreamReader(tFileName)
                        tStr = sr.ReadToEnd
                    End Using
                    ' The first 16 characters are taken as the timestamp, space padding included.
                    DateTimeStamp = Mid(tStr, 1, 16)
                    ' The rest, from character 17 on, is the encrypted serialized dataset.
                    tStr = CryptoZ.Decrypt(Mid(tStr, 17), "MASTERFILE-CACHE-KEY-PLACEHOLDER")

                    ' A file that does not decrypt is deleted, so the next StoreCache writes a
                    ' fresh one.
                    If IsNothing(tStr) Then
                        File.Delete(tFileName)
                        Exit Sub
                    End If

                    ' An out-of-date file leaves the dataset unloaded and clears the timestamp, so
                    ' the cache reloads when the data is next asked for.
                    If FileIsOutOfDate(FileName, DateTimeStamp) Then
                        DateTimeStamp = ""
                    Else
                        _mySingleton._internalDS = CType(MasterfileDataCache.DeserializeObject(tStr), DataSet)
                    End If
                End If
            Catch ex As Exception

            End Try
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' Describes a masterfile's code field: its length, padding character and side, and which
    ''' record fields hold the code, description, district and fiscal year.
    ''' </summary>
    Public Class MasterfileCodeSpec
        Public Property CodeLength As Integer
        Public Property CodePaddingChar As Char
        Public Property CodePadRight As Boolean
        ''' <summary>
        ''' CodeFieldName is used internally for both priamary attribute and reference attribute retrieval
        ''' </summary>
        ''' <remarks></remarks>
        Public Property CodeFieldName As String
        ''' <summary>
        ''' Description fieldname is used internally for both priamary and reference attribute lookups
        ''' </summary>
        ''' <remarks></remarks>
        Public Property DescFieldName As String
        ''' <summary>
        ''' Useful to the Windows Forms to determine if Distribution is a requested key field, typeically it is
        ''' </summary>
        ''' <remarks></remarks>
        Public Property DistFieldName As String
        ''' <summary>
        ''' Usefule to Windows Forms and reports to determine if Fiscal Year is a field on a record and if it should be part of the combo form table
        ''' </summary>
        ''' <remarks></remarks>
        Public Property YearFieldName As String
        Public Property MasterFileDisplayName As String

        ''' <summary>
        ''' Copies each argument into the matching property; the name fields are stored as given and
        ''' not checked here.
        ''' </summary>
        Sub New(codeLen As Integer, paddingChar As Char, padRight As Boolean, codeFieldName As String, descFieldName As String, DistFieldName As String, YearFieldName As String, MasterFileDisplayName As String)
            CodeLength = codeLen
            CodePaddingChar = paddingChar
            CodePadRight = padRight
            Me.CodeFieldName = codeFieldName
            Me.DescFieldName = descFieldName
            Me.DistFieldName = DistFieldName
            Me.YearFieldName = YearFieldName
            Me.MasterFileDisplayName = MasterFileDisplayName
        End Sub
    End Class

End Class
