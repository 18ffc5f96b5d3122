' Defines the duplex WCF contract between a session-holding server and its client applications,
' plus the data types passed over it. Connect takes an application name and returns a string, and
' most other operations take an app token string for logs, messages between apps, socket setup and
' attachment display. The attachment commands instead take and return AttachmentObjects data
' objects, and a few calls take no token at all. The server reaches each client only through
' IClientMessageCallback, whose one-way methods deliver messages, socket connections and received
' socket data. GlobalSocketInfo carries shared connection settings, server tables and usersec
' pairs, written with SetGlobalSocketInfo and read back with GetGlobalSocketInfo.
Imports System
Imports System.ServiceModel
Imports System.Runtime.Serialization
Imports LorroZo.WinSocket

''' <summary>
''' SessionMode.Required makes WCF reject any binding without sessions, and the CallbackContract
''' needs a duplex binding, so each client holds one session channel through which the server can
''' call IClientMessageCallback.
''' </summary>
<ServiceContract(CallbackContract:=GetType(IAttachService.IClientMessageCallback), SessionMode:=SessionMode.Required)>
Public Interface IAttachService
    ' information from server
    <OperationContract()>
    Function Connect(ByVal appName As String) As String
    ''' <summary>
    ''' One-way, so the client does not wait for the server to finish and gets no fault back if the
    ''' server fails; Disconnect gives no confirmation.
    ''' </summary>
    <OperationContract(IsOneWay:=True)>
    Sub Disconnect(ByVal appToken As String)

    ' client calls server
    <OperationContract(IsOneWay:=True)>
    Sub TestPing(ByVal appToken As String)

    ' handle logs
    <OperationContract(IsOneWay:=True)>
    Sub LogApplicationMessage(ByVal appToken As String, ByVal msg As String)
    ''' <summary>
    ''' Request-reply, unlike the one-way log calls around it, so the caller blocks until the array
    ''' or a fault comes back.
    ''' </summary>
    <OperationContract()>
    Function GetLogs(ByVal appToken As String) As String()
    <OperationContract(IsOneWay:=True)>
    Sub ClearLogs(ByVal appToken As String)

    ' handle clients
    <OperationContract()>
    Function GetActiveClients(ByVal appToken As String) As String()
    <OperationContract()>
    Function GetAppNameFromToken(ByVal appToken As String) As String
    ''' <summary>
    ''' GetAttachment and DisplayAttachment are one-way and return nothing, while GetAttachmentsList
    ''' and GetAttachmentsCount take the same leading six values and return data; key, dist and FY
    ''' travel as plain strings beside the two enums.
    ''' </summary>
    <OperationContract(IsOneWay:=True)>
    Sub GetAttachment(ByVal appTokenFrom As String, ByVal appID As AttachmentAppID, ByVal docType As AttachmentDocType, ByVal key As String, ByVal dist As String, ByVal FY As String)
    <OperationContract(IsOneWay:=True)>
    Sub GetAttachmentSuperUser(ByVal appToken As String)

    ' message stuff for apps
    <OperationContract(IsOneWay:=True)>
    Sub SendMessageToApp(ByVal appTokenFrom As String, ByVal appTokenTo As String, ByVal msg As String)
    ''' <summary>
    ''' Pull side of app messaging: the caller asks for its messages and gets an array, whereas the
    ''' callback's SendMessageToClient is pushed by the server one string at a time.
    ''' </summary>
    <OperationContract()>
    Function GetMessagesForApp(ByVal appToken As String) As String()

    ' get Usersec
    <OperationContract()>
    Function GetUsersec(ByVal appToken As String, ByVal usersecKey As String) As String

    ' get QSSPAth/Data(QCC)
    <OperationContract()>
    Function GetTELTANORPathDataQCCUser(ByVal appToken As String) As String

    ' handle tcp connection
    <OperationContract(IsOneWay:=True)>
    Sub SetGlobalSocketInfo(ByVal info As GlobalSocketInfo)
    ''' <summary>
    ''' The returned GlobalSocketInfo is a serialized copy, so changes a client makes to it stay
    ''' local until sent back through SetGlobalSocketInfo.
    ''' </summary>
    <OperationContract()>
    Function GetGlobalSocketInfo(ByVal appToken As String) As GlobalSocketInfo
    ''' <summary>
    ''' The Optional default for msg is filled in at compile time by VB code calling this interface
    ''' directly; the service contract itself carries no default value.
    ''' </summary>
    <OperationContract(IsOneWay:=True)>
    Sub CreateSocket(ByVal appToken As String, _
                     ByVal serverType As ServerType, _
                     ByVal serverName As ServerNames, _
                     Optional ByVal msg As String = "")
    <OperationContract(IsOneWay:=True)>
    Sub SubscribeClient(ByVal appToken As String)
    <OperationContract(IsOneWay:=True)>
    Sub TriggerSocketcallback(ByVal appToken As String, ByVal msg As String)

    '------------------------------
    ' Attachments
    '------------------------------
    <OperationContract()>
    Function SendLookupCommand(ByVal holdAttachLookupData As AttachmentObjects.AttachmentLookupData) As AttachmentObjects.AttachmentLookupData
    ''' <summary>
    ''' Like SendLookupCommand, each attachment command takes one AttachmentObjects data object and
    ''' returns an object of the same type, so results come back in the reply rather than through
    ''' the callback.
    ''' </summary>
    <OperationContract()>
    Function RetrieveFileCommand(ByVal holdAttachRetrieveFileData As AttachmentObjects.AttachmentsRetrieveFileData) As AttachmentObjects.AttachmentsRetrieveFileData
    <OperationContract()>
    Function UpdateFileCommand(ByVal holdUploadFileData As AttachmentObjects.AttachmentsUploadFileData) As AttachmentObjects.AttachmentsUploadFileData
    <OperationContract()>
    Function DeleteFileCommand(ByVal holdDeleteFileData As AttachmentObjects.AttachmentsDeleteFileData) As AttachmentObjects.AttachmentsDeleteFileData

    <OperationContract()>
    Function UpdateURLCommand(ByVal holdUpdateURLData As AttachmentObjects.AttachmentsUpdateURLData) As AttachmentObjects.AttachmentsUpdateURLData
    <OperationContract()>
    Function UpdateDescCommand(ByVal holdUpdateDescData As AttachmentObjects.AttachmentsUpdateDescData) As AttachmentObjects.AttachmentsUpdateDescData

    <OperationContract()>
    Function CurrentPerpayDistRecordName(ByVal Dist As String) As String
    <OperationContract()>
    Function CurrentGLDSYSDistRecordName(ByVal Dist As String, ByVal Year As String) As String

    ''' <summary>
    ''' Both cache operations are one-way and take no arguments, so the client gets no reply telling
    ''' when or whether the restore or store finished.
    ''' </summary>
    <OperationContract(IsOneWay:=True)>
    Sub RestoreMasterfileDataCache()
    <OperationContract(IsOneWay:=True)>
    Sub StoreMasterfileDataCache()

    '------------------------------
    ' Display Attachments
    '------------------------------
    <OperationContract(IsOneWay:=True)>
    Sub DisplayAttachment(ByVal appTokenFrom As String, ByVal appID As AttachmentAppID, ByVal docType As AttachmentDocType, ByVal key As String, ByVal dist As String, ByVal FY As String, ByVal attachmentIdx As Integer)

    <OperationContract()>
    Function GetAttachmentsList(ByVal appTokenFrom As String, ByVal appID As AttachmentAppID, ByVal docType As AttachmentDocType, ByVal key As String, ByVal dist As String, ByVal FY As String) As AttachmentObjects.AttachmentLookupData
    <OperationContract()>
    Function GetAttachmentsCount(ByVal appTokenFrom As String, ByVal appID As AttachmentAppID, ByVal docType As AttachmentDocType, ByVal key As String, ByVal dist As String, ByVal FY As String) As Integer

    <OperationContract()>
    Function GetCurrentVersion() As String

    <OperationContract()>
    Function TestWrapper(ByVal msg As String) As String

#Region "Return Types"
    ''' <summary>
    ''' A value type: an unset ServerInfo has Nothing for both strings and 0 for both enums, and 0
    ''' is not a named member of either enum.
    ''' </summary>
    <DataContract()>
    Structure ServerInfo
        <DataMember()>
        Public Property ServerType() As ServerType
        <DataMember()>
        Public Property ServerName() As ServerNames
        <DataMember()>
        Public Property ServerIP() As String
        <DataMember()>
        Public Property ServerPort() As String
        Public Sub New(ByVal serverType As ServerType, ByVal serverName As ServerNames, ByVal ip As String, ByVal port As String)
            Me.ServerType = serverType
            Me.ServerName = serverName
            Me.ServerIP = ip
            Me.ServerPort = port
        End Sub
        ''' <summary>
        ''' Enum.GetName returns Nothing for an unnamed value, which &amp; turns into an empty
        ''' string; for ServerType 2 and ServerName 6 the text starts "Platform: HP Server: GL01".
        ''' On Error Resume Next lets the method continue past any failing step.
        ''' </summary>
        Public Overrides Function ToString() As String
            On Error Resume Next
            Dim sb As New Text.StringBuilder
            With sb
                .Append("Platform: " & System.Enum.GetName(GetType(ServerType), Me.ServerType))
                .Append(" Server: " & System.Enum.GetName(GetType(ServerNames), Me.ServerName))
                .Append(" IP: " & Me.ServerIP)
                .Append(" Port: " & Me.ServerPort)
                ToString = .ToString
            End With
        End Function
    End Structure

    ''' <summary>
    ''' Pairs one usersec key with its value; GlobalSocketInfo.UsersecInfoTable holds an array of
    ''' these.
    ''' </summary>
    <DataContract()>
    Structure UsersecInfo
        <DataMember()>
        Public Property UsersecKey() As String
        <DataMember()>
        Public Property UsersecVal() As String
        Public Sub New(ByVal usersecKey As String, ByVal usersecValue As String)
            Me.UsersecKey = usersecKey
            Me.UsersecVal = usersecValue
        End Sub
        Public Overrides Function ToString() As String
            On Error Resume Next
            Dim sb As New Text.StringBuilder
            With sb
                .Append("Key: " & Me.UsersecKey)
                .Append("Value: " & Me.UsersecVal)
                ToString = .ToString
            End With
        End Function
    End Structure

    ''' <summary>
    ''' Pairs an integer index with a key string; GlobalSocketInfo.EncryptionKeys holds an array of
    ''' these.
    ''' </summary>
    <DataContract()>
    Structure EncryptionKey
        <DataMember()>
        Public Property KeyIdx() As Integer
        <DataMember()>
        Public Property Key() As String
        Public Sub New(ByVal idx As Integer, ByVal key As String)
            Me.KeyIdx = idx
            Me.Key = key
        End Sub
    End Structure

    ''' <summary>
    ''' A class, unlike the structures above, so the whole object or any array member can be
    ''' Nothing. DataContractSerializer fills members by name and does not run constructors, so
    ''' property initializers take effect only for instances built with New.
    ''' </summary>
    <DataContract()>
    Class GlobalSocketInfo
        <DataMember()>
        Public Property StartSentinel() As String
        <DataMember()>
        Public Property EndSentinel() As String
        <DataMember()>
        Public Property SessionID() As String
        <DataMember()>
        Public Property KeyVersion() As String
        <DataMember()>
        Public Property NumKeys() As Integer
        <DataMember()>
        Public Property SERVER_VERSION() As String
        <DataMember()>
        Public Property SERVER_VERSION_INFO() As String
        <DataMember()>
        Public Property TELTANORMode() As String
        <DataMember()>
        Public Property KeyIndex1() As Integer
        <DataMember()>
        Public Property KeyIndex2() As Integer
        <DataMember()>
        Public Property EncryptionKeys() As EncryptionKey()
        <DataMember()>
        Public Property KeyString1() As String = "ABCDEFGH"
        <DataMember()>
        Public Property KeyString2() As String = "HGFEDCBA"
        <DataMember()>
        Public Property ConnectionWaitTime() As Long
        <DataMember()>
        Public Property KeepAliveTime() As Integer
        <DataMember()>
        Public Property EnableLogging() As Boolean
        <DataMember()>
        Public Property ServerDataType() As String
        <DataMember()>
        Public Property TELTANORPathDataRoot() As String
        <DataMember()>
        Public Property TELTANORPathDataQCCUser() As String
        <DataMember()>
        Public Property Username() As String
        <DataMember()>
        Public Property ServerUsername() As String

        ' Added Set the User Dino, Year and Site
        <DataMember()>
        Public Property UserDiNo() As String
        <DataMember()>
        Public Property UserYear() As String
        <DataMember()>
        Public Property UserSite() As String

        'Note:  Server Information
        <DataMember()>
        Public Property ServerInfoTable() As ServerInfo()

        ' Usersec Keys
        <DataMember()>
        Public Property UsersecInfoTable() As UsersecInfo()

        ''' <summary>
        ''' Builds one header line, then optional sections; sbInfo is assigned only after the whole
        ''' build, so any exception yields String.Empty rather than partial text.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim sbInfo As String = String.Empty

            Try
                Dim sb As New Text.StringBuilder

                With sb
                    .Append("Start Sentinel: " & Me.StartSentinel)
                    .Append(" End Sentinel: " & Me.EndSentinel)
                    .Append(" Session ID: " & Me.SessionID)
                    .AppendLine(" Server Ver: " & Me.SERVER_VERSION)

                    ' Servers
                    If Me.ServerInfoTable IsNot Nothing Then
                        ' Array.ForEach throws on a Nothing array, hence the check above; each
                        ' ServerInfo adds one line from its own ToString.
                        .AppendLine("Servers:")
                        Array.ForEach(Of ServerInfo)(Me.ServerInfoTable, Sub(t) .AppendLine(t.ToString))
                    End If

                    ' Usersec keys
                    If Me.UsersecInfoTable IsNot Nothing Then
                        .AppendLine("Usersec Info:")
                        ' Trim turns a Nothing value into an empty string, so a missing value
                        ' prints as just the key followed by ": ".
                        Array.ForEach(Of UsersecInfo)(Me.UsersecInfoTable, Sub(u) .AppendLine(u.UsersecKey & ": " & Trim(u.UsersecVal)))
                    End If
                End With

                sbInfo = sb.ToString
            Catch ex As Exception

            End Try

            Return sbInfo
        End Function
    End Class
