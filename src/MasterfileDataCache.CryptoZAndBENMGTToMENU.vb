Imports System.Data
Imports LorroZo.Databases
Imports LorroZo.TELTANORNetBase


Partial Public NotInheritable Class MasterfileDataCache

#Region "CryptoZ Class "
    ''' <summary>
    ''' Encrypt and Decrypt undo each other for the same key string: both build the Triple DES key
    ''' from the MD5 digest of that string and both set ECB mode. Text encrypted under one key
    ''' string comes back through Decrypt only when the same string is passed.
    ''' </summary>
    Public Class CryptoZ
        ''' <summary>
        ''' A single provider instance is shared by every call. That is why each method sets Key and
        ''' Mode itself before building a transform, so a key left over from an earlier call is
        ''' never used.
        ''' </summary>
        Private Shared DES As New System.Security.Cryptography.TripleDESCryptoServiceProvider
        Private Shared MD5 As New System.Security.Cryptography.MD5CryptoServiceProvider

        ''' <summary>
        ''' Returns the 16-byte MD5 digest of the ASCII bytes of value. Triple DES accepts that
        ''' length as a key, so it can be assigned to DES.Key directly.
        ''' </summary>
        Shared Function MD5Hash(ByVal value As String) As Byte()
            Return MD5.ComputeHash(System.Text.ASCIIEncoding.ASCII.GetBytes(value))
        End Function

        ''' <summary>
        ''' The plaintext is read as UTF-8 and the ciphertext is returned as Base64 text, which is
        ''' the form Decrypt expects to receive.
        ''' </summary>
        Public Shared Function Encrypt(ByVal stringToEncrypt As String, ByVal key As String) As String
            DES.Key = MD5Hash(key)
            DES.Mode = Security.Cryptography.CipherMode.ECB
            Dim Buffer As Byte() = System.Text.Encoding.UTF8.GetBytes(stringToEncrypt)
            ' TransformFinalBlock pads and encrypts the whole buffer in one call. A new encryptor
            ' is created on each call from the Key that was just set.
            Return Convert.ToBase64String(DES.CreateEncryptor().TransformFinalBlock(Buffer, 0, Buffer.Length))
        End Function

        ''' <summary>
        ''' Returns Nothing instead of throwing when the input is not valid Base64 or the final
        ''' block fails to decrypt, so callers must test for Nothing. A wrong key usually surfaces
        ''' as a padding failure and therefore also gives Nothing.
        ''' </summary>
        Public Shared Function Decrypt(ByVal encryptedString As String, ByVal key As String) As String
            Try
                DES.Key = MD5Hash(key)
                DES.Mode = Security.Cryptography.CipherMode.ECB
                Dim Buffer As Byte() = Convert.FromBase64String(encryptedString)
                ' The decrypted bytes are turned back into text as UTF-8, matching the encoding
                ' Encrypt used.
                Return System.Text.Encoding.UTF8.GetString(DES.CreateDecryptor().TransformFinalBlock(Buffer, 0, Buffer.Length))
            Catch ex As System.Exception
                Return Nothing
            End Try
        End Function
    End Class
#End Region

#Region "BENMGT_M_PACKAGE_CODE class "
    ''' <summary>
    ''' Loading, caching and combo filling all come from the district-driven base class. The only
    ''' part specific to this class is the code spec below.
    ''' </summary>
    Public Class BENMGT_M_PACKAGE_CODE_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of BENMGT_M_PACKAGE_CODE_CACHE, BENMGT.M_PACKAGE_CODE)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' Each district-driven spec in this file leaves the seventh argument empty and
                ' names a district column in the sixth. Here the code comes from BpkPackage.
                Return New MasterfileCodeSpec(2, " "c, True, "BpkPackage", "BpkName", "BpkDist", "", "Package Codes")
            End Get
        End Property
    End Class
#End Region

#Region "BENMGT_M_BEN_STATUS class"
    Public Class BENMGT_M_BEN_STATUS_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of BENMGT_M_BEN_STATUS_CACHE, BENMGT.M_BEN_STATUS)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, " "c, True, "BbsStatus", "BbsName", "BbsDist", "", "Benefit Status Codes")
            End Get
        End Property
    End Class
#End Region

#Region "BENMGT_M_DEPENDENT_CODE class"
    Public Class BENMGT_M_DEPENDENT_CODE_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of BENMGT_M_DEPENDENT_CODE_CACHE, BENMGT.M_DEPENDENT_CODE)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, " "c, True, "BdcRelation", "BdcName", "BdcDist", "", "Dependent Codes")
            End Get
        End Property
    End Class
#End Region

#Region "BENMGT_M_LEVEL_CODE class"
    Public Class BENMGT_M_LEVEL_CODE_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of BENMGT_M_LEVEL_CODE_CACHE, BENMGT.M_LEVEL_CODE)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' Coverage levels use 4-character codes, where the package, status and dependent
                ' specs above use 2.
                Return New MasterfileCodeSpec(4, " "c, True, "BlcLevel", "BlcName", "BlcDist", "", "Coverage Level Codes")
            End Get
        End Property
    End Class
#End Region

#Region "BENMGT_M_PLAN_CODE class"
    Public Class BENMGT_M_PLAN_CODE_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of BENMGT_M_PLAN_CODE_CACHE, BENMGT.M_PLAN_CODE)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' A 4-character code padded on the right with spaces. This is the same PadRight(4,
                ' " "c) that the plan filters below apply to BpcPlan before matching.
                Return New MasterfileCodeSpec(4, " "c, True, "BpcPlan", "BpcName", "BpcDist", "", "Plan Codes")
            End Get
        End Property
        ''' <summary>
        ''' Returns a new table holding only the plans that PlanRec allows, optionally with a blank
        ''' row first. It returns Nothing for an empty dist, or when loading or copying fails before
        ''' the result is assigned.
        ''' </summary>
        Public Shared Function GetAllValidPlans(ByVal dist As String, ByVal IncludeBlankLine As Boolean, ByVal PlanRec As BENMGT.M_PACKAGE_CODE) As System.Data.DataTable
            Dim RVal As System.Data.DataTable = Nothing
            If String.IsNullOrEmpty(dist) Then Return RVal
            Try
                Dim key As String = GetDistKey(dist)

                ' The district's plans are loaded into the cache on first use. Later calls reuse
                ' the cached table.
                If Not _mySingleton._internalDS.Tables.Contains(key) Then _mySingleton.GetRecordsFromDatabaseForDistrict(dist)

                Dim dt As New System.Data.DataTable
                ' Copy followed by Clear keeps the cached schema, including the combo columns
                ' written below, but drops every row. The filtered rows then go into a table that
                ' other callers never share.
                dt = _mySingleton._internalDS.Tables(key).Copy()
                dt.Clear()
                dt.TableName = MasterfileDataCache.GetDistKey(dist)

                ' The blank row's code is an empty string, not CodeLength spaces as in the base
                ' PopulateComboBox methods. A bound ValueMember therefore reads "" for it.
                If IncludeBlankLine Then
                    Dim dr1 As DataRow = dt.NewRow()
                    dr1(STR_ComboCode) = ""
                    dr1(STR_ComboName) = ""
                    dr1(STR_DisplayCodeFirst) = ""
                    dr1(STR_DisplayNameFirst) = ""
                    dt.Rows.Add(dr1)
                End If

                ' The loop reads the cached table itself, not the copy. The copy was cleared and
                ' is only a target for the rows that pass the filter.
                For Each sourceRow As DataRow In _mySingleton._internalDS.Tables(key).Rows
                    ' ImportRow copies the row's values into dt. A DataRow belongs to one table,
                    ' so the cached row cannot be added to dt directly. If PlanRec is Nothing,
                    ' CanAssignPlan returns False for every row, and only the optional blank row
                    ' remains.
                    If CanAssignPlan(PlanRec, sourceRow("BpcPlan").ToString.PadRight(4, " "c)) Then dt.ImportRow(sourceRow)
                Next
                RVal = dt
                Try
                    Dim sortstring As String = ""
                    sortstring = STR_ComboCode
                    ' The sort affects only DefaultView, so a control bound to RVal shows codes in
                    ' ascending order. Rows itself keeps insertion order, with the blank row
                    ' first. A sort failure is ignored and the unsorted table is still returned.
                    RVal.DefaultView.Sort = sortstring & " ASC"
                Catch ex As Exception
                End Try
            Catch ex As System.Exception
            End Try
            ' Any failure before RVal is assigned leaves it Nothing, so callers get Nothing rather
            ' than a partial table.
            Return RVal
        End Function

        ''' <summary>
        ''' Works like GetAllValidPlans but also drops plans whose end date has passed. A plan is
        ''' kept when its end date is today or later, or when the date is the zero date.
        ''' </summary>
        Public Shared Function GetAllValidPlansForTodaysDate(ByVal dist As String, ByVal IncludeBlankLine As Boolean, ByVal PlanRec As BENMGT.M_PACKAGE_CODE) As System.Data.DataTable
            Dim RVal As System.Data.DataTable = Nothing
            If String.IsNullOrEmpty(dist) Then Return RVal
            Try
                Dim key As String = GetDistKey(dist)

                If Not _mySingleton._internalDS.Tables.Contains(key) Then _mySingleton.GetRecordsFromDatabaseForDistrict(dist)

                ' Copy and Clear give an empty table with the cached schema, for the same reason
                ' as in GetAllValidPlans.
                Dim dt As New System.Data.DataTable
                dt = _mySingleton._internalDS.Tables(key).Copy()
                dt.Clear()
                dt.TableName = MasterfileDataCache.GetDistKey(dist)

                If IncludeBlankLine Then
                    Dim dr1 As DataRow = dt.NewRow()
                    dr1(STR_ComboCode) = ""
                    dr1(STR_ComboName) = ""
                    dr1(STR_DisplayCodeFirst) = ""
                    dr1(STR_DisplayNameFirst) = ""
                    dt.Rows.Add(dr1)
                End If

                For Each sourceRow As DataRow In _mySingleton._internalDS.Tables(key).Rows
                    ' Starts at ZERO_DATE, so a BpcDateEnd that is DBNull, empty or cannot be
                    ' parsed leaves eDate at that value instead of failing the whole list.
                    Dim eDate As Date = GUI.Controls.TELTANORDateTimePicker.ZERO_DATE
                    Try
                        ' CDate parses the column's text using the current culture's date rules. A
                        ' DBNull column gives "" through ToString, CDate throws, and eDate keeps
                        ' its starting value.
                        eDate = CDate(sourceRow("BpcDateEnd").ToString)
                    Catch ex As System.Exception

                    End Try
                    ' Today() has no time part, so a plan ending today is still listed. For
                    ' example, if today is the 10th, an end date of the 10th passes the check,
                    ' while the 9th fails it and the row is skipped.
                    If isZeroDate(eDate) OrElse Today() <= eDate Then
                        ' The same plan-assignment check as in GetAllValidPlans is applied only to
                        ' rows that passed the date test.
                        If CanAssignPlan(PlanRec, sourceRow("BpcPlan").ToString.PadRight(4, " "c)) Then dt.ImportRow(sourceRow)
                    End If
                Next
                RVal = dt
                Try
                    Dim sortstring As String = ""
                    sortstring = STR_ComboCode
                    ' As above, only DefaultView is sorted by ComboCode. Rows keeps insertion
                    ' order.
                    RVal.DefaultView.Sort = sortstring & " ASC"
                Catch ex As Exception
                End Try
            Catch ex As System.Exception
            End Try
            Return RVal
        End Function

        ''' <summary>
        ''' Returns True when PlanRec lists this code, or when any entry is "$USR", which allows
        ''' every code. An empty BpkPlan array gives UBound -1, so the loop never runs and the
        ''' result is False.
        ''' </summary>
        Private Shared Function CanAssignPlan(ByVal PlanRec As BENMGT.M_PACKAGE_CODE, ByVal code As String) As Boolean
            Try
                ' If PlanRec or its BpkPlan array is Nothing, the code throws. The Catch then
                ' turns that into False, so a missing plan record allows no codes.
                For i As Integer = 0 To UBound(PlanRec.BpkPlan)
                    Dim tmp As String = PlanRec.BpkPlan(i).Trim
                    ' "$USR" returns True as soon as it is reached, whatever the code. It is
                    ' tested before the match, so its position among matching entries does not
                    ' matter.
                    If tmp = "$USR" Then
                        Return True
                    ElseIf (tmp IsNot Nothing AndAlso tmp <> "") AndAlso code.PadRight(4, " "c) = tmp.PadRight(4, " "c) Then
                        Return True
                    End If
                Next
            Catch ex As System.Exception
            End Try
            ' Reached when no entry matched or when the scan threw.
            Return False
        End Function
    End Class
#End Region

#Region "BENMGT_D_PLAN_LEVEL class"
    Public Class BENMGT_D_PLAN_LEVEL_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of BENMGT_D_PLAN_LEVEL_CACHE, BENMGT.D_PLAN_LEVEL)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' Here the second slot holds BplLevel, a level column, where the other specs in
                ' this file put a name or description column.
                Return New MasterfileCodeSpec(4, " "c, True, "BplPlan", "BplLevel", "BplDist", "", "Plan Level Amounts")
            End Get
        End Property
    End Class
#End Region

#Region "BENMGT_M_BEN_FTE_TBL class"
    Public Class BENMGT_M_BEN_FTE_TBL_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of BENMGT_M_BEN_FTE_TBL_CACHE, BENMGT.M_BEN_FTE_TBL)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' With zero padding and the third argument False, the base lookups take their
                ' PadLeft branch. For example, code "7" is looked up and shown as "07".
                Return New MasterfileCodeSpec(2, "0"c, False, "BftBuNo", "BftAllocOpt", "BftDist", "", "FTE Allocation Table")
            End Get
        End Property
    End Class
#End Region

#Region "BENMGT_M_PKG_ASSIGN class"
    Public Class BENMGT_M_PKG_ASSIGN_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of BENMGT_M_PKG_ASSIGN_CACHE, BENMGT.M_PKG_ASSIGN)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' Package assignments use the same left zero padding as the FTE table, with
                ' BpaDiNo in the district slot.
                Return New MasterfileCodeSpec(2, "0"c, False, "BpaSsNo", "BpaPackage", "BpaDiNo", "", "Package Assignment")
            End Get
        End Property
    End Class
#End Region

#Region "D_ECOM_USER_XREF Class"
    Public Class ECOMRC_D_ECOM_USER_XREF_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of ECOMRC_D_ECOM_USER_XREF_CACHE, ECOMRC.D_ECOM_USER_XREF)
        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' Both the district and year slots are empty here, unlike the district-driven
                ' specs above, which fill the district slot.
                Return New MasterfileCodeSpec(8, " "c, True, "EcuxId", "EcuxUser", "", "", "Ecom User")
            End Get
        End Property
    End Class
#End Region

#Region "M_ECOM_ID_MASTER Class"
    Public Class ECOMRC_M_ECOM_ID_MASTER_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of ECOMRC_M_ECOM_ID_MASTER_CACHE, ECOMRC.M_ECOM_ID_MASTER)
        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' Like the user cross-reference spec, this one gives an 8-character space-padded
                ' code with no district or year column.
                Return New MasterfileCodeSpec(8, " "c, True, "EcidId", "EcidName", "", "", "Ecom ID")
            End Get
        End Property
    End Class
#End Region

#Region "ACQ_REASON Class"
    Public Class FASSET_ACQ_REASON_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of FASSET_ACQ_REASON_CACHE, FASSET.ACQ_REASON)
        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' The acquisition, condition and disposition specs share the same shape: a
                ' 2-character space-padded Code with Name and Dist.
                Return New MasterfileCodeSpec(2, " "c, True, "Code", "Name", "Dist", "", "Acquisition Reason")
            End Get
        End Property
    End Class
#End Region

#Region "CATEGORY Class"
    Public Class FASSET_CATEGORY_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of FASSET_CATEGORY_CACHE, FASSET.CATEGORY)
        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' Category numbers are zero-filled on the left, so "5" is matched and displayed as
                ' "05".
                Return New MasterfileCodeSpec(2, "0"c, False, "No", "Name", "DiNo", "", "Category")
            End Get
        End Property
    End Class
#End Region

#Region "CONDITION Class"
    Public Class FASSET_CONDITION_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of FASSET_CONDITION_CACHE, FASSET.CONDITION)
        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, " "c, True, "Code", "Name", "Dist", "", "Condition Code")
            End Get
        End Property
    End Class
#End Region

#Region "DISP_REASON Class"
    Public Class FASSET_DISP_REASON_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of FASSET_DISP_REASON_CACHE, FASSET.DISP_REASON)
        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, " "c, True, "Code", "Name", "Dist", "", "Disposition Code")
            End Get
        End Property
    End Class
#End Region

#Region "D_BC_LOCATION Class"
    Public Class FASSET_D_BC_LOCATION_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of FASSET_D_BC_LOCATION_CACHE, FASSET.D_BC_LOCATION)
        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' Location, building and room codes are 8 characters wide and padded on the right
                ' with spaces.
                Return New MasterfileCodeSpec(8, " "c, True, "BcLocn", "Descriptor", "DiNo", "", "Location")
            End Get
        End Property
    End Class
#End Region

#Region "M_BUILDING Class"
    Public Class FASSET_M_BUILDING_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of FASSET_M_BUILDING_CACHE, FASSET.M_BUILDING)
        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(8, " "c, True, "BuBldg", "BuName", "BuDiNo", "", "Building")
            End Get
        End Property
    End Class
#End Region

#Region "M_ROOM Class"
    Public Class FASSET_M_ROOM_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of FASSET_M_ROOM_CACHE, FASSET.M_ROOM)
        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(8, " "c, True, "RmRoom", "RmName", "RmDiNo", "", "Room")
            End Get
        End Property
    End Class
#End Region

#Region "ASSET_TYPE Class"
    Public Class FASSET_ASSET_TYPE_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of FASSET_ASSET_TYPE_CACHE, FASSET.ASSET_TYPE)
        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' Asset types and sites use 4-character codes zero-filled on the left. For
                ' example, "12" becomes "0012".
                Return New MasterfileCodeSpec(4, "0"c, False, "No", "Name", "DiNo", "", "Asset Type")
            End Get
        End Property
    End Class
#End Region

#Region "SITE Class"
    Public Class FASSET_SITE_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of FASSET_SITE_CACHE, FASSET.SITE)
        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(4, "0"c, False, "No", "Name", "DiNo", "", "Site")
            End Get
        End Property
    End Class
#End Region

#Region "DISTRICT Class"
    Public Class FASSET_DISTRICT_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of FASSET_DISTRICT_CACHE, FASSET.DISTRICT)
        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' Here the same No column fills both the code slot and the district slot.
                Return New MasterfileCodeSpec(2, "0"c, False, "No", "Name", "No", "", "Fixed Asset District")
            End Get
        End Property
    End Class
#End Region

#Region "M_INV_SET Class"
    Public Class FASSET_M_INV_SET_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of FASSET_M_INV_SET_CACHE, FASSET.M_INV_SET)
        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' A code-driven spec with an 8-character set code, and no district or year column.
                Return New MasterfileCodeSpec(8, " "c, True, "InvSet", "InvSetDesc", "", "", "Inv Set")
            End Get
        End Property
    End Class
#End Region

#Region "DISTRICTCache class"
    Public Class GLDSYS_DISTRICT_CACHE
        Inherits YearDrivenMasterfileBaseClass(Of GLDSYS_DISTRICT_CACHE, GLDSYS.DISTRICT)
        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' This year-driven spec is the reverse of the district-driven ones: the district
                ' slot is empty and YrNo fills the year slot.
                Return New MasterfileCodeSpec(2, "0"c, False, "No", "Name", "", "YrNo", "Finance District Records")
            End Get
        End Property
    End Class
#End Region

#Region "D_MSG_LIBRARY class"
    Public Class GLDSYS_D_MSG_LIBRARY_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of GLDSYS_D_MSG_LIBRARY_CACHE, GLDSYS.D_MSG_LIBRARY)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' Messages are keyed by MsgType, with MsgId in the second slot rather than a
                ' descriptive name column.
                Return New MasterfileCodeSpec(2, " "c, True, "MsgType", "MsgId", "MsgDist", "", "Message Library")
            End Get
        End Property
    End Class
#End Region

#Region "M_BUYER_MASTER class"
    Public Class GLDSYS_M_BUYER_MASTER_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of GLDSYS_M_BUYER_MASTER_CACHE, GLDSYS.M_BUYER_MASTER)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(4, " "c, True, "BuyBuyer", "BuyName", "BuyDist", "", "Buyer Code")
            End Get
        End Property
    End Class
#End Region

#Region "M_COMMODITY class"
    Public Class GLDSYS_M_COMMODITY_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of GLDSYS_M_COMMODITY_CACHE, GLDSYS.M_COMMODITY)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' Commodity codes are 12 characters wide, space-padded on the right.
                Return New MasterfileCodeSpec(12, " "c, True, "CmtCode", "CmtName", "CmtDist", "", "Commodity Codes")
            End Get
        End Property
    End Class
#End Region

#Region "M_FIELD_MASTER Class"
    Public Class GLDSYS_M_FIELD_MASTER_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of GLDSYS_M_FIELD_MASTER_CACHE, GLDSYS.M_FIELD_MASTER)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' The field master is code-driven, with a 4-character FieldId and no district or
                ' year column.
                Return New MasterfileCodeSpec(4, " "c, True, "FieldId", "FieldName", "", "", "Field Master")
            End Get
        End Property
    End Class
#End Region

#Region "M_PO_TYPE class"
    Public Class GLDSYS_M_PO_TYPE_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of GLDSYS_M_PO_TYPE_CACHE, GLDSYS.M_PO_TYPE)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, " "c, True, "PotType", "PotDesc", "PotDist", "", "Purchase Order Types")
            End Get
        End Property
    End Class
#End Region

#Region "CSSF_OPTION cache "
    Public Class GLDSYS_CSSF_OPTION_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of GLDSYS_CSSF_OPTION_CACHE, GLDSYS.CSSF_OPTION)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' The code comes from a column called Key, and the name from SuperName.
                Return New MasterfileCodeSpec(2, " "c, True, "Key", "SuperName", "CssfDiNo", "", "CSSF Option")
            End Get
        End Property
    End Class
#End Region

#Region "M_IC_Rule class"
    Public Class GLDSYS_M_IC_RULE_CACHE
        Inherits DistrictYearDrivenMasterfileBaseClass(Of GLDSYS_M_IC_RULE_CACHE, GLDSYS.M_IC_RULE)
        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' Both the district slot and the year slot are filled, matching the district/year
                ' base, whose cache keys come from GetDistFYKey.
                Return New MasterfileCodeSpec(8, " "c, True, "IcrlRuleId", "IcrlDesc", "IcrlDiNo", "IcrlYrNo", "IC Rule")
            End Get
        End Property
    End Class
#End Region

#Region "GLDSYS_PROGRAM_OPTION_CACHE class"
    Public Class GLDSYS_PROGRAM_OPTION_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of GLDSYS_PROGRAM_OPTION_CACHE, GLDSYS.PROGRAM_OPTION)
        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' Program options are keyed by a 6-character PgName, with Data in the second slot.
                Return New MasterfileCodeSpec(6, " "c, True, "PgName", "Data", "DiNo", "", "Program Option")
            End Get
        End Property
    End Class
#End Region

#Region "CONTROL cache class"
    Public Class MENU_CONTROL_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of MENU_CONTROL_CACHE, MENU.CONTROL)
        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' The menu control table is code-driven, with a 2-character Key and ProgName.
                Return New MasterfileCodeSpec(2, " "c, True, "Key", "ProgName", "", "", "Control")
            End Get
        End Property
    End Class
#End Region

#Region "SCREEN_MASTER class"
    Public Class MENU_SCREEN_MASTER_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of MENU_SCREEN_MASTER_CACHE, MENU.SCREEN_MASTER)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' Only the code slot is filled. The name, district and year slots are all empty,
                ' and codes are 16 characters wide.
                Return New MasterfileCodeSpec(16, " "c, True, "Screen", "", "", "", "Screen Master")
            End Get
        End Property
    End Class
#End Region

#Region "SYSTEM class"
    Public Class MENU_SYSTEM_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of MENU_SYSTEM_CACHE, MENU.SYSTEM)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' This follows the same pattern as the screen master: a 16-character code and no
                ' other column slots.
                Return New MasterfileCodeSpec(16, " "c, True, "SySystem", "", "", "", "System")
            End Get
        End Property
    End Class
#End Region

#Region "Users Class"
    Partial Public Class MENU_USERS_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of MENU_USERS_CACHE, MENU.USERS)

    End Class
#End Region

    Partial Public MustInherit Class YearDrivenMasterfileBaseClass(Of T As {YearDrivenMasterfileBaseClass(Of T, K), New}, K As IMasterfileRetriever)
        Inherits MasterfileBaseClass(Of T, K)
        ''' <summary>
        ''' Every cache built on this base reports YearDriven.
        ''' </summary>
        Public Overrides ReadOnly Property TypeOfMasterfile As MasterfileType
            Get
                Return MasterfileType.YearDriven
            End Get
        End Property
        ''' <summary>
        ''' Null counts as blank here too, because IsNullOrEmpty covers both. Any other year removes
        ''' just that year's table.
        ''' </summary>
        Overloads Shared Sub ClearMasterfiles(ByVal year As String)
            '-- if year is blank then all years are cleared
            If String.IsNullOrEmpty(year) Then
                ' Assigning a new DataSet discards every cached table of this cache in one step.
                _mySingleton._internalDS = New System.Data.DataSet
            Else
                Dim key As String = GetYearKey(year)
                ' DataTableCollection.Remove throws for a name that is not present. The Contains
                ' check makes clearing a year that was never cached do nothing.
                If _mySingleton._internalDS.Tables.Contains(key) Then _mySingleton._internalDS.Tables.Remove(key)
            End If
        End Sub

        Overloads Shared Sub PreloadRecords()
            ' Preloads the fiscal year the user logged on with. An empty logon year makes the
            ' overload return without loading anything.
            PreloadRecords(GetLogonFY())
        End Sub
        Overloads Shared Sub PreloadRecords(ByVal year As String)
            ' Nothing is loaded for a null or empty year.
            If String.IsNullOrEmpty(year) Then Exit Sub
            Try
                Dim key As String = GetYearKey(year)
                ' The year is loaded only when its key is absent. A failure is swallowed and
                ' leaves the key absent, so a later Contains check triggers the load again.
                If Not _mySingleton._internalDS.Tables.Contains(key) Then _mySingleton.GetRecordsFromDatabaseForYear(year)
            Catch ex As Exception

            End Try
        End Sub

    End Class


End Class
