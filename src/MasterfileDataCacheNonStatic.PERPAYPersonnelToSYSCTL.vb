' Gives each masterfile table of the PERPAY, QSSCUSTM, STRSYS and SYSCTL databases its own nested
' cache class, and each of these classes only overrides CodeSpecInt to hand a generic base class a
' MasterfileCodeSpec for that table. The spec arguments line up with the base class chosen. Every
' CodeDrivenMasterfileBaseClass subclass passes empty sixth and seventh strings. Every
' DistrictDrivenMasterfileBaseClass subclass fills only the sixth string, and every
' DistrictYearDrivenMasterfileBaseClass subclass fills both. Each getter builds a new spec on
' every call, so no spec instance is shared between caches or between reads.
Partial Public NotInheritable Class MasterfileDataCacheNonStatic
    Partial Public Class PERPAY_M_PAY_DED_RULE_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of LorroZo.Databases.PERPAY.M_PAY_DED_RULE)

        ''' <summary>
        ''' Protected and ReadOnly, so only the base class and its subclasses read the spec and
        ''' nothing can assign it; changing a value in one of these overrides alters only the spec
        ''' that one cache reports.
        ''' </summary>
        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' A space character is always paired with True in the third place in this class,
                ' and '0' with False; no spec here mixes them. The sixth string, PdrDiNo, is
                ' filled and the seventh is left empty, as in every district-driven spec here.
                Return New MasterfileCodeSpec(2, " "c, True, "PdrCode", "PdrName", "PdrDiNo", "", "Deduction Rule Codes")
            End Get
        End Property

    End Class


    ''' <summary>
    ''' The single-line ": Inherits" form used from here on declares the same inheritance as the
    ''' separate Inherits line above.
    ''' </summary>
    Public Class PERPAY_M_DED_RATE_CACHE : Inherits DistrictDrivenMasterfileBaseClass(Of LorroZo.Databases.PERPAY.M_DED_RATE)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' Width 4 here against 2 for deduction rules shows that the first argument belongs
                ' to each table rather than to its base class; widths 2 and 4 both appear under
                ' every one of the three bases.
                Return New MasterfileCodeSpec(4, " "c, True, "MdrCode", "MdrVdNo", "MdrDiNo", "", "Deduction Rate")
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Code-driven, with both the sixth and seventh strings empty, as in every
    ''' CodeDrivenMasterfileBaseClass subclass in this class.
    ''' </summary>
    Public Class PERPAY_DISTRICT_CACHE : Inherits CodeDrivenMasterfileBaseClass(Of LorroZo.Databases.PERPAY.DISTRICT)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' The '0' and False pairing again; this spec uses the plain No and Name fields
                ' rather than prefixed names such as PdrCode.
                Return New MasterfileCodeSpec(2, "0"c, False, "No", "Name", "", "", "District Records")
            End Get
        End Property

    End Class

    ''' <summary>
    ''' The year-driven base is the only one whose subclasses fill the seventh string as well as the
    ''' sixth, and all four such subclasses here do so.
    ''' </summary>
    Public Class PERPAY_M_BOARD_DATES_CACHE : Inherits DistrictYearDrivenMasterfileBaseClass(Of LorroZo.Databases.PERPAY.M_BOARD_DATES)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' MbdYrNo is given as the code, the fifth string and the year field, so one field
                ' fills all three places for board dates, with MbdDiNo as the district field.
                Return New MasterfileCodeSpec(2, "0"c, False, "MbdYrNo", "MbdYrNo", "MbdDiNo", "MbdYrNo", "Board Dates")
            End Get
        End Property

    End Class

    Public Class PERPAY_M_CERTIF_LEVEL_CACHE : Inherits CodeDrivenMasterfileBaseClass(Of LorroZo.Databases.PERPAY.M_CERTIF_LEVEL)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' Certificate levels and certificate types share width 2 but differ in character
                ' and flag ('0' and False here, space and True for types), so each table's pairing
                ' is set on its own.
                Return New MasterfileCodeSpec(2, "0"c, False, "Code", "Name", "", "", "Certificate Levels")
            End Get
        End Property

    End Class

    Public Class PERPAY_M_CERTIF_TYPE_CACHE : Inherits CodeDrivenMasterfileBaseClass(Of LorroZo.Databases.PERPAY.M_CERTIF_TYPE)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, " "c, True, "Code", "Name", "", "", "Certificate Types")
            End Get
        End Property

    End Class

    Public Class PERPAY_M_CREDENTIAL_CACHE : Inherits CodeDrivenMasterfileBaseClass(Of LorroZo.Databases.PERPAY.M_CREDENTIAL)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' Width 8 with a space and True; the credential master cache below passes the same
                ' values under Crm-prefixed field names.
                Return New MasterfileCodeSpec(8, " "c, True, "Code", "Name", "", "", "Credentials")
            End Get
        End Property

    End Class

    Public Class PERPAY_M_CRED_MASTERS_CACHE : Inherits CodeDrivenMasterfileBaseClass(Of LorroZo.Databases.PERPAY.M_CRED_MASTERS)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(8, " "c, True, "CrmCode", "CrmName", "", "", "Credentials Master")
            End Get
        End Property

    End Class

    Public Class PERPAY_M_DEGREE_TYPE_CACHE : Inherits DistrictDrivenMasterfileBaseClass(Of LorroZo.Databases.PERPAY.M_DEGREE_TYPE)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' The sixth string varies per table and is spelled as that table's own field: Dist
                ' from here on in most PERPAY caches, PdrDiNo or MdrDiNo above, and DiNo in the
                ' STRSYS caches.
                Return New MasterfileCodeSpec(2, " "c, True, "Code", "Name", "Dist", "", "Degree Types")
            End Get
        End Property

    End Class

    Public Class PERPAY_M_HANDICAP_CACHE : Inherits DistrictDrivenMasterfileBaseClass(Of LorroZo.Databases.PERPAY.M_HANDICAP)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(4, " "c, True, "Code", "Name", "Dist", "", "Handicap")
            End Get
        End Property

    End Class

    Public Class PERPAY_M_HOSPITAL_CACHE : Inherits DistrictDrivenMasterfileBaseClass(Of LorroZo.Databases.PERPAY.M_HOSPITAL)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(4, " "c, True, "Code", "Name", "Dist", "", "Hospital Codes")
            End Get
        End Property

    End Class

    Public Class PERPAY_M_COMMENT_TYPE_CACHE : Inherits DistrictDrivenMasterfileBaseClass(Of LorroZo.Databases.PERPAY.M_COMMENT_TYPE)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, " "c, True, "Code", "Name", "Dist", "", "Comment Types")
            End Get
        End Property

    End Class

    Public Class PERPAY_M_IMMUNIZATION_CACHE : Inherits DistrictDrivenMasterfileBaseClass(Of LorroZo.Databases.PERPAY.M_IMMUNIZATION)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(4, " "c, True, "Code", "Name", "Dist", "", "Immunization")
            End Get
        End Property

    End Class

    Public Class PERPAY_M_INS_ED_COMP_CACHE : Inherits DistrictDrivenMasterfileBaseClass(Of LorroZo.Databases.PERPAY.M_INS_ED_COMP)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' Width 8 with '0' and False is the widest zero-character spec here; every other
                ' '0' spec uses 2, 4 or 6.
                Return New MasterfileCodeSpec(8, "0"c, False, "Code", "Name", "Dist", "", "Inservice ed component")
            End Get
        End Property

    End Class

    Public Class PERPAY_M_INSTITUTION_CACHE : Inherits DistrictDrivenMasterfileBaseClass(Of LorroZo.Databases.PERPAY.M_INSTITUTION)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' Width 6 appears only here and in the program option cache, which pairs it with a
                ' space and True instead.
                Return New MasterfileCodeSpec(6, "0"c, False, "Code", "Name", "Dist", "", "Institutions (Colleges)")
            End Get
        End Property

    End Class

    Public Class PERPAY_M_INSUR_CARRIER_CACHE : Inherits DistrictDrivenMasterfileBaseClass(Of LorroZo.Databases.PERPAY.M_INSUR_CARRIER)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(4, " "c, True, "Code", "Name", "Dist", "", "Insurance carrier")
            End Get
        End Property

    End Class

    Public Class PERPAY_M_MEDICAL_CACHE : Inherits DistrictDrivenMasterfileBaseClass(Of LorroZo.Databases.PERPAY.M_MEDICAL)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(4, " "c, True, "Code", "Name", "Dist", "", "Medical Codes")
            End Get
        End Property

    End Class

    Public Class PERPAY_M_PROGRAM_GRAD_CACHE : Inherits DistrictDrivenMasterfileBaseClass(Of LorroZo.Databases.PERPAY.M_PROGRAM_GRAD)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' Program of graduation and subject codes both use width 4 with '0' and False,
                ' unlike the space-character width-4 caches around them.
                Return New MasterfileCodeSpec(4, "0"c, False, "Code", "Name", "Dist", "", "Program of Graduation")
            End Get
        End Property

    End Class

    Public Class PERPAY_M_SKILL_CODE_CACHE : Inherits DistrictDrivenMasterfileBaseClass(Of LorroZo.Databases.PERPAY.M_SKILL_CODE)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(4, " "c, True, "Code", "Name", "Dist", "", "Skill Codes")
            End Get
        End Property

    End Class

    Public Class PERPAY_M_SUBJECT_CACHE : Inherits DistrictDrivenMasterfileBaseClass(Of LorroZo.Databases.PERPAY.M_SUBJECT)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(4, "0"c, False, "Code", "Name", "Dist", "", "Subject Codes")
            End Get
        End Property

    End Class

    Public Class PERPAY_BENEFIT_CTL_CACHE : Inherits CodeDrivenMasterfileBaseClass(Of LorroZo.Databases.PERPAY.BENEFIT_CTL)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' The fifth string is empty and the code field is Key. With the sixth and seventh
                ' places also empty, Key is the only field this spec names.
                Return New MasterfileCodeSpec(2, " "c, True, "Key", "", "", "", "Benefit Control")
            End Get
        End Property

    End Class

    Public Class PERPAY_M_ABS_REASON_CACHE : Inherits DistrictDrivenMasterfileBaseClass(Of LorroZo.Databases.PERPAY.M_ABS_REASON)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, " "c, True, "Code", "Name", "Dist", "", "Absence Reasons")
            End Get
        End Property

    End Class

    Public Class PERPAY_M_ABT_AC_RULES_CACHE : Inherits DistrictDrivenMasterfileBaseClass(Of LorroZo.Databases.PERPAY.M_ABT_AC_RULES)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' The four accrual caches prefix every field string with their own tag (Acr, Acs,
                ' Abi, Roc), and this one pairs AcrLvg with AcrSy rather than a code and name
                ' pair.
                Return New MasterfileCodeSpec(2, " "c, True, "AcrLvg", "AcrSy", "AcrDiNo", "", "Accrual Rules")
            End Get
        End Property

    End Class

    Public Class PERPAY_M_ABT_AC_SCHED_CACHE : Inherits DistrictDrivenMasterfileBaseClass(Of LorroZo.Databases.PERPAY.M_ABT_AC_SCHED)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, " "c, True, "AcsCode", "AcsName", "AcsDiNo", "", "Accrual Schedule")
            End Get
        End Property

    End Class

    Public Class PERPAY_M_ABT_INDICES_CACHE : Inherits DistrictDrivenMasterfileBaseClass(Of LorroZo.Databases.PERPAY.M_ABT_INDICES)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' The fifth string here is AbiArNo, an Abi-prefixed field rather than a name
                ' field, and the district field is AbiDiNo.
                Return New MasterfileCodeSpec(2, " "c, True, "AbiLeaveGroup", "AbiArNo", "AbiDiNo", "", "Accrual Indices")
            End Get
        End Property

    End Class

    Public Class PERPAY_M_ABT_ROLL_CODE_CACHE : Inherits DistrictDrivenMasterfileBaseClass(Of LorroZo.Databases.PERPAY.M_ABT_ROLL_CODE)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, " "c, True, "RocCode", "RocName", "RocDiNo", "", "Roll Codes")
            End Get
        End Property

    End Class

    Public Class PERPAY_M_DICTIONARY_CACHE : Inherits CodeDrivenMasterfileBaseClass(Of LorroZo.Databases.PERPAY.M_DICTIONARY)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' Width 16 is the widest among the PERPAY caches; the code string here is
                ' MdcFieldName.
                Return New MasterfileCodeSpec(16, " "c, True, "MdcFieldName", "MdcName", "", "", "Dictionary")
            End Get
        End Property

    End Class

    Public Class PERPAY_M_FTE_TABLE_CACHE : Inherits DistrictDrivenMasterfileBaseClass(Of LorroZo.Databases.PERPAY.M_FTE_TABLE)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' Like Benefit Control, this spec leaves the fifth string empty. Unlike it, the
                ' spec names a district field, FteDiNo, which fits its district-driven base.
                Return New MasterfileCodeSpec(2, " "c, True, "FteCode", "", "FteDiNo", "", "FTE Allocation Table")
            End Get
        End Property

    End Class

    Public Class PERPAY_M_WORK_SHIFT_CACHE : Inherits DistrictDrivenMasterfileBaseClass(Of LorroZo.Databases.PERPAY.M_WORK_SHIFT)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, " "c, True, "Code", "Name", "Dist", "", "Work Shift")
            End Get
        End Property

    End Class

    Public Class PERPAY_PROG_OPTION_CACHE : Inherits DistrictDrivenMasterfileBaseClass(Of LorroZo.Databases.PERPAY.PROG_OPTION)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' ProgName and ParmData fill the code and fifth places. The district field is
                ' spelled DiNo, the same spelling the STRSYS caches use.
                Return New MasterfileCodeSpec(6, " "c, True, "ProgName", "ParmData", "DiNo", "", "Program Option")
            End Get
        End Property

    End Class

    Public Class PERPAY_M_REFUSAL_REASON_CACHE : Inherits DistrictDrivenMasterfileBaseClass(Of LorroZo.Databases.PERPAY.M_REFUSAL_REASON)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, " "c, True, "Code", "Name", "Dist", "", "Refusal Reason")
            End Get
        End Property

    End Class

    Public Class PERPAY_M_TEST_MASTER_CACHE : Inherits DistrictDrivenMasterfileBaseClass(Of LorroZo.Databases.PERPAY.M_TEST_MASTER)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, " "c, True, "Code", "Name", "Dist", "", "Test Master")
            End Get
        End Property

    End Class

    ''' <summary>
    ''' PERPAY and QSSCUSTM each have a DISTRICT record type, and each gets its own cache because
    ''' the generic argument differs. Their specs differ as well: '0', False, No and Name there
    ''' against a space, True, DistNo and Description here.
    ''' </summary>
    Public Class QSSCUSTM_DISTRICT_CACHE : Inherits CodeDrivenMasterfileBaseClass(Of LorroZo.Databases.QSSCUSTM.DISTRICT)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, " "c, True, "DistNo", "Description", "", "", "District")
            End Get
        End Property

    End Class

    Public Class QSSCUSTM_USERSEC256_CACHE : Inherits CodeDrivenMasterfileBaseClass(Of LorroZo.Databases.QSSCUSTM.USERSEC256)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' Width 8 with Program and Parms, a shape close to the PERPAY program option
                ' cache. This one is code-driven and names no district field.
                Return New MasterfileCodeSpec(8, " "c, True, "Program", "Parms", "", "", "Usersec")
            End Get
        End Property

    End Class

    Public Class STRSYS_SITE_CACHE : Inherits DistrictDrivenMasterfileBaseClass(Of LorroZo.Databases.STRSYS.SITE)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' Every STRSYS district-driven cache here names its district field DiNo.
                Return New MasterfileCodeSpec(4, " "c, True, "No", "Name", "DiNo", "", "Sites")
            End Get
        End Property

    End Class

    Public Class STRSYS_STOCK_CLASS_CACHE : Inherits DistrictDrivenMasterfileBaseClass(Of LorroZo.Databases.STRSYS.STOCK_CLASS)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, " "c, True, "No", "Name", "DiNo", "", "Stock Classes")
            End Get
        End Property

    End Class

    Public Class STRSYS_STOCK_SITE_CACHE : Inherits DistrictYearDrivenMasterfileBaseClass(Of LorroZo.Databases.STRSYS.STOCK_SITE)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' Stock site parameters use width 4 with No and SkNo and fill both DiNo and YrNo,
                ' as the year-driven base's subclasses here all do.
                Return New MasterfileCodeSpec(4, " "c, True, "No", "SkNo", "DiNo", "YrNo", "Stock Site Parameters")
            End Get
        End Property

    End Class

    Public Class STRSYS_STORES_SYSTEM_CACHE : Inherits DistrictYearDrivenMasterfileBaseClass(Of LorroZo.Databases.STRSYS.STORES_SYSTEM)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' The fifth string is empty, as with Benefit Control and the FTE table, so this
                ' spec names a code, a district and a year field but nothing in the fifth place.
                Return New MasterfileCodeSpec(2, " "c, True, "WhNo", "", "DiNo", "YrNo", "Stores System")
            End Get
        End Property

    End Class

    Public Class STRSYS_WAREHOUSE_CACHE : Inherits DistrictDrivenMasterfileBaseClass(Of LorroZo.Databases.STRSYS.WAREHOUSE)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, " "c, True, "No", "Name", "DiNo", "", "Warehouses")
            End Get
        End Property

    End Class


    Public Class STRSYS_WHOUSE_LOCATOR_CACHE : Inherits DistrictDrivenMasterfileBaseClass(Of LorroZo.Databases.STRSYS.WHOUSE_LOCATOR)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' Locators get width 8 against width 2 for warehouses, though both use No, Name
                ' and DiNo.
                Return New MasterfileCodeSpec(8, " "c, True, "No", "Name", "DiNo", "", "Warehouse Locators")
            End Get
        End Property

    End Class

    Public Class STRSYS_WHOUSE_SITE_CACHE : Inherits DistrictYearDrivenMasterfileBaseClass(Of LorroZo.Databases.STRSYS.WHOUSE_SITE)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' The year-driven STRSYS caches spell their fields DiNo and YrNo, while the PERPAY
                ' board dates cache uses MbdDiNo and MbdYrNo.
                Return New MasterfileCodeSpec(4, " "c, True, "SiNo", "WhouseNo", "DiNo", "YrNo", "Warehouse Site Parameters")
            End Get
        End Property

    End Class

    Public Class SYSCTL_D_MODULE_CACHE : Inherits CodeDrivenMasterfileBaseClass(Of LorroZo.Databases.SYSCTL.D_MODULE)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' Every SYSCTL cache here is code-driven and passes no district or year field;
                ' their widths range from 8 to 48.
                Return New MasterfileCodeSpec(20, " "c, True, "MiModId", "Desc", "", "", "Module")
            End Get
        End Property

    End Class

    Public Class SYSCTL_D_ACC_MODULE_CACHE : Inherits CodeDrivenMasterfileBaseClass(Of LorroZo.Databases.SYSCTL.D_ACC_MODULE)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(16, " "c, True, "CmiClassId", "CmiModId", "", "", "Module")
            End Get
        End Property

    End Class

    Public Class SYSCTL_D_ACC_USER_MOD_CACHE : Inherits CodeDrivenMasterfileBaseClass(Of LorroZo.Databases.SYSCTL.D_ACC_USER_MOD)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' Width 30 is shared by the user-module, user-class, user and class caches, whose
                ' code strings are user or class id fields.
                Return New MasterfileCodeSpec(30, " "c, True, "UmiUserId", "UmiAppId", "", "", "User Module")
            End Get
        End Property

    End Class

    Public Class SYSCTL_D_APPLICATION_CACHE : Inherits CodeDrivenMasterfileBaseClass(Of LorroZo.Databases.SYSCTL.D_APPLICATION)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(16, " "c, True, "AppId", "Desc", "", "", "Application")
            End Get
        End Property

    End Class

    Public Class SYSCTL_D_CTL_OPTION_CACHE : Inherits CodeDrivenMasterfileBaseClass(Of LorroZo.Databases.SYSCTL.D_CTL_OPTION)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(8, " "c, True, "UserUser", "UserAcct", "", "", "Control Option")
            End Get
        End Property

    End Class

    Public Class SYSCTL_D_TASK_CACHE : Inherits CodeDrivenMasterfileBaseClass(Of LorroZo.Databases.SYSCTL.D_TASK)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' TiAppId and TiModId fill the code and fifth places, the same app-and-module
                ' pairing the user-module cache uses in reverse order.
                Return New MasterfileCodeSpec(16, " "c, True, "TiAppId", "TiModId", "", "", "Task")
            End Get
        End Property

    End Class

    Public Class SYSCTL_D_USER_CLASS_CACHE : Inherits CodeDrivenMasterfileBaseClass(Of LorroZo.Databases.SYSCTL.D_USER_CLASS)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(30, " "c, True, "UciUserId", "UciClassId", "", "", "User Class")
            End Get
        End Property

    End Class

    Public Class SYSCTL_D_USER_CACHE : Inherits CodeDrivenMasterfileBaseClass(Of LorroZo.Databases.SYSCTL.D_USER)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' The fifth string here is UsUserUser rather than a Desc field like the module,
                ' application, class and menu caches use.
                Return New MasterfileCodeSpec(30, " "c, True, "UserId", "UsUserUser", "", "", "User")
            End Get
        End Property

    End Class

    Public Class SYSCTL_M_CLASS_CACHE : Inherits CodeDrivenMasterfileBaseClass(Of LorroZo.Databases.SYSCTL.M_CLASS)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(30, " "c, True, "ClassId", "Desc", "", "", "Class")
            End Get
        End Property

    End Class

    Public Class SYSCTL_D_MENU_CACHE : Inherits CodeDrivenMasterfileBaseClass(Of LorroZo.Databases.SYSCTL.D_MENU)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' 48 is the largest first argument in this class.
                Return New MasterfileCodeSpec(48, " "c, True, "MenuId", "Desc", "", "", "Menu")
            End Get
        End Property

    End Class

    Public Class SYSCTL_M_MASTERFILES_CACHE : Inherits CodeDrivenMasterfileBaseClass(Of LorroZo.Databases.SYSCTL.M_MASTERFILES)

        Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
            Get
                ' Width 24 appears only in this spec.
                Return New MasterfileCodeSpec(24, " "c, True, "Mfkey", "Desc", "", "", "Master Files")
            End Get
        End Property

    End Class


    Partial Public Class MasterfileCodeSpec

#Region "Properties"

        ''' <summary>
        ''' Auto-implemented with a public setter, so whoever receives a spec from CodeSpecInt can
        ''' change it; because each getter returns a new instance, such a change never reaches the
        ''' next read. An Integer left unset is 0.
        ''' </summary>
        Property CodeLength() As Integer
        ''' <summary>
        ''' A Char left unset is ChrW(0); the specs here only ever pass a space or '0' as their
        ''' character argument.
        ''' </summary>
        Property CodePaddingChar() As Char
        ''' <summary>
        ''' A Boolean left unset is False.
        ''' </summary>
        Property CodePadRight() As Boolean
        ''' <summary>
        ''' String properties left unset are Nothing rather than an empty string, so a spec that
        ''' never assigns them differs from one given "".
        ''' </summary>
        Property CodeFieldName() As String
        Property DescFieldName() As String

#End Region

    End Class

End Class
