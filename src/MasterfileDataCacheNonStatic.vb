Imports System.IO
Imports System.Reflection
Imports System.Runtime.Serialization.Formatters.Binary
Imports LorroZo.TELTANORNetBase
Imports LorroZo.Databases
Imports LorroZo.GUI.Controls
Partial Public NotInheritable Class MasterfileDataCacheNonStatic

    ''' <summary>
    ''' Shared by StoreCache, RestoreCache and RefreshCache, each of which restarts it and reports
    ''' its elapsed time in the start and finish status messages.
    ''' </summary>
    Private Shared sw As Stopwatch
    ''' <summary>
    ''' Busy flag for the master-record request. MasterfileMasterRecords sets it and waits while it
    ''' is set. ProcessMasterfileMasterRecords and HandleMasterfileMasterRecordsTimeout clear it
    ''' when a reply ends or times out.
    ''' </summary>
    Private Shared _IsProcessing As Boolean
    ''' <summary>
    ''' One row per server masterfile, with FileName (the cache class name) and DateTime (its stamp
    ''' as text). It is rebuilt by MasterfileMasterRecords and read by RefreshCache to find
    ''' out-of-date caches.
    ''' </summary>
    Private Shared _MasterfileRecs As DataTable

    ''' <summary>
    ''' Column names shared by both GetStructureAsDataTable builders and the plan lookups below. The
    ''' seven combo columns always come first in those tables, in this order.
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
    ''' The constructor is private, so this class is reached only through its shared members and
    ''' nested cache classes.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' GetLogonDist, GetLogonFY and GetServerDataType each return the matching value held on
    ''' SocketManager.GlobalSocketInfo, without caching or converting it.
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
    ''' Maps a cache name built from a server masterfile key to the name of the cache class that
    ''' holds it. Any name not listed here returns the empty string, which callers read as "no
    ''' remapping".
    ''' </summary>
    Public Shared Function SpecialMasterFile(ByVal FileName As String) As String
        Dim strReturn As String = ""
        Try
            Select Case FileName
                Case "PERPAY_D_PC_SCHEDULE_CACHE"
                    Return "PERPAY_D_PC_SCHEDULE_ENHANCED_CACHE"
                Case "PERPAY_D_SCHEDULE_CACHE"
                    Return "PERPAY_D_PC_SCHEDULE_STANDARD_CACHE"
            End Select
        Catch ex As Exception

        End Try
        Return strReturn
    End Function

    ''' <summary>
    ''' Creates every member whose name ends in CACHE through its parameterless constructor and
    ''' calls its GetAll method. Each cache has its own Try, so a failed type lookup or load is
    ''' ignored and the loop goes on to the next one.
    ''' </summary>
    Public Shared Sub IntializeAllRecords()
        For Each mi As MemberInfo In GetType(MasterfileDataCache).GetMembers()
            If mi.GetType().IsClass Then
                Dim intLen As Integer = mi.Name.Length
                ' Mid is 1-based, so starting at Length - 4 returns the last five characters. For
                ' "BENMGT_M_PLAN_CODE_CACHE" (length 24) it starts at 20 and yields "CACHE".
                If Mid(mi.Name, intLen - 4) = "CACHE" Then
                    Try
                        ' If the nested type name doesn't resolve, Type.GetType returns Nothing
                        ' and GetConstructor throws, which the empty Catch absorbs.
                        CallByName(Type.GetType("LorroZo.WCFServices.Services.MasterfileDataCache+" & mi.Name).GetConstructor(Type.EmptyTypes).Invoke(New Object() {}), "GetAll", CallType.Method)
                    Catch ex As Exception

                    End Try
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Asks each cache whose name ends in "_CACHE" to write itself out through
    ''' CreateSerializedFile, passing the cache's own name as the argument. Status lines with
    ''' elapsed time are logged before and after the loop.
    ''' </summary>
    Public Shared Sub StoreCache()
        sw = Stopwatch.StartNew()
        Dim strMsg As String = "Masterfile Data Cache Start Serialize masterfiles*************************" & TimeSpan.FromMilliseconds(sw.ElapsedMilliseconds).ToString()
        TELTANORGlobal.AddStatus(TELTANORGlobal.EnumStatusLevelType.INFORMATION, strMsg)
        For Each mi As MemberInfo In GetType(MasterfileDataCache).GetMembers()
            If mi.GetType().IsClass Then
                Dim intLen As Integer = mi.Name.Length
                ' Starting at Length - 5 returns the last six characters, so only names ending in
                ' "_CACHE" match here. IntializeAllRecords also accepts names that merely end in
                ' "CACHE".
                If Mid(mi.Name, intLen - 5) = "_CACHE" Then
                    Try
                        CallByName(Type.GetType("LorroZo.WCFServices.Services.MasterfileDataCache+" & mi.Name).GetConstructor(Type.EmptyTypes).Invoke(New Object() {}), "CreateSerializedFile", CallType.Method, mi.Name)
                    Catch ex As Exception

                    End Try
                End If
            End If
        Next
        strMsg = "Masterfile Data Cache Finish Serialize masterfiles*************************" & TimeSpan.FromMilliseconds(sw.ElapsedMilliseconds).ToString()
        TELTANORGlobal.AddStatus(TELTANORGlobal.EnumStatusLevelType.INFORMATION, strMsg)
        sw.Stop()
    End Sub

    ''' <summary>
    ''' Re-requests the server masterfile list first, then calls RestoreSerializedFile on each
    ''' "_CACHE" member, passing its name. Errors for a single cache are swallowed.
    ''' </summary>
    Public Shared Sub RestoreCache()
        sw = Stopwatch.StartNew()
        Dim strMsg As String = "Masterfile Data Cache Start Serialize masterfiles*************************" & TimeSpan.FromMilliseconds(sw.ElapsedMilliseconds).ToString()
        TELTANORGlobal.AddStatus(TELTANORGlobal.EnumStatusLevelType.INFORMATION, strMsg)
        MasterfileMasterRecords()
        For Each mi As MemberInfo In GetType(MasterfileDataCache).GetMembers()
            If mi.GetType().IsClass Then
                Dim intLen As Integer = mi.Name.Length
                If Mid(mi.Name, intLen - 5) = "_CACHE" Then
                    Try
                        CallByName(Type.GetType("LorroZo.WCFServices.Services.MasterfileDataCache+" & mi.Name).GetConstructor(Type.EmptyTypes).Invoke(New Object() {}), "RestoreSerializedFile", CallType.Method, mi.Name)
                    Catch ex As Exception

                    End Try
                End If
            End If
        Next
        strMsg = "Masterfile Data Cache Finish Serialize masterfiles*************************" & TimeSpan.FromMilliseconds(sw.ElapsedMilliseconds).ToString()
        TELTANORGlobal.AddStatus(TELTANORGlobal.EnumStatusLevelType.INFORMATION, strMsg)
        sw.Stop()
    End Sub

    ''' <summary>
    ''' Compares each loaded cache's DateTimeStamp with the server stamp in _MasterfileRecs. Where
    ''' they differ, the cache is cleared and its text file under MasterFiles is deleted.
    ''' </summary>
    Public Shared Sub RefreshCache()
        sw = Stopwatch.StartNew()
        Dim strMsg As String = "Masterfile Refresh Data Cache *************************" & TimeSpan.FromMilliseconds(sw.ElapsedMilliseconds).ToString()
        TELTANORGlobal.AddStatus(TELTANORGlobal.EnumStatusLevelType.INFORMATION, strMsg)
        ' Rebuilds _MasterfileRecs through the socket request so the stamps compared below come
        ' from the server.
        MasterfileMasterRecords()
        For Each mi As MemberInfo In GetType(MasterfileDataCache).GetMembers()
            If mi.GetType().IsClass Then
                Dim intLen As Integer = mi.Name.Length
                If Mid(mi.Name, intLen - 5) = "_CACHE" Then
                    Try
                        Dim objCache As Object = Type.GetType("LorroZo.WCFServices.Services.MasterfileDataCache+" & mi.Name).GetConstructor(Type.EmptyTypes).Invoke(New Object() {})
                        Dim objStamp As Object = CallByName(objCache, "DateTimeStamp", CallType.Get)
                        ' A cache with no stamp is left untouched.
                        If IsNothing(objStamp) Then
                            Continue For
                        End If
                        Dim strFilter As String = "FileName = '" & mi.Name & "'"
                        Dim dv As New DataView(_MasterfileRecs, strFilter, "FileName", DataViewRowState.CurrentRows)
                        ' The stamps are compared as strings. If the cache's name is missing from
                        ' the server list, dv.Count is 0 and the cache is kept. Example: server
                        ' row stamp "A" and cache stamp "B" means the cache is cleared. A
                        ' non-string stamp makes DirectCast throw, and that cache is skipped.
                        If dv.Count <> 0 AndAlso dv(0)("DateTime").ToString() <> DirectCast(objStamp, String) Then
                            CallByName(objCache, "ClearMasterfiles", CallType.Method)
                            Dim strFile As String = TELTANORGlobal.TELTANORPathDataQCCUser & "\MasterFiles\" & mi.Name & ".txt"
                            If File.Exists(strFile) Then
                                File.Delete(strFile)
                            End If
                            ' Go on to the next cache, so every out-of-date masterfile is cleared.
                            Continue For
                        End If
                    Catch ex As Exception

                    End Try
                End If
            End If
        Next
        strMsg = "Masterfile Data Refresh Cache Finish*************************" & TimeSpan.FromMilliseconds(sw.ElapsedMilliseconds).ToString()
        TELTANORGlobal.AddStatus(TELTANORGlobal.EnumStatusLevelType.INFORMATION, strMsg)
        sw.Stop()
    End Sub

    ''' <summary>
    ''' Clears every "_CACHE" member and deletes its MasterFiles text file, whatever its stamp. Each
    ''' cache has its own Try, so one failure doesn't stop the rest.
    ''' </summary>
    Public Shared Sub ClearAllRecords()
        Try
            For Each mi As MemberInfo In GetType(MasterfileDataCache).GetMembers()
                If mi.GetType().IsClass Then
                    Dim intLen As Integer = mi.Name.Length
                    If Mid(mi.Name, intLen - 5) = "_CACHE" Then
                        Try
                            CallByName(Type.GetType("LorroZo.WCFServices.Services.MasterfileDataCache+" & mi.Name).GetConstructor(Type.EmptyTypes).Invoke(New Object() {}), "ClearMasterfiles", CallType.Method)
                            Dim strFile As String = TELTANORGlobal.TELTANORPathDataQCCUser & "\MasterFiles\" & mi.Name & ".txt"
                            If File.Exists(strFile) Then
                                File.Delete(strFile)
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
    ''' Builds a one-row table named after the object's type. It holds the seven string combo
    ''' columns followed by one column per public field, with the field's own type and current
    ''' value. The combo cells are left Nothing.
    ''' </summary>
    Private Shared Function GetStructureAsDataTableExact(ByVal obj As Object) As DataTable
        Dim objType As Type = obj.GetType()
        Dim fieldType As Type = Nothing
        Dim fields As FieldInfo() = objType.GetFields()
        Dim dt As New DataTable(obj.GetType().Name)
        ' The record's values follow the seven combo columns.
        Dim values(fields.Length + 6) As Object

        dt.Columns.Add(STR_ComboCode, Type.GetType("System.String"))
        dt.Columns.Add(STR_ComboName, Type.GetType("System.String"))
        dt.Columns.Add(STR_DisplayCodeFirst, Type.GetType("System.String"))
        dt.Columns.Add(STR_DisplayNameFirst, Type.GetType("System.String"))
        dt.Columns.Add(STR_GetAllDist, Type.GetType("System.String"))
        dt.Columns.Add(STR_GetAllYear, Type.GetType("System.String"))
        dt.Columns.Add(STR_DllRecord, Type.GetType("System.String"))

        If fields IsNot Nothing Then
            Dim idx As Integer = 7
            For Each fi As FieldInfo In fields
                ' These three field names are never turned into columns, in either table builder.
                If fi.Name <> "Tag" AndAlso fi.Name <> "ExtraData" AndAlso fi.Name <> "IsDirty" Then
                    fieldType = fi.FieldType
                    dt.Columns.Add(fi.Name, fieldType)
                    values(idx) = fi.GetValue(obj)
                    idx += 1
                End If
            Next
            ' Trims the array to the columns actually added. Example: four fields, one of them
            ' IsDirty, gives idx = 10, so values keeps indexes 0 to 9, matching 7 + 3 columns.
            ReDim Preserve values(idx - 1)
            dt.Rows.Add(values)
        End If
        Return dt
    End Function

    ''' <summary>
    ''' Builds a table named by Key with the seven combo columns and then one column per public
    ''' field. Array fields are spread into numbered columns.
    ''' </summary>
    Private Shared Function GetStructureAsDataTableExpanded(ByVal obj As Object, ByVal Key As String) As DataTable
        Dim objType As Type = obj.GetType()
        Dim fieldType As Type = Nothing
        Dim fields As FieldInfo() = objType.GetFields()
        Dim dt As New DataTable(Key)
        Dim values() As Object = Nothing

        dt.Columns.Add(STR_ComboCode, Type.GetType("System.String"))
        dt.Columns.Add(STR_ComboName, Type.GetType("System.String"))
        dt.Columns.Add(STR_DisplayCodeFirst, Type.GetType("System.String"))
        dt.Columns.Add(STR_DisplayNameFirst, Type.GetType("System.String"))
        dt.Columns.Add(STR_GetAllDist, Type.GetType("System.String"))
        dt.Columns.Add(STR_GetAllYear, Type.GetType("System.String"))
        dt.Columns.Add(STR_DllRecord, Type.GetType("System.String"))

        If fields IsNot Nothing Then
            Dim idx As Integer = 0
            For Each fi As FieldInfo In fields
                If fi.Name <> "Tag" AndAlso fi.Name <> "ExtraData" AndAlso fi.Name <> "IsDirty" Then
                    fieldType = fi.FieldType
                    ' Each array element gets its own column of the element type. Example: a
                    ' three-item BpkPlan array gives BpkPlan_1, BpkPlan_2 and BpkPlan_3. A Nothing
                    ' array throws at arr.Length, which is caught, so that field adds no columns.
                    If fieldType.IsArray Then
                        Try
                            Dim elementType As Type = fieldType.GetElementType()
                            Dim arr As Array = CType(fi.GetValue(obj), Array)
                            For j As Integer = 0 To arr.Length - 1
                                dt.Columns.Add(fi.Name & "_" & (j + 1).ToString(), elementType)
                                ReDim Preserve values(idx)
                                values(idx) = arr.GetValue(j)
                                idx += 1
                            Next
                        Catch ex As Exception

                        End Try
                    Else
                        dt.Columns.Add(fi.Name, fieldType)
                        ReDim Preserve values(idx)
                        values(idx) = fi.GetValue(obj)
                        idx += 1
                    End If
                End If
            Next
        End If
        Return dt
    End Function

    Private Shared Function GetAllKey() As String
        Return "AllRecords"
    End Function

    ''' <summary>
    ''' Key of a district's table in the cache's data set. The district is left-padded with zeros to
    ''' three characters, so "7" gives "Dist007"; longer codes aren't cut.
    ''' </summary>
    Private Shared Function GetDistKey(ByVal dist As String) As String
        Return "Dist" & dist.PadLeft(3, "0"c)
    End Function

    ''' <summary>
    ''' Same district padding after "DistFY". A four-character FY is appended as given; any other
    ''' length goes through modGlobal.getFullYear first.
    ''' </summary>
    Private Shared Function GetDistFYKey(ByVal dist As String, ByVal FY As String) As String
        Dim strKey As String = "DistFY" & dist.PadLeft(3, "0"c)
        If FY.Length = 4 Then
            strKey &= FY
        Else
            strKey &= modGlobal.getFullYear(FY)
        End If
        Return strKey
    End Function

    Private Shared Function GetYearKey(ByVal FY As String) As String
        Dim strKey As String = "FY"
        If FY.Length = 4 Then
            strKey &= FY
        Else
            strKey &= modGlobal.getFullYear(FY)
        End If
        Return strKey
    End Function

    ''' <summary>
    ''' Returns Nothing for types not marked serializable. Otherwise returns the BinaryFormatter
    ''' bytes as Base64 text, which DeserializeObject turns back into an object.
    ''' </summary>
    Public Shared Function SerializeObject(ByVal o As Object) As String
        If Not o.GetType().IsSerializable Then
            Return Nothing
        End If
        Using ms As New MemoryStream()
            Dim bf As New BinaryFormatter()
            bf.Serialize(ms, o)
            Return Convert.ToBase64String(ms.ToArray())
        End Using
    End Function

    Private Shared Function DeserializeObject(ByVal str As String) As Object
        Dim bytes As Byte() = Convert.FromBase64String(str)
        Using ms As New MemoryStream(bytes)
            Return New BinaryFormatter().Deserialize(ms)
        End Using
    End Function

    ''' <summary>
    ''' Starts the server request for the masterfile list. It first waits, pumping Windows Forms
    ''' messages, until no earlier request holds _IsProcessing, so only one request fills
    ''' _MasterfileRecs at a time.
    ''' </summary>
    Private Shared Sub MasterfileMasterRecords()
        Do While _IsProcessing
            System.Windows.Forms.Application.DoEvents()
        Loop
        _IsProcessing = True
        _MasterfileRecs = Nothing
        ' A new empty table replaces the old list before the request, so rows from an earlier
        ' reply are never mixed in.
        _MasterfileRecs = New DataTable()
        _MasterfileRecs.Columns.Add("FileName", Type.GetType("System.String"))
        _MasterfileRecs.Columns.Add("DateTime", Type.GetType("System.String"))
        Try
            ' The request goes to database SYSCTL, record M_MASTERFILES. Replies go to
            ' ProcessMasterfileMasterRecords and a timeout goes to
            ' HandleMasterfileMasterRecordsTimeout, and each of these can clear the flag.
            Entrypoint._MySocketProxy.SendCommand(Entrypoint._MySocketProxy.TaskInfo, New LorroZo.ConstantsAndStructures.TELTANORDataStructures.ServerCommandInfo(Entrypoint._MySocketProxy.TaskInfo, "05", "01", "00", "N", Space(89)) With {.Database = "SYSCTL", .RecordName = "M_MASTERFILES"}, AddressOf ProcessMasterfileMasterRecords, AddressOf HandleMasterfileMasterRecordsTimeout)
        Catch ex As Exception
            ' No request went out, so no reply will clear the flag.
            _IsProcessing = False
            ' Rethrown after the flag is reset, so the caller sees the send failure and later
            ' calls aren't blocked in the wait loop.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Handles each reply message by its status code. Status "02" carries data and leaves
    ''' _IsProcessing set, so further messages are expected. Status "03", "04" or any other code
    ''' ends the request by clearing the flag.
    ''' </summary>
    Private Shared Sub ProcessMasterfileMasterRecords(ByVal sender As Object, ByRef MH As TELTANORSocketProxy.MessageHeaderNET, ByVal strInfo As String, ByVal ServerReqStatus As TELTANORSocketProxy.ServerRequestStatus)
        Select Case MH.strStatus
            Case "00"
                _IsProcessing = True
            Case "01"
                _IsProcessing = True
            ' The data block holds intNumRecs fixed-width records of intRecSize characters each.
            ' Example: three records of size 120 are read from positions 1, 121 and 241.
            Case "02"
                Dim intPos As Integer = 1
                Dim intNumRecs As Integer = CInt(MH.strNum_Recs)
                Dim intRecSize As Integer = CInt(MH.strRec_Size)
                If intNumRecs > 0 Then
                    For i As Integer = 1 To intNumRecs
                        Dim strRec As String = Mid(strInfo, intPos, intRecSize)
                        Try
                            Dim rec As New SYSCTL.M_MASTERFILES
                            rec = rec.FromString(strRec, Entrypoint._MySocketProxy.ServerDataType)
                            Dim dr As DataRow = _MasterfileRecs.NewRow()
                            ' Turns the server key into the cache class name. Dots become
                            ' underscores and "_CACHE" is appended, so "BENMGT.M_PLAN_CODE"
                            ' becomes "BENMGT_M_PLAN_CODE_CACHE", the name RefreshCache filters
                            ' on. SpecialMasterFile then remaps the listed exceptions.
                            Dim strFileName As String = rec.Mfkey.Replace(".", "_")
                            strFileName &= "_CACHE"
                            If SpecialMasterFile(strFileName) <> "" Then
                                strFileName = SpecialMasterFile(strFileName)
                            End If
                            dr("FileName") = strFileName
                            dr("DateTime") = rec.DateTime
                            _MasterfileRecs.Rows.Add(dr)
                        Catch ex As Exception

                        End Try
                        ' The position moves on even when a record fails to parse, so later
                        ' records stay aligned.
                        intPos += intRecSize
                    Next
                End If
            Case "03"
                _IsProcessing = False
            Case "04"
                _IsProcessing = False
            Case Else
                _IsProcessing = False
        End Select
    End Sub

    ''' <summary>
    ''' Clears the busy flag on timeout, so a waiting MasterfileMasterRecords call can go ahead.
    ''' </summary>
    Private Shared Sub HandleMasterfileMasterRecordsTimeout(ByVal sender As Object)
        _IsProcessing = False
    End Sub

#Region "DM Masterfiles"


#Region "BENMGT"
    ''' <summary>
    ''' These cache classes take their code settings from the TELTANORDataSpec attribute. All the
    ''' lookup logic comes from DistrictDrivenMasterfileBaseClass for the given record type.
    ''' </summary>
    <LorroZo.TELTANORNetBase.TELTANORDataSpec(2, " "c, True, "BpkPackage", "BpkName", "BpkDist", "", "Package Codes")> _
    Public Class BENMGT_M_PACKAGE_CODE_CACHE : Inherits MasterfileDataCacheNonStatic.DistrictDrivenMasterfileBaseClass(Of BENMGT.M_PACKAGE_CODE)
    End Class
    <LorroZo.TELTANORNetBase.TELTANORDataSpec(2, " "c, True, "BbsStatus", "BbsName", "BbsDist", "", "Benefit Status Codes")> _
    Public Class BENMGT_M_BEN_STATUS_CACHE : Inherits MasterfileDataCacheNonStatic.DistrictDrivenMasterfileBaseClass(Of BENMGT.M_BEN_STATUS)
    End Class
    <LorroZo.TELTANORNetBase.TELTANORDataSpec(2, " "c, True, "BdcRelation", "BdcName", "BdcDist", "", "Dependent Codes")> _
    Public Class BENMGT_M_DEPENDENT_CODE_CACHE : Inherits MasterfileDataCacheNonStatic.DistrictDrivenMasterfileBaseClass(Of BENMGT.M_DEPENDENT_CODE)
    End Class
    Public Class BENMGT_M_LEVEL_CODE_CACHE : Inherits MasterfileDataCacheNonStatic.DistrictDrivenMasterfileBaseClass(Of BENMGT.M_LEVEL_CODE)
        ''' <summary>
        ''' Supplies the code settings through the CodeSpecInt override instead of an attribute. It
        ''' uses the same argument layout, with 4 as the first value.
        ''' </summary>
        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileDataCacheNonStatic.MasterfileCodeSpec
            Get
                Return New MasterfileDataCacheNonStatic.MasterfileCodeSpec(4, " "c, True, "BlcLevel", "BlcName", "BlcDist", "", "Coverage Level Codes")
            End Get
        End Property
    End Class
    Public Class BENMGT_M_PLAN_CODE_CACHE : Inherits MasterfileDataCacheNonStatic.DistrictDrivenMasterfileBaseClass(Of BENMGT.M_PLAN_CODE)
        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileDataCacheNonStatic.MasterfileCodeSpec
            Get
                Return New MasterfileDataCacheNonStatic.MasterfileCodeSpec(4, " "c, True, "BpcPlan", "BpcName", "BpcDist", "", "Plan Codes")
            End Get
        End Property
        ''' <summary>
        ''' Returns a copy of the district's plan-code table holding only the plans that the package
        ''' record allows, sorted by ComboCode through its DefaultView. An empty district, or any
        ''' error before the copy is filled, returns Nothing.
        ''' </summary>
        Public Function GetAllValidPlans(ByVal dist As String, ByVal IncludeBlankLine As Boolean, ByVal PlanRec As LorroZo.Databases.BENMGT.M_PACKAGE_CODE) As DataTable
            Dim dtReturn As DataTable = Nothing

            If System.String.IsNullOrEmpty(dist) Then
                Return dtReturn
            End If

            Dim key As String

            Try
                key = GetDistKey(dist)
                ' Loads the district's rows into _internalDS on first use. The table is then
                ' looked up by the same "Dist" key.
                If (Not _internalDS.Tables.Contains(key)) Then
                    GetRecordsFromDatabaseForDistrict(dist)
                End If
                Dim dt As New DataTable()

                ' Copy followed by Clear keeps the columns and drops the rows, giving an empty
                ' table with the cached schema to import into.
                dt = _internalDS.Tables(key).Copy()
                dt.Clear()
                dt.TableName = GetDistKey(dist)

                ' The optional blank row is added before the imported plans. Its DllRecord and
                ' record fields stay unset.
                If (IncludeBlankLine) Then
                    'add empty row
                    Dim dr2 As DataRow = dt.NewRow
                    dr2(STR_ComboCode) = ""
                    dr2(STR_ComboName) = ""
                    dr2(STR_DisplayCodeFirst) = ""
                    dr2(STR_DisplayNameFirst) = ""

                    dt.Rows.Add(dr2)
                End If

                For Each dr As DataRow In _internalDS.Tables(key).Rows
                    If Me.CanAssignPlan(PlanRec, dr("BpcPlan").ToString.PadRight(4, " "c)) Then dt.ImportRow(dr)
                Next

                'add dt records
                dtReturn = dt

                'sort the table
                Try
                    ' Only the DefaultView is sorted, so the rows keep insertion order while bound
                    ' views see them by ComboCode. A failure to sort still returns the table.
                    dtReturn.DefaultView.Sort = STR_ComboCode & " ASC"
                Catch ex As Exception

                End Try
            Catch ex As Exception

            End Try
            Return dtReturn
        End Function
        ''' <summary>
        ''' Works like GetAllValidPlans but also drops plans whose end date has passed. Only rows
        ''' that are still current and allowed by the package are imported.
        ''' </summary>
        Public Function GetAllValidPlansForTodaysDate(ByVal dist As String, ByVal IncludeBlankLine As Boolean, ByVal PlanRec As LorroZo.Databases.BENMGT.M_PACKAGE_CODE) As DataTable
            Dim dtReturn As DataTable = Nothing

            If System.String.IsNullOrEmpty(dist) Then
                Return dtReturn
            End If

            Dim key As String

            Try
                key = GetDistKey(dist)
                If (Not _internalDS.Tables.Contains(key)) Then
                    GetRecordsFromDatabaseForDistrict(dist)
                End If
                Dim dt As New DataTable()

                dt = _internalDS.Tables(key).Copy()
                dt.Clear()
                dt.TableName = GetDistKey(dist)

                If (IncludeBlankLine) Then
                    'add empty row
                    Dim dr2 As DataRow = dt.NewRow
                    dr2(STR_ComboCode) = ""
                    dr2(STR_ComboName) = ""
                    dr2(STR_DisplayCodeFirst) = ""
                    dr2(STR_DisplayNameFirst) = ""

                    dt.Rows.Add(dr2)
                End If

                For Each dr As DataRow In _internalDS.Tables(key).Rows
                    ' An empty or unparsable BpcDateEnd leaves the zero date, which the test below
                    ' treats as having no end.
                    Dim datEndDate As Date = TELTANORDateTimePicker.ZERO_DATE
                    Try
                        datEndDate = CDate(dr("BpcDateEnd").ToString())
                    Catch ex As Exception

                    End Try
                    ' The end date itself still counts as valid. A plan ending today is kept, and
                    ' one that ended yesterday is dropped.
                    If isZeroDate(datEndDate) OrElse Today <= datEndDate Then
                        If Me.CanAssignPlan(PlanRec, dr("BpcPlan").ToString.PadRight(4, " "c)) Then dt.ImportRow(dr)
                    End If
                Next

                'add dt records
                dtReturn = dt

                'sort the table
                Try
                    dtReturn.DefaultView.Sort = STR_ComboCode & " ASC"
                Catch ex As Exception

                End Try
            Catch ex As Exception

            End Try
            Return dtReturn
        End Function

        ''' <summary>
        ''' Checks a plan code against the package's BpkPlan list. Any Nothing PlanRec or plan array
        ''' ends in the Catch, so the result is False.
        ''' </summary>
        Private Shared Function CanAssignPlan(ByVal PlanRec As LorroZo.Databases.BENMGT.M_PACKAGE_CODE, ByVal code As String) As Boolean
            Try
                For i As Integer = 0 To UBound(PlanRec.BpkPlan)
                    Dim AssignPlanCode As String = PlanRec.BpkPlan(i).Trim
                    ' A "$USR" entry allows every code, as soon as the scan reaches it.
                    If AssignPlanCode = "$USR" Then
                        Return True
                    ElseIf (AssignPlanCode IsNot Nothing AndAlso AssignPlanCode <> "" AndAlso code.PadRight(4, " "c) = AssignPlanCode.PadRight(4, " "c)) Then
                        Return True
                    End If
                Next
            Catch ex As Exception

            End Try
            Return False
        End Function
    End Class
    ''' <summary>
    ''' Plan-level amounts use the same district-driven base. The code spec names BplPlan and
    ''' BplLevel as its first two fields and BplDist as the third.
    ''' </summary>
    Public Class BENMGT_D_PLAN_LEVEL_CACHE : Inherits MasterfileDataCacheNonStatic.DistrictDrivenMasterfileBaseClass(Of BENMGT.D_PLAN_LEVEL)
        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileDataCacheNonStatic.MasterfileCodeSpec
            Get
                Return New MasterfileDataCacheNonStatic.MasterfileCodeSpec(4, " "c, True, "BplPlan", "BplLevel", "BplDist", "", "Plan Level Amounts")
            End Get
        End Property
    End Class
#End Region


#End Region

End Class
