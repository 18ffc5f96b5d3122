' Stands in for the maker's record library LorroZo.Databases (called members only).
Option Strict On
Option Explicit On

Imports System.Reflection

Namespace Global.LorroZo.Databases

    ''' <summary>
    ''' Base of every record class: decodes and encodes one fixed-width record.
    ''' A record class lists its public String fields and passes its layout to this constructor:
    ''' "Name:Width,Name:Width,..." in record order; an array field is "Name:Width*Count"
    ''' (a String() of Count items of Width characters each).
    ''' All layout fields are set to "" (arrays to Count empty strings) before decoding, so
    ''' record classes declare their fields without initialisers.
    ''' </summary>
    <Serializable>
    Public MustInherit Class FixedWidthRecord
        Implements LorroZo.TELTANORNetBase.IMasterfileRetriever

        ' Private, so the caches (which turn every public field into a column) never see it.
        Private ReadOnly _layout As String

        Private NotInheritable Class Slot
            Public Field As FieldInfo
            Public Width As Integer
            Public Count As Integer ' 0 = a String field; n = a String() of n items
        End Class

        Private Shared ReadOnly _slotsByType As New Dictionary(Of Type, Slot())

        ''' <param name="layout">"Name:Width,...", array fields "Name:Width*Count".</param>
        ''' <param name="s">A record to decode; Nothing or "" gives a blank record.</param>
        Protected Sub New(layout As String, s As String)
            _layout = layout
            For Each sl As Slot In Slots()
                If sl.Count > 0 Then
                    sl.Field.SetValue(Me, BlankArray(sl.Count))
                Else
                    sl.Field.SetValue(Me, "")
                End If
            Next
            If Not String.IsNullOrEmpty(s) Then Decode(s)
        End Sub

        ''' <summary>Record width in characters (the sum of the layout widths); serverDataType is not used.</summary>
        Public Function GetSize(serverDataType As String) As Integer
            Dim size As Integer = 0
            For Each sl As Slot In Slots()
                size += sl.Width * Math.Max(sl.Count, 1)
            Next
            Return size
        End Function

        ''' <summary>A new record of the same class filled from str (padded to GetSize first; values Trim()'d).</summary>
        Public Function StringToObject(str As String, serverDataType As String) As Object Implements LorroZo.TELTANORNetBase.IMasterfileRetriever.StringToObject
            Dim rec As FixedWidthRecord = DirectCast(Activator.CreateInstance(Me.GetType(), New Object() {""}), FixedWidthRecord)
            rec.Decode(str)
            Return rec
        End Function

        ''' <summary>The record as fixed-width text: each value left-aligned, padded with spaces or cut to its width.</summary>
        Public Overrides Function ToString() As String
            Dim sb As New System.Text.StringBuilder()
            For Each sl As Slot In Slots()
                If sl.Count > 0 Then
                    Dim values As String() = DirectCast(sl.Field.GetValue(Me), String())
                    For i As Integer = 0 To sl.Count - 1
                        Dim v As String = ""
                        If values IsNot Nothing AndAlso i < values.Length Then v = values(i)
                        sb.Append(Fit(v, sl.Width))
                    Next
                Else
                    sb.Append(Fit(DirectCast(sl.Field.GetValue(Me), String), sl.Width))
                End If
            Next
            Return sb.ToString()
        End Function

        Private Sub Decode(str As String)
            Dim s As String = If(str, "")
            Dim size As Integer = GetSize("")
            If s.Length < size Then s = s.PadRight(size)
            Dim pos As Integer = 0
            For Each sl As Slot In Slots()
                If sl.Count > 0 Then
                    Dim values As String() = BlankArray(sl.Count)
                    For i As Integer = 0 To sl.Count - 1
                        values(i) = s.Substring(pos, sl.Width).Trim()
                        pos += sl.Width
                    Next
                    sl.Field.SetValue(Me, values)
                Else
                    sl.Field.SetValue(Me, s.Substring(pos, sl.Width).Trim())
                    pos += sl.Width
                End If
            Next
        End Sub

        Private Shared Function Fit(value As String, width As Integer) As String
            Dim v As String = If(value, "")
            If v.Length > width Then Return v.Substring(0, width)
            Return v.PadRight(width)
        End Function

        Private Shared Function BlankArray(count As Integer) As String()
            Dim values(count - 1) As String
            For i As Integer = 0 To count - 1
                values(i) = ""
            Next
            Return values
        End Function

        Private Function Slots() As Slot()
            Dim t As Type = Me.GetType()
            SyncLock _slotsByType
                Dim found As Slot() = Nothing
                If Not _slotsByType.TryGetValue(t, found) Then
                    found = ParseLayout(t, _layout)
                    _slotsByType(t) = found
                End If
                Return found
            End SyncLock
        End Function

        Private Shared Function ParseLayout(t As Type, layout As String) As Slot()
            Dim result As New List(Of Slot)
            For Each item As String In If(layout, "").Split(","c)
                If item.Trim() = "" Then Continue For
                Dim parts As String() = item.Split(":"c)
                If parts.Length <> 2 Then Throw New ArgumentException("Bad layout item '" & item & "' in " & t.FullName)
                Dim sl As New Slot()
                Dim widthAndCount As String() = parts(1).Split("*"c)
                sl.Width = Integer.Parse(widthAndCount(0).Trim())
                If widthAndCount.Length > 1 Then sl.Count = Integer.Parse(widthAndCount(1).Trim())
                sl.Field = t.GetField(parts(0).Trim(), BindingFlags.Public Or BindingFlags.Instance)
                If sl.Field Is Nothing Then Throw New ArgumentException(t.FullName & " has no public field " & parts(0).Trim())
                Dim wanted As Type = If(sl.Count > 0, GetType(String()), GetType(String))
                If sl.Field.FieldType IsNot wanted Then Throw New ArgumentException(t.FullName & "." & sl.Field.Name & " must be " & wanted.Name)
                result.Add(sl)
            Next
            Return result.ToArray()
        End Function
    End Class

    ' The databases: classes (not namespaces), because the caches read GetType(record).DeclaringType.Name
    ' as the database name and the sources import them (Imports LorroZo.Databases.PERPAY).

    ''' <summary>Database BENMGT: its record classes.</summary>
    Public NotInheritable Class BENMGT
        Private Sub New()
        End Sub
        <Serializable> Public Class D_PLAN_LEVEL : Inherits FixedWidthRecord
            Public BplDist, BplPlan, BplLevel As String
            Public Sub New(Optional s As String = "")
                MyBase.New("BplDist:2,BplPlan:4,BplLevel:4", s)
            End Sub
        End Class
        <Serializable> Public Class M_BEN_FTE_TBL : Inherits FixedWidthRecord
            Public BftDist, BftBuNo, BftAllocOpt As String
            Public Sub New(Optional s As String = "")
                MyBase.New("BftDist:2,BftBuNo:2,BftAllocOpt:2", s)
            End Sub
        End Class
        <Serializable> Public Class M_BEN_STATUS : Inherits FixedWidthRecord
            Public BbsDist, BbsStatus, BbsName As String
            Public Sub New(Optional s As String = "")
                MyBase.New("BbsDist:2,BbsStatus:2,BbsName:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_DEPENDENT_CODE : Inherits FixedWidthRecord
            Public BdcDist, BdcRelation, BdcName As String
            Public Sub New(Optional s As String = "")
                MyBase.New("BdcDist:2,BdcRelation:2,BdcName:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_LEVEL_CODE : Inherits FixedWidthRecord
            Public BlcDist, BlcLevel, BlcName As String
            Public Sub New(Optional s As String = "")
                MyBase.New("BlcDist:2,BlcLevel:4,BlcName:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_PACKAGE_CODE : Inherits FixedWidthRecord
            Public BpkDist, BpkPackage, BpkName As String
            Public BpkPlan As String()
            Public Sub New(Optional s As String = "")
                MyBase.New("BpkDist:2,BpkPackage:2,BpkName:30,BpkPlan:4*10", s)
            End Sub
        End Class
        <Serializable> Public Class M_PKG_ASSIGN : Inherits FixedWidthRecord
            Public BpaDiNo, BpaSsNo, BpaPackage As String
            Public Sub New(Optional s As String = "")
                MyBase.New("BpaDiNo:2,BpaSsNo:2,BpaPackage:2", s)
            End Sub
        End Class
        <Serializable> Public Class M_PLAN_CODE : Inherits FixedWidthRecord
            Public BpcDist, BpcPlan, BpcName, BpcDateEnd As String
            Public Sub New(Optional s As String = "")
                MyBase.New("BpcDist:2,BpcPlan:4,BpcName:30,BpcDateEnd:10", s)
            End Sub
        End Class
    End Class

    ''' <summary>Database ECOMRC: its record classes.</summary>
    Public NotInheritable Class ECOMRC
        Private Sub New()
        End Sub
        <Serializable> Public Class D_ECOM_USER_XREF : Inherits FixedWidthRecord
            Public EcuxId, EcuxUser As String
            Public Sub New(Optional s As String = "")
                MyBase.New("EcuxId:8,EcuxUser:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_ECOM_ID_MASTER : Inherits FixedWidthRecord
            Public EcidId, EcidName As String
            Public Sub New(Optional s As String = "")
                MyBase.New("EcidId:8,EcidName:30", s)
            End Sub
        End Class
    End Class

    ''' <summary>Database FASSET: its record classes.</summary>
    Public NotInheritable Class FASSET
        Private Sub New()
        End Sub
        <Serializable> Public Class ACQ_REASON : Inherits FixedWidthRecord
            Public Dist, Code, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("Dist:2,Code:2,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class ASSET_TYPE : Inherits FixedWidthRecord
            Public DiNo, No, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("DiNo:2,No:4,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class CATEGORY : Inherits FixedWidthRecord
            Public DiNo, No, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("DiNo:2,No:2,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class CONDITION : Inherits FixedWidthRecord
            Public Dist, Code, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("Dist:2,Code:2,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class DISP_REASON : Inherits FixedWidthRecord
            Public Dist, Code, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("Dist:2,Code:2,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class DISTRICT : Inherits FixedWidthRecord
            Public No, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("No:2,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class D_BC_LOCATION : Inherits FixedWidthRecord
            Public DiNo, BcLocn, Descriptor As String
            Public Sub New(Optional s As String = "")
                MyBase.New("DiNo:2,BcLocn:8,Descriptor:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_BUILDING : Inherits FixedWidthRecord
            Public BuDiNo, BuBldg, BuName As String
            Public Sub New(Optional s As String = "")
                MyBase.New("BuDiNo:2,BuBldg:8,BuName:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_INV_SET : Inherits FixedWidthRecord
            Public InvSet, InvSetDesc As String
            Public Sub New(Optional s As String = "")
                MyBase.New("InvSet:8,InvSetDesc:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_ROOM : Inherits FixedWidthRecord
            Public RmDiNo, RmRoom, RmName As String
            Public Sub New(Optional s As String = "")
                MyBase.New("RmDiNo:2,RmRoom:8,RmName:30", s)
            End Sub
        End Class
        <Serializable> Public Class SITE : Inherits FixedWidthRecord
            Public DiNo, No, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("DiNo:2,No:4,Name:30", s)
            End Sub
        End Class
    End Class

    ''' <summary>Database GLDSYS: its record classes.</summary>
    Public NotInheritable Class GLDSYS
        Private Sub New()
        End Sub
        <Serializable> Public Class CSSF_OPTION : Inherits FixedWidthRecord
            Public CssfDiNo, Key, SuperName As String
            Public Sub New(Optional s As String = "")
                MyBase.New("CssfDiNo:2,Key:2,SuperName:30", s)
            End Sub
        End Class
        <Serializable> Public Class DISTRICT : Inherits FixedWidthRecord
            Public YrNo, No, Name, AcctTitle As String
            Public Sub New(Optional s As String = "")
                MyBase.New("YrNo:2,No:2,Name:30,AcctTitle:30", s)
            End Sub
        End Class
        <Serializable> Public Class D_MSG_LIBRARY : Inherits FixedWidthRecord
            Public MsgDist, MsgType, MsgId As String
            Public Sub New(Optional s As String = "")
                MyBase.New("MsgDist:2,MsgType:2,MsgId:8", s)
            End Sub
        End Class
        <Serializable> Public Class M_BUYER_MASTER : Inherits FixedWidthRecord
            Public BuyDist, BuyBuyer, BuyName As String
            Public Sub New(Optional s As String = "")
                MyBase.New("BuyDist:2,BuyBuyer:4,BuyName:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_COMMODITY : Inherits FixedWidthRecord
            Public CmtDist, CmtCode, CmtName As String
            Public Sub New(Optional s As String = "")
                MyBase.New("CmtDist:2,CmtCode:12,CmtName:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_FIELD_MASTER : Inherits FixedWidthRecord
            Public FieldId, FieldName As String
            Public Sub New(Optional s As String = "")
                MyBase.New("FieldId:4,FieldName:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_IC_RULE : Inherits FixedWidthRecord
            Public IcrlDiNo, IcrlYrNo, IcrlRuleId, IcrlDesc As String
            Public Sub New(Optional s As String = "")
                MyBase.New("IcrlDiNo:2,IcrlYrNo:2,IcrlRuleId:8,IcrlDesc:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_PO_TYPE : Inherits FixedWidthRecord
            Public PotDist, PotType, PotDesc As String
            Public Sub New(Optional s As String = "")
                MyBase.New("PotDist:2,PotType:2,PotDesc:30", s)
            End Sub
        End Class
        <Serializable> Public Class PROGRAM_OPTION : Inherits FixedWidthRecord
            Public DiNo, PgName, Data As String
            Public Sub New(Optional s As String = "")
                MyBase.New("DiNo:2,PgName:6,Data:60", s)
            End Sub
        End Class
    End Class

    ''' <summary>Database MENU: its record classes.</summary>
    Public NotInheritable Class MENU
        Private Sub New()
        End Sub
        <Serializable> Public Class CONTROL : Inherits FixedWidthRecord
            Public Key, ProgName As String
            Public Sub New(Optional s As String = "")
                MyBase.New("Key:2,ProgName:30", s)
            End Sub
        End Class
        <Serializable> Public Class SCREEN_MASTER : Inherits FixedWidthRecord
            Public Screen As String
            Public Sub New(Optional s As String = "")
                MyBase.New("Screen:16", s)
            End Sub
        End Class
        <Serializable> Public Class SYSTEM : Inherits FixedWidthRecord
            Public SySystem As String
            Public Sub New(Optional s As String = "")
                MyBase.New("SySystem:16", s)
            End Sub
        End Class
        <Serializable> Public Class USERS : Inherits FixedWidthRecord
            Public DistNo, UserName, UserId As String
            Public Sub New(Optional s As String = "")
                MyBase.New("DistNo:2,UserName:8,UserId:8", s)
            End Sub
        End Class
    End Class

    ''' <summary>Database PERPAY: its record classes.</summary>
    Public NotInheritable Class PERPAY
        Private Sub New()
        End Sub
        <Serializable> Public Class BENEFIT_CTL : Inherits FixedWidthRecord
            Public Key As String
            Public Sub New(Optional s As String = "")
                MyBase.New("Key:2", s)
            End Sub
        End Class
        <Serializable> Public Class DISTRICT : Inherits FixedWidthRecord
            Public No, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("No:2,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class D_CALENDAR : Inherits FixedWidthRecord
            Public DiNo, YrNo, Calendar, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("DiNo:2,YrNo:2,Calendar:4,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class D_DIST_POSITION : Inherits FixedWidthRecord
            Public Dist, Year, Code, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("Dist:2,Year:2,Code:6,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class D_PC_CELL_VALUE : Inherits FixedWidthRecord
            Public PstDiNo, PstStepC As String
            Public Sub New(Optional s As String = "")
                MyBase.New("PstDiNo:2,PstStepC:2", s)
            End Sub
        End Class
        <Serializable> Public Class D_PC_POSITION : Inherits FixedWidthRecord
            Public Dist, Year, Code, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("Dist:2,Year:2,Code:6,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class D_PC_RANGE_DEF : Inherits FixedWidthRecord
            Public PraDist, PraDiNo, PraYrNo, PraSsNo, PraModelNo, PraRange, PraName As String
            Public Sub New(Optional s As String = "")
                MyBase.New("PraDist:2,PraDiNo:2,PraYrNo:2,PraSsNo:2,PraModelNo:2,PraRange:4,PraName:30", s)
            End Sub
        End Class
        <Serializable> Public Class D_PC_SCHEDULE : Inherits FixedWidthRecord
            Public DiNo, YrNo, No, ModelNo, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("DiNo:2,YrNo:2,No:2,ModelNo:2,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class D_SCHEDULE : Inherits FixedWidthRecord
            Public DiNo, YrNo, No, ModelNo, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("DiNo:2,YrNo:2,No:2,ModelNo:2,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class D_SCHED_MATRIX : Inherits FixedWidthRecord
            Public DiNo, YrNo, SsDiNo, SsYrNo, SsNo, SsModelNo, SsRange As String
            Public Sub New(Optional s As String = "")
                MyBase.New("DiNo:2,YrNo:2,SsDiNo:2,SsYrNo:2,SsNo:2,SsModelNo:2,SsRange:4", s)
            End Sub
        End Class
        <Serializable> Public Class GODFATHER : Inherits FixedWidthRecord
            Public DiNo, RecId, XxNo As String
            Public Sub New(Optional s As String = "")
                MyBase.New("DiNo:2,RecId:2,XxNo:8", s)
            End Sub
        End Class
        <Serializable> Public Class LOCATION : Inherits FixedWidthRecord
            Public DiNo, No, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("DiNo:2,No:4,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_ABS_REASON : Inherits FixedWidthRecord
            Public Dist, Code, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("Dist:2,Code:2,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_ABT_AC_RULES : Inherits FixedWidthRecord
            Public AcrDiNo, AcrLvg, AcrSy As String
            Public Sub New(Optional s As String = "")
                MyBase.New("AcrDiNo:2,AcrLvg:2,AcrSy:2", s)
            End Sub
        End Class
        <Serializable> Public Class M_ABT_AC_SCHED : Inherits FixedWidthRecord
            Public AcsDiNo, AcsCode, AcsName As String
            Public Sub New(Optional s As String = "")
                MyBase.New("AcsDiNo:2,AcsCode:2,AcsName:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_ABT_INDICES : Inherits FixedWidthRecord
            Public AbiDiNo, AbiLeaveGroup, AbiArNo As String
            Public Sub New(Optional s As String = "")
                MyBase.New("AbiDiNo:2,AbiLeaveGroup:2,AbiArNo:2", s)
            End Sub
        End Class
        <Serializable> Public Class M_ABT_LV_GROUP : Inherits FixedWidthRecord
            Public LvgDiNo, LvgCode, LvgName As String
            Public Sub New(Optional s As String = "")
                MyBase.New("LvgDiNo:2,LvgCode:2,LvgName:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_ABT_ROLL_CODE : Inherits FixedWidthRecord
            Public RocDiNo, RocCode, RocName As String
            Public Sub New(Optional s As String = "")
                MyBase.New("RocDiNo:2,RocCode:2,RocName:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_BARG_UNIT : Inherits FixedWidthRecord
            Public Dist, Code, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("Dist:2,Code:2,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_BOARD_DATES : Inherits FixedWidthRecord
            Public MbdDiNo, MbdYrNo As String
            Public Sub New(Optional s As String = "")
                MyBase.New("MbdDiNo:2,MbdYrNo:2", s)
            End Sub
        End Class
        <Serializable> Public Class M_BONUS_CODE : Inherits FixedWidthRecord
            Public MbcDiNo, MbcYrNo, MbcCode, MbcName As String
            Public Sub New(Optional s As String = "")
                MyBase.New("MbcDiNo:2,MbcYrNo:2,MbcCode:6,MbcName:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_CERTIF_LEVEL : Inherits FixedWidthRecord
            Public Code, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("Code:2,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_CERTIF_TYPE : Inherits FixedWidthRecord
            Public Code, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("Code:2,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_COMMENT_TYPE : Inherits FixedWidthRecord
            Public Dist, Code, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("Dist:2,Code:2,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_CONTRACT_TYPE : Inherits FixedWidthRecord
            Public Dist, Code, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("Dist:2,Code:2,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_CONTROL_GROUP : Inherits FixedWidthRecord
            Public McgDiNo, McgGroup, McgName As String
            Public Sub New(Optional s As String = "")
                MyBase.New("McgDiNo:2,McgGroup:4,McgName:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_COUNTRY_STATE : Inherits FixedWidthRecord
            Public Code, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("Code:2,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_COUNTY_LINK : Inherits FixedWidthRecord
            Public DiNo, YrNo, RecId, XxNo As String
            Public Sub New(Optional s As String = "")
                MyBase.New("DiNo:2,YrNo:2,RecId:2,XxNo:8", s)
            End Sub
        End Class
        <Serializable> Public Class M_CREDENTIAL : Inherits FixedWidthRecord
            Public Code, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("Code:8,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_CRED_MASTERS : Inherits FixedWidthRecord
            Public CrmCode, CrmName As String
            Public Sub New(Optional s As String = "")
                MyBase.New("CrmCode:8,CrmName:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_DED_RATE : Inherits FixedWidthRecord
            Public MdrDiNo, MdrCode, MdrVdNo As String
            Public Sub New(Optional s As String = "")
                MyBase.New("MdrDiNo:2,MdrCode:4,MdrVdNo:4", s)
            End Sub
        End Class
        <Serializable> Public Class M_DED_SCHEDULE : Inherits FixedWidthRecord
            Public MdsDiNo, MdsYrNo, MdsDedSched, MdsSeqNo, MdsDedSchedDesc As String
            Public Sub New(Optional s As String = "")
                MyBase.New("MdsDiNo:2,MdsYrNo:2,MdsDedSched:2,MdsSeqNo:2,MdsDedSchedDesc:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_DEGREE_TYPE : Inherits FixedWidthRecord
            Public Dist, Code, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("Dist:2,Code:2,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_DICTIONARY : Inherits FixedWidthRecord
            Public MdcFieldName, MdcName As String
            Public Sub New(Optional s As String = "")
                MyBase.New("MdcFieldName:16,MdcName:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_EMP_TYPE : Inherits FixedWidthRecord
            Public Dist, Code, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("Dist:2,Code:2,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_ETHNIC : Inherits FixedWidthRecord
            Public Code, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("Code:2,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_FREEZE_SSR : Inherits FixedWidthRecord
            Public FsrDiNo, FsrCode, FsrName As String
            Public Sub New(Optional s As String = "")
                MyBase.New("FsrDiNo:2,FsrCode:2,FsrName:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_FTE_TABLE : Inherits FixedWidthRecord
            Public FteDiNo, FteCode As String
            Public Sub New(Optional s As String = "")
                MyBase.New("FteDiNo:2,FteCode:2", s)
            End Sub
        End Class
        <Serializable> Public Class M_HANDICAP : Inherits FixedWidthRecord
            Public Dist, Code, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("Dist:2,Code:4,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_HOSPITAL : Inherits FixedWidthRecord
            Public Dist, Code, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("Dist:2,Code:4,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_IMMUNIZATION : Inherits FixedWidthRecord
            Public Dist, Code, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("Dist:2,Code:4,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_INSTITUTION : Inherits FixedWidthRecord
            Public Dist, Code, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("Dist:2,Code:6,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_INSUR_CARRIER : Inherits FixedWidthRecord
            Public Dist, Code, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("Dist:2,Code:4,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_INS_ED_COMP : Inherits FixedWidthRecord
            Public Dist, Code, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("Dist:2,Code:8,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_JOB_CAT : Inherits FixedWidthRecord
            Public Dist, Code, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("Dist:2,Code:4,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_JOB_CODE : Inherits FixedWidthRecord
            Public Dist, Code, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("Dist:2,Code:6,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_LANGUAGE : Inherits FixedWidthRecord
            Public Dist, Code, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("Dist:2,Code:2,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_MEDICAL : Inherits FixedWidthRecord
            Public Dist, Code, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("Dist:2,Code:4,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_PAF_CODES : Inherits FixedWidthRecord
            Public DiNo, Code, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("DiNo:2,Code:4,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_PAY_CODE : Inherits FixedWidthRecord
            Public No, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("No:2,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_PAY_DED_RULE : Inherits FixedWidthRecord
            Public PdrDiNo, PdrCode, PdrName As String
            Public Sub New(Optional s As String = "")
                MyBase.New("PdrDiNo:2,PdrCode:2,PdrName:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_PAY_NAME : Inherits FixedWidthRecord
            Public Yr, Paynam, SeqNo As String
            Public Sub New(Optional s As String = "")
                MyBase.New("Yr:2,Paynam:6,SeqNo:2", s)
            End Sub
        End Class
        <Serializable> Public Class M_PAY_SCHEDULE : Inherits FixedWidthRecord
            Public MpsDiNo, MpsYrNo, MpsPaySched, MpsSeqNo, MpsPaySchedDesc As String
            Public Sub New(Optional s As String = "")
                MyBase.New("MpsDiNo:2,MpsYrNo:2,MpsPaySched:6,MpsSeqNo:2,MpsPaySchedDesc:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_PAY_TYPE : Inherits FixedWidthRecord
            Public Code, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("Code:4,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_PC_BONUS_CODE : Inherits FixedWidthRecord
            Public MpbDiNo, MpbYrNo, MpbCode, MpbName As String
            Public Sub New(Optional s As String = "")
                MyBase.New("MpbDiNo:2,MpbYrNo:2,MpbCode:6,MpbName:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_PEND_RET_CODE : Inherits FixedWidthRecord
            Public PrsDiNo, PrsCode, PrsName As String
            Public Sub New(Optional s As String = "")
                MyBase.New("PrsDiNo:2,PrsCode:2,PrsName:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_PROGRAM_GRAD : Inherits FixedWidthRecord
            Public Dist, Code, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("Dist:2,Code:4,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_REFUSAL_REASON : Inherits FixedWidthRecord
            Public Dist, Code, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("Dist:2,Code:2,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_REPORT_CODE : Inherits FixedWidthRecord
            Public Dist, Code, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("Dist:2,Code:2,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_RET_SYSTEM : Inherits FixedWidthRecord
            Public MrsCode, MrsName As String
            Public Sub New(Optional s As String = "")
                MyBase.New("MrsCode:2,MrsName:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_SEN_CLASS : Inherits FixedWidthRecord
            Public Dist, Code, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("Dist:2,Code:2,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_SKILL_CODE : Inherits FixedWidthRecord
            Public Dist, Code, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("Dist:2,Code:4,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_STA_DEDUCTIONS : Inherits FixedWidthRecord
            Public MsdStaDedCode, MsdStaDedName As String
            Public Sub New(Optional s As String = "")
                MyBase.New("MsdStaDedCode:6,MsdStaDedName:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_STA_DED_PROFLE : Inherits FixedWidthRecord
            Public MspDiNo, MspProfile, MspSeqNo, MspName As String
            Public Sub New(Optional s As String = "")
                MyBase.New("MspDiNo:2,MspProfile:6,MspSeqNo:2,MspName:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_SUBJECT : Inherits FixedWidthRecord
            Public Dist, Code, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("Dist:2,Code:4,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_TERM_CODE : Inherits FixedWidthRecord
            Public Dist, Code, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("Dist:2,Code:2,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_TEST_MASTER : Inherits FixedWidthRecord
            Public Dist, Code, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("Dist:2,Code:2,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_WORK_SHIFT : Inherits FixedWidthRecord
            Public Dist, Code, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("Dist:2,Code:2,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class PROG_OPTION : Inherits FixedWidthRecord
            Public DiNo, ProgName, ParmData As String
            Public Sub New(Optional s As String = "")
                MyBase.New("DiNo:2,ProgName:6,ParmData:60", s)
            End Sub
        End Class
        <Serializable> Public Class RET_EDITS : Inherits FixedWidthRecord
            Public Rs, Ac, Pc, Cc As String
            Public Sub New(Optional s As String = "")
                MyBase.New("Rs:2,Ac:2,Pc:2,Cc:2", s)
            End Sub
        End Class
        <Serializable> Public Class VOLDED_FREQ : Inherits FixedWidthRecord
            Public Freq, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("Freq:2,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class VOL_DEDS : Inherits FixedWidthRecord
            Public No, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("No:4,Name:30", s)
            End Sub
        End Class
    End Class

    ''' <summary>Database QSSCUSTM: its record classes.</summary>
    Public NotInheritable Class QSSCUSTM
        Private Sub New()
        End Sub
        <Serializable> Public Class DISTRICT : Inherits FixedWidthRecord
            Public DistNo, Description As String
            Public Sub New(Optional s As String = "")
                MyBase.New("DistNo:2,Description:30", s)
            End Sub
        End Class
        <Serializable> Public Class USERSEC256 : Inherits FixedWidthRecord
            Public Program, Parms As String
            Public Sub New(Optional s As String = "")
                MyBase.New("Program:8,Parms:256", s)
            End Sub
        End Class
    End Class

    ''' <summary>Database STRSYS: its record classes.</summary>
    Public NotInheritable Class STRSYS
        Private Sub New()
        End Sub
        <Serializable> Public Class SITE : Inherits FixedWidthRecord
            Public DiNo, No, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("DiNo:2,No:4,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class STOCK_CLASS : Inherits FixedWidthRecord
            Public DiNo, No, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("DiNo:2,No:2,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class STOCK_SITE : Inherits FixedWidthRecord
            Public DiNo, YrNo, No, SkNo As String
            Public Sub New(Optional s As String = "")
                MyBase.New("DiNo:2,YrNo:2,No:4,SkNo:10", s)
            End Sub
        End Class
        <Serializable> Public Class STORES_SYSTEM : Inherits FixedWidthRecord
            Public DiNo, YrNo, WhNo As String
            Public Sub New(Optional s As String = "")
                MyBase.New("DiNo:2,YrNo:2,WhNo:2", s)
            End Sub
        End Class
        <Serializable> Public Class WAREHOUSE : Inherits FixedWidthRecord
            Public DiNo, No, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("DiNo:2,No:2,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class WHOUSE_LOCATOR : Inherits FixedWidthRecord
            Public DiNo, No, Name As String
            Public Sub New(Optional s As String = "")
                MyBase.New("DiNo:2,No:8,Name:30", s)
            End Sub
        End Class
        <Serializable> Public Class WHOUSE_SITE : Inherits FixedWidthRecord
            Public DiNo, YrNo, SiNo, WhouseNo As String
            Public Sub New(Optional s As String = "")
                MyBase.New("DiNo:2,YrNo:2,SiNo:4,WhouseNo:2", s)
            End Sub
        End Class
    End Class

    ''' <summary>Database SYSCTL: its record classes.</summary>
    Public NotInheritable Class SYSCTL
        Private Sub New()
        End Sub
        <Serializable> Public Class D_ACC_MODULE : Inherits FixedWidthRecord
            Public CmiClassId, CmiModId As String
            Public Sub New(Optional s As String = "")
                MyBase.New("CmiClassId:16,CmiModId:20", s)
            End Sub
        End Class
        <Serializable> Public Class D_ACC_USER_MOD : Inherits FixedWidthRecord
            Public UmiUserId, UmiAppId As String
            Public Sub New(Optional s As String = "")
                MyBase.New("UmiUserId:30,UmiAppId:16", s)
            End Sub
        End Class
        <Serializable> Public Class D_APPLICATION : Inherits FixedWidthRecord
            Public AppId, Desc As String
            Public Sub New(Optional s As String = "")
                MyBase.New("AppId:16,Desc:30", s)
            End Sub
        End Class
        <Serializable> Public Class D_CTL_OPTION : Inherits FixedWidthRecord
            Public UserUser, UserAcct As String
            Public Sub New(Optional s As String = "")
                MyBase.New("UserUser:8,UserAcct:30", s)
            End Sub
        End Class
        <Serializable> Public Class D_MENU : Inherits FixedWidthRecord
            Public MenuId, Desc As String
            Public Sub New(Optional s As String = "")
                MyBase.New("MenuId:48,Desc:30", s)
            End Sub
        End Class
        <Serializable> Public Class D_MODULE : Inherits FixedWidthRecord
            Public MiModId, Desc As String
            Public Sub New(Optional s As String = "")
                MyBase.New("MiModId:20,Desc:30", s)
            End Sub
        End Class
        <Serializable> Public Class D_TASK : Inherits FixedWidthRecord
            Public TiAppId, TiModId As String
            Public Sub New(Optional s As String = "")
                MyBase.New("TiAppId:16,TiModId:20", s)
            End Sub
        End Class
        <Serializable> Public Class D_USER : Inherits FixedWidthRecord
            Public UserId, UsUserUser As String
            Public Sub New(Optional s As String = "")
                MyBase.New("UserId:30,UsUserUser:8", s)
            End Sub
        End Class
        <Serializable> Public Class D_USER_CLASS : Inherits FixedWidthRecord
            Public UciUserId, UciClassId As String
            Public Sub New(Optional s As String = "")
                MyBase.New("UciUserId:30,UciClassId:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_CLASS : Inherits FixedWidthRecord
            Public ClassId, Desc As String
            Public Sub New(Optional s As String = "")
                MyBase.New("ClassId:30,Desc:30", s)
            End Sub
        End Class
        <Serializable> Public Class M_MASTERFILES : Inherits FixedWidthRecord
            Public Mfkey, Desc, DateTime As String
            Public Sub New(Optional s As String = "")
                MyBase.New("Mfkey:24,Desc:30,DateTime:16", s)
            End Sub
            ''' <summary>Decodes one M_MASTERFILES record (Mfkey "DB.RECORD", DateTime = that file's 16-character stamp).</summary>
            Public Function FromString(rec As String, serverDataType As String) As M_MASTERFILES
                Return DirectCast(StringToObject(rec, serverDataType), M_MASTERFILES)
            End Function
        End Class
    End Class

End Namespace

' ==============================================================================================
' Data documentation for the stand-in server (what its masterfile data must look like)
' ==============================================================================================
' Records
' * One record = one line of fixed-width text = New <DB>.<RECORD>(...).ToString(); its width is
'   GetSize(""). Fields follow the layout string passed in each class's constructor, in order,
'   each value left-aligned and padded with spaces (longer values are cut). Decoding Trim()s
'   every value. An array field ("BpkPlan:4*10") is Count slots of Width characters.
' * Reply packets carry Num_Recs records back to back, each exactly GetSize characters, and
'   Rec_Size = that same width (the static caches slice by Rec_Size, the non-static ones by GetSize).
' * The stand-in decodes a record with New K(line) or New K("").StringToObject(line, serverDataType);
'   fields are read by name with GetType(K).GetField(name).
'
' District and year values
' * District fields are 2 characters, zero-padded ("05"); year fields are 2 characters ("24").
'   The request key carries exactly that (district at 81-82, year at 87-88 of the 89-character
'   MSG), the caches compare these fields with the district/year as passed ("05", "24" from
'   frmMasterFiles) or PadLeft(2, "0"c) (link filters), and "00" marks district-wide rows.
' * Filter by the key: district-driven (D) records by their dist field, district/year (DY) by
'   dist and year field, year-driven (Y) by their year field; a blank district or year in the key
'   means "all". PERPAY.D_PC_CELL_VALUE has no year field: ignore the key's year there.
'   Schedule requests (D_PC_SCHEDULE / D_SCHEDULE) always carry a district ("00" when blank)
'   and "0" at position 89.
'
' Codes
' * Store each code as its cache pads it (list below: "zeros left" => "05", "spaces right" =>
'   "AB"); the caches pad the code field again into ComboCode.
'
' Special records and values
' * SYSCTL.M_MASTERFILES: one record per file; Mfkey = "DB.RECORD" (e.g. "PERPAY.M_JOB_CODE",
'   "PERPAY.D_PC_SCHEDULE", "PERPAY.D_SCHEDULE"), DateTime = the 16-character stamp that the
'   footer (status "03") of that file's replies carries in characters 65-80.
' * PERPAY.D_SCHEDULE has the same layout as PERPAY.D_PC_SCHEDULE: the STANDARD cache asks for
'   "D_SCHEDULE" but decodes the reply as D_PC_SCHEDULE. Both schedule caches keep only
'   ModelNo "00" records.
' * Link tables: PERPAY.M_COUNTY_LINK (DiNo, YrNo, RecId, XxNo): RecId "PS" XxNo = pay schedule
'   code padded to 6; "DS" XxNo = deduction schedule padded to 8; "SP" with YrNo "XX" and
'   XxNo = statutory deduction profile padded to 8. PERPAY.GODFATHER (DiNo, RecId, XxNo):
'   RecId "VF" with the VOLDED_FREQ Freq in XxNo characters 3-4 (e.g. "VF12"); "VD" with
'   XxNo = a VOL_DEDS No ("0012").
' * District-wide rows the linked lists start from: PERPAY.M_PAY_SCHEDULE MpsDiNo "00"
'   (MpsSeqNo "01" = one row per schedule), PERPAY.M_STA_DED_PROFLE MspDiNo "00" (MspSeqNo "01"),
'   PERPAY.M_DED_SCHEDULE MdsDiNo "00" (MdsSeqNo "01"). PERPAY.M_PAY_NAME: SeqNo "00" rows.
' * PERPAY.D_PC_RANGE_DEF: PraDist is the cache's district field, PraDiNo/PraYrNo/PraSsNo/
'   PraModelNo the combo filter; PERPAY.D_SCHED_MATRIX: DiNo/YrNo for the cache, SsDiNo/SsYrNo/
'   SsNo/SsModelNo/SsRange (range padded to 4) for the combo and lookup filters. Fill both.
' * BENMGT.M_PLAN_CODE.BpcDateEnd: a date CDate reads (e.g. "12/31/2030"), blank = no end date.
'   BENMGT.M_PACKAGE_CODE.BpkPlan: up to 10 plan codes of 4; "$USR" allows every plan.
' * PERPAY.RET_EDITS: Rs (retirement system, zeros left), Ac, Pc, Cc, 2 characters each.
'
' Cache of each record (from the code specs in src): kind (C code-driven, D district-driven,
' DY district/year-driven, Y year-driven), code field (length, padding), desc/dist/year fields.
'   BENMGT.D_PLAN_LEVEL               D  code BplPlan (4, spaces right), desc BplLevel, dist BplDist
'   BENMGT.M_BEN_FTE_TBL              D  code BftBuNo (2, zeros left), desc BftAllocOpt, dist BftDist
'   BENMGT.M_BEN_STATUS               D  code BbsStatus (2, spaces right), desc BbsName, dist BbsDist
'   BENMGT.M_DEPENDENT_CODE           D  code BdcRelation (2, spaces right), desc BdcName, dist BdcDist
'   BENMGT.M_LEVEL_CODE               D  code BlcLevel (4, spaces right), desc BlcName, dist BlcDist
'   BENMGT.M_PACKAGE_CODE             D  code BpkPackage (2, spaces right), desc BpkName, dist BpkDist
'   BENMGT.M_PKG_ASSIGN               D  code BpaSsNo (2, zeros left), desc BpaPackage, dist BpaDiNo
'   BENMGT.M_PLAN_CODE                D  code BpcPlan (4, spaces right), desc BpcName, dist BpcDist
'   ECOMRC.D_ECOM_USER_XREF           C  code EcuxId (8, spaces right), desc EcuxUser
'   ECOMRC.M_ECOM_ID_MASTER           C  code EcidId (8, spaces right), desc EcidName
'   FASSET.ACQ_REASON                 D  code Code (2, spaces right), desc Name, dist Dist
'   FASSET.ASSET_TYPE                 D  code No (4, zeros left), desc Name, dist DiNo
'   FASSET.CATEGORY                   D  code No (2, zeros left), desc Name, dist DiNo
'   FASSET.CONDITION                  D  code Code (2, spaces right), desc Name, dist Dist
'   FASSET.DISP_REASON                D  code Code (2, spaces right), desc Name, dist Dist
'   FASSET.DISTRICT                   D  code No (2, zeros left), desc Name, dist No
'   FASSET.D_BC_LOCATION              D  code BcLocn (8, spaces right), desc Descriptor, dist DiNo
'   FASSET.M_BUILDING                 D  code BuBldg (8, spaces right), desc BuName, dist BuDiNo
'   FASSET.M_INV_SET                  C  code InvSet (8, spaces right), desc InvSetDesc
'   FASSET.M_ROOM                     D  code RmRoom (8, spaces right), desc RmName, dist RmDiNo
'   FASSET.SITE                       D  code No (4, zeros left), desc Name, dist DiNo
'   GLDSYS.CSSF_OPTION                D  code Key (2, spaces right), desc SuperName, dist CssfDiNo
'   GLDSYS.DISTRICT                   Y  code No (2, zeros left), desc Name, year YrNo
'   GLDSYS.D_MSG_LIBRARY              D  code MsgType (2, spaces right), desc MsgId, dist MsgDist
'   GLDSYS.M_BUYER_MASTER             D  code BuyBuyer (4, spaces right), desc BuyName, dist BuyDist
'   GLDSYS.M_COMMODITY                D  code CmtCode (12, spaces right), desc CmtName, dist CmtDist
'   GLDSYS.M_FIELD_MASTER             C  code FieldId (4, spaces right), desc FieldName
'   GLDSYS.M_IC_RULE                  DY code IcrlRuleId (8, spaces right), desc IcrlDesc, dist IcrlDiNo, year IcrlYrNo
'   GLDSYS.M_PO_TYPE                  D  code PotType (2, spaces right), desc PotDesc, dist PotDist
'   GLDSYS.PROGRAM_OPTION             D  code PgName (6, spaces right), desc Data, dist DiNo
'   MENU.CONTROL                      C  code Key (2, spaces right), desc ProgName
'   MENU.SCREEN_MASTER                C  code Screen (16, spaces right)
'   MENU.SYSTEM                       C  code SySystem (16, spaces right)
'   MENU.USERS                        D  code UserName (8, spaces right), desc UserId, dist DistNo
'   PERPAY.BENEFIT_CTL                C  code Key (2, spaces right)
'   PERPAY.DISTRICT                   C  code No (2, zeros left), desc Name
'   PERPAY.D_CALENDAR                 DY code Calendar (4, spaces right), desc Name, dist DiNo, year YrNo
'   PERPAY.D_DIST_POSITION            DY code Code (6, zeros left), desc Name, dist Dist, year Year
'   PERPAY.D_PC_CELL_VALUE            DY code PstStepC (2, zeros left), dist PstDiNo
'   PERPAY.D_PC_POSITION              DY code Code (6, zeros left), desc Name, dist Dist, year Year
'   PERPAY.D_PC_RANGE_DEF             DY code PraRange (4, spaces right), desc PraName, dist PraDist, year PraYrNo
'   PERPAY.D_PC_SCHEDULE (ENHANCED)   DY code No (2, zeros left), desc Name, dist DiNo, year YrNo
'   PERPAY.D_SCHEDULE (STANDARD)      DY code No (2, zeros left), desc Name, dist DiNo, year YrNo
'   PERPAY.D_SCHED_MATRIX             DY code SsRange (4, spaces right), dist DiNo, year YrNo
'   PERPAY.GODFATHER                  D  code RecId (2, spaces right), desc XxNo, dist DiNo
'   PERPAY.LOCATION                   D  code No (4, zeros left), desc Name, dist DiNo
'   PERPAY.M_ABS_REASON               D  code Code (2, spaces right), desc Name, dist Dist
'   PERPAY.M_ABT_AC_RULES             D  code AcrLvg (2, spaces right), desc AcrSy, dist AcrDiNo
'   PERPAY.M_ABT_AC_SCHED             D  code AcsCode (2, spaces right), desc AcsName, dist AcsDiNo
'   PERPAY.M_ABT_INDICES              D  code AbiLeaveGroup (2, spaces right), desc AbiArNo, dist AbiDiNo
'   PERPAY.M_ABT_LV_GROUP             D  code LvgCode (2, spaces right), desc LvgName, dist LvgDiNo
'   PERPAY.M_ABT_ROLL_CODE            D  code RocCode (2, spaces right), desc RocName, dist RocDiNo
'   PERPAY.M_BARG_UNIT                D  code Code (2, zeros left), desc Name, dist Dist
'   PERPAY.M_BOARD_DATES              DY code MbdYrNo (2, zeros left), desc MbdYrNo, dist MbdDiNo, year MbdYrNo
'   PERPAY.M_BONUS_CODE               DY code MbcCode (6, spaces right), desc MbcName, dist MbcDiNo, year MbcYrNo
'   PERPAY.M_CERTIF_LEVEL             C  code Code (2, zeros left), desc Name
'   PERPAY.M_CERTIF_TYPE              C  code Code (2, spaces right), desc Name
'   PERPAY.M_COMMENT_TYPE             D  code Code (2, spaces right), desc Name, dist Dist
'   PERPAY.M_CONTRACT_TYPE            D  code Code (2, spaces right), desc Name, dist Dist
'   PERPAY.M_CONTROL_GROUP            D  code McgGroup (4, spaces right), desc McgName, dist McgDiNo
'   PERPAY.M_COUNTRY_STATE            C  code Code (2, spaces right), desc Name
'   PERPAY.M_COUNTY_LINK              DY code RecId (2, spaces right), desc XxNo, dist DiNo, year YrNo
'   PERPAY.M_CREDENTIAL               C  code Code (8, spaces right), desc Name
'   PERPAY.M_CRED_MASTERS             C  code CrmCode (8, spaces right), desc CrmName
'   PERPAY.M_DED_RATE                 D  code MdrCode (4, spaces right), desc MdrVdNo, dist MdrDiNo
'   PERPAY.M_DED_SCHEDULE             DY code MdsDedSched (2, spaces right), desc MdsDedSchedDesc, dist MdsDiNo, year MdsYrNo
'   PERPAY.M_DEGREE_TYPE              D  code Code (2, spaces right), desc Name, dist Dist
'   PERPAY.M_DICTIONARY               C  code MdcFieldName (16, spaces right), desc MdcName
'   PERPAY.M_EMP_TYPE                 D  code Code (2, spaces right), desc Name, dist Dist
'   PERPAY.M_ETHNIC                   C  code Code (2, spaces right), desc Name
'   PERPAY.M_FREEZE_SSR               D  code FsrCode (2, spaces right), desc FsrName, dist FsrDiNo
'   PERPAY.M_FTE_TABLE                D  code FteCode (2, spaces right), dist FteDiNo
'   PERPAY.M_HANDICAP                 D  code Code (4, spaces right), desc Name, dist Dist
'   PERPAY.M_HOSPITAL                 D  code Code (4, spaces right), desc Name, dist Dist
'   PERPAY.M_IMMUNIZATION             D  code Code (4, spaces right), desc Name, dist Dist
'   PERPAY.M_INSTITUTION              D  code Code (6, zeros left), desc Name, dist Dist
'   PERPAY.M_INSUR_CARRIER            D  code Code (4, spaces right), desc Name, dist Dist
'   PERPAY.M_INS_ED_COMP              D  code Code (8, zeros left), desc Name, dist Dist
'   PERPAY.M_JOB_CAT                  D  code Code (4, zeros left), desc Name, dist Dist
'   PERPAY.M_JOB_CODE                 D  code Code (6, zeros left), desc Name, dist Dist
'   PERPAY.M_LANGUAGE                 D  code Code (2, spaces right), desc Name, dist Dist
'   PERPAY.M_MEDICAL                  D  code Code (4, spaces right), desc Name, dist Dist
'   PERPAY.M_PAF_CODES                D  code Code (4, spaces right), desc Name, dist DiNo
'   PERPAY.M_PAY_CODE                 C  code No (2, zeros left), desc Name
'   PERPAY.M_PAY_DED_RULE             D  code PdrCode (2, spaces right), desc PdrName, dist PdrDiNo
'   PERPAY.M_PAY_NAME                 Y  code Paynam (6, spaces right), year Yr
'   PERPAY.M_PAY_SCHEDULE             Y  code MpsPaySched (6, spaces right), desc MpsPaySchedDesc, year MpsYrNo
'   PERPAY.M_PAY_TYPE                 C  code Code (4, spaces right), desc Name
'   PERPAY.M_PC_BONUS_CODE            DY code MpbCode (6, spaces right), desc MpbName, dist MpbDiNo, year MpbYrNo
'   PERPAY.M_PEND_RET_CODE            D  code PrsCode (2, zeros left), desc PrsName, dist PrsDiNo
'   PERPAY.M_PROGRAM_GRAD             D  code Code (4, zeros left), desc Name, dist Dist
'   PERPAY.M_REFUSAL_REASON           D  code Code (2, spaces right), desc Name, dist Dist
'   PERPAY.M_REPORT_CODE              D  code Code (2, zeros left), desc Name, dist Dist
'   PERPAY.M_RET_SYSTEM               C  code MrsCode (2, zeros left), desc MrsName
'   PERPAY.M_SEN_CLASS                D  code Code (2, spaces right), desc Name, dist Dist
'   PERPAY.M_SKILL_CODE               D  code Code (4, spaces right), desc Name, dist Dist
'   PERPAY.M_STA_DEDUCTIONS           C  code MsdStaDedCode (6, spaces right), desc MsdStaDedName
'   PERPAY.M_STA_DED_PROFLE           C  code MspProfile (6, spaces right), desc MspName
'   PERPAY.M_SUBJECT                  D  code Code (4, zeros left), desc Name, dist Dist
'   PERPAY.M_TERM_CODE                D  code Code (2, spaces right), desc Name, dist Dist
'   PERPAY.M_TEST_MASTER              D  code Code (2, spaces right), desc Name, dist Dist
'   PERPAY.M_WORK_SHIFT               D  code Code (2, spaces right), desc Name, dist Dist
'   PERPAY.PROG_OPTION                D  code ProgName (6, spaces right), desc ParmData, dist DiNo
'   PERPAY.RET_EDITS                  C  code Rs (2, zeros left), desc Rs
'   PERPAY.VOLDED_FREQ                C  code Freq (2, zeros left), desc Name
'   PERPAY.VOL_DEDS                   C  code No (4, zeros left), desc Name
'   QSSCUSTM.DISTRICT                 C  code DistNo (2, spaces right), desc Description
'   QSSCUSTM.USERSEC256               C  code Program (8, spaces right), desc Parms
'   STRSYS.SITE                       D  code No (4, spaces right), desc Name, dist DiNo
'   STRSYS.STOCK_CLASS                D  code No (2, spaces right), desc Name, dist DiNo
'   STRSYS.STOCK_SITE                 DY code No (4, spaces right), desc SkNo, dist DiNo, year YrNo
'   STRSYS.STORES_SYSTEM              DY code WhNo (2, spaces right), dist DiNo, year YrNo
'   STRSYS.WAREHOUSE                  D  code No (2, spaces right), desc Name, dist DiNo
'   STRSYS.WHOUSE_LOCATOR             D  code No (8, spaces right), desc Name, dist DiNo
'   STRSYS.WHOUSE_SITE                DY code SiNo (4, spaces right), desc WhouseNo, dist DiNo, year YrNo
'   SYSCTL.D_ACC_MODULE               C  code CmiClassId (16, spaces right), desc CmiModId
'   SYSCTL.D_ACC_USER_MOD             C  code UmiUserId (30, spaces right), desc UmiAppId
'   SYSCTL.D_APPLICATION              C  code AppId (16, spaces right), desc Desc
'   SYSCTL.D_CTL_OPTION               C  code UserUser (8, spaces right), desc UserAcct
'   SYSCTL.D_MENU                     C  code MenuId (48, spaces right), desc Desc
'   SYSCTL.D_MODULE                   C  code MiModId (20, spaces right), desc Desc
'   SYSCTL.D_TASK                     C  code TiAppId (16, spaces right), desc TiModId
'   SYSCTL.D_USER                     C  code UserId (30, spaces right), desc UsUserUser
'   SYSCTL.D_USER_CLASS               C  code UciUserId (30, spaces right), desc UciClassId
'   SYSCTL.M_CLASS                    C  code ClassId (30, spaces right), desc Desc
'   SYSCTL.M_MASTERFILES              C  code Mfkey (24, spaces right), desc Desc