' Provides a Windows Forms screen for viewing and clearing the nested cache classes of
' MasterfileDataCache. On load it builds code lists for two-digit years, two-digit districts and a
' fixed set of database codes. It also scans MasterfileDataCache by reflection and files each
' member whose name ends in _CACHE and starts with a known database code into that database's
' table in _RecordDataset. Choosing a database rebinds the record combo to that table. Each button
' then finds the nested type named by the selected record, builds it with its parameterless
' constructor, late-binds one method by name and shows any result in the grid. The wait cursor
' doubles as a busy flag that ignores repeat clicks.
Imports LorroZo.TELTANORNetBase
Imports LorroZo.WCFServices.Services.MasterfileDataCache
Public Class frmMasterFiles
    Public Sub New()
        InitializeComponent()
        ' On Error Resume Next lets the form open with its default icon if loading the named icon
        ' fails.
        On Error Resume Next
        Me.Icon = TELTANORGlobal.GetTELTANORIcon("icoGETSERVER24")
    End Sub

    ''' <summary>
    ''' Runs StoreCache when the form closes, the counterpart of the RestoreCache call that starts
    ''' the Load handler.
    ''' </summary>
    Private Sub frmMasterFiles_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        StoreCache()

    End Sub

    Private Sub frmMasterFiles_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' RestoreCache and BuildDataset must run before cboDatabase is bound below. Binding and
        ' selecting a database raise cboDatabase_SelectedIndexChanged, which reads the tables that
        ' BuildDataset creates.
        RestoreCache()
        BuildDataset()


        Dim iYear As Integer
        Dim YearRows As DataRow
        With _YearDataTable
            ' Clear drops rows but not columns, so the Columns.Add calls expect this handler to
            ' run only once per form instance.
            .Clear()
            .Columns.Add("Code", Type.GetType("System.String"))
            .Columns.Add("Display", Type.GetType("System.String"))
            ' Fills 100 rows whose code and display text are the same zero-padded two-digit
            ' string, so 7 becomes "07" and 42 stays "42".
            For iYear = 0 To 99

                YearRows = .NewRow
                YearRows("Code") = iYear.ToString.PadLeft(2, "0"c)
                YearRows("Display") = iYear.ToString.PadLeft(2, "0"c)
                .Rows.Add(YearRows)
            Next
        End With
        With cboYear
            .DataSource = _YearDataTable
            .ValueMember = "Code"
            .DisplayMember = "Display"
            .DropDownWidth = 100
            .AutoCompleteSource = AutoCompleteSource.ListItems
            .AutoCompleteMode = AutoCompleteMode.Suggest
            ' Sorted stays False so the combo keeps the table's order of 00 to 99 and does not
            ' sort items itself.
            .Sorted = False

        End With

        ' Preselects the user's year when it matches one of the codes. Any exception from the
        ' assignment is ignored so the rest of the form still loads.
        Try
            cboYear.SelectedValue = TELTANORClass.UserYear
        Catch ex As Exception

        End Try



        Dim iDist As Integer
        Dim DistRows As DataRow
        With _DistDataTable
            .Clear()
            .Columns.Add("Code", Type.GetType("System.String"))
            .Columns.Add("Display", Type.GetType("System.String"))
            ' Builds district codes the same way as the years, "00" to "99", and stores them as
            ' strings so they can be passed straight to GetAllForDistrict and
            ' GetAllForDistrictYear.
            For iDist = 0 To 99

                DistRows = .NewRow
                DistRows("Code") = iDist.ToString.PadLeft(2, "0"c)
                DistRows("Display") = iDist.ToString.PadLeft(2, "0"c)
                .Rows.Add(DistRows)
            Next
        End With
        With cboDist
            .DataSource = _DistDataTable
            .ValueMember = "Code"
            .DisplayMember = "Display"
            .DropDownWidth = 100
            .AutoCompleteSource = AutoCompleteSource.ListItems
            .AutoCompleteMode = AutoCompleteMode.Suggest
            .Sorted = False

        End With
        Try
            ' Preselects the user's district, ignoring any failure just as the year preselect
            ' does.
            cboDist.SelectedValue = TELTANORClass.UserDiNo
        Catch ex As Exception

        End Try

        ' These codes must match both the table names created in BuildDataset and the Case labels
        ' in cboDatabase_SelectedIndexChanged. A code added here without a matching table leaves
        ' the record combo unchanged when that code is chosen.
        With _DBDataTable
            .Clear()
            .Columns.Add("Code", Type.GetType("System.String"))
            .Columns.Add("Display", Type.GetType("System.String"))

            Dim DBRows As DataRow

            DBRows = _DBDataTable.NewRow
            DBRows("Code") = "BENMGT"
            DBRows("Display") = "BENMGT"
            .Rows.Add(DBRows)

            DBRows = _DBDataTable.NewRow
            DBRows("Code") = "ECOMRC"
            DBRows("Display") = "ECOMRC"
            .Rows.Add(DBRows)

            DBRows = _DBDataTable.NewRow
            DBRows("Code") = "FASSET"
            DBRows("Display") = "FASSET"
            .Rows.Add(DBRows)

            DBRows = _DBDataTable.NewRow
            DBRows("Code") = "GLDSYS"
            DBRows("Display") = "GLDSYS"
            .Rows.Add(DBRows)

            DBRows = _DBDataTable.NewRow
            DBRows("Code") = "MENU"
            DBRows("Display") = "MENU"
            .Rows.Add(DBRows)

            DBRows = _DBDataTable.NewRow
            DBRows("Code") = "PERPAY"
            DBRows("Display") = "PERPAY"
            .Rows.Add(DBRows)

            DBRows = _DBDataTable.NewRow
            DBRows("Code") = "QSSCUSTM"
            DBRows("Display") = "QSSCUSTM"
            .Rows.Add(DBRows)

            DBRows = _DBDataTable.NewRow
            DBRows("Code") = "STRSYS"
            DBRows("Display") = "STRSYS"
            .Rows.Add(DBRows)

            DBRows = _DBDataTable.NewRow
            DBRows("Code") = "SYSCTL"
            DBRows("Display") = "SYSCTL"
            .Rows.Add(DBRows)

        End With
        ' Binding cboDatabase can raise SelectedIndexChanged before ValueMember is set. The Try in
        ' that handler absorbs any failure, and the explicit selection below then binds the
        ' records.
        With cboDatabase
            .DataSource = _DBDataTable
            .ValueMember = "Code"
            .DisplayMember = "Display"
            .DropDownWidth = 100
            .AutoCompleteSource = AutoCompleteSource.ListItems
            .AutoCompleteMode = AutoCompleteMode.Suggest
            .Sorted = False

        End With
        Try
            ' Starts on PERPAY. Through SelectedIndexChanged this also loads the PERPAY records
            ' into cboRecord.
            cboDatabase.SelectedValue = "PERPAY"
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Clears the selected masterfile without loading the grid. ClearMasterfiles shows its own
    ''' messages, so its return value is not needed here.
    ''' </summary>
    Private Sub btnClear_Click(sender As System.Object, e As System.EventArgs) Handles btnClear.Click
        Try
            ' The wait cursor acts as a re-entry guard, and a click that arrives while it is shown
            ' is ignored. Exit Sub still runs the Finally block, which resets the cursor to
            ' Default.
            If Me.Cursor Is System.Windows.Forms.Cursors.WaitCursor Then
                Exit Sub
            End If
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

            ClearMasterfiles()
        Catch ex As Exception
        Finally
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End Try

    End Sub
    ''' <summary>
    ''' Backs cboYear. It holds the 100 two-digit year codes built in the Load handler.
    ''' </summary>
    Private _YearDataTable As New DataTable("YearDatatable")
    ''' <summary>
    ''' Backs cboDist. It holds the 100 two-digit district codes built in the Load handler.
    ''' </summary>
    Private _DistDataTable As New DataTable("DistDatatable")
    ''' <summary>
    ''' Backs cboDatabase. It holds the fixed database codes, each used as both value and display
    ''' text.
    ''' </summary>
    Private _DBDataTable As New DataTable("DBDatatable")
    ''' <summary>
    ''' Holds one table per database code, each with Code and Display columns.
    ''' cboDatabase_SelectedIndexChanged swaps these tables into cboRecord.
    ''' </summary>
    Private _RecordDataset As New DataSet("RecordDataset")
    ''' <summary>
    ''' Builds the record lists in two phases: first an empty table for every database code, then
    ''' one row per matching MasterfileDataCache member. Each phase has its own Try, so a failure in
    ''' the scan keeps the tables and any rows already added.
    ''' </summary>
    Private Sub BuildDataset()
        Try
            ' DataSet.Clear removes rows only, not tables. The Tables.Add calls below therefore
            ' expect the dataset to hold no tables yet, and a duplicate name ends this block at
            ' the Catch.
            _RecordDataset.Clear()

            _RecordDataset.Tables.Add("BENMGT")
            _RecordDataset.Tables("BENMGT").Columns.Add("Code")
            _RecordDataset.Tables("BENMGT").Columns.Add("Display")
            ' Combo binding to a DataTable goes through its DefaultView, so this sort makes each
            ' record list appear in Code order whatever order reflection returns.
            _RecordDataset.Tables("BENMGT").DefaultView.Sort = "Code ASC"
            _RecordDataset.Tables.Add("ECOMRC")
            _RecordDataset.Tables("ECOMRC").Columns.Add("Code")
            _RecordDataset.Tables("ECOMRC").Columns.Add("Display")
            _RecordDataset.Tables("ECOMRC").DefaultView.Sort = "Code ASC"
            _RecordDataset.Tables.Add("FASSET")
            _RecordDataset.Tables("FASSET").Columns.Add("Code")
            _RecordDataset.Tables("FASSET").Columns.Add("Display")
            _RecordDataset.Tables("FASSET").DefaultView.Sort = "Code ASC"
            _RecordDataset.Tables.Add("GLDSYS")
            _RecordDataset.Tables("GLDSYS").Columns.Add("Code")
            _RecordDataset.Tables("GLDSYS").Columns.Add("Display")
            _RecordDataset.Tables("GLDSYS").DefaultView.Sort = "Code ASC"
            _RecordDataset.Tables.Add("MENU")
            _RecordDataset.Tables("MENU").Columns.Add("Code")
            _RecordDataset.Tables("MENU").Columns.Add("Display")
            _RecordDataset.Tables("MENU").DefaultView.Sort = "Code ASC"
            _RecordDataset.Tables.Add("PERPAY")
            _RecordDataset.Tables("PERPAY").Columns.Add("Code")
            _RecordDataset.Tables("PERPAY").Columns.Add("Display")
            _RecordDataset.Tables("PERPAY").DefaultView.Sort = "Code ASC"
            _RecordDataset.Tables.Add("QSSCUSTM")
            _RecordDataset.Tables("QSSCUSTM").Columns.Add("Code")
            _RecordDataset.Tables("QSSCUSTM").Columns.Add("Display")
            _RecordDataset.Tables("QSSCUSTM").DefaultView.Sort = "Code ASC"
            _RecordDataset.Tables.Add("STRSYS")
            _RecordDataset.Tables("STRSYS").Columns.Add("Code")
            _RecordDataset.Tables("STRSYS").Columns.Add("Display")
            _RecordDataset.Tables("STRSYS").DefaultView.Sort = "Code ASC"
            _RecordDataset.Tables.Add("SYSCTL")
            _RecordDataset.Tables("SYSCTL").Columns.Add("Code")
            _RecordDataset.Tables("SYSCTL").Columns.Add("Display")
            _RecordDataset.Tables("SYSCTL").DefaultView.Sort = "Code ASC"

        Catch ex As Exception

        End Try


        Try
            ' GetMembers returns the public members of MasterfileDataCache, including its public
            ' nested types. The nested types are the ones the button handlers later resolve by
            ' name.
            For Each mi As System.Reflection.MemberInfo In GetType(MasterfileDataCache).GetMembers
                If mi.GetType().IsClass Then
                    Dim iNameLength As Integer = mi.Name.Length
                    ' Mid with a start of length minus 5 returns the last six characters, so only
                    ' names ending in _CACHE are filed.
                    If Mid(mi.Name, iNameLength - 5) = "_CACHE" Then
                        ' Matches on the first six characters, which covers the six-letter
                        ' database codes. MENU and QSSCUSTM are not six letters long, so their
                        ' members fall through to Case Else.
                        Select Case Mid(mi.Name, 1, 6)
                            Case "BENMGT"
                                Dim NewRow As DataRow
                                With _RecordDataset.Tables("BENMGT")
                                    NewRow = .NewRow
                                    NewRow("Code") = mi.Name
                                    ' Removes the seven-character prefix (code plus underscore)
                                    ' and the six-character _CACHE suffix. For example,
                                    ' PERPAY_EMPLOYEE_CACHE is 21 characters long, so Mid(name, 8,
                                    ' 8) gives EMPLOYEE.
                                    NewRow("Display") = Mid(mi.Name, 8, (mi.Name.Length - 13))
                                    .Rows.Add(NewRow)
                                End With

                            Case "ECOMRC"
                                Dim NewRow As DataRow
                                With _RecordDataset.Tables("ECOMRC")
                                    NewRow = .NewRow
                                    NewRow("Code") = mi.Name
                                    NewRow("Display") = Mid(mi.Name, 8, (mi.Name.Length - 13))
                                    .Rows.Add(NewRow)
                                End With
                            Case "FASSET"
                                Dim NewRow As DataRow
                                With _RecordDataset.Tables("FASSET")
                                    NewRow = .NewRow
                                    NewRow("Code") = mi.Name
                                    NewRow("Display") = Mid(mi.Name, 8, (mi.Name.Length - 13))
                                    .Rows.Add(NewRow)
                                End With
                            Case "GLDSYS"
                                Dim NewRow As DataRow
                                With _RecordDataset.Tables("GLDSYS")
                                    NewRow = .NewRow
                                    NewRow("Code") = mi.Name
                                    NewRow("Display") = Mid(mi.Name, 8, (mi.Name.Length - 13))
                                    .Rows.Add(NewRow)
                                End With
                            Case "PERPAY"
                                Dim NewRow As DataRow
                                With _RecordDataset.Tables("PERPAY")
                                    NewRow = .NewRow
                                    NewRow("Code") = mi.Name
                                    NewRow("Display") = Mid(mi.Name, 8, (mi.Name.Length - 13))
                                    .Rows.Add(NewRow)
                                End With
                            Case "STRSYS"
                                Dim NewRow As DataRow
                                With _RecordDataset.Tables("STRSYS")
                                    NewRow = .NewRow
                                    NewRow("Code") = mi.Name
                                    NewRow("Display") = Mid(mi.Name, 8, (mi.Name.Length - 13))
                                    .Rows.Add(NewRow)
                                End With
                            Case "SYSCTL"
                                Dim NewRow As DataRow
                                With _RecordDataset.Tables("SYSCTL")
                                    NewRow = .NewRow
                                    NewRow("Code") = mi.Name
                                    NewRow("Display") = Mid(mi.Name, 8, (mi.Name.Length - 13))
                                    .Rows.Add(NewRow)
                                End With
                            ' Handles the two codes that are not six letters long by testing their
                            ' own prefix lengths. A name that matches neither is skipped.
                            Case Else
                                If Mid(mi.Name, 1, 4) = "MENU" Then
                                    Dim NewRow As DataRow
                                    With _RecordDataset.Tables("MENU")
                                        NewRow = .NewRow
                                        NewRow("Code") = mi.Name
                                        ' Skips the five-character MENU_ prefix and removes the
                                        ' five prefix plus six suffix characters. For example,
                                        ' MENU_ITEMS_CACHE is 16 characters long, so Mid(name, 6,
                                        ' 5) gives ITEMS.
                                        NewRow("Display") = Mid(mi.Name, 6, (mi.Name.Length - 11))
                                        .Rows.Add(NewRow)
                                    End With
                                End If
                                If Mid(mi.Name, 1, 8) = "QSSCUSTM" Then
                                    Dim NewRow As DataRow
                                    With _RecordDataset.Tables("QSSCUSTM")
                                        NewRow = .NewRow
                                        NewRow("Code") = mi.Name
                                        ' Skips the nine-character QSSCUSTM_ prefix and removes 9
                                        ' + 6 = 15 characters. For example, QSSCUSTM_ORDERS_CACHE
                                        ' is 21 characters long, so Mid(name, 10, 6) gives ORDERS.
                                        NewRow("Display") = Mid(mi.Name, 10, (mi.Name.Length - 15))
                                        .Rows.Add(NewRow)
                                    End With
                                End If

                        End Select
                    End If
                End If
            Next

        Catch ex As Exception

        End Try
        ' Marks every added row as unchanged, so the record tables start with no pending changes.
        _RecordDataset.AcceptChanges()

    End Sub
    ''' <summary>
    ''' Returns True only when the selected record's nested class is found and its ClearMasterfiles
    ''' method completes. Every other path shows a message and returns False, and the button
    ''' handlers use False to stop before loading data.
    ''' </summary>
    Private Function ClearMasterfiles() As Boolean
        Try
            ' Empties the grid first, so stale rows are not left on screen after the cache is
            ' cleared.
            DataGridView1.DataSource = Nothing
            If cboDatabase.Text.Trim = "" Then
                MsgBox("Please select a database.")
                Return False
            End If
            If cboRecord.Text.Trim = "" Then
                MsgBox("Please select a record")
                Return False
            End If
            ' Scans the members again instead of reading cboRecord.SelectedValue directly, so a
            ' record is acted on only if it is still a _CACHE member of MasterfileDataCache.
            For Each mi As System.Reflection.MemberInfo In GetType(MasterfileDataCache).GetMembers
                If mi.GetType().IsClass Then
                    Dim iNameLength As Integer = mi.Name.Length
                    If Mid(mi.Name, iNameLength - 5) = "_CACHE" Then
                        ' Record values are the full member names stored in the Code column by
                        ' BuildDataset, such as PERPAY_EMPLOYEE_CACHE.
                        If cboRecord.SelectedValue.ToString = mi.Name Then
                            Try
                                ' The + joins the outer and nested type names in reflection
                                ' syntax. If Type.GetType cannot resolve the name it returns
                                ' Nothing, and the next line then throws into the Catch below.
                                Dim objType As Type = Type.GetType("LorroZo.WCFServices.Services.MasterfileDataCache+" & mi.Name)
                                Dim objConstructor As System.Reflection.ConstructorInfo = objType.GetConstructor(Type.EmptyTypes)
                                Dim objInstance As Object = objConstructor.Invoke(New Object() {})
                                ' Late-binds ClearMasterfiles with no arguments. A missing method,
                                ' a missing parameterless constructor or an error inside the call
                                ' all end at the "not supported" message.
                                CallByName(objInstance, "ClearMasterfiles", CallType.Method)
                                Return True
                            Catch ex As Exception
                                MsgBox("This function is not supported by this type of masterfile.")
                                Return False
                            End Try
                        End If
                    End If
                End If
            Next
            ' Reached when no _CACHE member matches the selected record value.
            MsgBox("The masterfile needs setup in the MasterfileDataCache.")
            Return False

        Catch ex As Exception

        End Try

        ' Reached only when the outer Try catches an exception: the cache was not cleared.
        Return False
    End Function
    ''' <summary>
    ''' Loads every row of the selected masterfile into the grid, after clearing it first when
    ''' chkClear is ticked.
    ''' </summary>
    Private Sub btnCode_Click(sender As System.Object, e As System.EventArgs) Handles btnCode.Click

        Try
            If Me.Cursor Is System.Windows.Forms.Cursors.WaitCursor Then
                Exit Sub
            End If
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

            ' When clearing is requested it runs before the load, and a failed clear cancels the
            ' load so the grid is not filled from an uncleared cache.
            If Me.chkClear.Checked Then
                If ClearMasterfiles() = False Then
                    Exit Sub
                End If
            End If
            Try
                If cboDatabase.Text.Trim = "" Then
                    MsgBox("Please select a database.")
                    Exit Sub
                End If
                If cboRecord.Text.Trim = "" Then
                    MsgBox("Please select a record")
                    Exit Sub
                End If
                DataGridView1.DataSource = Nothing
                For Each mi As System.Reflection.MemberInfo In GetType(MasterfileDataCache).GetMembers
                    If mi.GetType().IsClass Then
                        Dim iNameLength As Integer = mi.Name.Length
                        If Mid(mi.Name, iNameLength - 5) = "_CACHE" Then
                            If cboRecord.SelectedValue.ToString = mi.Name Then
                                Try
                                    Dim obj As Object
                                    Dim objType As Type = Type.GetType("LorroZo.WCFServices.Services.MasterfileDataCache+" & mi.Name)
                                    Dim objConstructor As System.Reflection.ConstructorInfo = objType.GetConstructor(Type.EmptyTypes)
                                    obj = objConstructor.Invoke(New Object() {})
                                    ' The late-bound GetAll call takes no arguments, and whatever
                                    ' it returns becomes the grid's data source.
                                    DataGridView1.DataSource = CallByName(obj, "GetAll", CallType.Method)
                                    Exit Sub
                                Catch ex As Exception
                                    MsgBox("This function is not supported by this type of masterfile.")
                                    Exit Sub
                                End Try
                            End If
                        End If
                    End If
                Next
                MsgBox("The masterfile needs setup in the MasterfileDataCache.")


            Catch ex As Exception

            End Try

        Catch ex As Exception
        Finally
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End Try

    End Sub
    ''' <summary>
    ''' Loads the selected masterfile filtered by the two-digit year chosen in cboYear. Its
    ''' validation, clear-first and lookup steps are the same as btnCode_Click.
    ''' </summary>
    Private Sub btnYear_Click(sender As System.Object, e As System.EventArgs) Handles btnYear.Click

        Try
            If Me.Cursor Is System.Windows.Forms.Cursors.WaitCursor Then
                Exit Sub
            End If
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

            If Me.chkClear.Checked Then
                If ClearMasterfiles() = False Then
                    Exit Sub
                End If
            End If
            Try
                If cboDatabase.Text.Trim = "" Then
                    MsgBox("Please select a database.")
                    Exit Sub
                End If
                If cboRecord.Text.Trim = "" Then
                    MsgBox("Please select a record")
                    Exit Sub
                End If
                DataGridView1.DataSource = Nothing
                For Each mi As System.Reflection.MemberInfo In GetType(MasterfileDataCache).GetMembers
                    If mi.GetType().IsClass Then
                        Dim iNameLength As Integer = mi.Name.Length
                        If Mid(mi.Name, iNameLength - 5) = "_CACHE" Then
                            If cboRecord.SelectedValue.ToString = mi.Name Then
                                Try
                                    Dim obj As Object
                                    Dim objType As Type = Type.GetType("LorroZo.WCFServices.Services.MasterfileDataCache+" & mi.Name)
                                    Dim objConstructor As System.Reflection.ConstructorInfo = objType.GetConstructor(Type.EmptyTypes)
                                    obj = objConstructor.Invoke(New Object() {})
                                    ' Passes the year as its string code, such as "07", not as a
                                    ' number.
                                    DataGridView1.DataSource = CallByName(obj, "GetAllForYear", CallType.Method, cboYear.SelectedValue.ToString)
                                    Exit Sub
                                Catch ex As Exception
                                    MsgBox("This function is not supported by this type of masterfile.")
                                    Exit Sub
                                End Try
                            End If
                        End If
                    End If
                Next
                MsgBox("The masterfile needs setup in the MasterfileDataCache.")


            Catch ex As Exception

            End Try

        Catch ex As Exception
        Finally
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End Try

    End Sub
    ''' <summary>
    ''' Loads the selected masterfile filtered by the district chosen in cboDist. Its validation,
    ''' clear-first and lookup steps are the same as the other load buttons.
    ''' </summary>
    Private Sub btnDist_Click(sender As System.Object, e As System.EventArgs) Handles btnDist.Click

        Try
            If Me.Cursor Is System.Windows.Forms.Cursors.WaitCursor Then
                Exit Sub
            End If
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            If Me.chkClear.Checked Then
                If ClearMasterfiles() = False Then
                    Exit Sub
                End If
            End If
            Try
                If cboDatabase.Text.Trim = "" Then
                    MsgBox("Please select a database.")
                    Exit Sub
                End If
                If cboRecord.Text.Trim = "" Then
                    MsgBox("Please select a record")
                    Exit Sub
                End If
                DataGridView1.DataSource = Nothing
                For Each mi As System.Reflection.MemberInfo In GetType(MasterfileDataCache).GetMembers
                    If mi.GetType().IsClass Then
                        Dim iNameLength As Integer = mi.Name.Length
                        If Mid(mi.Name, iNameLength - 5) = "_CACHE" Then
                            If cboRecord.SelectedValue.ToString = mi.Name Then
                                Try
                                    Dim obj As Object
                                    Dim objType As Type = Type.GetType("LorroZo.WCFServices.Services.MasterfileDataCache+" & mi.Name)
                                    Dim objConstructor As System.Reflection.ConstructorInfo = objType.GetConstructor(Type.EmptyTypes)
                                    obj = objConstructor.Invoke(New Object() {})
                                    ' Passes the two-digit district code string from cboDist as
                                    ' the single argument.
                                    DataGridView1.DataSource = CallByName(obj, "GetAllForDistrict", CallType.Method, cboDist.SelectedValue.ToString)
                                    Exit Sub
                                Catch ex As Exception
                                    MsgBox("This function is not supported by this type of masterfile.")
                                    Exit Sub
                                End Try
                            End If
                        End If
                    End If
                Next

                MsgBox("The masterfile needs setup in the MasterfileDataCache.")


            Catch ex As Exception

            End Try

        Catch ex As Exception
        Finally
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End Try

    End Sub
    ''' <summary>
    ''' Loads the selected masterfile filtered by both district and year. Its validation,
    ''' clear-first and lookup steps are the same as the other load buttons.
    ''' </summary>
    Private Sub btnDistFY_Click(sender As System.Object, e As System.EventArgs) Handles btnDistFY.Click

        Try
            If Me.Cursor Is System.Windows.Forms.Cursors.WaitCursor Then
                Exit Sub
            End If
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

            If Me.chkClear.Checked Then
                If ClearMasterfiles() = False Then
                    Exit Sub
                End If
            End If
            Try
                If cboDatabase.Text.Trim = "" Then
                    MsgBox("Please select a database.")
                    Exit Sub
                End If
                If cboRecord.Text.Trim = "" Then
                    MsgBox("Please select a record")
                    Exit Sub
                End If
                DataGridView1.DataSource = Nothing
                For Each mi As System.Reflection.MemberInfo In GetType(MasterfileDataCache).GetMembers
                    If mi.GetType().IsClass Then
                        Dim iNameLength As Integer = mi.Name.Length
                        If Mid(mi.Name, iNameLength - 5) = "_CACHE" Then
                            If cboRecord.SelectedValue.ToString = mi.Name Then
                                Try
                                    Dim obj As Object
                                    Dim objType As Type = Type.GetType("LorroZo.WCFServices.Services.MasterfileDataCache+" & mi.Name)
                                    Dim objConstructor As System.Reflection.ConstructorInfo = objType.GetConstructor(Type.EmptyTypes)
                                    obj = objConstructor.Invoke(New Object() {})
                                    ' Arguments go by position, district first and year second, so
                                    ' GetAllForDistrictYear must declare its parameters in that
                                    ' order.
                                    DataGridView1.DataSource = CallByName(obj, "GetAllForDistrictYear", CallType.Method, cboDist.SelectedValue.ToString, cboYear.SelectedValue.ToString)
                                    Exit Sub
                                Catch ex As Exception
                                    MsgBox("This function is not supported by this type of masterfile.")
                                    Exit Sub
                                End Try
                            End If
                        End If
                    End If
                Next

                MsgBox("The masterfile needs setup in the MasterfileDataCache.")

            Catch ex As Exception

            End Try

        Catch ex As Exception
        Finally
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End Try


    End Sub
    ''' <summary>
    ''' Rebinds cboRecord to the record table of the chosen database. A database code with no
    ''' matching Case leaves the current record list in place.
    ''' </summary>
    Private Sub cboDatabase_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cboDatabase.SelectedIndexChanged
        Try
            With cboRecord
                ' If SelectedValue is Nothing or not yet a code, ToString either throws or matches
                ' no Case. The empty Catch below ignores the throw.
                Select Case cboDatabase.SelectedValue.ToString
                    Case "BENMGT"
                        .DataSource = _RecordDataset.Tables("BENMGT")
                    Case "ECOMRC"
                        .DataSource = _RecordDataset.Tables("ECOMRC")
                    Case "FASSET"
                        .DataSource = _RecordDataset.Tables("FASSET")
                    Case "GLDSYS"
                        .DataSource = _RecordDataset.Tables("GLDSYS")
                    Case "MENU"
                        .DataSource = _RecordDataset.Tables("MENU")
                    Case "PERPAY"
                        .DataSource = _RecordDataset.Tables("PERPAY")
                    Case "QSSCUSTM"
                        .DataSource = _RecordDataset.Tables("QSSCUSTM")
                    Case "STRSYS"
                        .DataSource = _RecordDataset.Tables("STRSYS")
                    Case "SYSCTL"
                        .DataSource = _RecordDataset.Tables("SYSCTL")
                End Select
                ' Code holds the full nested type name the buttons match against, while Display
                ' shows the shortened name built in BuildDataset.
                .ValueMember = "Code"
                .DisplayMember = "Display"
                .DropDownWidth = 100
                .AutoCompleteSource = AutoCompleteSource.ListItems
                .AutoCompleteMode = AutoCompleteMode.Suggest
                .Sorted = False

            End With
        Catch ex As Exception

        End Try


    End Sub
End Class
