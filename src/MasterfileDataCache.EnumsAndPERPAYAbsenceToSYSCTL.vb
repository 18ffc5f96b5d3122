' Groups lookup caches for master tables from several databases as nested classes of one
' non-inheritable container, together with the enums and interface they share. Each cache closes a
' generic base over its own type and one record type, and its only member here builds the
' MasterfileCodeSpec that names the table's columns and its label. The base each cache inherits
' mirrors a MasterfileType member name, and the spec's third and fourth column arguments follow
' suit: district-driven caches fill the third and leave the fourth empty, district-year-driven
' caches fill both, and code-driven caches leave both empty. CodeSpecInt constructs a new spec on
' every read, so nothing in this file holds spec state between calls.
Partial Public NotInheritable Class MasterfileDataCache

#Region " Enums "

    ''' <summary>
    ''' Generic is the first member, so it has value 0 and is what an unassigned field of this type
    ''' holds. No cache in this file derives from a Generic or YearDriven base; the other three
    ''' kinds all appear below.
    ''' </summary>
    Public Enum MasterfileType
        Generic
        DistrictDriven
        DistrictYearDriven
        YearDriven
        CodeDriven
    End Enum

    ''' <summary>
    ''' CodeFirst is declared first and so is 0, the value an unassigned DisplayMode holds.
    ''' </summary>
    Public Enum DisplayMode
        CodeFirst
        NameFirst
    End Enum

    ''' <summary>
    ''' ByCode is 0 and so the default. Being a separate enum from DisplayMode, sort order can be
    ''' set independently of display order.
    ''' </summary>
    Public Enum MasterfileSortMode
        ByCode
        ByName
    End Enum

#End Region ' Enums

#Region " IMasterfileDataCache (Interface) "

    ''' <summary>
    ''' Exposes only a table count, so code holding a cache through this interface can read that
    ''' number without naming the generic base's type arguments.
    ''' </summary>
    Public Interface IMasterfileDataCache
        ReadOnly Property TableCount() As Integer
    End Interface

#End Region ' IMasterfileDataCache (Interface)

#Region " PERPAY_M_ABS_REASON_CACHE "

    Partial Public Class PERPAY_M_ABS_REASON_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY_M_ABS_REASON_CACHE, LorroZo.Databases.PERPAY.M_ABS_REASON)

        ''' <summary>
        ''' Builds a fresh spec on every read instead of storing one. The column strings are Code,
        ''' Name and Dist, and the fourth column slot is String.Empty, as for every district-driven
        ''' cache here.
        ''' </summary>
        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' In every spec in this file the char argument is a single space and the boolean
                ' is True; only the leading integer, the column strings and the label vary.
                Return New MasterfileCodeSpec(2, " "c, True, "Code", "Name", "Dist", String.Empty, "Absence Reasons")
            End Get
        End Property

    End Class ' PERPAY_M_ABS_REASON_CACHE

#End Region ' PERPAY_M_ABS_REASON_CACHE

#Region " PERPAY_M_ABT_AC_RULES_CACHE "

    ''' <summary>
    ''' Same shape as the absence-reason cache, but over the accrual-rules record, with column names
    ''' that carry an Acr prefix instead of Code, Name and Dist.
    ''' </summary>
    Public Class PERPAY_M_ABT_AC_RULES_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY_M_ABT_AC_RULES_CACHE, LorroZo.Databases.PERPAY.M_ABT_AC_RULES)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' The second column slot holds AcrSy rather than a name-style field; AcrDiNo fills
                ' the district slot.
                Return New MasterfileCodeSpec(2, " "c, True, "AcrLvg", "AcrSy", "AcrDiNo", String.Empty, "Accrual Rules")
            End Get
        End Property

    End Class ' PERPAY_M_ABT_AC_RULES_CACHE

#End Region ' PERPAY_M_ABT_AC_RULES_CACHE

#Region " PERPAY_M_ABT_AC_SCHED_CACHE "

    ''' <summary>
    ''' District-driven like the caches above, with an Acs prefix on each of its three column names.
    ''' </summary>
    Public Class PERPAY_M_ABT_AC_SCHED_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY_M_ABT_AC_SCHED_CACHE, LorroZo.Databases.PERPAY.M_ABT_AC_SCHED)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' Column strings AcsCode, AcsName and AcsDiNo, with the leading integer 2 and an
                ' empty fourth slot.
                Return New MasterfileCodeSpec(2, " "c, True, "AcsCode", "AcsName", "AcsDiNo", String.Empty, "Accrual Schedule")
            End Get
        End Property

    End Class ' PERPAY_M_ABT_AC_SCHED_CACHE

