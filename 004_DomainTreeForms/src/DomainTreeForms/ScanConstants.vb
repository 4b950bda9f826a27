Imports VB = Microsoft.VisualBasic
Imports System.Data.SqlClient

Namespace DomainTreeForms
Module ScanConstants

    ''' <summary>
    ''' The changed and unchanged flags are Short values 1 and 0, not Booleans.
    ''' </summary>
    Public Const FLAG_PROFILE_CHANGED As Short = 1
    Public Const FLAG_PROFILE_UNCHANGED As Short = 0

    Public Const INVALID_HOSTINFO_HANDLE_VALUE As Short = -1


    Public Enum ScanProfileAdditionalInfoTypeEnum
        SP_ADDL_INFO_UNSPECIFIED = 0
        SP_ADDL_INFO_IPADDRESS = 1
    End Enum

    Public Enum ImportDataSourceEnum
        ImportDataSourceUnspecified = -1
        ImportDataFromDatabase = 0
        ImportDataFromTextFile = 1
    End Enum

    ''' <summary>
    ''' The OS types are powers of two, so they combine as bit flags, for example 2000 Server plus
    ''' XP Professional gives 4 Or 16 = 20. OS_TYPE_ALL is 0 and cannot be found with a bitwise And,
    ''' so it has to be compared by equality.
    ''' </summary>
    Public Const OS_TYPE_ALL As Short = 0
    Public Const OS_TYPE_WINDOWS_NT_SERVER As Short = 1
    Public Const OS_TYPE_WINDOWS_NT_WORKSTATION As Short = 2
    Public Const OS_TYPE_WINDOWS_2000_SERVER As Short = 4
    Public Const OS_TYPE_WINDOWS_2000_PROFESSIONAL As Short = 8
    Public Const OS_TYPE_WINDOWS_XP_PROFESSIONAL As Short = 16
    Public Const OS_TYPE_WINDOWS_2003_SERVER As Short = 32
    Public Const OS_TYPE_WINDOWS_VISTA As Short = 64
    Public Const OS_TYPE_WINDOWS_2008_SERVER As Short = 128
    Public Const OS_TYPE_WINDOWS_7_ENTERPRISE As Short = 256
    Public Const OS_TYPE_WINDOWS_2008_R2 As Short = 512

    ' ADO Enums
    Public Enum CursorTypeEnum
        ''' <summary>
        ''' These enums and adExecuteNoRecords keep ADO's own numeric values. Renumbering them would
        ''' break that match.
        ''' </summary>
        adOpenForwardOnly = 0 '<default
        adOpenKeyset = 1
        adOpenDynamic = 2
        adOpenStatic = 3
    End Enum
    Public Enum CursorLocationEnum
        adUseNone = 1 ' Does not use cursor services (1.5 only)
        adUseServer = 2 ' Default, uses a server-side cursor
        adUseClient = 3 ' Uses a client-side cursor supplied by a local cursor library
    End Enum
    Public Enum LockTypeEnum
        adLockReadOnly = 1 ' Read-only records
        adLockPessimistic = 2 ' Pessimistic locking, records locked at the source when the Edit method is called
        adLockOptimistic = 3 ' Default, optimistic locking, records locked only at update, uses batch update
        adLockBatchOptimistic = 4 ' Optimistic batch updates. Used with batch update mode.
    End Enum
    Public Const adExecuteNoRecords As Short = 128

    ' The enumeration object type that the share picker's search info carries.
    Public Enum GB_ENUM_OBJECT_TYPE
        Application_NTFSSecurityAuditor = 0
    End Enum

    Public Const ENTERPRISE_PROFILE_DB_NAME As String = "SavedProfiles.dat"
    Public Const ENTERPRISE_PROFILE_HOSTS_DB_NAME As String = "Hosts.lst"
    Public Const REPORT_FIELD_LEN As Short = 90

    Public Const NTFS_AUDITOR As String = "NTFSSecurityAuditor"
    Public Const SAVED_PROFILES As String = "SAVEDPROF"
    Public Const SAVED_HOST As String = "SAVEDHOST"
    Public Const SCANPROF_COMPUTER As String = "SCPRCOMP"
    Public Const SCANPROF_USER As String = "SCPRUSER"
    Public Const SCANPROF_DOMAIN As String = "SCPRDOMAIN"
    Public Const ENUMERATOR_DB As String = "Enumeration"
    Public Const MsgBoxCaption As String = "Scan Profile (Computers)"
    Public Const DOM_CAPTION As String = "Domain Profile"
    Public Const SCANPROF_SHARE As String = "SCPRSHARE"
    Public Const PRODUCT_SHORT_NAME As String = "NTFS Security Auditor"
End Module
End Namespace
