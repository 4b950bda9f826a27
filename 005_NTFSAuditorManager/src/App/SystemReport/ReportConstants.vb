Imports NTFSAuditorManager
Namespace Global.App.SystemReport
    ''' <summary>
    ''' Members of a module are shared and reachable by name alone, but Friend keeps them inside
    ''' this assembly. TEMPSCH_DB and INFO_DB both hold "Info", so they name the same database.
    ''' RESOURCE_NAME_* values serve as keys, and the RESOURCE_DISPLAY_NAME_* values are the
    ''' captions shown for those keys.
    ''' </summary>
    Friend Module ReportConstants
        ''' <summary>
        ''' Report database storage choice. An unset StorageType field or variable defaults to 0,
        ''' which is MDB.
        ''' </summary>
        Public Enum StorageType
            ''' <summary>
            ''' The values are explicit, so each member's number does not depend on its position in
            ''' the list.
            ''' </summary>
            MDB = 0
            SQL = 1
        End Enum
        ''' <summary>
        ''' Sign-in choice for the report database. An unset value defaults to 0, which is
        ''' WindowsAuthentication.
        ''' </summary>
        Public Enum AuthenticationMode
            ''' <summary>
            ''' The values are explicit, so reordering the members keeps WindowsAuthentication at 0
            ''' and SQLAuthentication at 1.
            ''' </summary>
            WindowsAuthentication = 0
            SQLAuthentication = 1
        End Enum

        '<p>Tab for Monitor Info</p>
        Public Const TAB_NAME_MONITOR_INFO As String = "Monitor Info"
        '<p>Tab for Video Adapter Info</p>
        Public Const TAB_NAME_VIDEO_ADAPTER_INFO As String = "Video Adapter Info"

        '<p>Tab of Resources Configuration</p>
        ''' Resource for Network Configuration
        Public Const RESOURCE_NAME_NETWORK_CONFIGURATION As String = "NetworkConfigurations"
        ''' Resource for OS Hot Fixes
        Public Const RESOURCE_NAME_OS_HOTFIXES As String = "OSInfos"
        ''' Resource for Printer Info
        Public Const RESOURCE_NAME_PRINTER_INFO As String = "PrinterInfos"
        ''' Resource for Hardware Info
        Public Const RESOURCE_NAME_HARDWARE_INFO As String = "HardwareInfos"
        ''' Resource for IE Configuration
        Public Const RESOURCE_NAME_IE_CONFIGURATION As String = "IEConfigurations"
        ''' Resource for Display Configuration
        Public Const RESOURCE_NAME_DISPLAY_CONFIGURATION As String = "DisplayConfigurations"
        ''' Resource for Computer Status Info
        Public Const RESOURCE_NAME_COMPUTER_STATUS_INFO As String = "ComputerStatusInfos"
        ''' Resource for Environment Info
        Public Const RESOURCE_NAME_ENVIRONMENT_INFO As String = "EnvironmentInfos"
        ''' Tab for Environment Info
        Public Const TAB_NAME_ENVIRONMENT_INFO As String = "Summary"
        ''' Resource for Evaluation Settings
        Public Const RESOURCE_NAME_EVALUATION_SETTINGS As String = "EvalSettings"

        '<p>Tab of Resources Configuration</p>
        ''' Tab for Network Configuration
        Public Const RESOURCE_DISPLAY_NAME_NETWORK_CONFIGURATION As String = "Network Configuration"
        ''' Tab for OS & Hot Fixes
        Public Const RESOURCE_DISPLAY_NAME_OS_HOTFIXES As String = "Operating System & Hot Fixes"
        ''' Tab for Printer Info
        Public Const RESOURCE_DISPLAY_NAME_PRINTER_INFO As String = "Printer Info"
        ''' Tab for Hardware Info
        Public Const RESOURCE_DISPLAY_NAME_HARDWARE_INFO As String = "Hardware Info"
        ''' Tab for IE Configuration
        Public Const RESOURCE_DISPLAY_NAME_IE_CONFIGURATION As String = "Internet Explorer Configuration"
        ''' Tab for Display Configuration
        Public Const RESOURCE_DISPLAY_NAME_DISPLAY_CONFIGURATION As String = "Display Configuration"
        ''' Tab for Computer Status Info
        Public Const RESOURCE_DISPLAY_NAME_COMPUTER_STATUS_INFO As String = "Current Status"
        ''' Tab for Environment Info
        Public Const RESOURCE_DISPLAY_NAME_ENVIRONMENT_INFO As String = "Environment Info"

#Region "Constants"
        '<p>A key used to indicate an archive when adding it to comparison list</p>
        Public Const ARCHIVE_COMPARISON As String = "Archive"


        '<p>Database name for main db</p>
        Public Const MAIN_DB As String = "MainDB"

        '<p>Database name for info db</p>
        Public Const INFO_DB As String = "Info"

        '<p>Database name for Dom DB</p>
        Public Const DOM_DB As String = "Dom"

        '<p>Database name for Resource</p>
        Public Const RES_DB As String = "Resource"

        '<p>Database name for BR</p>
        Public Const BR_DB As String = "BR"

        '<p>Database name for temp scheduler</p>
        Public Const TEMPSCH_DB As String = "Info"

        '<p>Database name for Enumeration</p>
        Public Const ENUMERATOR_DB As String = "Enumeration"

        '<p>Database name for Evaluation</p>
        Public Const EVAL_DB As String = "Eval"

        '<p>Database name for Power Search</p>
        Public Const POWER_DB As String = "PowerSearch"

        '<p>Dbo schema</p>
        Public Const DBO = ".dbo."

        '<p>Database name for settings db</p>
        Public Const DB_NAME_SETTINGS_DATABASE As String = "ArkInfo.src"
        ''' <summary>
        ''' A key used to indicate the power search radio
        ''' </summary>
        Public Const POWER_SEARCH As String = "Power Search"

        '<p>Database file name for power search db</p>
        Public Const POWER_SEARCH_DB As String = "PowerSearch.dat"

#End Region




    End Module
End Namespace