#End Region ' PERPAY_M_ABT_AC_SCHED_CACHE

#Region " PERPAY_M_ABT_INDICES_CACHE "

    Public Class PERPAY_M_ABT_INDICES_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY_M_ABT_INDICES_CACHE, LorroZo.Databases.PERPAY.M_ABT_INDICES)

        ''' <summary>
        ''' The second column slot here is AbiArNo, a number-style field rather than a name field,
        ''' and AbiDiNo fills the district slot.
        ''' </summary>
        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, " "c, True, "AbiLeaveGroup", "AbiArNo", "AbiDiNo", String.Empty, "Accrual Indices")
            End Get
        End Property

    End Class ' PERPAY_M_ABT_INDICES_CACHE

#End Region ' PERPAY_M_ABT_INDICES_CACHE

#Region " PERPAY_M_ABT_ROLL_CODE_CACHE "

    Public Class PERPAY_M_ABT_ROLL_CODE_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY_M_ABT_ROLL_CODE_CACHE, LorroZo.Databases.PERPAY.M_ABT_ROLL_CODE)

        ''' <summary>
        ''' Column strings RocCode, RocName and RocDiNo follow the same code, name, district order
        ''' as the accrual schedule.
        ''' </summary>
        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, " "c, True, "RocCode", "RocName", "RocDiNo", String.Empty, "Roll Codes")
            End Get
        End Property

    End Class ' PERPAY_M_ABT_ROLL_CODE_CACHE

#End Region ' PERPAY_M_ABT_ROLL_CODE_CACHE

#Region " PERPAY_M_DICTIONARY_CACHE "

    ''' <summary>
    ''' First code-driven cache in the file: it inherits CodeDrivenMasterfileBaseClass, and its spec
    ''' leaves both the third and fourth column slots empty.
    ''' </summary>
    Public Class PERPAY_M_DICTIONARY_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of PERPAY_M_DICTIONARY_CACHE, LorroZo.Databases.PERPAY.M_DICTIONARY)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' The leading integer is 16 here, against 2 for most district-driven caches.
                ' Across the file it takes the values 2, 4, 6, 8, 16, 20, 24, 30 and 48, each a
                ' literal set per table.
                Return New MasterfileCodeSpec(16, " "c, True, "MdcFieldName", "MdcName", String.Empty, String.Empty, "Dictionary")
            End Get
        End Property

    End Class ' PERPAY_M_DICTIONARY_CACHE

#End Region ' PERPAY_M_DICTIONARY_CACHE

#Region " PERPAY_M_FTE_TABLE_CACHE "

    Public Class PERPAY_M_FTE_TABLE_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY_M_FTE_TABLE_CACHE, LorroZo.Databases.PERPAY.M_FTE_TABLE)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' One of two specs with String.Empty in the second column slot, the other being
                ' STRSYS_STORES_SYSTEM_CACHE; this one supplies FteCode and FteDiNo only.
                Return New MasterfileCodeSpec(2, " "c, True, "FteCode", String.Empty, "FteDiNo", String.Empty, "FTE Allocation Table")
            End Get
        End Property

    End Class ' PERPAY_M_FTE_TABLE_CACHE

#End Region ' PERPAY_M_FTE_TABLE_CACHE

