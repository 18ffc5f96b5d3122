Imports LorroZo.TELTANORNetBase

Partial Public NotInheritable Class MasterfileDataCacheNonStatic
    Partial Public MustInherit Class DistrictDrivenMasterfileBaseClass(Of K As IMasterfileRetriever)
        Inherits MasterfileBaseClass(Of K)

        ''' <summary>
        ''' Populate a 2 column combo box with Code & a custom description
        ''' </summary>
        ''' <param name="dist"></param>
        ''' <param name="IncludeBlankLine"></param>
        ''' <param name="includeZeroCode"></param>
        ''' <param name="ctl"></param>
        Public Overloads Sub PopulateComboBoxCustomDesc(ByVal dist As String, ByVal IncludeBlankLine As Boolean, ByVal includeZeroCode As Boolean, ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As GUI.Controls.TELTANORComboBox, ByVal customDescField As String)
            ' An empty district leaves the control as it is.
            If (String.IsNullOrEmpty(dist)) Then Exit Sub

            Try
                Dim key As String = MasterfileDataCacheNonStatic.GetDistKey(dist)
                ' If loading fails, Tables(key) below throws, the outer Catch swallows it and the
                ' combo box is left unchanged.
                If (Not _internalDS.Tables.Contains(key)) Then
                    ' Otherwise, get records
                    GetRecordsFromDatabaseForDistrict(dist)
                End If

                ' Create a working DataTable
                Dim dt As DataTable = New DataTable
                ' Works on a copy so the blank row, zero row and expression column added below
                ' never reach the cached table.
                dt = _internalDS.Tables(key).Copy()

                Dim blankRow As DataRow = Nothing
                Dim zeroRow As DataRow = Nothing

                If (IncludeBlankLine) Then
                    blankRow = dt.NewRow()
                    ' The blank code is CodeLength spaces so it has the same width as the stored
                    ' padded codes.
                    blankRow(STR_ComboCode) = New String(" "c, CodeLength)
                    blankRow(STR_ComboName) = ""
                    blankRow(STR_DisplayCodeFirst) = ""
                    blankRow(STR_DisplayNameFirst) = ""
                    dt.Rows.Add(blankRow)
                End If

                ' CSH0V19-1956 Need the NO CODE selection added - assumes no other item with just zeros exists
                If (includeZeroCode) Then
                    Dim zeroCode As String = New String("0"c, CodeLength)
                    Dim filter As String = CodeSpec.CodeFieldName & " = " & "'" & zeroCode & "'"
                    ' The zero row is added only when no row already has the all-zero code, e.g.
                    ' "000" for CodeLength 3, so "NO CODE" never shows twice.
                    Dim rowz() As DataRow = dt.Select(filter)
                    If (rowz Is Nothing OrElse rowz.Length <= 0) Then
                        ' We need to add a header record for the zero code so that it is in the list as an effective option! (PA-12609).
                        zeroRow = dt.NewRow
                        zeroRow(STR_ComboCode) = zeroCode
                        zeroRow(STR_ComboName) = STR_NOCODE
                        zeroRow(STR_DisplayCodeFirst) = zeroCode & " - " & "NO CODE"
                        zeroRow(STR_DisplayNameFirst) = "NO CODE - (" & zeroCode & ")"
                        dt.Rows.Add(zeroRow)
                    End If
                End If
                ' Create the custom desc field!
                Dim col As DataColumn = New DataColumn(STR_ComboAbbr, GetType(String), customDescField)
                With dt
                    .Columns.Add(col)
                    For Each rw As DataRow In .Rows
                        ' Skip if blankRow or ZeroRow! (Does NOT apply to ID/CODE/DESC)
                        If (rw Is blankRow) Then Continue For
                        If (rw Is zeroRow) Then Continue For
                        Dim code As String = TryCast(rw(STR_ComboCode), String)
                        Dim desc As String = TryCast(rw(STR_ComboAbbr), String)
                        ' Rows whose code is empty or only spaces keep their display fields
                        ' unchanged.
                        If (String.IsNullOrEmpty(Trim(code))) Then
                            Continue For
                        End If

                        ' Example: code "7", CodeLength 3 and CodePaddingChar "0" give "007 -
                        ' desc" and "desc (007)" here, or "700" when padding right. Padding never
                        ' shortens, so a code longer than CodeLength is shown whole.
                        If (CodePadRight) Then
                            If (String.IsNullOrEmpty(desc)) Then
                                rw(STR_DisplayCodeFirst) = code.PadRight(CodeLength, CodePaddingChar)
                            Else
                                rw(STR_DisplayCodeFirst) = code.PadRight(CodeLength, CodePaddingChar) & " - " & desc
                            End If
                            ' With an empty desc this gives " (007)", with a leading space.
                            rw(STR_DisplayNameFirst) = desc & " " & "(" & code.PadRight(CodeLength, CodePaddingChar) & ")"
                        Else
                            If (String.IsNullOrEmpty(desc)) Then
                                rw(STR_DisplayCodeFirst) = code.PadLeft(CodeLength, CodePaddingChar)
                            Else
                                rw(STR_DisplayCodeFirst) = code.PadLeft(CodeLength, CodePaddingChar) & " - " & desc
                            End If
                            rw(STR_DisplayNameFirst) = desc & " " & "(" & code.PadLeft(CodeLength, CodePaddingChar) & ")"
                        End If
                    Next
                End With

                ' A failed sort is swallowed and the rows stay in table order.
                Try
                    ' Sort the output
                    Dim sSortField As String = ""
                    If (sortMode = MasterfileSortMode.ByName) Then
                        ' By-name sorting uses the custom description, so the list orders by the
                        ' text it shows.
                        sSortField = STR_ComboAbbr
                    Else
                        sSortField = STR_ComboCode
                    End If
                    ' Not turned into a new table here. A bound DataTable shows its DefaultView,
                    ' so the sort still applies in the combo box.
                    dt.DefaultView.Sort = sSortField & " ASC"
                Catch ex As Exception

                End Try

                ' Read before rebinding, because setting DataSource changes the selection. If
                ' there was no selection this stays "".
                Dim orgSelVal As String = ""
                Try
                    If (Not IsNothing(ctl.SelectedValue)) Then
                        orgSelVal = ctl.SelectedValue.ToString
                    End If
                Catch ex As Exception
                End Try

                Try
                    With ctl
                        ' DataSource is set before DisplayMember and ValueMember, and
                        ' SelectedValue last, so the old value is looked up in the new list by
                        ' code.
                        .DataSource = dt
                        ' Add display member with the new Code and the new Custom Field description, if provided.
                        If (display = DisplayMode.CodeFirst) Then
                            .DisplayMember = STR_DisplayCodeFirst
                        Else
                            .DisplayMember = STR_DisplayNameFirst
                        End If
                        .ValueMember = STR_ComboCode
                        .SelectedValue = orgSelVal ' set it back
                    End With
                Catch ex As Exception
                End Try

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Clears all the masterfiles for the given district
        ''' </summary>
        ''' <param name="dist"></param>
        ''' <remarks></remarks>
        Public Sub ClearMasterfiles(ByVal dist As String)
            ' An empty district drops the cached tables of every district and year, not just one.
            If (String.IsNullOrEmpty(dist)) Then
                _internalDS = New DataSet
            Else
                ' Only the named district is removed; it is reloaded from the server on next use.
                Dim key As String = MasterfileDataCacheNonStatic.GetDistKey(dist)
                If (_internalDS.Tables.Contains(key)) Then
                    _internalDS.Tables.Remove(key)
                End If
            End If
        End Sub

        Public Overloads Sub PreloadRecords()
            ' Uses the logon district.
            PreloadRecords(MasterfileDataCache.GetLogonDist)
        End Sub
        Public Overloads Sub PreloadRecords(ByVal dist As String)
            If (String.IsNullOrEmpty(dist)) Then Exit Sub

            Try
                Dim key As String = MasterfileDataCacheNonStatic.GetDistKey(dist)
                If (Not _internalDS.Tables.Contains(key)) Then
                    ' Otherwise, get records
                    GetRecordsFromDatabaseForDistrict(dist)
                End If
            Catch ex As Exception
            End Try
        End Sub
        Public Overrides ReadOnly Property TypeOfMasterfile() As MasterfileType
            Get
                Return (MasterfileType.DistrictDriven)
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Base class for district/year driven items
    ''' </summary>
    ''' <typeparam name="K"></typeparam>
    Public MustInherit Class DistrictYearDrivenMasterfileBaseClass(Of K As IMasterfileRetriever)
        Inherits MasterfileBaseClass(Of K)

        ''' <summary>
        ''' Shared fields of a generic class exist once per constructed type, so each K has its own
        ''' flag. GetAll resets it in a Finally so later loads go back to district/year keys.
        ''' </summary>
        Protected Friend Shared GettingAllMasterfiles As Boolean = False

        ''' <summary>
        ''' Get everything for the given Dist/Year
        ''' </summary>
        ''' <returns></returns>
        Public Function GetAllForDistrictYear() As DataTable
            Return (GetAllForDistrictYear(MasterfileSortMode.ByCode))
        End Function

        ''' <summary>
        ''' Get everything for the given Dist/Year
        ''' </summary>
        ''' <returns></returns>
        Public Function GetAllForDistrictYear(ByVal sortMode As MasterfileSortMode) As DataTable
            Return (GetAllForDistrictYear(GetLogonDist, GetLogonFY, sortMode))
        End Function

        ''' <summary>
        ''' Get everything for the given District
        ''' </summary>
        ''' <returns></returns>
        Public Function GetAllForDistrictYear(ByVal dist As String, ByVal year As String) As DataTable
            Return (GetAllForDistrictYear(dist, year, MasterfileSortMode.ByCode))
        End Function

        ''' <summary>
        ''' Get everything for the given District
        ''' </summary>
        ''' <returns></returns>
        Public Function GetAllForDistrictYear(ByVal dist As String, ByVal year As String, ByVal sortMode As MasterfileSortMode) As DataTable
            Dim dt As DataTable = Nothing
            ' Empty district or year returns Nothing with no load.
            If (String.IsNullOrEmpty(dist)) Then Return (dt)
            If (String.IsNullOrEmpty(year)) Then Return (dt)

            Try
                Dim key As String = MasterfileDataCacheNonStatic.GetDistFYKey(dist, year)
                With _internalDS
                    If (Not .Tables.Contains(key)) Then
                        ' Otherwise, get records
                        GetRecordsFromDatabaseForDistrictYear(dist, year)
                    End If

                    ' A copy, so callers can edit or re-sort the result without changing the
                    ' cache.
                    dt = .Tables(key).Copy

                    Try
                        ' Sort the output
                        Dim sSortField As String = ""
                        If (sortMode = MasterfileSortMode.ByName) Then
                            sSortField = STR_ComboName
                        Else
                            sSortField = STR_ComboCode
                        End If
                        dt.DefaultView.Sort = sSortField & " ASC"
                        ' Setting DefaultView.Sort does not reorder Rows; ToTable builds a new
                        ' table in the sorted order. If sorting fails, the unsorted copy is
                        ' returned.
                        dt = dt.DefaultView.ToTable()
                    Catch ex As Exception
                    End Try
                End With
            Catch ex As Exception
            End Try
            Return (dt)

        End Function

        ''' <summary>
        ''' Get everything for the given District
        ''' </summary>
        ''' <returns></returns>
        Public Function GetAll() As DataTable
            Return (GetAll(MasterfileSortMode.ByCode))
        End Function

        ''' <summary>
        ''' Get everything for the given District
        ''' </summary>
        ''' <returns></returns>
        Public Function GetAll(ByVal sortMode As MasterfileSortMode) As DataTable
            Dim dt As DataTable = Nothing
            Try
                ' One all-records table serves every district and year and is loaded once.
                Dim key As String = MasterfileDataCacheNonStatic.GetAllKey
                ' See if this is one of ours that might need an entry
                If Not _internalDS.Tables.Contains(key) Then
                    ' In it is neither, then get it
                    Try
                        GettingAllMasterfiles = True
                        ' The empty district and year together with the flag make the loader store
                        ' the result under the all-records key.
                        GetRecordsFromDatabaseForDistrictYear("", "")
                    Catch ex As Exception
                    Finally
                        GettingAllMasterfiles = False
                    End Try
                End If
                ' If the load failed, this throws, the Catch swallows it and Nothing is returned.
                dt = _internalDS.Tables(key).Copy
                Try
                    ' Sort the output
                    Dim sSortField As String = ""
                    If (sortMode = MasterfileSortMode.ByName) Then
                        sSortField = STR_ComboName
                    Else
                        sSortField = STR_ComboCode
                    End If
                    dt.DefaultView.Sort = sSortField & " ASC"
                    dt = dt.DefaultView.ToTable()
                Catch ex As Exception
                End Try

            Catch ex As Exception
            End Try
            Return (dt)
        End Function


        ''' <summary>
        ''' Get a particular row based upon the dist / Year
        ''' </summary>
        ''' <param name="Code"></param>
        ''' <returns></returns>
        Public Function GetARecordAsDLL(ByVal dist As String, ByVal year As String, ByVal Code As String) As K
            Dim ret As K = Nothing

            ' Only dist and Code are checked; year is used as given, even when empty.
            If (String.IsNullOrEmpty(dist)) Then Return (ret)
            ' An empty Code is allowed and pads to a code made only of the padding character.
            If (IsNothing(Code)) Then Return (ret)

            Try
                Dim key As String = MasterfileDataCacheNonStatic.GetDistFYKey(dist, year)

                With _internalDS
                    If (Not .Tables.Contains(key)) Then
                        ' Otherwise, get records
                        GetRecordsFromDatabaseForDistrictYear(dist, year)
                    End If

                    Dim filter As String = ""
                    If (CodeSpecInt.CodePadRight) Then
                        ' The code is padded the same way as stored codes so the equality filter
                        ' matches. E.g. "7" becomes "007" for CodeLength 3 and pad "0".
                        filter = "ComboCode" & " = '" & Code.PadRight(CodeLength, CodePaddingChar) & "'"
                    Else
                        filter = "ComboCode" & " = '" & Code.PadLeft(CodeLength, CodePaddingChar) & "'"
                    End If

                    Dim rows() As DataRow = .Tables(key).Select(filter)
                    ' We had a hit
                    If (rows.Length > 0) Then
                        ' Only the first match is used; the record is rebuilt from its stored
                        ' string.
                        ret = GetDLLObjectFromString(rows(0).Item(STR_DllRecord).ToString)
                    End If
                End With
            Catch ex As Exception
            End Try

            Return (ret)
        End Function

        ''' <summary>
        ''' Get a particular row based upon the district / Year / Code
        ''' </summary>
        ''' <param name="dist"></param>
        ''' <param name="year"></param>
        ''' <param name="Code"></param>
        ''' <returns></returns>
        Public Function GetARecordAsDataRow(ByVal dist As String, ByVal year As String, ByVal Code As String) As DataRowView
            Dim r As DataRowView = Nothing
            If (String.IsNullOrEmpty(dist)) Then Return (r)
            If (IsNothing(Code)) Then Return (r)

            Try
                Dim key As String = MasterfileDataCacheNonStatic.GetDistFYKey(dist, year)

                If (Not _internalDS.Tables.Contains(key)) Then
                    ' Otherwise, get records
                    GetRecordsFromDatabaseForDistrictYear(dist, year)
                End If

                ' The view is over the cached table itself, not a copy, so the returned
                ' DataRowView refers to the cached row and edits to it change the cache.
                Dim dv As New DataView(_internalDS.Tables(key))
                If (CodePadRight) Then
                    dv.RowFilter = "ComboCode" & " = '" & Code.PadRight(CodeLength, CodePaddingChar) & "'"
                Else
                    dv.RowFilter = "ComboCode" & " = '" & Code.PadLeft(CodeLength, CodePaddingChar) & "'"
                End If
                If (dv.Count > 0) Then
                    r = dv.Item(0)
                End If
            Catch ex As Exception
            End Try
            Return (r)
        End Function

        ''' <summary>
        ''' Populate a 2 column combo box with Code & Description properties
        ''' </summary>
        ''' <param name="IncludeBlankLine"></param>
        ''' <param name="ctl"></param>
        Public Sub PopulateComboBox(ByVal IncludeBlankLine As Boolean, ByVal sortMode As MasterfileSortMode, ByVal displayStyle As DisplayMode, ByRef ctl As GUI.Controls.TELTANORComboBox)
            ' Uses the logon district and fiscal year.
            PopulateComboBox(MasterfileDataCache.GetLogonDist, MasterfileDataCache.GetLogonFY, IncludeBlankLine, sortMode, displayStyle, ctl)
        End Sub

        ''' <summary>
        ''' Populate a 2 column combo box with Code & Description properties
        ''' </summary>
        ''' <param name="dist"></param>
        ''' <param name="year"></param>
        ''' <param name="IncludeBlankLine"></param>
        ''' <param name="ctl"></param>
        Public Sub PopulateComboBox(ByVal dist As String, ByVal year As String, ByVal IncludeBlankLine As Boolean, ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As GUI.Controls.TELTANORComboBox)
            ' No "NO CODE" entry unless asked for.
            PopulateComboBox(dist, year, IncludeBlankLine, False, sortMode, display, ctl)
        End Sub

        ''' <summary>
        ''' Populate a 2 column combo box with Code & Description properties
        ''' </summary>
        ''' <param name="dist"></param>
        ''' <param name="year"></param>
        ''' <param name="IncludeBlankLine"></param>
        ''' <param name="includeZeroCode"></param>
        ''' <param name="ctl"></param>
        Public Sub PopulateComboBox(ByVal dist As String, ByVal year As String, ByVal IncludeBlankLine As Boolean, ByVal includeZeroCode As Boolean, ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As GUI.Controls.TELTANORComboBox)
            If (String.IsNullOrEmpty(dist)) Then Exit Sub

            Try
                Dim key As String = MasterfileDataCacheNonStatic.GetDistFYKey(dist, year)
                If (Not _internalDS.Tables.Contains(key)) Then
                    ' Otherwise, get records
                    GetRecordsFromDatabaseForDistrictYear(dist, year)
                End If

                ' Create a working DataTable
                Dim dt As DataTable = New DataTable
                ' A copy, so the added blank and zero rows stay out of the cache.
                dt = _internalDS.Tables(key).Copy()

                Dim blankRow As DataRow = Nothing
                Dim zeroRow As DataRow = Nothing

                ' The blank row goes in before sorting, so its position depends on the sort key.
                If (IncludeBlankLine) Then
                    blankRow = dt.NewRow()
                    blankRow(STR_ComboCode) = New String(" "c, CodeLength)
                    blankRow(STR_ComboName) = ""
                    blankRow(STR_DisplayCodeFirst) = ""
                    blankRow(STR_DisplayNameFirst) = ""
                    dt.Rows.Add(blankRow)
                End If

                ' CSH0V19-1951 Need the NO CODE selection added - assumes no other item with just zeros exists
                If (includeZeroCode) Then
                    Dim Code As String = New String("0"c, CodeLength)
                    Dim filter As String = CodeSpec.CodeFieldName & " = " & "'" & Code & "'"
                    Dim rowz() As DataRow = dt.Select(filter)
                    If (rowz Is Nothing OrElse rowz.Length <= 0) Then
                        ' We need to add a header record for the zero code so that it is in the list as an effective option! (PA-12609).
                        zeroRow = dt.NewRow
                        zeroRow(STR_ComboCode) = Code
                        zeroRow(STR_ComboName) = STR_NOCODE
                        zeroRow(STR_DisplayCodeFirst) = Code & " - " & "NO CODE"
                        zeroRow(STR_DisplayNameFirst) = "NO CODE - (" & Code & ")"
                        dt.Rows.Add(zeroRow)
                    End If
                End If

                Try
                    ' Sort the output
                    Dim sSortField As String = ""
                    If (sortMode = MasterfileSortMode.ByName) Then
                        ' Sorts on the stored name column; the custom-description overloads sort
                        ' on their own column.
                        sSortField = STR_ComboName
                    Else
                        sSortField = STR_ComboCode
                    End If
                    dt.DefaultView.Sort = sSortField & " ASC"
                    ' Materialises the sorted order; on failure the unsorted copy is bound.
                    dt = dt.DefaultView.ToTable
                Catch ex As Exception
                End Try

                ' Read before rebinding, because setting DataSource changes the selection.
                Dim orgSelVal As String = ""
                Try
                    If (Not IsNothing(ctl.SelectedValue)) Then
                        orgSelVal = ctl.SelectedValue.ToString
                    End If
                Catch ex As Exception
                End Try

                Try
                    With ctl
                        .DataSource = dt
                        If (display = DisplayMode.CodeFirst) Then
                            .DisplayMember = STR_DisplayCodeFirst
                        Else
                            .DisplayMember = STR_DisplayNameFirst
                        End If
                        .ValueMember = STR_ComboCode
                        ' Set it back
                        .SelectedValue = orgSelVal
                    End With
                Catch ex As Exception
                End Try

            Catch ex As Exception

            End Try

        End Sub
        Public Sub PopulateComboBoxCustomDesc(ByVal IncludeBlankLine As Boolean, ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As GUI.Controls.TELTANORComboBox, ByVal customDescField As String)
            ' Uses the logon district and fiscal year.
            PopulateComboBoxCustomDesc(GetLogonDist, GetLogonFY, IncludeBlankLine, sortMode, display, ctl, customDescField)
        End Sub
        Public Sub PopulateComboBoxCustomDesc(ByVal dist As String, ByVal year As String, ByVal IncludeBlankLine As Boolean, ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As GUI.Controls.TELTANORComboBox, ByVal customDescField As String)
            ' No "NO CODE" entry unless asked for.
            PopulateComboBoxCustomDesc(dist, year, IncludeBlankLine, False, sortMode, display, ctl, customDescField)
        End Sub

        ''' <summary>
        ''' Populate a 2 column combo box with Code & Description properties
        ''' </summary>
        ''' <param name="dist"></param>
        ''' <param name="year"></param>
        ''' <param name="IncludeBlankLine"></param>
        ''' <param name="includeZeroCode"></param>
        ''' <param name="ctl"></param>
        Public Sub PopulateComboBoxCustomDesc(ByVal dist As String, ByVal year As String, ByVal IncludeBlankLine As Boolean, ByVal includeZeroCode As Boolean, ByVal sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As GUI.Controls.TELTANORComboBox, ByVal customDescField As String)
            If (String.IsNullOrEmpty(dist)) Then Exit Sub

            Try
                Dim key As String = MasterfileDataCacheNonStatic.GetDistFYKey(dist, year)
                If (Not _internalDS.Tables.Contains(key)) Then
                    ' Otherwise, get records
                    GetRecordsFromDatabaseForDistrictYear(dist, year)
                End If

                ' Create a working DataTable
                Dim dt As DataTable = New DataTable
                ' A copy, so the blank row, zero row and expression column stay out of the cache.
                dt = _internalDS.Tables(key).Copy()

                Dim blankRow As DataRow = Nothing
                Dim zeroRow As DataRow = Nothing

                If (IncludeBlankLine) Then
                    blankRow = dt.NewRow()
                    blankRow(STR_ComboCode) = New String(" "c, CodeLength)
                    blankRow(STR_ComboName) = ""
                    blankRow(STR_DisplayCodeFirst) = ""
                    blankRow(STR_DisplayNameFirst) = ""
                    dt.Rows.Add(blankRow)
                End If

                ' CSH0V19-1956 Need the NO CODE selection added - assumes no other item with just zeros exists
                If (includeZeroCode) Then
                    Dim zeroCode As String = New String("0"c, CodeLength)
                    Dim filter As String = CodeSpec.CodeFieldName & " = " & "'" & zeroCode & "'"
                    Dim rowz() As DataRow = dt.Select(filter)
                    If (rowz Is Nothing OrElse rowz.Length <= 0) Then
                        ' We need to add a header record for the zero code so that it is in the list as an effective option! (PA-12609).
                        zeroRow = dt.NewRow
                        zeroRow(STR_ComboCode) = zeroCode
                        zeroRow(STR_ComboName) = STR_NOCODE
                        zeroRow(STR_DisplayCodeFirst) = zeroCode & " - " & "NO CODE"
                        zeroRow(STR_DisplayNameFirst) = "NO CODE - (" & zeroCode & ")"
                        dt.Rows.Add(zeroRow)
                    End If
                End If
                ' Create the custom desc field!
                Dim col As DataColumn = New DataColumn(STR_ComboAbbr, GetType(String), customDescField)
                With dt
                    .Columns.Add(col)
                    For Each rw As DataRow In .Rows
                        ' Skip if blankRow or ZeroRow! (Does NOT apply to ID/CODE/DESC)
                        If (rw Is blankRow) Then Continue For
                        If (rw Is zeroRow) Then Continue For
                        Dim code As String = TryCast(rw(STR_ComboCode), String)
                        Dim desc As String = TryCast(rw(STR_ComboAbbr), String)
                        If (String.IsNullOrEmpty(Trim(code))) Then
                            Continue For
                        End If

                        ' Same padding rule as the stored codes. E.g. "7" becomes "007 - desc"
                        ' with CodeLength 3 and pad "0".
                        If (CodePadRight) Then
                            If (String.IsNullOrEmpty(desc)) Then
                                rw(STR_DisplayCodeFirst) = code.PadRight(CodeLength, CodePaddingChar)
                            Else
                                rw(STR_DisplayCodeFirst) = code.PadRight(CodeLength, CodePaddingChar) & " - " & desc
                            End If
                            rw(STR_DisplayNameFirst) = desc & " " & "(" & code.PadRight(CodeLength, CodePaddingChar) & ")"
                        Else
                            If (String.IsNullOrEmpty(desc)) Then
                                rw(STR_DisplayCodeFirst) = code.PadLeft(CodeLength, CodePaddingChar)
                            Else
                                rw(STR_DisplayCodeFirst) = code.PadLeft(CodeLength, CodePaddingChar) & " - " & desc
                            End If
                            ' With an empty desc this gives " (007)", with a leading space.
                            rw(STR_DisplayNameFirst) = desc & " " & "(" & code.PadLeft(CodeLength, CodePaddingChar) & ")"
                        End If
                    Next
                End With

                Try
                    ' Sort the output
                    Dim sSortField As String = ""
                    If (sortMode = MasterfileSortMode.ByName) Then
                        ' By-name sorting uses the custom description column.
                        sSortField = STR_ComboAbbr
                    Else
                        sSortField = STR_ComboCode
                    End If
                    dt.DefaultView.Sort = sSortField & " ASC"
                    ' Materialises the sorted order; on failure the unsorted copy is bound.
                    dt = dt.DefaultView.ToTable()
                Catch ex As Exception

                End Try

                Dim orgSelVal As String = ""
                Try
                    If (Not IsNothing(ctl.SelectedValue)) Then
                        orgSelVal = ctl.SelectedValue.ToString
                    End If
                Catch ex As Exception
                End Try

                Try
                    With ctl
                        .DataSource = dt
                        ' Add display member with the new Code and the new Custom Field description, if provided.
                        If (display = DisplayMode.CodeFirst) Then
                            .DisplayMember = STR_DisplayCodeFirst
                        Else
                            .DisplayMember = STR_DisplayNameFirst
                        End If
                        .ValueMember = STR_ComboCode
                        ' The old selection is restored by code value; any failure here is
                        ' swallowed.
                        .SelectedValue = orgSelVal ' set it back
                    End With
                Catch ex As Exception
                End Try

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Clears all the masterfiles for the given district year
        ''' </summary>
        ''' <param name="dist"></param>
        ''' <param name="year"></param>
        ''' <remarks></remarks>
        Public Sub ClearMasterfiles(ByVal dist As String, ByVal year As String)
            ' Both district and year are required. Unlike the district-only overload, empty input
            ' clears nothing.
            If (Not String.IsNullOrEmpty(dist) AndAlso Not String.IsNullOrEmpty(year)) Then
                Dim key As String = MasterfileDataCacheNonStatic.GetDistFYKey(dist, year)
                If (_internalDS.Tables.Contains(key)) Then
                    _internalDS.Tables.Remove(key)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Prepopulates the current district / current year masterfile
        ''' </summary>
        ''' <remarks></remarks>
        Public Overloads Sub PreloadRecords()
            ' Uses the logon district and fiscal year.
            PreloadRecords(MasterfileDataCache.GetLogonDist, MasterfileDataCache.GetLogonFY)
        End Sub

        ''' <summary>
        ''' Prepopulates a particular district / year masterfile
        ''' </summary>
        ''' <param name="dist"></param>
        ''' <remarks></remarks>
        Public Overloads Sub PreloadRecords(ByVal dist As String, ByVal year As String)
            ' Only the district is checked; an empty year is passed through to the key.
            If (String.IsNullOrEmpty(dist)) Then Exit Sub

            Try
                Dim key As String = MasterfileDataCacheNonStatic.GetDistFYKey(dist, year)
                If (Not _internalDS.Tables.Contains(key)) Then
                    ' Otherwise, get records
                    GetRecordsFromDatabaseForDistrictYear(dist, year)
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Retrieves all records for a given dist / year
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function GetRecordsFromDatabase() As System.Data.DataTable
            ' The default load is the logon district and fiscal year.
            Return (GetRecordsFromDatabaseForDistrictYear(MasterfileDataCache.GetLogonDist, MasterfileDataCache.GetLogonFY))
        End Function

        ''' <summary>
        ''' Retrivies all records from the database for a given district/year
        ''' </summary>
        ''' <param name="dist"></param>
        ''' <param name="year"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overridable Function GetRecordsFromDatabaseForDistrictYear(ByVal dist As String, ByVal year As String) As DataTable
            ' Try shortcircuit
            Try
                ' Short-circuit: when the all-records table is cached, this district/year table is
                ' built by filtering it, with no server call. The table is added even when no rows
                ' match, so an empty district/year is cached as empty and never fetched from the
                ' server.
                If (_internalDS.Tables.Contains(MasterfileDataCacheNonStatic.GetAllKey)) Then
                    Dim dt As DataTable = New DataTable
                    dt = _internalDS.Tables(MasterfileDataCacheNonStatic.GetAllKey).Copy
                    ' Clear keeps the schema only; matching rows are imported next.
                    dt.Clear()
                    ' Copy keeps the all-records table's name, so it must be renamed before the
                    ' Add below, or the DataSet rejects it as a duplicate table name.
                    dt.TableName = MasterfileDataCacheNonStatic.GetDistFYKey(dist, year)
                    ' District and year go in as quoted literals; they must match the stored field
                    ' text exactly.
                    Dim filter As String = CodeSpec.DistFieldName & " = " & "'" & dist & "' AND " & CodeSpec.YearFieldName & " = " & "'" & year & "'"
                    Dim rows() As DataRow = _internalDS.Tables(MasterfileDataCacheNonStatic.GetAllKey).Select(filter)
                    For Each row As DataRow In rows
                        Try
                            ' A row that fails to import is skipped silently, so the result can
                            ' hold fewer rows than the filter matched.
                            dt.ImportRow(row)
                        Catch ex As Exception
                        End Try
                    Next
                    _internalDS.Tables.Add(dt)
                    Return (dt)
                End If
            Catch ex As Exception
            End Try

            ' Otherwise, we have to go to the server!!
            Dim retDT As DataTable = Nothing
            Dim structureTable As DataTable = Nothing
            Try
                ' create the object that manages the object
                Dim masterfileType As Type = GetType(K)
                ' K must have a public constructor taking one String. If it doesn't, the exception
                ' is swallowed and Nothing is returned.
                Dim objInst As IMasterfileRetriever = DirectCast(Activator.CreateInstance(masterfileType, New Object() {String.Empty}), IMasterfileRetriever)

                ' Setup key accordingly (Discern between All Masterfiles or year/district driven ones - always district driven as district is mandatory).
                Dim districtYearKey As String = MasterfileDataCacheNonStatic.GetDistFYKey(dist, year)
                ' GetAll sets this flag so the server result is stored under the all-records key
                ' and not under a district/year key built from two empty strings.
                If (GettingAllMasterfiles) Then
                    districtYearKey = MasterfileDataCacheNonStatic.GetAllKey
                End If

                ' build the structure (based of the instance of the structure coming back from the DLL)
                structureTable = MasterfileDataCacheNonStatic.GetStructureAsDataTableExpanded(objInst, districtYearKey)

                ' add the structure to our dataset
                _internalDS.Tables.Add(structureTable)

                ' The empty structure table is already in the cache at this point; if the fetch
                ' below throws, the Catch takes it out again, so a later call retries.
                Dim msgIn As String = "Masterfile Data Cache Start Get: " & masterfileType.Name & " for district: " & dist & " year: " & year
                TELTANORNetBase.TELTANORGlobal.AddStatus(TraceSwitch.TracePriority.Two, msgIn)

                ' Check timing against TELTANOR Status event comments
                MasterfileDataCacheNonStatic.sw = System.Diagnostics.Stopwatch.StartNew
                ' call the function to perform the actual pull data from the database
                retDT = GetMasterFileRecords(dist, year, structureTable, "")
                ' sw is a shared field of MasterfileDataCacheNonStatic, so loads running at the
                ' same time overwrite one another's timing.
                MasterfileDataCacheNonStatic.sw.Stop()

                'For debugging
                msgIn = "Masterfile Data Cache End Get: " & masterfileType.Name & "*************************" & TimeSpan.FromMilliseconds(sw.ElapsedMilliseconds).ToString
                TELTANORNetBase.TELTANORGlobal.AddStatus(TraceSwitch.TracePriority.Two, msgIn)

            Catch ex As Exception
                If _internalDS.Tables.IndexOf(structureTable) >= 0 Then _internalDS.Tables.Remove(structureTable)
            End Try
            ' Nothing when creating or fetching fails.
            Return (retDT)
        End Function

        Public Overrides ReadOnly Property TypeOfMasterfile() As MasterfileType
            Get
                Return (MasterfileType.DistrictYearDriven)
            End Get
        End Property

    End Class


    ''' <summary>
    ''' Base class for year driven items
    ''' </summary>
    ''' <typeparam name="K"></typeparam>
    Partial Public MustInherit Class YearDrivenMasterfileBaseClass(Of K As IMasterfileRetriever)
        Inherits MasterfileBaseClass(Of K)

        ''' <summary>
        ''' Separate from the district/year class's flag and also held once per constructed type K.
        ''' </summary>
        Private Shared GettingAllMasterfiles As Boolean = False

    End Class
End Class
