' Keeps an in-memory DataTable of district records loaded from the server, one row per record
' holding its No and YrNo as strings, the record object itself and an access flag.
' RetrieveRecordsFromServer builds the columns first and then loads the rows, so SetupDataTable
' must run before SetRecords on a new table. Lookups filter the table with DataView row filters on
' No and YrNo and read the record back from the DataObject column. The dropdown builder copies
' matching rows into a separate two-column table sorted by display text. Errors during setup,
' loading and casts are swallowed, so they appear as missing rows or fallback values rather than
' as exceptions.
Option Strict On
Option Explicit On

Imports LorroZo.QSSNETBase.TELTANORGlobal
Imports LorroZo.ConstantsAndStructures
Imports LorroZo.Databases
Imports LorroZo.Databases.GLDSYS


Public Class DistrictRecords
    ''' <summary>
    ''' Holds the schema built by SetupDataTable; the GLDistrictDataSet setter can replace it
    ''' entirely, and the lookups then depend on the new table having the same column names.
    ''' </summary>
    Private glDistrictsDataSet As New DataTable("DistrictsDataSet")

    Public Sub RetrieveRecordsFromServer()
        SetupDataTable()
        Dim holdRecs() As GLDSYS.DISTRICT = GlobalServerCalls.GetDistrictRecords()
        SetRecords(holdRecs)
    End Sub

    ' Public Sub Routine
    Public Sub SetupDataTable()
        ' Clear removes rows but not columns, so a second call throws on the duplicate column
        ' names and the empty Catch hides it, leaving the existing schema in place.
        Try
            ' Set the current object for easier coding
            With Me.glDistrictsDataSet
                ' Clear old records, if any
                .Clear()

                ' Add new fields for sorting selecting or what ever
                .Columns.Add("No", Type.GetType("System.String"))
                .Columns.Add("YrNo", Type.GetType("System.String"))

                ' Creates a DISTRICT only to get its runtime type, so the DataObject column holds
                ' typed record objects.
                Dim databaseType As Type = (New DISTRICT(Nothing)).GetType
                .Columns.Add("DataObject", databaseType)
                ' Used to store the User Access - The invisible column
                .Columns.Add("Access", Type.GetType("System.String"))
            End With

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' UBound gives the last index, so the loop visits every element; an empty array gives -1 and
    ''' adds no rows, and Nothing makes UBound throw, which the empty Catch swallows.
    ''' </summary>
    Public Sub SetRecords(ByRef holdRecs() As GLDSYS.DISTRICT)
        Try
            Dim loopCount As Integer
            Dim newDatarow As DataRow

            Dim recCount As Integer = UBound(holdRecs)
            For loopCount = 0 To recCount
                ' Inits a new empty row based on current table schema  ''''
                newDatarow = Me.glDistrictsDataSet.NewRow()

                With newDatarow
                    .Item("No") = holdRecs(loopCount).No
                    .Item("YrNo") = holdRecs(loopCount).YrNo
                    .Item("DataObject") = holdRecs(loopCount)
                    ' Access is set to "Y" only when the check passes; otherwise it stays DBNull,
                    ' which GetDistrictList treats as no access. A non-numeric No makes CInt
                    ' throw, and the Catch then stops loading the remaining records while keeping
                    ' the rows already added.
                    If UserSecurityManager.USERSEC_CHGDIS.HasAccess(CInt(holdRecs(loopCount).No)) Then .Item("Access") = "Y"
                End With

                Me.glDistrictsDataSet.Rows.Add(newDatarow)
            Next

        Catch ex As Exception
        End Try
    End Sub

    ' Public Property 
    Public Property GLDistrictDataSet() As DataTable
        Get
            ' Returns a copy, so callers can edit or sort the result without changing the table
            ' the lookups read.
            Return Me.glDistrictsDataSet.Copy
        End Get
        Set(ByVal value As DataTable)
            ' Stores the caller's table itself, not a copy.
            Me.glDistrictsDataSet = value
        End Set
    End Property
    ' Public Read-Only Properties 
    Default Public ReadOnly Property GLDistrictRecord(ByVal District As String, ByVal Year As String) As GLDSYS.DISTRICT
        Get
            Return GLDSYSDistrictRecord(District, Year)
        End Get
    End Property

    ' Public Property (DisplayName)
    Public ReadOnly Property DisplayDistrict(ByVal District As String, ByVal Year As String) As String
        Get
            Return DistrictDisplayName(District, Year)
        End Get
    End Property

    ' Public Read-Only Properties 
    Public ReadOnly Property DistrictDropdown(ByVal Year As String, ByVal IncludeBlankLine As Boolean,
                                              ByVal EnforceChgDis As Boolean) As DataTable
        Get
            Return GetDistrictList(Year, IncludeBlankLine, EnforceChgDis)
        End Get
    End Property

    Private Function GLDSYSDistrictRecord(ByVal District As String, ByVal Year As String) As GLDSYS.DISTRICT
        GLDSYSDistrictRecord = Nothing

        ' Both values are compared as quoted strings, so District "05" with Year "12" gives No =
        ' '05' AND YrNo = '12', and "5" would not match a stored "05".
        Dim rowFilter As String = "No = '" & District & "' AND YrNo = '" & Year & "'"

        ' Sort by No
        Dim lu As New DataView(Me.glDistrictsDataSet, rowFilter, "No", DataViewRowState.CurrentRows)

        ' When several rows match, each one overwrites the result, so the last row in view order
        ' wins; with no match the function returns Nothing.
        For Each item As DataRowView In lu
            Try
                GLDSYSDistrictRecord = CType(item("DataObject"), GLDSYS.DISTRICT)
            Catch ex As Exception

            End Try
        Next

    End Function

    Private Function DistrictDisplayName(ByVal District As String, ByVal Year As String) As String
        ' Falls back to the District argument when no row matches or no matching row holds a
        ' record.
        DistrictDisplayName = District

        Dim rowFilter As String = "No = '" & District & "' AND YrNo = '" & Year & "'"

        ' Sort by No
        Dim lu As New DataView(Me.glDistrictsDataSet, rowFilter, "No", DataViewRowState.CurrentRows)

        For Each item As DataRowView In lu
            Dim cRecord As GLDSYS.DISTRICT = Nothing

            Try
                cRecord = CType(item("DataObject"), GLDSYS.DISTRICT)
            Catch ex As Exception

            End Try

            ' The IsNothing test skips rows whose cast failed; for No " 7" and Name "North " the
            ' result is "7 - North".
            With cRecord
                If Not IsNothing(cRecord) Then
                    DistrictDisplayName = .No.Trim & " - " & .Name.Trim
                    Exit For
                End If
            End With

        Next


    End Function

    Public Function AccountTitle(ByVal District As String, ByVal Year As String) As String
        ' Uses the same lookup as DistrictDisplayName but returns AcctTitle untrimmed from the
        ' first matching record, again defaulting to District.
        AccountTitle = District

        Dim rowFilter As String = "No = '" & District & "' AND YrNo = '" & Year & "'"

        ' Sort by No
        Dim lu As New DataView(Me.glDistrictsDataSet, rowFilter, "No", DataViewRowState.CurrentRows)

        For Each item As DataRowView In lu
            Dim cRecord As GLDSYS.DISTRICT = Nothing

            Try
                cRecord = CType(item("DataObject"), GLDSYS.DISTRICT)
            Catch ex As Exception

            End Try

            With cRecord
                If Not IsNothing(cRecord) Then
                    AccountTitle = .AcctTitle
                    Exit For
                End If
            End With

        Next


    End Function

    ' Private supporting functions for certain property calls
    Private Function GetDistrictList(ByVal Year As String, ByVal IncludeBlankLine As Boolean,
                                     ByVal EnforceChgDis As Boolean) As DataTable
        ' Builds a new table on every call, so binding or editing it never touches the master
        ' table.
        Dim lstDataSet As New DataTable("DistrictDataSet")
        Try

            With lstDataSet
                ' Clear old records, if any
                .Clear()

                ' Add new fields for sorting selecting or what ever
                .Columns.Add("No", Type.GetType("System.String"))
                .Columns.Add("Display", Type.GetType("System.String"))


                Dim dr As DataRow
                ' The optional blank entry uses a single space in both columns.
                If IncludeBlankLine Then
                    ' Add blank line
                    dr = .NewRow()
                    dr("No") = " "
                    dr("Display") = " "
                    .Rows.Add(dr)
                End If
                ' Select records for given year
                Dim rowFilter As String = "YrNo= '" & Year & "'"

                ' Sort by No
                Dim lu As New DataView(Me.glDistrictsDataSet, rowFilter, "YrNo", DataViewRowState.CurrentRows)

                ' Rows are filtered by year only; sorting the view on YrNo does not order
                ' districts within one year, so the order callers see comes from DefaultView.Sort
                ' at the end.
                For Each item As DataRowView In lu
                    Dim cRecord As GLDSYS.DISTRICT = Nothing

                    Try
                        cRecord = CType(item("DataObject"), GLDSYS.DISTRICT)
                    Catch ex As Exception

                    End Try

                    With cRecord
                        If Not IsNothing(cRecord) Then
                            If EnforceChgDis Then
                                ' Only accepts changing districts
                                Dim allow As Boolean = False
                                Try
                                    ' A missing Access value is DBNull, and CStr on DBNull throws,
                                    ' so the Catch leaves allow False and the district is left
                                    ' out.
                                    If CStr(item("Access")) = "Y" Then allow = True
                                Catch ex As Exception

                                End Try

                                If allow Then
                                    dr = lstDataSet.NewRow()
                                    ' No is left-padded with zeros to two characters, so "7"
                                    ' becomes "07" while longer values are unchanged; Display is
                                    ' the padded number, " - " and the trimmed name.
                                    dr("No") = .No.PadLeft(2, "0"c)
                                    dr("Display") = .No.PadLeft(2, "0"c) & " - " & .Name.Trim
                                    lstDataSet.Rows.Add(dr)
                                End If
                            Else
                                ' Send the grid all districts
                                dr = lstDataSet.NewRow()
                                dr("No") = .No.PadLeft(2, "0"c)
                                dr("Display") = .No.PadLeft(2, "0"c) & " - " & .Name.Trim
                                lstDataSet.Rows.Add(dr)
                            End If

                        End If
                    End With

                Next

            End With

        Catch ex As Exception
            ' On any error the partly filled table is returned without the sort applied.
            Return lstDataSet
        End Try

        Dim strSortField As String = ""
        Dim strSortOrder As String = ""
        Dim strSortFormat As String = ""

        strSortField = "Display"
        strSortOrder = " ASC"
        strSortFormat = "{0} {1}"

        ' The format yields "Display  ASC"; the sort is set on DefaultView only, so the rows
        ' themselves stay in insertion order and only readers of the default view see Display
        ' ascending.
        lstDataSet.DefaultView.Sort = String.Format(strSortFormat, strSortField, strSortOrder)

        Return lstDataSet

    End Function
End Class