#Region " PERPAY_M_WORK_SHIFT_CACHE "

    Public Class PERPAY_M_WORK_SHIFT_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY_M_WORK_SHIFT_CACHE, LorroZo.Databases.PERPAY.M_WORK_SHIFT)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' Uses the same Code, Name and Dist column strings as the absence-reason,
                ' refusal-reason and test-master caches; only the record type and the label
                ' differ.
                Return New MasterfileCodeSpec(2, " "c, True, "Code", "Name", "Dist", String.Empty, "Work Shift")
            End Get
        End Property

    End Class ' PERPAY_M_WORK_SHIFT_CACHE

#End Region ' PERPAY_M_WORK_SHIFT_CACHE

#Region " PERPAY_PROG_OPTION_CACHE "

    Public Class PERPAY_PROG_OPTION_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY_PROG_OPTION_CACHE, LorroZo.Databases.PERPAY.PROG_OPTION)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' ProgName sits in the first slot and ParmData in the second, and 6 is the only
                ' leading integer of that value in the file.
                Return New MasterfileCodeSpec(6, " "c, True, "ProgName", "ParmData", "DiNo", String.Empty, "Program Option")
            End Get
        End Property

    End Class ' PERPAY_PROG_OPTION_CACHE

#End Region ' PERPAY_PROG_OPTION_CACHE

#Region " PERPAY_M_REFUSAL_REASON_CACHE "

    Public Class PERPAY_M_REFUSAL_REASON_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY_M_REFUSAL_REASON_CACHE, LorroZo.Databases.PERPAY.M_REFUSAL_REASON)

        ''' <summary>
        ''' Identical column strings and leading integer to the work-shift cache; the record type
        ''' and the Refusal Reason label set it apart.
        ''' </summary>
        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, " "c, True, "Code", "Name", "Dist", String.Empty, "Refusal Reason")
            End Get
        End Property

    End Class ' PERPAY_M_REFUSAL_REASON_CACHE

#End Region ' PERPAY_M_REFUSAL_REASON_CACHE

#Region " PERPAY_M_TEST_MASTER_CACHE "

    Public Class PERPAY_M_TEST_MASTER_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY_M_TEST_MASTER_CACHE, LorroZo.Databases.PERPAY.M_TEST_MASTER)

        ''' <summary>
        ''' Again Code, Name and Dist with a leading integer of 2; the Test Master label and record
        ''' type are all that differ.
        ''' </summary>
        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, " "c, True, "Code", "Name", "Dist", String.Empty, "Test Master")
            End Get
        End Property

    End Class ' PERPAY_M_TEST_MASTER_CACHE

#End Region ' PERPAY_M_TEST_MASTER_CACHE

#Region " QSSCUSTM_DISTRICT_CACHE "

    ''' <summary>
    ''' Code-driven, so its spec names no district column; DistNo is instead in the first slot with
    ''' Description in the second.
    ''' </summary>
    Public Class QSSCUSTM_DISTRICT_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of QSSCUSTM_DISTRICT_CACHE, LorroZo.Databases.QSSCUSTM.DISTRICT)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, " "c, True, "DistNo", "Description", String.Empty, String.Empty, "District")
            End Get
        End Property

    End Class ' QSSCUSTM_DISTRICT_CACHE

#End Region ' QSSCUSTM_DISTRICT_CACHE

#Region " QSSCUSTM_USERSEC256_CACHE "

    Public Class QSSCUSTM_USERSEC256_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of QSSCUSTM_USERSEC256_CACHE, LorroZo.Databases.QSSCUSTM.USERSEC256)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' Leading integer 8 with Program and Parms as the two column strings; third and
                ' fourth slots stay empty, as for any code-driven cache.
                Return New MasterfileCodeSpec(8, " "c, True, "Program", "Parms", String.Empty, String.Empty, "Usersec")
            End Get
        End Property

    End Class ' QSSCUSTM_USERSEC256_CACHE

#End Region ' QSSCUSTM_USERSEC256_CACHE

