' Gathers shared helpers for the application. It looks up district names from the masterfile cache
' and forwards attachment, masterfile, socket and client-list requests to AttachService. It also
' provides two file loggers, date and fixed-width string helpers, and enum-to-code mappings for
' attachment folders. Most wrappers catch every exception and return an empty string, Nothing or a
' default object, so callers see a failure only as an empty result. The two AddToLog overloads
' keep separate static state. One writes timestamped lines under APPDATA while a LOGGINGON.txt
' marker exists. The other picks a level once from marker files in a fixed folder and keeps one
' file number for the whole process.
Imports System.ServiceModel
Imports System.Threading
Imports LorroZo.TELTANORNetBase
Imports LorroZo.Databases
Imports LorroZo.GUI.Controls
Imports LorroZo.WCFServices
Imports System.IO

Public Module modGlobal

    ''' <summary>
    ''' Starts as fixed text and a blank GLDSYS district record; nothing in this module assigns
    ''' either of them afterwards.
    ''' </summary>
    Friend CurrentDistRecordName As String = "Test Dist"
    Friend CurrentDistRecord As Databases.GLDSYS.DISTRICT = New Databases.GLDSYS.DISTRICT


    ''' <summary>
    ''' Looks the district code up in the PERPAY cache and returns its Name. An empty string comes
    ''' back both when no record is found and when the lookup throws, so callers cannot tell the two
    ''' apart.
    ''' </summary>
    Function CurrentPerpayDistRecordName(ByVal Dist As String) As String
        Try
            Dim theDistrict As Databases.PERPAY.DISTRICT = MasterfileDataCache.PERPAY_DISTRICT_CACHE.GetARecordAsDLL(Dist)
            If Not IsNothing(theDistrict) Then
                Return theDistrict.Name
            Else
                Return ""
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' The GLDSYS cache is keyed by year first and district second, which is the reverse of this
    ''' function's parameter order. A missing record or an exception gives an empty string.
    ''' </summary>
    Function CurrentGLDSYSDistRecordName(ByVal Dist As String, ByVal Year As String) As String
        Try
            Dim theDistrict As Databases.GLDSYS.DISTRICT = MasterfileDataCache.GLDSYS_DISTRICT_CACHE.GetARecordAsDLL(Year, Dist)
            If Not IsNothing(theDistrict) Then
                Return theDistrict.Name
            Else
                Return ""
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function
    '* testing parts

    Private frmTest As frmSocketTest = Nothing


    ''' <summary>
    ''' Uses a fixed host name, the AccountsPayable requisition type and fixed key values. The
    ''' sender argument is not used, and any exception is swallowed.
    ''' </summary>
    Public Sub TestLaunchAttachments(ByVal sender As Object)
        Try
            AttachService.GetAttachmentINT("ServiceHost", IAttachService.AttachmentAppID.AccountsPayable, IAttachService.AttachmentDocType.APY_Requisition, "000001", "39", "08")
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Same fixed request as TestLaunchAttachments, plus the caller's index to pick which
    ''' attachment to display.
    ''' </summary>
    Public Sub TestDisplayAttachment(ByVal sender As Object, ByVal index As Integer)
        Try
            AttachService.DisplayAttachmentINT("ServiceHost", IAttachService.AttachmentAppID.AccountsPayable, IAttachService.AttachmentDocType.APY_Requisition, "000001", "39", "08", index)
        Catch ex As Exception
        End Try
    End Sub

    Public Function TestGetAttachmentsList(ByVal sender As Object) As AttachmentObjects.AttachmentLookupData
        ' Created up front so that, if the service call throws, this empty object is returned in
        ' place of Nothing.
        Dim theListData As New AttachmentObjects.AttachmentLookupData
        Try
            theListData = AttachService.GetAttachmentsListINT("ServiceHost", IAttachService.AttachmentAppID.AccountsPayable, IAttachService.AttachmentDocType.APY_Requisition, "000001", "39", "08")
        Catch ex As Exception
        End Try
        Return theListData
    End Function

    ''' <summary>
    ''' Unlike the other test wrappers, this one passes sender through to the service.
    ''' </summary>
    Public Sub DisconnectMF01Socket(ByVal sender As Object)
        Try
            AttachService.DisconnectMF01SocketINT(sender)
        Catch ex As Exception
        End Try
    End Sub

    Public Sub LaunchMasterfiles(ByVal sender As Object)
        Try
            AttachService.GetMasterfilesINT("ServiceHost")
        Catch ex As Exception
        End Try
    End Sub

    Public Sub LaunchSocketTestForm()
        Try

            ' Looks the form up by name among the open forms, so repeated calls reuse one window
            ' rather than opening another.
            frmTest = TryCast(Application.OpenForms("frmSocketTest"), frmSocketTest)
            If frmTest Is Nothing Then
                frmTest = New frmSocketTest
                frmTest.Show()
            End If
            ' Runs for both a reused and a new form, bringing it to the front.
            frmTest.Activate()
        Catch ex As Exception

        End Try
    End Sub

    '* logging parts
    Private Function GetLogPath() As String
        ' The result ends in a backslash so file names can be appended directly. If the read
        ' fails, an empty string comes back.
        Dim myFolder As String = String.Empty
        Try
            myFolder = Environment.GetEnvironmentVariable("APPDATA") & "\teltanor\log\"
        Catch ex As Exception
        End Try
        Return myFolder
    End Function

    '* logging parts
    Private _logFileLock As New Object
    ''' <summary>
    ''' The marker check runs on every call before the lock, so creating or deleting LOGGINGON.txt
    ''' turns this logging on or off without a restart. strText is ByRef, and the caller's variable
    ''' is replaced with the fully prefixed line.
    ''' </summary>
    Friend Sub AddToLog(ByRef strText As String)
        Dim lockTaken As Boolean = False
        If Not File.Exists(Environment.GetEnvironmentVariable("APPDATA") & "\teltanor\log\LOGGINGON.txt") Then Return
        Try
            ' Passing lockTaken lets the Finally block release the lock only if it was really
            ' acquired. The lock serializes the one-time name setup, the sequence counter and the
            ' file writes across threads.
            Monitor.Enter(_logFileLock, lockTaken)
            ' This is Static, so the first logged call fixes the name as
            ' fenlerex_yyyyMMdd_HHmmss.log. Every later line of this process goes to that one
            ' file.
            Static logFileName As String = ""
            ' Shared by every call of this overload and incremented under the lock, so the first
            ' line logged gets 00000001.
            Static SeqNum As Integer
            If logFileName.Length < 1 Then
                ' Month and day are zero-padded, so month 3 becomes "03" and the stamp is always
                ' eight digits.
                Dim dateStamp As String = Date.Today.Year & Format(Date.Today.Month, "00") & Format(Date.Today.Day, "00")
                Dim timeStamp As String = Format(Date.Now.Hour, "00") & Format(Date.Now.Minute, "00") & Format(Date.Now.Second, "00")
                logFileName = "fenlerex_" & dateStamp & "_" & timeStamp & ".log"
            End If

            Dim logPath As String = GetLogPath()
            If Not Directory.Exists(logPath) Then
                Directory.CreateDirectory(logPath)
            End If
            Dim logFilePath As String = logPath & logFileName
            SeqNum += 1
            ' A call with sequence 42 yields yyMMdd-HHmmss.fff<L>00000042<M> followed by the
            ' original text.
            strText = Format(Now, "yyMMdd") & "-" & Format(Now, "HHmmss.fff") & "<L>" & SeqNum.ToString("D8") & "<M>" & strText
            ' Either branch writes one line and closes the writer at the end of the Using block,
            ' so the file is not held open between calls.
            If Not File.Exists(logFilePath) Then
                Using sw As StreamWriter = File.CreateText(logFilePath)
                    sw.WriteLine(strText)
                End Using
            Else
                Using sw As StreamWriter = File.AppendText(logFilePath)
                    sw.WriteLine(strText)
                End Using
            End If
        Catch ex As Exception
        Finally
            If lockTaken Then Monitor.Exit(_logFileLock)
        End Try
    End Sub
    '* logging parts
    Public Sub LogCorrespondence(ByVal sender As Object, ByVal info As String)
        ' Forwards the text to AttachService's thread-safe correspondence log together with the
        ' sender.
        AttachService.ThreadSafeLogCorrespondence(sender, info)
    End Sub

    Public Function GetConnectedClients() As String()
        Return AttachService.GetActiveClients()
    End Function

    Public Function GetConnectedClientNames() As String()
        Return AttachService.GetActiveClientNames()
    End Function

    Public Sub ClearConnectedClientList()
        AttachService.ThreadSafeClearClientList()
    End Sub

    ''' <summary>
    ''' Three sentinel values count as a zero date: 12/31/1899, Date.MinValue and the date picker's
    ''' ZERO_DATE.
    ''' </summary>
    Function isZeroDate(ByVal myDate As Date) As Boolean
        isZeroDate = False

        If myDate = #12/31/1899# Or myDate = Date.MinValue Or myDate = TELTANORDateTimePicker2.ZERO_DATE Then
            isZeroDate = True
        Else
            isZeroDate = False
        End If
    End Function

    ''' <summary>
    ''' Text that is not a date, or that fails conversion, counts as zero, so "" or "abc" returns
    ''' True. Parsed dates are then checked against the same sentinels as the Date overload.
    ''' </summary>
    Function isZeroDate(ByVal myString As String) As Boolean
        Dim myDate As Date
        Try
            If IsDate(myString) Then
                myDate = CDate(myString)
            Else
                Return True
            End If
        Catch ex As Exception
            Return True
        End Try
        Return isZeroDate(myDate)
    End Function


    Friend Function getFullYear(ByVal value As String) As String
        Try

            ' Any exception from the core routine becomes Nothing rather than propagating.
            Return TELTANORNetBase.CoreRoutines.getFullYear(value)

        Catch ex As Exception

            Return Nothing

        End Try
    End Function

    ''' <summary>
    ''' Only an exact match on 12/31/1899 becomes ten spaces. That is the same width as MM/dd/yyyy,
    ''' so fixed-width output keeps its column layout.
    ''' </summary>
    Friend Function getMMDDYYYYDateFromDate(ByVal theDate As Date) As String

        'checks to see if a date field is empty as exported from DMS
        If theDate.CompareTo(CDate("12/31/1899")) = 0 Then
            Return Space(10)
        Else
            Return theDate.ToString("MM/dd/yyyy")

        End If

    End Function

    Friend Function GetFourDigitYear(ByVal Year As String) As String
        ' Only the first character decides the century. For example, "39" has first digit 3, below
        ' 5, and gives "2039", while "87" gives "1987". Input whose first character is not a digit
        ' has Val 0 and so gets "20".
        If Val(Mid$(Year, 1, 1)) < 5 Then
            Return "20" & Year
        Else
            Return "19" & Year
        End If
    End Function

    ''' <summary>
    ''' Cuts each buffer into RecordLen-sized pieces and joins the kept records from all buffers
    ''' into one array. RCDs stays Nothing when no record is kept, so callers can receive Nothing
    ''' instead of an empty array. RecordLen must be positive.
    ''' </summary>
    Public Function SplitRecords(ByVal RecordBuffers() As String, ByVal RecordLen As Integer) As String()

        Dim NumberOfRCDs As Integer = 0
        Dim RCDs() As String = Nothing
        Dim x As Integer, y As Integer, StartPosition As Integer
        For y = LBound(RecordBuffers) To UBound(RecordBuffers)
            StartPosition = 1
            ' CInt rounds half to even. With RecordLen 100, a 250-character buffer yields 2
            ' records, and a 350-character one yields 4, the last holding the 50 leftover
            ' characters.
            For x = 0 To CInt(RecordBuffers(y).Length / RecordLen) - 1

                ' A record whose first character is a space is not copied, and the next record
                ' is read after it.
                If RecordBuffers(y).Substring(StartPosition - 1, 1) = Space(1) Then
                Else
                    NumberOfRCDs += 1
                    ReDim Preserve RCDs(NumberOfRCDs - 1)
                    Debug.WriteLine(Mid$(RecordBuffers(y), StartPosition, RecordLen))
                    RCDs(NumberOfRCDs - 1) = Mid$(RecordBuffers(y), StartPosition, RecordLen)
                End If
                ' Advances even for skipped records, keeping every later record aligned on its
                ' fixed boundary.
                StartPosition = StartPosition + RecordLen
            Next
        Next y
        Return RCDs
    End Function

    ''' <summary>
    ''' Splits into consecutive chunks of theSize, where only the last chunk may be shorter. For
    ''' example, "ABCDEFG" with size 3 gives ceiling(7/3)=3 parts: "ABC", "DEF" and "G".
    ''' </summary>
    Friend Function SplitStringIntoFixedSizeStringArray(ByVal theString As String, ByVal theSize As Integer) As String()
        Dim partsArray() As String
        If theString Is Nothing Then
            Return Nothing
        End If

        ' A size of zero, or one at least as long as the string, returns the whole string as a
        ' single element; an empty string therefore gives {""}.
        If theSize = 0 Then
            Return {theString}
        End If
        If theSize >= theString.Length Then
            Return {theString}
        End If
        Dim numberOfParts As Integer = CInt(Math.Ceiling(theString.Length / theSize))
        Dim totalLength As Integer = theString.Length
        ReDim partsArray(numberOfParts - 1)
        Dim StartPosition As Integer = 0
        For x As Integer = 0 To numberOfParts - 1
            ' Takes a full chunk while enough characters remain; otherwise takes the remainder.
            If totalLength - StartPosition >= theSize Then
                partsArray(x) = theString.Substring(StartPosition, theSize)
            Else
                partsArray(x) = theString.Substring(StartPosition)
            End If
            StartPosition = StartPosition + theSize
        Next
        Return partsArray
    End Function

    Public Sub SetFormDisplayStatus(ByVal theForm As Form, ByVal theMessage As String)
        TELTANORStatusStripManager.setStatusMessage(theForm, theMessage)
    End Sub

    '===============================================================

    Friend glngLogFile As Integer

    ''' <summary>
    ''' Zero means the logging level has not been probed yet, and 9 means logging is off. Other
    ''' values are the chosen level: messages at or below it are written.
    ''' </summary>
    Friend glngloggingLevel As Integer
    ''' <summary>
    ''' Both the level marker files and the second AddToLog's log files live in this folder.
    ''' </summary>
    Private Const teltanorPath As String = "C:\TELTANOR\QSSCONTROLCENTER\"

    Friend __globalSecurityFlag As String

    '* used to differentiate between Syncfusion and Fastreader PDF parsers
    Friend __UseQSSPDFReader As Boolean

'===============================================================

    Friend Sub AddToLog(ByRef lngMessLogLevel As Integer, ByRef strText As String)

        ' These statics belong to this overload only and persist for the whole process,
        ' independent of the APPDATA logger above.
        Static logFileName As String = ""

        Static intSequence As Integer

        Static lngLogTime As Integer

        Static strOutput As String

        Try


            '=============================================================
            'COMPLETELY ABORT if we have determined logging is turned OFF
            '=============================================================
            If glngloggingLevel = 9 Then Exit Sub

            '=============================================================
            'Check to see if this is first log event
            'if so, determine what types of logging are enabled
            '=============================================================

            If glngloggingLevel = 0 Then
                glngloggingLevel = 9  'This will prevent future iterations of this code.
                ' Each probe looks for a marker file named after the assembly and a level. A level
                ' 1 marker ends the probe at once and goes on to open the log file. Later probes
                ' overwrite earlier ones, so the highest of 2, 4, 6 and 8 present wins. With no
                ' marker the level stays 9.
                If Len(RTrim$(Dir$(teltanorPath & UCase$("DEBUG" & My.Application.Info.AssemblyName & "1.LVL"), FileAttribute.Normal))) > 0 Then
                    glngloggingLevel = 1
                    GoTo OpenLogFile
                End If

                If Len((RTrim$(Dir$(teltanorPath & UCase$("DEBUG" & My.Application.Info.AssemblyName & "2.LVL"), FileAttribute.Normal)))) > 0 Then
                    glngloggingLevel = 2
                End If

                If Len((RTrim$(Dir$(teltanorPath & UCase$("DEBUG" & My.Application.Info.AssemblyName & "4.LVL"), FileAttribute.Normal)))) > 0 Then
                    glngloggingLevel = 4
                End If

                If Len((RTrim$(Dir$(teltanorPath & UCase$("DEBUG" & My.Application.Info.AssemblyName & "6.LVL"), FileAttribute.Normal)))) > 0 Then
                    glngloggingLevel = 6
                End If

                If Len((RTrim$(Dir$(teltanorPath & UCase$("DEBUG" & My.Application.Info.AssemblyName & "8.LVL"), FileAttribute.Normal)))) > 0 Then
                    glngloggingLevel = 8
                End If

                '=============================================================
                'COMPLETELY ABORT if we have determined logging is turned OFF
                '=============================================================
                If glngloggingLevel = 9 Then Exit Sub

OpenLogFile:
                '=============================================================
                'Form log file name if we had not done so previously
                '=============================================================
                If logFileName.Length < 1 Then
                    ' The name combines the folder, the assembly name, "LOG", yyMMdd and the
                    ' milliseconds since midnight from Timer. For example, Timer 3600.5 gives
                    ' "3600500". Str adds a leading space, which Trim removes.
                    logFileName = teltanorPath & My.Application.Info.AssemblyName & "LOG" & Format$(Now, "yyMMdd") & Trim(Str(CInt(DateAndTime.Timer * 1000))) & ".txt"
                End If
                'should generate a unique log for every run of the program

                'The log file is never closed here; windows closes any files
                'the program has open when the program terminates
                glngLogFile = FreeFile()

                '=============================================================
                'Check to see if we are able to achieve a free file number
                '=============================================================
                If Err.Number <> 0 Then
                    Err.Clear()
                End If

                ' Opens in shared append mode with a 300-character record length, matching the
                ' fixed width of each written line.
                FileOpen(glngLogFile, logFileName, OpenMode.Append, OpenAccess.Write, OpenShare.Shared, 300)

                'Check to see if we are able to open the text file

                If Err.Number <> 0 Then
                    'This means we have a system level error (can't open files)
                    If logFileName.Length < 1 Then
                        logFileName = teltanorPath & My.Application.Info.AssemblyName & "LOG" & Format$(Now, "yyMMdd") & Trim(Str(CInt(DateAndTime.Timer * 1000))) & ".txt"
                    End If
                    glngLogFile = FreeFile()

                    If Err.Number <> 0 Then

                        'Check to see if we are able to achieve a free file number
                        Err.Clear()
                    End If

                    FileOpen(glngLogFile, logFileName, OpenMode.Append, OpenAccess.Write, OpenShare.Shared, 300)
                End If
            End If

            '=============================================================
            'Not doing any logging for this level...so we can bug out now
            '  (this will save processing time)
            '=============================================================
            If lngMessLogLevel > glngloggingLevel Then Exit Sub

            strOutput = Space(300)

            intSequence = intSequence + 1

            ' Milliseconds since midnight, shown in the line as seconds with four decimals.
            lngLogTime = CInt(DateAndTime.Timer * 1000)

            strOutput = Space(300)

            ' Sequence 7 becomes "0007". A time of 3600.5 seconds formats as "3600.5000", nine
            ' characters that Right$ keeps whole. From 10000 seconds on the text is ten
            ' characters, so Right$ drops the leading digit. The trailing 300 spaces followed by
            ' Left$ make every line exactly 300 characters, and longer text is cut off.
            strOutput = Left$(intSequence.ToString.PadLeft(4, "0"c) & " " & Today & " " & TimeOfDay & " " & _
                            Right$(Format$(lngLogTime / 1000, "0000.0000"), 9) & "    " & strText & Space(300), 300)

            ' The file-number WriteLine of the Write family writes the string enclosed in double
            ' quotes.
            WriteLine(glngLogFile, strOutput)

        Catch ex As Exception
        End Try

    End Sub

#Region " Attachments folders for TELTANOR Control Center "

    ''' <summary>
    ''' Converts the document type enum to string.
    ''' </summary>
    ''' <param name="docType">The document type enum.</param>
    Public Function GetDocTypeString(ByVal docType As IAttachService.AttachmentDocType) As String
        ' The "Unspecified" start value is always replaced, because Case Else assigns an empty
        ' string. GetAllForAppID and any unlisted type therefore both give "", and callers cannot
        ' tell them apart.
        Dim myDocString As String = "Unspecified"
        Select Case docType
            '* APY module
            Case IAttachService.AttachmentDocType.APY_CreditMemos
                myDocString = "CM"
            Case IAttachService.AttachmentDocType.APY_Liabilities
                myDocString = "LB"
            Case IAttachService.AttachmentDocType.APY_PayablesPayments
                myDocString = "CL"
            Case IAttachService.AttachmentDocType.APY_Payment
                myDocString = "PM"
            Case IAttachService.AttachmentDocType.APY_PayVoucher
                myDocString = "PV"
            Case IAttachService.AttachmentDocType.APY_PurchaseOrder
                myDocString = "PO"
            Case IAttachService.AttachmentDocType.APY_Requisition
                myDocString = "REQ"
            Case IAttachService.AttachmentDocType.APY_RevolvingCash
                myDocString = "RC"
            Case IAttachService.AttachmentDocType.APY_SetupPayables
                myDocString = "EP"
            Case IAttachService.AttachmentDocType.APY_TravelClaims
                myDocString = "TC"
            Case IAttachService.AttachmentDocType.GetAllForAppID
                myDocString = ""
            Case IAttachService.AttachmentDocType.VEN_Contract
                myDocString = "CNTRCT"
            Case IAttachService.AttachmentDocType.VEN_Other
                myDocString = "OTHER"
            Case IAttachService.AttachmentDocType.VEN_W9
                myDocString = "W9"
            Case IAttachService.AttachmentDocType.APB_Batch
                myDocString = "BA"
                '* FIXED ASSETS
            Case IAttachService.AttachmentDocType.FAS_Assets
                myDocString = "FA"
                '* STORES
            Case IAttachService.AttachmentDocType.STRS_Adjustments
                myDocString = "SA"
            Case IAttachService.AttachmentDocType.STRS_BackIssues
                myDocString = "BI"
            Case IAttachService.AttachmentDocType.STRS_BackOrders
                myDocString = "BO"
            Case IAttachService.AttachmentDocType.STRS_CancelledIssues
                myDocString = "CI"
            Case IAttachService.AttachmentDocType.STRS_Credits
                myDocString = "CR"
            Case IAttachService.AttachmentDocType.STRS_Issues
                myDocString = "Is"
            Case IAttachService.AttachmentDocType.STRS_Orders
                myDocString = "SO"
            Case IAttachService.AttachmentDocType.STRS_Receipts
                myDocString = "SR"
            Case IAttachService.AttachmentDocType.STRS_StockItems
                myDocString = "SK"
                '* GENERAL LEDGER
            Case IAttachService.AttachmentDocType.GL_DC
                myDocString = "DC"
            Case IAttachService.AttachmentDocType.GL_JE
                myDocString = "JE"
            Case IAttachService.AttachmentDocType.GL_TF
                myDocString = "TF"
            Case IAttachService.AttachmentDocType.GL_TV
                myDocString = "TV"
            Case IAttachService.AttachmentDocType.Pay_Transfer
                myDocString = "TP"
            Case IAttachService.AttachmentDocType.Pay_XFundTransfer
                myDocString = "TQ"

            ' The HR function types map to their own six-digit numbers as the code.
            Case IAttachService.AttachmentDocType.HR_Function_001001
                myDocString = "001001"

            Case IAttachService.AttachmentDocType.HR_Function_001002
                myDocString = "001002"

            Case IAttachService.AttachmentDocType.HR_Function_001003
                myDocString = "001003"

            Case Else
                myDocString = ""
        End Select
        Return myDocString
    End Function

    ''' <summary>
    ''' Converts the ApplicationID to a string.
    ''' </summary>
    ''' <param name="appID">The application ID enum.</param>
    Public Function GetAppIDString(ByVal appID As IAttachService.AttachmentAppID) As String
        ' There is no Case Else here, so an app ID not listed keeps "Unspecified", unlike
        ' GetDocTypeString, which falls back to an empty string.
        Dim myAppString As String = "Unspecified"
        Select Case appID
            Case IAttachService.AttachmentAppID.AccountsPayable
                myAppString = "APY"
            Case IAttachService.AttachmentAppID.Vendors
                myAppString = "VND"
            Case IAttachService.AttachmentAppID.FixedAssets
                myAppString = "FAS"
            Case IAttachService.AttachmentAppID.Stores
                myAppString = "STRS"
            Case IAttachService.AttachmentAppID.GeneralLedger
                myAppString = "GL"
            Case IAttachService.AttachmentAppID.Payroll     '* old payroll
                myAppString = "PR"
        End Select
        Return myAppString
    End Function

#End Region

End Module
