Option Strict Off
Option Explicit On
Imports System.Reflection
Imports LorroZo.TELTANORNetBase
Imports LorroZo.TELTANORNetSocket
Imports LorroZo.GUI.Controls
Imports System.Security.Cryptography
Imports System.Text

Partial Public NotInheritable Class MasterfileDataCacheNonStatic

    'NOTE: This class MasterfileDataCacheNonStatic is in its own assembly FenleRex because
    'it was moved from its original assembly TELTANORNetBase.  If the class changes in
    'the original assembly TELTANORNetBase, please move the change to the non-static
    'implementation in FenleRex.

    Partial Public MustInherit Class YearDrivenMasterfileBaseClass(Of K As {IMasterfileRetriever})
        Inherits MasterfileBaseClass(Of K)

        ''' <summary>
        ''' Uses the logon fiscal year from MasterfileDataCache.GetLogonFY, so the result follows
        ''' whatever year that call reports at the time of the call.
        ''' </summary>
        Public Shadows Function GetAllForYear(ByVal sortMode As MasterfileSortMode) As DataTable
            Return GetAllForYear(MasterfileDataCache.GetLogonFY, sortMode)
        End Function

        Public Shadows Function GetAllForYear() As DataTable
            Return GetAllForYear(MasterfileDataCache.GetLogonFY, MasterfileSortMode.ByCode)
        End Function

        Public Shadows Function GetAllForYear(ByVal year As String) As DataTable
            Return GetAllForYear(year, MasterfileSortMode.ByCode)
        End Function

        ''' <summary>
        ''' Fills the year table in the cache on first use, then returns a copy of it. Callers can
        ''' sort or edit the result without touching the cache. An empty or null year returns
        ''' Nothing. If the fetch fails and leaves no table under the year key, the indexer below
        ''' throws and the outer Catch also returns Nothing.
        ''' </summary>
        Public Shadows Function GetAllForYear(ByVal year As String, ByVal sortMode As MasterfileSortMode) As DataTable

            Dim dt As DataTable = Nothing

            If String.IsNullOrEmpty(year) Then Return dt

            Dim yearKey As String

            Try

                yearKey = GetYearKey(year)

                ' The returned table is ignored; the fetch matters only because it stores its
                ' table in _internalDS under the same year key read on the next line.
                If _internalDS.Tables.Contains(yearKey) = False Then GetRecordsFromDatabaseForYear(year)

                dt = _internalDS.Tables(yearKey).Copy

                'sort as requested
                Try
                    Dim sortString As String = ""
                    If sortMode = MasterfileSortMode.ByName Then sortString = STR_ComboName Else sortString = STR_ComboCode
                    ' Sorting through DefaultView and ToTable gives a new table whose rows are
                    ' physically in sorted order. ByName sorts on the name column; every other
                    ' sortMode value sorts on the code column. If the sort throws, dt stays the
                    ' unsorted copy.
                    dt.DefaultView.Sort = sortString & " ASC"
                    dt = dt.DefaultView.ToTable
                Catch ex As Exception
                End Try

            Catch ex As Exception
            End Try

            Return dt

        End Function

        Public Shadows Function GetAll() As DataTable
            Return GetAll(MasterfileSortMode.ByCode)
        End Function

        ''' <summary>
        ''' Works like GetAllForYear, but reads one table holding every year's records, stored under
        ''' GetAllKey. That table also lets later year requests be filled locally without another
        ''' fetch.
        ''' </summary>
        Public Shadows Function GetAll(ByVal sortMode As MasterfileSortMode) As DataTable

            Dim dt As DataTable = Nothing

            Try

                Dim key As String = GetAllKey()

                If _internalDS.Tables.Contains(key) = False Then
                    Try
                        ' The flag makes GetRecordsFromDatabaseForYear store its table under
                        ' GetAllKey instead of a year key. The Finally clears it even when the
                        ' fetch throws, so later year fetches are not filed under the all key.
                        GettingAllMasterfiles = True
                        GetRecordsFromDatabaseForYear("")
                    Catch ex As Exception

                    Finally
                        GettingAllMasterfiles = False
                    End Try
                End If

                dt = _internalDS.Tables(key).Copy

                'sort as requested
                Try
                    Dim sortString As String = ""
                    If sortMode = MasterfileSortMode.ByName Then sortString = STR_ComboName Else sortString = STR_ComboCode
                    dt.DefaultView.Sort = sortString & " ASC"
                    dt = dt.DefaultView.ToTable
                Catch ex As Exception
                End Try

            Catch ex As Exception
            End Try

            Return dt

        End Function

        ''' <summary>
        ''' Returns the cached record for a code as a K object, built from the text in the DllRecord
        ''' column of the first matching row. Returns Nothing for an empty year, a null code, no
        ''' match or any error. An empty code is still padded and searched for.
        ''' </summary>
        Public Shadows Function GetARecordAsDLL(ByVal year As String, ByVal Code As String) As K

            Dim ret As K = Nothing

            If String.IsNullOrEmpty(year) Then Return ret
            If IsNothing(Code) Then Return ret

            Try

                Dim yearKey As String = GetYearKey(year)

                Dim ds As DataSet = _internalDS
                If ds.Tables.Contains(yearKey) = False Then GetRecordsFromDatabaseForYear(year)

                Dim strFilter As String = ""

                ' Codes are stored padded to CodeLength, so the lookup value is padded the same
                ' way. Example: CodeLength 5, padding char "0", left padding: "12" becomes
                ' "00012". A code already at or over CodeLength is left unchanged. This method
                ' reads the side from CodeSpecInt.CodePadRight.
                If CodeSpecInt.CodePadRight Then

                    strFilter = "ComboCode = '" & Code.PadRight(CodeLength, CodePaddingChar) & "'"

                Else

                    strFilter = "ComboCode = '" & Code.PadLeft(CodeLength, CodePaddingChar) & "'"

                End If

                ' Only the first matching row is used. If several rows share a code, the others
                ' are ignored.
                Dim DRs() As DataRow = ds.Tables(yearKey).Select(strFilter)

                If DRs.Length > 0 Then
                    Return Me.GetDLLObjectFromString(DRs(0)(STR_DllRecord).ToString)
                End If

            Catch ex As Exception

            End Try

            Return ret

        End Function

        ''' <summary>
        ''' Same lookup as GetARecordAsDLL, but it reads the side from CodePadRight. The DataView
        ''' wraps the cached table itself, not a copy, so the returned DataRowView refers to the
        ''' cached row. Changes made through it change the cache.
        ''' </summary>
        Public Shadows Function GetARecordAsRow(ByVal year As String, ByVal Code As String) As DataRowView

            Dim drv As DataRowView = Nothing

            If String.IsNullOrEmpty(year) Then Return drv
            If IsNothing(Code) Then Return drv

            Try

                Dim yearKey As String = GetYearKey(year)

                If _internalDS.Tables.Contains(yearKey) = False Then GetRecordsFromDatabaseForYear(year)

                Dim dv As DataView = New DataView(_internalDS.Tables(yearKey))

                If CodePadRight Then

                    dv.RowFilter = "ComboCode = '" & Code.PadRight(CodeLength, CodePaddingChar) & "'"

                Else

                    dv.RowFilter = "ComboCode = '" & Code.PadLeft(CodeLength, CodePaddingChar) & "'"

                End If

                If dv.Count > 0 Then Return dv(0)

            Catch ex As Exception
            End Try

            Return drv

        End Function

        ''' <summary>
        ''' Ties the base class's parameterless fetch to the logon year, so a base-class load fills
        ''' the logon year's table.
        ''' </summary>
        Protected Overrides Function GetRecordsFromDatabase() As DataTable
            Return GetRecordsFromDatabaseForYear(MasterfileDataCache.GetLogonFY)
        End Function

        ''' <summary>
        ''' Produces the table for one year and adds it to _internalDS. It returns it too, but every
        ''' caller here reads the cache instead. If the all-years table is already cached, the year
        ''' table is cut from it locally. Otherwise a structure table is built and filled by
        ''' GetMasterFileRecords.
        ''' </summary>
        Protected Function GetRecordsFromDatabaseForYear(ByVal year As String) As DataTable

            Dim dt As DataTable = Nothing

            'If the All key table exists then filter out by year and return
            Try
                If _internalDS.Tables.Contains(GetAllKey) = True Then
                    'filter out all by year and return
                    Dim tmpTable As New DataTable

                    ' Copy then Clear keeps the all table's columns but no rows. The rename then
                    ' lets Tables.Contains(GetYearKey(year)) find it later.
                    tmpTable = _internalDS.Tables(GetAllKey).Copy
                    tmpTable.Clear()
                    tmpTable.TableName = GetYearKey(year)

                    ' Keeps only rows whose year field equals the passed year exactly as text.
                    ' Rows for other years stay only in the all table.
                    Dim strFilter As String = CodeSpec.YearFieldName & " = '" & year & "'"
                    Dim DRs() As DataRow = _internalDS.Tables(GetAllKey).Select(strFilter)
                    'move records over
                    For Each dr As DataRow In DRs
                        Try
                            ' ImportRow copies each row into the new table. A row that fails to
                            ' import is skipped, and the rest are still copied.
                            tmpTable.ImportRow(dr)
                        Catch ex As Exception

                        End Try
                    Next

                    _internalDS.Tables.Add(tmpTable)

                    Return tmpTable
                End If
            Catch ex As Exception

            End Try

            'continue with existing logic
            Dim structureTable As DataTable = Nothing
            Try

                Dim theType As Type = GetType(K)
                Dim theObject As IMasterfileRetriever = Activator.CreateInstance(theType, String.Empty)
                Dim theKey As String
                theKey = GetYearKey(year)
                ' While GetAll is running, the same fetch is stored under GetAllKey. This is why
                ' GetAll can read its table under that key afterwards.
                If GettingAllMasterfiles = True Then theKey = GetAllKey()
                structureTable = GetStructureAsDataTableExpanded(theObject, theKey)

                ' The table is added to the cache before it is filled. A failure during the fetch
                ' must therefore take it out again, which the Catch below does.
                _internalDS.Tables.Add(structureTable)

                'NOTE:  At this point we retrieve code/id/desc/dist
                Dim msg As String = "Masterfile Data Cache Start Get: " & (theType.Name) & " for year: " & year
                TELTANORGlobal.AddStatus(TELTANORGlobal.EnumStatusLevelType.INFORMATION, msg)

                sw = Stopwatch.StartNew()

                ' The fetch is timed with the sw stopwatch, and the elapsed time goes into the
                ' closing status message as a TimeSpan string.
                dt = GetMasterFileRecords("", year, structureTable, "")

                sw.Stop()

                msg = "Masterfile Data Cache End Get: " & (theType.Name) & "*************************" & _
                                TimeSpan.FromMilliseconds(sw.ElapsedMilliseconds).ToString
                TELTANORGlobal.AddStatus(TELTANORGlobal.EnumStatusLevelType.INFORMATION, msg)

            Catch ex As Exception
                ' A failed fetch takes its empty table out again, so a later call asks the server again.
                If _internalDS.Tables.IndexOf(structureTable) >= 0 Then _internalDS.Tables.Remove(structureTable)
            End Try

            Return dt

        End Function

        ''' <summary>
        ''' Binds the combo to the logon year's records, with no zero-code row.
        ''' </summary>
        Public Shadows Sub PopulateComboBox(ByVal IncludeBlankLine As Boolean, ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As TELTANORComboBox)
            PopulateComboBox(GetLogonFY, IncludeBlankLine, sortMode, display, ctl)
        End Sub

        Public Shadows Sub PopulateComboBox(ByVal year As String, ByVal IncludeBlankLine As Boolean, ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As TELTANORComboBox)
            PopulateComboBox(year, IncludeBlankLine, False, sortMode, display, ctl)
        End Sub

        ''' <summary>
        ''' Builds a copy of the year table, adds the optional blank and zero-code rows, sorts it
        ''' and binds it to the combo. The extra rows are added to the copy only, so they never
        ''' enter the cache. The previous selection is read before rebinding and set again
        ''' afterwards. An empty year leaves the combo untouched.
        ''' </summary>
        Public Shadows Sub PopulateComboBox(ByVal year As String, ByVal IncludeBlankLine As Boolean, ByVal includeZeroCode As Boolean, ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As TELTANORComboBox)

            If String.IsNullOrEmpty(year) Then Return

            'this approach is working but not testing long enough
            Try

                Dim yearKey As String = GetYearKey(year)

                If _internalDS.Tables.Contains(yearKey) = False Then GetRecordsFromDatabaseForYear(year)

                Dim dt As New DataTable
                dt = _internalDS.Tables(yearKey).Copy

                'add blank line if requested
                Dim bDR As DataRow
                If IncludeBlankLine = True Then
                    bDR = dt.NewRow
                    ' The blank row's code is CodeLength spaces, with empty display texts. For
                    ' example, CodeLength 4 gives four spaces as the value.
                    bDR(STR_ComboCode) = New String(" "c, CodeLength)
                    bDR(STR_ComboName) = ("")
                    bDR(STR_DisplayCodeFirst) = ("")
                    bDR(STR_DisplayNameFirst) = ("")
                    dt.Rows.Add(bDR)
                End If

                'add zero code if requested
                Dim zDR As DataRow
                ' The zero code is CodeLength zeros. For example, CodeLength 4 gives "0000", shown
                ' as "0000 - NO CODE" or "NO CODE - (0000)". The row is added only when no
                ' existing row already has that code in CodeSpec.CodeFieldName, so a real
                ' zero-code record is not listed twice.
                If includeZeroCode = True Then
                    Dim ZeroCode As String = New String("0"c, CodeLength)
                    Dim filter As String = CodeSpec.CodeFieldName & " = '" & ZeroCode & "'"
                    Dim DRs() As DataRow = dt.Select(filter)
                    If DRs Is Nothing OrElse DRs.Length <= 0 Then
                        zDR = dt.NewRow
                        zDR(STR_ComboCode) = (ZeroCode)
                        zDR(STR_ComboName) = (STR_NOCODE)
                        zDR(STR_DisplayCodeFirst) = (ZeroCode & " - NO CODE")
                        zDR(STR_DisplayNameFirst) = ("NO CODE" & " - " & "(" & ZeroCode & ")")
                        dt.Rows.Add(zDR)
                    End If
                End If

                'sort as requested
                Try
                    Dim sortString As String = ""
                    If sortMode = MasterfileSortMode.ByName Then sortString = STR_ComboName Else sortString = STR_ComboCode
                    ' Sorting runs after the extra rows are added, so the blank and zero-code rows
                    ' take their sorted place and are not simply appended at the end.
                    dt.DefaultView.Sort = sortString & " ASC"
                    dt = dt.DefaultView.ToTable
                Catch ex As Exception
                End Try

                'grab current value
                Dim curValue As String = ""
                Try
                    ' Read before DataSource is replaced, because rebinding changes SelectedValue.
                    ' A null selection is kept as the empty string.
                    If IsNothing(ctl.SelectedValue) = False Then curValue = ctl.SelectedValue.ToString
                Catch ex As Exception

                End Try

                'load up the cbo
                Try
                    With ctl
                        .DataSource = dt
                        If display = DisplayMode.CodeFirst Then .DisplayMember = STR_DisplayCodeFirst Else .DisplayMember = STR_DisplayNameFirst
                        .ValueMember = STR_ComboCode
                        ' Restores the earlier value, with the code column as ValueMember. Errors
                        ' while binding are swallowed and leave the combo as it stands.
                        .SelectedValue = curValue
                    End With
                Catch ex As Exception

                End Try

            Catch ex As Exception
            End Try

        End Sub

        ''' <summary>
        ''' Same as PopulateComboBox, but the text shown beside the code comes from customDescField
        ''' rather than the cached display columns.
        ''' </summary>
        Public Shadows Sub PopulateComboBoxCustomDesc(ByVal IncludeBlankLine As Boolean, ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As TELTANORComboBox, ByVal customDescField As String)
            PopulateComboBoxCustomDesc(GetLogonFY, IncludeBlankLine, sortMode, display, ctl, customDescField)
        End Sub

        Public Shadows Sub PopulateComboBoxCustomDesc(ByVal year As String, ByVal IncludeBlankLine As Boolean, ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As TELTANORComboBox, ByVal customDescField As String)
            PopulateComboBoxCustomDesc(year, IncludeBlankLine, False, sortMode, display, ctl, customDescField)
        End Sub

        ''' <summary>
        ''' Follows the same copy, extra-row, sort and bind steps as PopulateComboBox. It also adds
        ''' a computed ComboAbbr column and rewrites both display columns from it. Name sorting uses
        ''' ComboAbbr instead of the name column.
        ''' </summary>
        Public Shadows Sub PopulateComboBoxCustomDesc(ByVal year As String, ByVal IncludeBlankLine As Boolean, ByVal includeZeroCode As Boolean, _
                                                      ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As TELTANORComboBox, ByVal customDescField As String)

            If String.IsNullOrEmpty(year) Then Return

            'this approach is working but not testing long enough
            Try

                Dim yearKey As String = GetYearKey(year)

                If _internalDS.Tables.Contains(yearKey) = False Then GetRecordsFromDatabaseForYear(year)

                Dim dt As New DataTable
                dt = _internalDS.Tables(yearKey).Copy

                'add blank line if requested
                Dim bDR As DataRow = Nothing
                If IncludeBlankLine = True Then
                    bDR = dt.NewRow
                    bDR(STR_ComboCode) = New String(" "c, CodeLength)
                    bDR(STR_ComboName) = ("")
                    bDR(STR_DisplayCodeFirst) = ("")
                    bDR(STR_DisplayNameFirst) = ("")
                    dt.Rows.Add(bDR)
                End If

                'add zero code if requested
                Dim zDR As DataRow = Nothing
                If includeZeroCode = True Then
                    Dim ZeroCode As String = New String("0"c, CodeLength)
                    Dim filter As String = CodeSpec.CodeFieldName & " = '" & ZeroCode & "'"
                    Dim DRs() As DataRow = dt.Select(filter)
                    If DRs Is Nothing OrElse DRs.Length <= 0 Then
                        zDR = dt.NewRow
                        zDR(STR_ComboCode) = (ZeroCode)
                        zDR(STR_ComboName) = (STR_NOCODE)
                        zDR(STR_DisplayCodeFirst) = (ZeroCode & " - NO CODE")
                        zDR(STR_DisplayNameFirst) = ("NO CODE" & " - " & "(" & ZeroCode & ")")
                        dt.Rows.Add(zDR)
                    End If
                End If

                'get the custom desc column added and set the varous display modes
                Dim colComboAbbr As DataColumn = New DataColumn(STR_ComboAbbr, GetType(String), customDescField)

                With dt
                    .Columns.Add(colComboAbbr)
                    For Each dr As DataRow In .Rows
                        ' The blank and zero-code rows keep the display texts set above; identity
                        ' checks single them out. When they were not added, both variables are
                        ' Nothing and no row matches.
                        If dr Is bDR Then Continue For
                        If dr Is zDR Then Continue For
                        Dim LocCode As String = TryCast(dr(STR_ComboCode), String)
                        Dim LocName As String = TryCast(dr(STR_ComboAbbr), String)
                        ' Rows with a blank code keep their cached display texts. Example:
                        ' CodeLength 4, pad "0", left padding, code "12", abbr "Main" gives "0012
                        ' - Main" and "Main (0012)". An empty abbr gives "0012" and " (0012)".
                        If (Not String.IsNullOrEmpty(Trim(LocCode))) Then
                            If CodePadRight Then
                                If String.IsNullOrEmpty(LocName) Then
                                    dr(STR_DisplayCodeFirst) = (LocCode.PadRight(CodeLength, CodePaddingChar))
                                Else
                                    dr(STR_DisplayCodeFirst) = (LocCode.PadRight(CodeLength, CodePaddingChar) & " - " & LocName)
                                End If
                                dr(STR_DisplayNameFirst) = (LocName & " (" & LocCode.PadRight(CodeLength, CodePaddingChar) & ")")
                            Else
                                If String.IsNullOrEmpty(LocName) Then
                                    dr(STR_DisplayCodeFirst) = (LocCode.PadLeft(CodeLength, CodePaddingChar))
                                Else
                                    dr(STR_DisplayCodeFirst) = (LocCode.PadLeft(CodeLength, CodePaddingChar) & " - " & LocName)
                                End If
                                dr(STR_DisplayNameFirst) = (LocName & " (" & LocCode.PadLeft(CodeLength, CodePaddingChar) & ")")
                            End If
                        End If
                    Next
                End With

                'sort as requested
                Try
                    Dim sortString As String = ""
                    If sortMode = MasterfileSortMode.ByName Then sortString = STR_ComboAbbr Else sortString = STR_ComboCode
                    dt.DefaultView.Sort = sortString & " ASC"
                    dt = dt.DefaultView.ToTable
                Catch ex As Exception
                End Try

                'grab current value
                Dim curValue As String = ""
                Try
                    If IsNothing(ctl.SelectedValue) = False Then curValue = ctl.SelectedValue.ToString
                Catch ex As Exception

                End Try

                'load up the cbo
                Try

                    With ctl
                        .DataSource = dt
                        If display = DisplayMode.CodeFirst Then .DisplayMember = STR_DisplayCodeFirst Else .DisplayMember = STR_DisplayNameFirst
                        .ValueMember = STR_ComboCode
                        .SelectedValue = curValue
                    End With

                Catch ex As Exception

                End Try

            Catch ex As Exception
            End Try

        End Sub

        ''' <summary>
        ''' An empty or null year discards the whole cache, including the all-years table. A year
        ''' only removes that year's table. The all-years table is kept, so the next request for
        ''' that year is rebuilt from it without a new fetch.
        ''' </summary>
        Public Shadows Sub ClearMasterfiles(ByVal year As String)

            If String.IsNullOrEmpty(year) Then
                _internalDS = New DataSet
            Else
                Dim yearKey As String = GetYearKey(year)
                If _internalDS.Tables.Contains(yearKey) Then _internalDS.Tables.Remove(yearKey)
            End If

        End Sub

        Public Shadows Sub PreloadRecords()
            PreloadRecords(MasterfileDataCache.GetLogonFY)
        End Sub

        ''' <summary>
        ''' Fills the year's table ahead of time, so later lookups and combo fills find it cached.
        ''' An empty year does nothing, and errors are swallowed.
        ''' </summary>
        Public Shadows Sub PreloadRecords(ByVal year As String)

            If String.IsNullOrEmpty(year) Then Return

            Try

                Dim yearKey As String = GetYearKey(year)

                If _internalDS.Tables.Contains(yearKey) = False Then
                    GetRecordsFromDatabaseForYear(year)
                End If

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Marks this class as a year-driven masterfile.
        ''' </summary>
        Public Overrides ReadOnly Property TypeOfMasterfile() As MasterfileType
            Get
                Return MasterfileType.YearDriven
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Two-way string encryption with a text key. The key's MD5 hash is the Triple DES key, the
    ''' cipher runs in ECB mode, and the ciphertext travels as Base64.
    ''' </summary>
    Public Class CryptoZ
        ''' <summary>
        ''' Shared by all calls. Each Encrypt and Decrypt sets Key and Mode on this one instance
        ''' just before creating its transform, so a transform uses the key set last.
        ''' </summary>
        Private Shared DES As New TripleDESCryptoServiceProvider
        Private Shared MD5 As New MD5CryptoServiceProvider

        ''' <summary>
        ''' Key text is read as ASCII, so any non-ASCII character becomes "?" before hashing. The
        ''' 16-byte digest is a valid Triple DES key length.
        ''' </summary>
        Public Shared Function MD5Hash(ByVal value As String) As Byte()
            Return MD5.ComputeHash(ASCIIEncoding.ASCII.GetBytes(value))
        End Function

        Public Shared Function Encrypt(ByVal stringToEncrypt As String, ByVal key As String) As String
            DES.Key = MD5Hash(key)
            DES.Mode = CipherMode.ECB
            Dim Buffer As Byte() = Encoding.UTF8.GetBytes(stringToEncrypt)
            ' The default padding fills whole 8-byte blocks, so a 5-byte input gives 8 bytes, or
            ' 12 Base64 characters. An 8-byte input gives 16 bytes, or 24 characters. The
            ' plaintext is read as UTF-8, so Decrypt must also decode UTF-8.
            Return Convert.ToBase64String(DES.CreateEncryptor().TransformFinalBlock(Buffer, 0, Buffer.Length))
        End Function

        ''' <summary>
        ''' Returns Nothing instead of throwing on text that is not valid Base64 or whose padding
        ''' fails to check out, as usually happens with a wrong key.
        ''' </summary>
        Public Shared Function Decrypt(ByVal encryptedString As String, ByVal key As String) As String
            Try
                DES.Key = MD5Hash(key)
                DES.Mode = CipherMode.ECB
                Dim Buffer As Byte() = Convert.FromBase64String(encryptedString)
                Return Encoding.UTF8.GetString(DES.CreateDecryptor().TransformFinalBlock(Buffer, 0, Buffer.Length))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

    End Class

    'NOTE: These enum exist in their own namespace FenleRex.Services because
    'they were moved from their original namespace TELTANORNetBase.  If the class changes in
    'the original assembly TELTANORNetBase, please move the change to the non-static
    'implementation in FenleRex.

    Public Interface IMasterfileDataCache
        'This is to enforce consolidating the masterfile/other cache list at the client
        ReadOnly Property TableCount() As Integer
    End Interface

    ''' <summary>
    ''' The sort methods test only for ByName; any other value sorts by code.
    ''' </summary>
    Public Enum MasterfileSortMode
        ByCode = 0
        ByName = 1
    End Enum

    ''' <summary>
    ''' The combo methods test only for CodeFirst; any other value shows the name-first column.
    ''' NameFirst takes the value 1.
    ''' </summary>
    Public Enum DisplayMode
        CodeFirst = 0
        NameFirst
    End Enum

    ''' <summary>
    ''' The unassigned members continue from DistrictDriven = 1, so DistrictYearDriven is 2,
    ''' YearDriven 3 and CodeDriven 4.
    ''' </summary>
    Public Enum MasterfileType
        Generic = 0
        DistrictDriven = 1
        DistrictYearDriven
        YearDriven
        CodeDriven
    End Enum

End Class