#End Region

    ''' <summary>
    ''' Members count up from 1, so AccountsPayable is 1 and GeneralLedger is 8. A DataContract enum
    ''' travels by member name, and a value outside these members, such as the default 0, fails to
    ''' serialize.
    ''' </summary>
    <DataContract()>
    Enum AttachmentAppID
        <EnumMember()> AccountsPayable = 1
        <EnumMember()> Vendors
        <EnumMember()> Payroll
        <EnumMember()> Retirement
        <EnumMember()> Personnel
        <EnumMember()> FixedAssets
        <EnumMember()> Stores
        <EnumMember()> GeneralLedger
    End Enum

    ''' <summary>
    ''' Numbered from 1 in declaration order: GetAllForAppID is 1, APY_Requisition 2 and
    ''' HR_Function_001003 34. Inserting a member mid-list shifts every later number, which matters
    ''' wherever the numeric value is stored or compared.
    ''' </summary>
    <DataContract()>
    Enum AttachmentDocType
        <EnumMember()> GetAllForAppID = 1
        <EnumMember()> APY_Requisition
        <EnumMember()> APY_PurchaseOrder
        <EnumMember()> APY_Payment
        <EnumMember()> VEN_Contract
        <EnumMember()> VEN_W9
        <EnumMember()> VEN_Other
        <EnumMember()> APY_PayVoucher
        <EnumMember()> APY_TravelClaims
        <EnumMember()> APY_CreditMemos
        <EnumMember()> APY_RevolvingCash
        <EnumMember()> APY_SetupPayables
        <EnumMember()> APY_PayablesPayments
        <EnumMember()> APY_Liabilities
        <EnumMember()> APB_Batch
        <EnumMember()> FAS_Assets
        <EnumMember()> STRS_Issues
        <EnumMember()> STRS_BackIssues
        <EnumMember()> STRS_CancelledIssues
        <EnumMember()> STRS_Orders
        <EnumMember()> STRS_BackOrders
        <EnumMember()> STRS_Receipts
        <EnumMember()> STRS_Adjustments
        <EnumMember()> STRS_Credits
        <EnumMember()> STRS_StockItems
        <EnumMember()> GL_DC
        <EnumMember()> GL_JE
        <EnumMember()> GL_TF
        <EnumMember()> GL_TV
        <EnumMember()> Pay_Transfer
        <EnumMember()> Pay_XFundTransfer
        <EnumMember()> HR_Function_001001
        <EnumMember()> HR_Function_001002
        <EnumMember()> HR_Function_001003
    End Enum

    ''' <summary>
    ''' Server-to-client half of the duplex contract named in CallbackContract; every method is
    ''' one-way, so the server gets no reply or fault back from the client, and socket handles pass
    ''' as strings.
    ''' </summary>
    Interface IClientMessageCallback

        <OperationContract(IsOneWay:=True)>
        Sub SendMessageToClient(ByVal msg As String)

        <OperationContract(IsOneWay:=True)>
        Sub SocketConnected(ByVal appToken As String, ByVal socketHandle As String)

        <OperationContract(IsOneWay:=True)>
        Sub SocketDataReceived(ByVal handle As String, ByVal packet As String)

    End Interface

    ''' <summary>
    ''' AR01 is 1 and each following member adds one, ending with SY01 at 11; ServerInfo.ToString
    ''' prints these names after "Server:".
    ''' </summary>
    <DataContract()>
    Enum ServerNames
        <EnumMember()> AR01 = 1 ' Audit
        <EnumMember()> CMDC    'OE02
        <EnumMember()> EPLN
        <EnumMember()> ESM
        <EnumMember()> FA01    ' Fixed Assets General
        <EnumMember()> GL01    ' General Ledger
        <EnumMember()> HR01    ' Human Resources - Personnel Information Sys -python based
        <EnumMember()> JS01    ' Juvenile Court Secretary
        <EnumMember()> MF01    ' Masterfiles
        <EnumMember()> MM01    ' Materials Management
        <EnumMember()> SY01    ' System
    End Enum

    ''' <summary>
    ''' Linux is 1 and HP is 2; ServerInfo.ToString prints these names after "Platform:".
    ''' </summary>
    <DataContract()>
    Enum ServerType
        <EnumMember()> Linux = 1
        <EnumMember()> HP
    End Enum

End Interface
