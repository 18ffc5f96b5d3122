' Defines data contract classes that carry attachment requests and results, and converts them to
' and from fixed-width text records. Each ToString writes its class's fields into set columns of a
' space-padded string. The lookup and retrieve classes also read incoming fixed-width records by
' position. AttachmentLookupData builds a one-table DataSet in its constructor and adds a row for
' each parsed record, or for each flagged requisition or purchase order attachment in an
' AttachmentData. AttachmentsRetrieveFileData reads a header with AddHeaderInformation and
' collects data chunks that FileAsString joins. AttachmentsUploadFileData uses Mode to choose
' between a header, data or finalize record, and RecordAsArray cuts file text into 128-character
' pieces.
Option Strict On
Option Explicit On

Imports System.Text
Imports System.IO
Imports System.Runtime.Serialization
Imports LorroZo.GUI.Controls

''' <summary>
''' Serves only as a container: every attachment type is nested inside it, and it declares no
''' members of its own.
''' </summary>
Public Class AttachmentObjects

    '===========================================================================================================================
    ' This class is used to retrieve information for attachments
    '===========================================================================================================================
    <DataContract()>
    Public Class AttachmentLookupData
        '
        Private _District As String
        ''' <summary>
        ''' ToString encodes the fields from _District through _EndUploadDate. The error fields and
        ''' _HasFiles start as False or empty in the constructor, and no other code in this class
        ''' changes them.
        ''' </summary>
        Private _Year As String
        Private _AppID As String
        Private _DocumentType As String
        Private _Key As String
        Private _FileType As String
        Private _StartUploadDate As Date
        Private _EndUploadDate As Date
        Private _HadDBError As Boolean
        Private _DBErrorMessage As String
        Private _HasFiles As Boolean
        '
        Private _Attachment_DataSet As DataSet
        '
        <DataMember()>
        Public Property District() As String
            Get
                District = _District
            End Get
            Set(value As String)
                _District = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property Year() As String
            Get
                Year = _Year
            End Get
            Set(value As String)
                _Year = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property AppID() As String
            Get
                AppID = _AppID
            End Get
            Set(value As String)
                _AppID = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property DocumentType() As String
            Get
                DocumentType = _DocumentType
            End Get
            Set(value As String)
                _DocumentType = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property Key() As String
            Get
                Key = _Key
            End Get
            Set(value As String)
                _Key = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property FileType() As String
            Get
                FileType = _FileType
            End Get
            Set(value As String)
                _FileType = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property StartUploadDate() As Date
            Get
                StartUploadDate = _StartUploadDate
            End Get
            Set(value As Date)
                _StartUploadDate = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property EndUploadDate() As Date
            Get
                EndUploadDate = _EndUploadDate
            End Get
            Set(value As Date)
                _EndUploadDate = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property HadDBError() As Boolean
            Get
                HadDBError = _HadDBError
            End Get
            Set(value As Boolean)
                _HadDBError = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property DBErrorMessage() As String
            Get
                DBErrorMessage = _DBErrorMessage
            End Get
            Set(value As String)
                _DBErrorMessage = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property HasFiles() As Boolean
            Get
                HasFiles = _HasFiles
            End Get
            Set(value As Boolean)
                _HasFiles = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property Attachment_DataSet() As DataSet
            Get
                ' The constructor builds this DataSet with one table, which both Add methods reach
                ' by the name Table1. It is Nothing if setup failed. If a different DataSet is
                ' assigned, rows can only be added when it has a table of that name.
                Attachment_DataSet = _Attachment_DataSet
            End Get
            Set(value As DataSet)
                _Attachment_DataSet = value
            End Set
        End Property
        '
        Public Sub New()

            ' Strings start empty rather than Nothing so that ToString's PadLeft and PadRight
            ' calls can run on a freshly built object. The DataSet is set up last.
            HadDBError = False
            DBErrorMessage = ""
            HasFiles = False
            District = ""
            Year = ""
            AppID = ""
            DocumentType = ""
            Key = ""
            FileType = ""
            ' Both dates start at ZERO_DATE, which ToString detects with isZeroDate so it can
            ' leave the date range columns blank.
            StartUploadDate = TELTANORDateTimePicker2.ZERO_DATE
            EndUploadDate = TELTANORDateTimePicker2.ZERO_DATE

            'Create DataSet for attachments
            SetupDataSetForAttachmentRecords()

        End Sub
        'This sets up the dataset for the Attachment Table
        Private Sub SetupDataSetForAttachmentRecords()
            ' Builds an unnamed table of thirteen string columns. When the DataSet below adds it,
            ' the DataSet gives it the default name Table1, and that is the name
            ' AddTraditionalAttachmentToDataset and AddAttachmentToDataset look up.
            Dim AttachmentTable As New DataTable
            Dim AttachmentColumn As DataColumn
            Try
                'Create DataSet for attachments
                _Attachment_DataSet = New DataSet

                ' Each column is made the same way: a fresh DataColumn, a name and a String type,
                ' then added to the table. The Add methods index rows by these names, so renaming
                ' a column here means changing it there too.
                AttachmentColumn = New DataColumn
                AttachmentColumn.ColumnName = "gDocType"
                ' Every column is typed as String, dates and counts included, so values go in
                ' exactly as sliced from the record text, with no conversion.
                AttachmentColumn.DataType = Type.GetType("System.String")
                AttachmentTable.Columns.Add(AttachmentColumn)

                AttachmentColumn = New DataColumn
                AttachmentColumn.ColumnName = "gDocID"
                AttachmentColumn.DataType = Type.GetType("System.String")
                AttachmentTable.Columns.Add(AttachmentColumn)

                AttachmentColumn = New DataColumn
                AttachmentColumn.ColumnName = "gDocDate"
                AttachmentColumn.DataType = Type.GetType("System.String")
                AttachmentTable.Columns.Add(AttachmentColumn)

                AttachmentColumn = New DataColumn
                AttachmentColumn.ColumnName = "gKey"
                AttachmentColumn.DataType = Type.GetType("System.String")
                AttachmentTable.Columns.Add(AttachmentColumn)

                AttachmentColumn = New DataColumn
                AttachmentColumn.ColumnName = "gDescription"
                AttachmentColumn.DataType = Type.GetType("System.String")
                AttachmentTable.Columns.Add(AttachmentColumn)

                AttachmentColumn = New DataColumn
                AttachmentColumn.ColumnName = "gFileType"
                AttachmentColumn.DataType = Type.GetType("System.String")
                AttachmentTable.Columns.Add(AttachmentColumn)

                AttachmentColumn = New DataColumn
                AttachmentColumn.ColumnName = "gUploadDate"
                AttachmentColumn.DataType = Type.GetType("System.String")
                AttachmentTable.Columns.Add(AttachmentColumn)

                AttachmentColumn = New DataColumn
                AttachmentColumn.ColumnName = "gTimesViewed"
                AttachmentColumn.DataType = Type.GetType("System.String")
                AttachmentTable.Columns.Add(AttachmentColumn)

                AttachmentColumn = New DataColumn
                AttachmentColumn.ColumnName = "gLastUser"
                AttachmentColumn.DataType = Type.GetType("System.String")
                AttachmentTable.Columns.Add(AttachmentColumn)

                AttachmentColumn = New DataColumn
                AttachmentColumn.ColumnName = "gLastUserDate"
                AttachmentColumn.DataType = Type.GetType("System.String")
                AttachmentTable.Columns.Add(AttachmentColumn)

                AttachmentColumn = New DataColumn
                AttachmentColumn.ColumnName = "gLastUserTime"
                AttachmentColumn.DataType = Type.GetType("System.String")
                AttachmentTable.Columns.Add(AttachmentColumn)

                AttachmentColumn = New DataColumn
                AttachmentColumn.ColumnName = "gDistrict"
                AttachmentColumn.DataType = Type.GetType("System.String")
                AttachmentTable.Columns.Add(AttachmentColumn)

                AttachmentColumn = New DataColumn
                AttachmentColumn.ColumnName = "gDeleted"
                AttachmentColumn.DataType = Type.GetType("System.String")
                AttachmentTable.Columns.Add(AttachmentColumn)

                ' Accepting changes on the still-empty table leaves nothing pending. Rows added
                ' later stay in the Added state.
                AttachmentTable.AcceptChanges()

                'Add table to the dataSet
                _Attachment_DataSet.Tables.Add(AttachmentTable)

            Catch
                'Unable to setup the dataset
                'so just set it back to nothing.
                _Attachment_DataSet = Nothing
            End Try
        End Sub
        ''' <summary>
        ''' Adds up to two rows for attachments recorded directly on AttachmentData: one for the
        ''' purchase order when POHasAttachment is set, then one for the requisition when
        ''' ReqHasAttachment is set. The doc types carry a leading asterisk and the ID is the
        ''' literal Traditional, which sets these rows apart from records parsed by
        ''' AddAttachmentToDataset. The key column holds the attachment path.
        ''' </summary>
        Public Sub AddTraditionalAttachmentToDataset(ByRef pData As AttachmentData)
            Try
                With pData
                    If .POHasAttachment Then
                        ' NewRow gives a row with the table's columns but does not add it to the
                        ' table. Columns not set here, such as gDocDate and gFileType, stay
                        ' DBNull.
                        Dim aRow As DataRow = _Attachment_DataSet.Tables("Table1").NewRow()
                        aRow("gDocType") = "*PO"
                        aRow("gDocID") = "Traditional"
                        aRow("gKey") = .POAttachmentPath
                        ' Only the first 60-character half of the comment is stored. The getter
                        ' returns either both halves or a one-element array, so index 0 is present
                        ' in both cases.
                        aRow("gDescription") = .POAttachmentComment(0)
                        _Attachment_DataSet.Tables("Table1").Rows.Add(aRow)
                    End If
                    If .ReqHasAttachment Then
                        Dim aRow As DataRow = _Attachment_DataSet.Tables("Table1").NewRow()
                        aRow("gDocType") = "*REQ"
                        aRow("gDocID") = "Traditional"
                        aRow("gKey") = .ReqAttachmentPath
                        aRow("gDescription") = .ReqAttachmentComment(0)
                        _Attachment_DataSet.Tables("Table1").Rows.Add(aRow)
                    End If
                End With

            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' Parses one fixed-width attachment record into a new row. A record with Y in column 166
        ''' is skipped unless the user's attachment security marks a super user. Ordinary users
        ''' therefore never get those rows, and super users get them with gDeleted set to Y. Any
        ''' exception, for example from a Nothing DataSet, is swallowed and no row is added.
        ''' </summary>
        Public Sub AddAttachmentToDataset(ByVal pData As String)
            Try
                'Deleted attachment?
                If UserSecurityManager.USERSEC_ATCHSU.SuperUser = False AndAlso Mid(pData, 166, 1).Trim = "Y" Then Exit Sub

                ' The row joins the table only at the final Rows.Add, so an exception partway
                ' through leaves the table unchanged.
                Dim aRow As DataRow = _Attachment_DataSet.Tables("Table1").NewRow()

                ' Columns 167 to 172 hold the document type. The three A: codes map to short
                ' names; for example, A:RQ becomes REQ. Any other value, blank included, is stored
                ' trimmed as it stands.
                Dim holdDocType As String = Mid(pData, 167, 6).Trim
                Select Case holdDocType
                    Case "A:RQ"
                        aRow("gDocType") = "REQ"
                    Case "A:PO"
                        aRow("gDocType") = "PO"
                    Case "A:PM"
                        aRow("gDocType") = "PM"
                    Case Else
                        aRow("gDocType") = Mid(pData, 167, 6).Trim
                End Select

                ' The remaining columns map by position: 1-9 document ID, 10-19 document date,
                ' 20-39 key, 40-99 description, 100-103 file type, 104-113 upload date, 114-117
                ' times viewed, 118-147 last user, 148-157 last user date, 158-162 last user time,
                ' 163-165 district and 166 the deleted flag. Mid returns an empty string when the
                ' start is past the end, so a short record gives blank trailing columns instead of
                ' an error.
                aRow("gDocID") = Mid(pData, 1, 9).Trim
                aRow("gDocDate") = Mid(pData, 10, 10).Trim
                aRow("gKey") = Mid(pData, 20, 20).Trim
                aRow("gDescription") = Mid(pData, 40, 60).Trim
                aRow("gFileType") = Mid(pData, 100, 4).Trim
                aRow("gUploadDate") = Mid(pData, 104, 10).Trim
                aRow("gTimesViewed") = Mid(pData, 114, 4).Trim
                aRow("gLastUser") = Mid(pData, 118, 30).Trim
                aRow("gLastUserDate") = Mid(pData, 148, 10).Trim
                aRow("gLastUserTime") = Mid(pData, 158, 5).Trim
                aRow("gDistrict") = Mid(pData, 163, 3).Trim
                ' For super users this keeps the Y that marks rows hidden from other users.
                aRow("gDeleted") = Mid(pData, 166, 1).Trim

                _Attachment_DataSet.Tables("Table1").Rows.Add(aRow)

            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' Encodes the lookup criteria by position: district zero-padded to three in columns 1-3,
        ''' year in 4-7, application ID in 8-13, document type in 14-19, key in 20-39 and file type
        ''' in 40-43. The start and end upload dates go in at columns 44 and 54 when they are not
        ''' the zero date. For example, district 7 becomes 007.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim holdData As String = ""
            Try
                ' Padding the empty string to 113 gives a template of spaces that the Mid
                ' statements overwrite in place. A Mid statement never lengthens the string or
                ' writes past its stated width, so a 25-character key keeps only its first 20
                ' characters.
                holdData = holdData.PadRight(113, " "c)
                Mid(holdData, 1, 3) = District.PadLeft(3, "0"c)
                ' Year is not padded. A value shorter than four characters overwrites only that
                ' many columns and leaves spaces after it.
                Mid(holdData, 4, 4) = Year
                Mid(holdData, 8, 6) = AppID.PadRight(6, " "c)
                Mid(holdData, 14, 6) = DocumentType.PadRight(6, " "c)
                Mid(holdData, 20, 20) = Key.PadRight(20, " "c)
                Mid(holdData, 40, 4) = FileType.PadRight(4, " "c)
                ' A zero date leaves its ten columns as spaces. Because the final Trim drops
                ' trailing blanks, the result is at most 43 characters long when both dates are
                ' zero.
                If isZeroDate(StartUploadDate) = False Then
                    Mid(holdData, 44, 10) = getMMDDYYYYDateFromDate(StartUploadDate)
                End If
                If isZeroDate(EndUploadDate) = False Then
                    Mid(holdData, 54, 10) = getMMDDYYYYDateFromDate(EndUploadDate)
                End If
            Catch ex As Exception
            End Try
            ' This result is trimmed, so its length varies with the trailing fields, unlike the
            ' fixed-length output of every other ToString in this file.
            ToString = holdData.Trim
        End Function
    End Class
    '===========================================================================================================================

    '===========================================================================================================================
    ' This class is used to receive information from the client
    '===========================================================================================================================
    <DataContract()>
    Public Class AttachmentData
        '
        Private _DistrictNumber As String
        ''' <summary>
        ''' Each side, requisition and purchase order, has a number, a has-attachment flag, a path
        ''' and a comment stored as two 60-character halves.
        ''' </summary>
        Private _FiscalYear As String
        Private _ReqNumber As String
        Private _ReqHasAttachment As Boolean
        Private _ReqAttachmentPath As String
        ''' <summary>
        ''' Declared with upper bound 1, so the array has two slots from construction. The
        ''' constructor fills both.
        ''' </summary>
        Private _ReqAttachmentComment(1) As String
        Private _PONumber As String
        Private _POHasAttachment As Boolean
        Private _POAttachmentPath As String
        Private _POAttachmentComment(1) As String
        '
        <DataMember()>
        Public Property DistrictNumber() As String
            Get
                DistrictNumber = _DistrictNumber
            End Get
            Set(value As String)
                _DistrictNumber = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property FiscalYear() As String
            Get
                FiscalYear = _FiscalYear
            End Get
            Set(value As String)
                _FiscalYear = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property ReqNumber() As String
            Get
                ReqNumber = _ReqNumber
            End Get
            Set(value As String)
                _ReqNumber = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property ReqHasAttachment() As Boolean
            Get
                ReqHasAttachment = _ReqHasAttachment
            End Get
            Set(value As Boolean)
                _ReqHasAttachment = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property ReqAttachmentPath() As String
            Get
                ReqAttachmentPath = _ReqAttachmentPath
            End Get
            Set(value As String)
                _ReqAttachmentPath = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property PONumber() As String
            Get
                PONumber = _PONumber
            End Get
            Set(value As String)
                _PONumber = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property POHasAttachment() As Boolean
            Get
                POHasAttachment = _POHasAttachment
            End Get
            Set(value As Boolean)
                _POHasAttachment = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property POAttachmentPath() As String
            Get
                POAttachmentPath = _POAttachmentPath
            End Get
            Set(value As String)
                _POAttachmentPath = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property ReqAttachmentComment() As String()
            Get
                ' Returns both halves only when the second is not blank; otherwise it returns a
                ' new one-element array holding the first half. In the two-element case the stored
                ' array itself is returned, so writing to it changes the object. Writing to the
                ' one-element copy does not.
                If _ReqAttachmentComment(1).Trim <> "" Then
                    ReqAttachmentComment = _ReqAttachmentComment
                Else
                    'return just one record
                    ReqAttachmentComment = New String() {_ReqAttachmentComment(0)}
                End If
            End Get
            Private Set(value As String())
                ' Used when the object is received, which skips the constructor: keeps two halves.
                _ReqAttachmentComment = New String() {"", ""}
                ' Array.Copy takes at most two elements. Extra entries are dropped, a single entry
                ' leaves the second half empty, and Nothing leaves both halves empty.
                If value IsNot Nothing Then Array.Copy(value, _ReqAttachmentComment, Math.Min(value.Length, 2))
            End Set
        End Property
        '
        <DataMember()>
        Public Property POAttachmentComment() As String()
            Get
                ' Same one-or-two element rule as ReqAttachmentComment.
                If _POAttachmentComment(1).Trim <> "" Then
                    POAttachmentComment = _POAttachmentComment
                Else
                    'return just one record
                    POAttachmentComment = New String() {_POAttachmentComment(0)}
                End If
            End Get
            Private Set(value As String())
                _POAttachmentComment = New String() {"", ""}
                ' Same rule as the requisition setter: at most two entries are kept, and any
                ' missing one stays empty.
                If value IsNot Nothing Then Array.Copy(value, _POAttachmentComment, Math.Min(value.Length, 2))
            End Set
        End Property
        '
        Public Sub New()
            DistrictNumber = ""
            FiscalYear = ""
            ReqNumber = ""
            ReqHasAttachment = False
            ReqAttachmentPath = ""
            ' Both comment slots start as empty strings so the getters' Trim on slot 1 has a value
            ' to work on.
            _ReqAttachmentComment(0) = ""
            _ReqAttachmentComment(1) = ""
            PONumber = ""
            POHasAttachment = False
            POAttachmentPath = ""
            _POAttachmentComment(0) = ""
            _POAttachmentComment(1) = ""
        End Sub
        ''' <summary>
        ''' Splits a comment into two trimmed halves of up to 60 characters. Padding to 120 first
        ''' means both Mid calls read full windows. For example, a 70-character comment gives its
        ''' first 60 characters, then the last 10. Anything past character 120 is dropped. There is
        ''' no Try here, so a Nothing comment throws from PadRight to the caller.
        ''' </summary>
        Public Sub SetReqAttachmentComment(ByVal comment As String)
            comment = comment.PadRight(120, " "c)
            _ReqAttachmentComment(0) = Mid(comment, 1, 60).Trim
            _ReqAttachmentComment(1) = Mid(comment, 61, 60).Trim
        End Sub
        ''' <summary>
        ''' Same split as SetReqAttachmentComment, applied to the purchase order comment.
        ''' </summary>
        Public Sub SetPOAttachmentComment(ByVal comment As String)
            comment = comment.PadRight(120, " "c)
            _POAttachmentComment(0) = Mid(comment, 1, 60).Trim
            _POAttachmentComment(1) = Mid(comment, 61, 60).Trim
        End Sub
    End Class
    '===========================================================================================================================

    '===========================================================================================================================
    ' This is used to retrieve existing file from the database note: The attachments.dll formats the information as well as 
    ' takes care of putting the information back together.
    '===========================================================================================================================
    <DataContract()>
    Public Class AttachmentsRetrieveFileData
        '
        Private _District As String
        ''' <summary>
        ''' ToString encodes the first six fields as the request. The Hold fields are filled from
        ''' the returned file's header and data records by AddHeaderInformation and AddFileString.
        ''' </summary>
        Private _Year As String
        Private _DocID As String
        Private _AppID As String
        Private _RecordType As String
        Private _RecordKey As String
        Private _HadDBError As Boolean
        Private _DBErrorMessage As String
        ''' <summary>
        ''' Starts True in the constructor, and no code in this class reads it.
        ''' </summary>
        Private _ShowProgress As Boolean
        Private _HoldFileSize As Integer
        Private _HoldFileDesc As String
        Private _HoldFileType As String
        Private _holdDocIDCode As String
        ''' <summary>
        ''' Expected number of data records. It is read from the header, and PercentComplete uses it
        ''' as the 100 percent mark.
        ''' </summary>
        Private _HoldEstimate As Integer
        ''' <summary>
        ''' Holds the data records in arrival order. It is Nothing until the first AddFileString
        ''' call, and FileAsString treats that as an empty file.
        ''' </summary>
        Private _HoldRecords() As String
        '
        '========================
        ' PROPERTIES
        '========================
        '
        <DataMember()>
        Public Property District() As String
            Get
                District = _District
            End Get
            Set(value As String)
                _District = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property Year() As String
            Get
                Year = _Year
            End Get
            Set(value As String)
                _Year = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property DocID() As String
            Get
                DocID = _DocID
            End Get
            Set(value As String)
                _DocID = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property AppID() As String
            Get
                AppID = _AppID
            End Get
            Set(value As String)
                _AppID = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property RecordType() As String
            Get
                RecordType = _RecordType
            End Get
            Set(value As String)
                _RecordType = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property RecordKey() As String
            Get
                RecordKey = _RecordKey
            End Get
            Set(value As String)
                _RecordKey = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property HadDBError() As Boolean
            Get
                HadDBError = _HadDBError
            End Get
            Set(value As Boolean)
                _HadDBError = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property DBErrorMessage() As String
            Get
                DBErrorMessage = _DBErrorMessage
            End Get
            Set(value As String)
                _DBErrorMessage = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property ShowProgress() As Boolean
            Get
                ShowProgress = _ShowProgress
            End Get
            Set(value As Boolean)
                _ShowProgress = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property HoldFileSize() As Integer
            Get
                HoldFileSize = _HoldFileSize
            End Get
            Set(value As Integer)
                _HoldFileSize = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property HoldFileDesc() As String
            Get
                HoldFileDesc = _HoldFileDesc
            End Get
            Set(value As String)
                _HoldFileDesc = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property HoldFileType() As String
            Get
                HoldFileType = _HoldFileType
            End Get
            Set(value As String)
                _HoldFileType = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property holdDocIDCode() As String
            Get
                holdDocIDCode = _holdDocIDCode
            End Get
            Set(value As String)
                _holdDocIDCode = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property HoldEstimate() As Integer
            Get
                HoldEstimate = _HoldEstimate
            End Get
            Set(value As Integer)
                _HoldEstimate = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property HoldRecords() As String()
            Get
                ' Returns the stored array itself, so changing its elements changes what
                ' FileAsString joins.
                HoldRecords = _HoldRecords
            End Get
            Set(value As String())
                _HoldRecords = value
            End Set
        End Property

        ''' <summary>
        ''' Builds the file name from the header's document ID code and file type. For example, code
        ''' 123456789 and type PDF give 123456789.PDF. Before a header is read, both parts are empty
        ''' and the result is a lone dot.
        ''' </summary>
        Public Function GetFileName() As String
            GetFileName = holdDocIDCode & "." & HoldFileType
        End Function
        '
        '=============================
        ' METHODS
        '=============================
        '
        Public Sub New()
            '
            HadDBError = False
            ' Fields used by ToString start empty so its padding calls do not fail. The record
            ' array starts as Nothing so the first AddFileString call creates it.
            DBErrorMessage = ""
            ShowProgress = True
            District = ""
            Year = ""
            AppID = ""
            DocID = ""
            RecordType = ""
            RecordKey = ""
            HoldFileType = ""
            holdDocIDCode = ""
            _HoldFileSize = 0
            _HoldFileDesc = ""
            _HoldEstimate = 0
            _HoldRecords = Nothing

        End Sub
        '
        Public Function FileAsString() As String
            ' Joins all data records in order with no separator, so the chunks must be added in
            ' file order. A Nothing array yields an empty string.
            If IsNothing(_HoldRecords) Then Return ""
            '
            ' use stringbuilder for performance
            Dim msg As New StringBuilder()
            For i = 0 To UBound(_HoldRecords)
                msg.Append(_HoldRecords(i))
            Next
            Return msg.ToString
        End Function

        ''' <summary>
        ''' The caller supplies the count of records received; nothing here counts them. Converting
        ''' both values to Double avoids integer division, which would give 0 for any count below
        ''' the estimate.
        ''' </summary>
        Public Function PercentComplete(pRecCount As Integer) As Integer
            ' CInt rounds to the nearest whole percent, so 1 of 3 gives 33. A count above
            ' HoldEstimate returns more than 100. A zero estimate (blank or not read yet) gives 0.
            If _HoldEstimate = 0 Then Return 0
            Return CInt((CDbl(pRecCount) / CDbl(_HoldEstimate)) * 100)
        End Function

        ''' <summary>
        ''' Appends one data record, growing the array by exactly one slot per call; the first call
        ''' creates a one-element array. Records are neither trimmed nor checked, so any padding in
        ''' a chunk stays part of FileAsString's output.
        ''' </summary>
        Public Sub AddFileString(ByVal pData As String)
            Try
                If IsNothing(_HoldRecords) Then
                    ReDim _HoldRecords(0)
                    _HoldRecords(0) = pData
                Else
                    ' The new last index is one past the current upper bound. ReDim Preserve
                    ' copies the existing records into the larger array before the new one is
                    ' stored.
                    Dim holdSub As Integer = UBound(_HoldRecords) + 1
                    ReDim Preserve _HoldRecords(holdSub)
                    _HoldRecords(holdSub) = pData
                End If
            Catch ex As Exception
                '
            End Try
        End Sub

        ''' <summary>
        ''' Reads the header record by position: 1-4 file type, 5-13 document ID code, 14-25 file
        ''' size, 26-85 description and 86-95 record estimate. Size and estimate are parsed in their
        ''' own Try blocks. A blank or non-numeric value leaves that field unchanged, which is 0 on
        ''' a new object, and does not stop the fields after it from being read.
        ''' </summary>
        Public Sub AddHeaderInformation(ByVal pData As String)
            Try
                'Get File Type
                HoldFileType = Mid(pData, 1, 4).Trim()
                ' PDFX is reported as PDF.
                If HoldFileType = "PDFX" Then HoldFileType = "PDF"
                ' Nine characters, the same width DocID occupies in the request record.
                holdDocIDCode = Mid(pData, 5, 9).Trim()
                'Get Size of File
                Try
                    _HoldFileSize = CInt(Mid(pData, 14, 12).Trim())
                Catch ex As Exception
                    'Keep it at 0
                End Try
                'Get Text
                _HoldFileDesc = Mid(pData, 26, 60).Trim()
                'Estimate for Percent Completed
                Try
                    ' The same applies to the estimate, and an estimate left at 0 makes
                    ' PercentComplete return 0.
                    _HoldEstimate = CInt(Mid(pData, 86, 10).Trim())
                Catch ex As Exception
                    'Keep it at 0
                End Try
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Encodes the retrieve request in a 98-character string: district zero-padded to three in
        ''' columns 1-3, year in 4-7, document ID in 8-16, application ID in 17-22, record type in
        ''' 23-28 and record key in 29-48. The rest is spaces. The result is not trimmed, so it is
        ''' 98 characters long whatever the values.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim holdData As String = ""
            Try
                holdData = holdData.PadRight(98, " "c)
                Mid(holdData, 1, 3) = District.PadLeft(3, "0"c)
                Mid(holdData, 4, 4) = Year
                Mid(holdData, 8, 9) = DocID.PadRight(9, " "c)
                Mid(holdData, 17, 6) = AppID.PadRight(6, " "c)
                Mid(holdData, 23, 6) = RecordType.PadRight(6, " "c)
                Mid(holdData, 29, 20) = RecordKey.PadRight(20, " "c)
            Catch ex As Exception
            End Try
            ToString = holdData
        End Function
    End Class
    '===========================================================================================================================

    '===========================================================================================================================
    ' This is used to Upload New Files Into the Database note: The attachments.dll formats the information as well as 
    ' takes care of putting the information back together.
    '===========================================================================================================================
    <DataContract()>
    Public Class AttachmentsUploadFileData
        '
        Private _District As String
        ''' <summary>
        ''' The header fields describe the file being stored, and FileData holds its full text for
        ''' RecordAsArray to cut into pieces. Mode, RecordCount and RecordValue choose and fill the
        ''' record that ToString produces.
        ''' </summary>
        Private _Year As String
        Private _AppID As String
        Private _DocumentType As String
        Private _Key As String
        Private _Description As String
        Private _FileType As String
        Private _CompressedFlag As String
        Private _FileData As String
        ''' <summary>
        ''' Chooses the record ToString builds. Header writes the H record with the descriptive
        ''' fields, Data writes the D record carrying RecordCount and RecordValue, and Finalize
        ''' writes a blank F record.
        ''' </summary>
        <DataContract()>
        Enum UpdateMode
            <EnumMember>
            Header
            <EnumMember>
            Data
            <EnumMember>
            Finalize
        End Enum
        ''' <summary>
        ''' Defaults to Header, the enum's first value, because the constructor does not set it.
        ''' </summary>
        Private _Mode As UpdateMode
        Private _RecordCount As Integer
        Private _RecordValue As String
        Private _FileNumber As String
        Private _HadDBError As Boolean
        Private _DBErrorMessage As String
        '
        <DataMember()>
        Public Property District() As String
            Get
                District = _District
            End Get
            Set(value As String)
                _District = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property Year() As String
            Get
                Year = _Year
            End Get
            Set(value As String)
                _Year = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property AppID() As String
            Get
                AppID = _AppID
            End Get
            Set(value As String)
                _AppID = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property DocumentType() As String
            Get
                DocumentType = _DocumentType
            End Get
            Set(value As String)
                _DocumentType = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property Key() As String
            Get
                Key = _Key
            End Get
            Set(value As String)
                _Key = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property Description() As String
            Get
                Description = _Description
            End Get
            Set(value As String)
                _Description = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property FileType() As String
            Get
                FileType = _FileType
            End Get
            Set(value As String)
                _FileType = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property CompressedFlag() As String
            Get
                CompressedFlag = _CompressedFlag
            End Get
            Set(value As String)
                _CompressedFlag = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property FileData() As String
            Get
                FileData = _FileData
            End Get
            Set(value As String)
                _FileData = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property Mode() As UpdateMode
            Get
                Mode = _Mode
            End Get
            Set(value As UpdateMode)
                _Mode = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property RecordCount() As Integer
            Get
                RecordCount = _RecordCount
            End Get
            Set(value As Integer)
                _RecordCount = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property RecordValue() As String
            Get
                RecordValue = _RecordValue
            End Get
            Set(value As String)
                _RecordValue = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property FileNumber() As String
            Get
                FileNumber = _FileNumber
            End Get
            Set(value As String)
                _FileNumber = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property HadDBError() As Boolean
            Get
                HadDBError = _HadDBError
            End Get
            Set(value As Boolean)
                _HadDBError = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property DBErrorMessage() As String
            Get
                DBErrorMessage = _DBErrorMessage
            End Get
            Set(value As String)
                _DBErrorMessage = value
            End Set
        End Property
        '
        Public Sub New()
            FileNumber = ""
            HadDBError = False
            DBErrorMessage = ""
            District = ""
            Year = ""
            AppID = ""
            DocumentType = ""
            Key = ""
            Description = ""
            FileType = ""
            ' CompressedFlag starts as Y and is written to column 105 of the header record. It is
            ' the only string field given a non-empty default; RecordValue is left as Nothing.
            CompressedFlag = "Y"
            FileData = ""
        End Sub

        ''' <summary>
        ''' Cuts FileData into consecutive 128-character pieces, with a shorter last piece holding
        ''' what remains. For example, 300 characters give pieces of 128, 128 and 44, and exactly
        ''' 256 give two full pieces. Empty or Nothing FileData skips the loop and returns Nothing,
        ''' not an empty array, so callers must check the result before using it.
        ''' </summary>
        Public Function RecordAsArray() As String()
            Dim hArray() As String = Nothing
            Dim position As Integer = 1
            Dim hSub As Integer = -1
            Dim l As Integer = Len(FileData)
            Do While position <= l
                hSub += 1
                ReDim Preserve hArray(hSub)
                ' Takes a full piece here only when more than 128 characters remain. Otherwise the
                ' else branch takes the rest, which can itself be exactly 128, and moves position
                ' past the end so the loop stops.
                If position + 128 <= l Then
                    hArray(hSub) = Mid(FileData, position, 128)
                    position += 128
                Else
                    hArray(hSub) = Mid(FileData, position, l - position + 1)
                    position = l + 1
                End If
            Loop
            RecordAsArray = hArray
        End Function

        ''' <summary>
        ''' Builds one of three fixed-length records based on Mode, each with a type letter in
        ''' column 1 and unused columns left as spaces. The If blocks test different values, so
        ''' exactly one runs for a defined Mode. A value outside the enum returns an empty string.
        ''' </summary>
        Public Overrides Function ToString() As String

            Dim holdData As String = ""

            If Mode = UpdateMode.Header Then
                Try
                    ' The header record is 201 characters: district zero-padded to three in 2-4,
                    ' year in 5-8, application ID in 9-14, document type in 15-20, key in 21-40,
                    ' description in 41-100, file type in 101-104 and the compressed flag at 105.
                    ' Columns 106-201 stay blank.
                    holdData = holdData.PadRight(201, " "c)
                    Mid(holdData, 1, 1) = "H"
                    Mid(holdData, 2, 3) = District.PadLeft(3, "0"c)
                    Mid(holdData, 5, 4) = Year
                    Mid(holdData, 9, 6) = AppID.PadRight(6, " "c)
                    Mid(holdData, 15, 6) = DocumentType.PadRight(6, " "c)
                    Mid(holdData, 21, 20) = Key.PadRight(20, " "c)
                    Mid(holdData, 41, 60) = Description.PadRight(60, " "c)
                    Mid(holdData, 101, 4) = FileType.PadRight(4, " "c)
                    Mid(holdData, 105, 1) = CompressedFlag.PadRight(1, " "c)
                Catch ex As Exception
                End Try
            End If
            '
            If Mode = UpdateMode.Data Then
                Try
                    ' The data record is 7168 characters: RecordCount as two digits in 2-3 and
                    ' RecordValue in 202-6801. Columns 4-201 and 6802-7168 stay as spaces. Counts
                    ' 0 to 99 fit the two columns; for example, 7 is written 07.
                    holdData = holdData.PadRight(7168, " "c)
                    Mid(holdData, 1, 1) = "D"
                    Mid(holdData, 2, 2) = RecordCount.ToString.PadLeft(2, "0"c)
                    ' RecordValue is Nothing unless it has been set. In that case PadRight throws,
                    ' the Catch swallows it, and the record keeps only its D and count.
                    Mid(holdData, 202, 6600) = RecordValue.PadRight(6600, " "c)
                Catch ex As Exception
                End Try
            End If
            '
            If Mode = UpdateMode.Finalize Then
                Try
                    ' The finalize record is the letter F followed by 200 spaces.
                    holdData = holdData.PadRight(201, " "c)
                    Mid(holdData, 1, 1) = "F"
                Catch ex As Exception
                End Try
            End If

            ToString = holdData

        End Function

    End Class
    '===========================================================================================================================

    '===========================================================================================================================
    ' This class is used to receive information from the client
    '===========================================================================================================================
    <DataContract()>
    Public Class AttachmentsDeleteFileData
        ''' <summary>
        ''' DocID names the attachment. ToString turns the two flags into single Y columns.
        ''' </summary>
        Private _DocID As String
        Private _PermanentlyDelete As Boolean
        Private _UnDelete As Boolean
        Private _HadDBError As Boolean
        Private _DBErrorMessage As String
        '
        <DataMember()>
        Public Property DocID() As String
            Get
                DocID = _DocID
            End Get
            Set(value As String)
                _DocID = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property PermanentlyDelete() As Boolean
            Get
                PermanentlyDelete = _PermanentlyDelete
            End Get
            Set(value As Boolean)
                _PermanentlyDelete = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property UnDelete() As Boolean
            Get
                UnDelete = _UnDelete
            End Get
            Set(value As Boolean)
                _UnDelete = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property HadDBError() As Boolean
            Get
                HadDBError = _HadDBError
            End Get
            Set(value As Boolean)
                _HadDBError = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property DBErrorMessage() As String
            Get
                DBErrorMessage = _DBErrorMessage
            End Get
            Set(value As String)
                _DBErrorMessage = value
            End Set
        End Property
        '
        Public Sub New()
            HadDBError = False
            DBErrorMessage = ""
            DocID = ""
            PermanentlyDelete = False
            UnDelete = False
        End Sub
        '
        Public Overrides Function ToString() As String
            ' Encodes a 30-character request: document ID in 1-9, Y at 10 for permanent delete and
            ' Y at 11 for undelete. Each flag column stays a space when its flag is False. The
            ' flags are written independently, so both can be Y at once. Columns 12-30 stay blank.
            Dim holdData As String = ""
            Try
                holdData = holdData.PadRight(30, " "c)
                ' The document ID is padded on the right with spaces here, whereas
                ' AttachmentsUpdateURLData fills it with zeros on the left.
                Mid(holdData, 1, 9) = DocID.PadRight(9, " "c)
                If PermanentlyDelete = True Then
                    Mid(holdData, 10, 1) = "Y"
                End If
                If UnDelete = True Then
                    Mid(holdData, 11, 1) = "Y"
                End If
            Catch ex As Exception
            End Try
            ToString = holdData
        End Function
    End Class

    '===========================================================================================================================
    ' This class is used to receive information from the client
    '===========================================================================================================================
    <DataContract()>
    Public Class AttachmentsUpdateURLData
        ''' <summary>
        ''' Carries a document ID, a description of up to 60 characters and a path of up to 1000
        ''' characters for the URL update record.
        ''' </summary>
        Private _DocID As String
        Private _Desc As String
        Private _Path As String
        Private _HadDBError As Boolean
        Private _DBErrorMessage As String
        '
        <DataMember()>
        Public Property DocID() As String
            Get
                DocID = _DocID
            End Get
            Set(value As String)
                _DocID = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property Desc() As String
            Get
                Desc = _Desc
            End Get
            Set(value As String)
                _Desc = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property Path() As String
            Get
                Path = _Path
            End Get
            Set(value As String)
                _Path = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property HadDBError() As Boolean
            Get
                HadDBError = _HadDBError
            End Get
            Set(value As Boolean)
                _HadDBError = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property DBErrorMessage() As String
            Get
                DBErrorMessage = _DBErrorMessage
            End Get
            Set(value As String)
                _DBErrorMessage = value
            End Set
        End Property
        '
        Public Sub New()
            HadDBError = False
            DBErrorMessage = ""
            DocID = ""
            Desc = ""
            Path = ""
        End Sub

        ''' <summary>
        ''' Encodes a 1113-character record: document ID zero-filled on the left to nine digits in
        ''' 1-9, description in 10-69 and path in 70-1069. Columns 1070-1113 stay blank. For
        ''' example, ID 42 becomes 000000042, and a path longer than 1000 characters is cut at 1000.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim holdData As String = ""
            Try
                holdData = holdData.PadRight(1113, " "c)
                Mid(holdData, 1, 9) = DocID.PadLeft(9, "0"c)
                Mid(holdData, 10, 60) = Desc.PadRight(60, " "c)
                Mid(holdData, 70, 1000) = Path.PadRight(1000, " "c)
            Catch ex As Exception
            End Try
            ToString = holdData
        End Function

    End Class

    '===========================================================================================================================
    ' This class is used to receive information from the client
    '===========================================================================================================================
    <DataContract()>
    Public Class AttachmentsUpdateDescData
        ''' <summary>
        ''' Holds only a document ID and the new description. The error fields start as False and
        ''' empty.
        ''' </summary>
        Private _DocID As String
        Private _Description As String
        Private _HadDBError As Boolean
        Private _DBErrorMessage As String
        '
        <DataMember()>
        Public Property DocID() As String
            Get
                DocID = _DocID
            End Get
            Set(value As String)
                _DocID = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property Description() As String
            Get
                Description = _Description
            End Get
            Set(value As String)
                _Description = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property HadDBError() As Boolean
            Get
                HadDBError = _HadDBError
            End Get
            Set(value As Boolean)
                _HadDBError = value
            End Set
        End Property
        '
        <DataMember()>
        Public Property DBErrorMessage() As String
            Get
                DBErrorMessage = _DBErrorMessage
            End Get
            Set(value As String)
                _DBErrorMessage = value
            End Set
        End Property

        ''' <summary>
        ''' Both strings start empty so the Mid statements in ToString have values to write.
        ''' </summary>
        Public Sub New()
            HadDBError = False
            DBErrorMessage = ""
            DocID = ""
            Description = ""
        End Sub

        ''' <summary>
        ''' Builds an 89-character record with the document ID in 1-9 and the description in 10-69;
        ''' columns 70-89 stay blank. No padding is applied, so a short value overwrites only its
        ''' own length and leaves spaces after it. Longer values are cut at the column width. There
        ''' is no Try here, so any exception reaches the caller.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim holdData As String
            holdData = Space(89)
            Mid(holdData, 1, 9) = DocID
            Mid(holdData, 10, 60) = Description
            ToString = holdData
        End Function
    End Class

End Class