#Region " STRSYS_SITE_CACHE "

    Public Class STRSYS_SITE_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of STRSYS_SITE_CACHE, LorroZo.Databases.STRSYS.SITE)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' District-driven with No, Name and DiNo, but a leading integer of 4 instead of
                ' the 2 used by the stock-class and warehouse caches.
                Return New MasterfileCodeSpec(4, " "c, True, "No", "Name", "DiNo", String.Empty, "Sites")
            End Get
        End Property

    End Class ' STRSYS_SITE_CACHE

#End Region ' STRSYS_SITE_CACHE

#Region " STRSYS_STOCK_CLASS_CACHE "

    Public Class STRSYS_STOCK_CLASS_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of STRSYS_STOCK_CLASS_CACHE, LorroZo.Databases.STRSYS.STOCK_CLASS)

        ''' <summary>
        ''' Same column strings as the sites cache, No, Name and DiNo, with the leading integer 2.
        ''' </summary>
        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, " "c, True, "No", "Name", "DiNo", String.Empty, "Stock Classes")
            End Get
        End Property

    End Class ' STRSYS_STOCK_CLASS_CACHE

#End Region ' STRSYS_STOCK_CLASS_CACHE

#Region " STRSYS_STOCK_SITE_CACHE "

    ''' <summary>
    ''' First district-year-driven cache: it inherits DistrictYearDrivenMasterfileBaseClass, and its
    ''' spec fills all four column slots.
    ''' </summary>
    Public Class STRSYS_STOCK_SITE_CACHE
        Inherits DistrictYearDrivenMasterfileBaseClass(Of STRSYS_STOCK_SITE_CACHE, LorroZo.Databases.STRSYS.STOCK_SITE)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' Worked example of a four-column spec: No, SkNo, DiNo and YrNo, with the leading
                ' integer 4 and the label Stock Site Parameters.
                Return New MasterfileCodeSpec(4, " "c, True, "No", "SkNo", "DiNo", "YrNo", "Stock Site Parameters")
            End Get
        End Property

    End Class ' STRSYS_STOCK_SITE_CACHE

#End Region ' STRSYS_STOCK_SITE_CACHE

#Region " STRSYS_STORES_SYSTEM_CACHE "

    Public Class STRSYS_STORES_SYSTEM_CACHE
        Inherits DistrictYearDrivenMasterfileBaseClass(Of STRSYS_STORES_SYSTEM_CACHE, LorroZo.Databases.STRSYS.STORES_SYSTEM)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' The only spec with an empty second slot and a filled fourth: WhNo, String.Empty,
                ' DiNo, YrNo.
                Return New MasterfileCodeSpec(2, " "c, True, "WhNo", String.Empty, "DiNo", "YrNo", "Stores System")
            End Get
        End Property

    End Class ' STRSYS_STORES_SYSTEM_CACHE

#End Region ' STRSYS_STORES_SYSTEM_CACHE

#Region " STRSYS_WAREHOUSE_CACHE "

    Public Class STRSYS_WAREHOUSE_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of STRSYS_WAREHOUSE_CACHE, LorroZo.Databases.STRSYS.WAREHOUSE)

        ''' <summary>
        ''' District-driven with No, Name and DiNo and a leading integer of 2, the same columns the
        ''' warehouse-locator cache uses.
        ''' </summary>
        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                Return New MasterfileCodeSpec(2, " "c, True, "No", "Name", "DiNo", String.Empty, "Warehouses")
            End Get
        End Property

    End Class ' STRSYS_WAREHOUSE_CACHE

#End Region ' STRSYS_WAREHOUSE_CACHE

#Region " STRSYS_WHOUSE_LOCATOR_CACHE "

    Public Class STRSYS_WHOUSE_LOCATOR_CACHE
        Inherits DistrictDrivenMasterfileBaseClass(Of STRSYS_WHOUSE_LOCATOR_CACHE, LorroZo.Databases.STRSYS.WHOUSE_LOCATOR)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' Same No, Name and DiNo columns as the warehouse cache, but a leading integer of
                ' 8 instead of 2.
                Return New MasterfileCodeSpec(8, " "c, True, "No", "Name", "DiNo", String.Empty, "Warehouse Locators")
            End Get
        End Property

    End Class ' STRSYS_WHOUSE_LOCATOR_CACHE

#End Region ' STRSYS_WHOUSE_LOCATOR_CACHE

#Region " STRSYS_WHOUSE_SITE_CACHE "

    Public Class STRSYS_WHOUSE_SITE_CACHE
        Inherits DistrictYearDrivenMasterfileBaseClass(Of STRSYS_WHOUSE_SITE_CACHE, LorroZo.Databases.STRSYS.WHOUSE_SITE)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' District-year-driven like the stock-site cache, with SiNo, WhouseNo, DiNo and
                ' YrNo and the leading integer 4.
                Return New MasterfileCodeSpec(4, " "c, True, "SiNo", "WhouseNo", "DiNo", "YrNo", "Warehouse Site Parameters")
            End Get
        End Property

    End Class ' STRSYS_WHOUSE_SITE_CACHE

#End Region ' STRSYS_WHOUSE_SITE_CACHE

#Region " SYSCTL_D_MODULE_CACHE "

    ''' <summary>
    ''' Every SYSCTL cache from here to the end derives from the code-driven base, and each of their
    ''' specs leaves the third and fourth column slots empty.
    ''' </summary>
    Public Class SYSCTL_D_MODULE_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of SYSCTL_D_MODULE_CACHE, LorroZo.Databases.SYSCTL.D_MODULE)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' Leading integer 20 with MiModId and Desc as the column strings.
                Return New MasterfileCodeSpec(20, " "c, True, "MiModId", "Desc", String.Empty, String.Empty, "Module")
            End Get
        End Property

    End Class ' SYSCTL_D_MODULE_CACHE

#End Region ' SYSCTL_D_MODULE_CACHE

#Region " SYSCTL_D_ACC_MODULE_CACHE "

    Public Class SYSCTL_D_ACC_MODULE_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of SYSCTL_D_ACC_MODULE_CACHE, LorroZo.Databases.SYSCTL.D_ACC_MODULE)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' The label Module is the same string SYSCTL_D_MODULE_CACHE passes, so that label
                ' alone does not tell these two caches apart.
                Return New MasterfileCodeSpec(16, " "c, True, "CmiClassId", "CmiModId", String.Empty, String.Empty, "Module")
            End Get
        End Property

    End Class ' SYSCTL_D_ACC_MODULE_CACHE

#End Region ' SYSCTL_D_ACC_MODULE_CACHE

#Region " SYSCTL_D_ACC_USER_MOD_CACHE "

    Public Class SYSCTL_D_ACC_USER_MOD_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of SYSCTL_D_ACC_USER_MOD_CACHE, LorroZo.Databases.SYSCTL.D_ACC_USER_MOD)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' 30 is the leading integer shared by four specs: this one, the user-class, user
                ' and class caches.
                Return New MasterfileCodeSpec(30, " "c, True, "UmiUserId", "UmiAppId", String.Empty, String.Empty, "User Module")
            End Get
        End Property

    End Class ' SYSCTL_D_ACC_USER_MOD_CACHE

#End Region ' SYSCTL_D_ACC_USER_MOD_CACHE

#Region " SYSCTL_D_APPLICATION_CACHE "

    Public Class SYSCTL_D_APPLICATION_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of SYSCTL_D_APPLICATION_CACHE, LorroZo.Databases.SYSCTL.D_APPLICATION)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' AppId and Desc with a leading integer of 16, the same value the task and
                ' dictionary caches use.
                Return New MasterfileCodeSpec(16, " "c, True, "AppId", "Desc", String.Empty, String.Empty, "Application")
            End Get
        End Property

    End Class ' SYSCTL_D_APPLICATION_CACHE

#End Region ' SYSCTL_D_APPLICATION_CACHE

#Region " SYSCTL_D_CTL_OPTION_CACHE "

    Public Class SYSCTL_D_CTL_OPTION_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of SYSCTL_D_CTL_OPTION_CACHE, LorroZo.Databases.SYSCTL.D_CTL_OPTION)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' UserUser and UserAcct fill the two column slots, with a leading integer of 8.
                Return New MasterfileCodeSpec(8, " "c, True, "UserUser", "UserAcct", String.Empty, String.Empty, "Control Option")
            End Get
        End Property

    End Class ' SYSCTL_D_CTL_OPTION_CACHE

#End Region ' SYSCTL_D_CTL_OPTION_CACHE

#Region " SYSCTL_D_TASK_CACHE "

    Public Class SYSCTL_D_TASK_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of SYSCTL_D_TASK_CACHE, LorroZo.Databases.SYSCTL.D_TASK)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' TiAppId fills the first column slot and TiModId the second, with a leading
                ' integer of 16.
                Return New MasterfileCodeSpec(16, " "c, True, "TiAppId", "TiModId", String.Empty, String.Empty, "Task")
            End Get
        End Property

    End Class ' SYSCTL_D_TASK_CACHE

#End Region ' SYSCTL_D_TASK_CACHE

#Region " SYSCTL_D_USER_CLASS_CACHE "

    Public Class SYSCTL_D_USER_CLASS_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of SYSCTL_D_USER_CLASS_CACHE, LorroZo.Databases.SYSCTL.D_USER_CLASS)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' UciUserId and UciClassId with the shared leading integer 30.
                Return New MasterfileCodeSpec(30, " "c, True, "UciUserId", "UciClassId", String.Empty, String.Empty, "User Class")
            End Get
        End Property

    End Class ' SYSCTL_D_USER_CLASS_CACHE

#End Region ' SYSCTL_D_USER_CLASS_CACHE

#Region " SYSCTL_D_USER_CACHE "

    Public Class SYSCTL_D_USER_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of SYSCTL_D_USER_CACHE, LorroZo.Databases.SYSCTL.D_USER)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' UserId and UsUserUser with the shared leading integer 30 and the label User.
                Return New MasterfileCodeSpec(30, " "c, True, "UserId", "UsUserUser", String.Empty, String.Empty, "User")
            End Get
        End Property

    End Class ' SYSCTL_D_USER_CACHE

#End Region ' SYSCTL_D_USER_CACHE

#Region " SYSCTL_M_CLASS_CACHE "

    Public Class SYSCTL_M_CLASS_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of SYSCTL_M_CLASS_CACHE, LorroZo.Databases.SYSCTL.M_CLASS)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' ClassId and Desc with the shared leading integer 30 and the label Class.
                Return New MasterfileCodeSpec(30, " "c, True, "ClassId", "Desc", String.Empty, String.Empty, "Class")
            End Get
        End Property

    End Class ' SYSCTL_M_CLASS_CACHE

#End Region ' SYSCTL_M_CLASS_CACHE

#Region " SYSCTL_D_MENU_CACHE "

    Public Class SYSCTL_D_MENU_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of SYSCTL_D_MENU_CACHE, LorroZo.Databases.SYSCTL.D_MENU)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' 48 is the largest leading integer in the file; MenuId and Desc are the column
                ' strings.
                Return New MasterfileCodeSpec(48, " "c, True, "MenuId", "Desc", String.Empty, String.Empty, "Menu")
            End Get
        End Property

    End Class ' SYSCTL_D_MENU_CACHE

#End Region ' SYSCTL_D_MENU_CACHE

#Region " SYSCTL_M_MASTERFILES_CACHE "

    Public Class SYSCTL_M_MASTERFILES_CACHE
        Inherits CodeDrivenMasterfileBaseClass(Of SYSCTL_M_MASTERFILES_CACHE, LorroZo.Databases.SYSCTL.M_MASTERFILES)

        Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
            Get
                ' Leading integer 24 with Mfkey and Desc; the char and boolean arguments match
                ' every other spec in the file.
                Return New MasterfileCodeSpec(24, " "c, True, "Mfkey", "Desc", String.Empty, String.Empty, "Master Files")
            End Get
        End Property

    End Class ' SYSCTL_M_MASTERFILES_CACHE

#End Region ' SYSCTL_M_MASTERFILES_CACHE

End Class ' MasterfileDataCache
