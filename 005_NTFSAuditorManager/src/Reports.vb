' Builds a report catalogue and condition text for a permissions and network auditing tool, and is
' registered for COM under a ProgId. Callers first set option properties, UI controls and the
' shared DataHandler and ConnectionManager, which arrive through write-only Object setters, and
' then read the catalogue. Report IDs are "Report" followed by a number, and that number chooses
' the category: 201 to 299 is category 2 (Permissions) and every other number is category 1. The
' same ID strings key the name, description and title lookups. Option Strict Off lets
' GetCriteriaDescription index its Object criteria arguments late-bound, and GetReportTitles needs
' the DataHandler to be assigned first.
Option Strict Off
Option Explicit On

Imports NTFSAuditorCommon
Imports Microsoft.VisualBasic.Compatibility
Imports App.SystemReport

<System.Runtime.InteropServices.ProgId("Reports_NET.Reports")> _
Partial Public Class Reports

    ''' <summary>
    ''' Assigned only through GObj_DataHandler. GetReportTitles reads its GStr_Tab with no null
    ''' check, so it must be set before titles are requested.
    ''' </summary>
    Private _dataHandler As DataHandler
    Private Const EnumeratorLabel As String = "Enumerator"
    Private Const SameAsParentLabel As String = "Same as parent"

    'whether the report is search report
    ''' <summary>
    ''' This value decides which path column BuildFolderPathCondition filters on.
    ''' </summary>
    Public Property IsSearchReport() As Boolean
        Get
            ' Reads and writes _isCollecting, so the backing field's name differs from the
            ' property's name. Search for both when tracing who changes the search-report flag.
            Return _isCollecting
        End Get
        Set(ByVal Value As Boolean)
            _isCollecting = Value
        End Set
    End Property

    Public Property ExactPermissions() As Boolean
        Get
            Return _exactPermissions
        End Get
        Set(ByVal Value As Boolean)
            _exactPermissions = Value
        End Set
    End Property
    Public Property ReportName() As String
        Get
            Return _reportName
        End Get
        Set(ByVal Value As String)
            _reportName = Value
        End Set
    End Property

    Public Property SelectedAceTypes() As List(Of String)
        Get
            Return _selectedAceTypes
        End Get
        Set(ByVal Value As List(Of String))
            _selectedAceTypes = Value
        End Set
    End Property

    Public Property BasicPermissions() As List(Of String)
        Get
            Return _basicPermissions
        End Get
        Set(ByVal Value As List(Of String))
            _basicPermissions = Value
        End Set
    End Property

    Public Property CommonPermissions() As List(Of String)
        Get
            Return _commonPermissions
        End Get
        Set(ByVal Value As List(Of String))
            _commonPermissions = Value
        End Set
    End Property

    Public Property AdvancedPermissions() As List(Of String)
        Get
            Return _advancedPermissions
        End Get
        Set(ByVal Value As List(Of String))
            _advancedPermissions = Value
        End Set
    End Property

    Private _enumMode As Integer
    ''' <summary>
    ''' Stored and returned as given, with no range check, so the meaning of each integer value is
    ''' settled by whatever code reads it.
    ''' </summary>
    Public Property EnumMode() As Integer
        Get
            Return _enumMode
        End Get
        Set(ByVal Value As Integer)
            _enumMode = Value
        End Set
    End Property

    Private _connectAsUserName As String
    Public Property ConnectAsUserName() As String
        Get
            Return _connectAsUserName
        End Get
        Set(ByVal Value As String)
            _connectAsUserName = Value
        End Set
    End Property

    Private _connectAsUserPassword As String
    Public Property ConnectAsUserPassword() As String
        Get
            Return _connectAsUserPassword
        End Get
        Set(ByVal Value As String)
            _connectAsUserPassword = Value
        End Set
    End Property

    ''' <summary>
    ''' Like EnumMode, this is a bare integer passed through unchanged; no validation happens here.
    ''' </summary>
    Public Property InheritanceMode() As Integer
        Get
            Return _inheritanceMode
        End Get
        Set(ByVal Value As Integer)
            _inheritanceMode = Value
        End Set
    End Property

    Public Property IncludeFiles() As Boolean
        Get
            Return _includeFiles
        End Get
        Set(ByVal Value As Boolean)
            _includeFiles = Value
        End Set
    End Property

    Private _isAuditReport As Boolean
    Public Property IsAuditReport() As Boolean
        Get
            Return _isAuditReport
        End Get
        Set(ByVal Value As Boolean)
            _isAuditReport = Value
        End Set
    End Property


    Private _isBasic As Boolean
    Public Property IsBasic() As Boolean
        Get
            Return _isBasic
        End Get
        Set(ByVal Value As Boolean)
            _isBasic = Value
        End Set
    End Property

    Private _includeSid As Boolean
    Public Property IncludeSID() As Boolean
        Get
            Return _includeSid
        End Get
        Set(ByVal Value As Boolean)
            _includeSid = Value
        End Set
    End Property

    Private _includeMembership As Boolean
    Public Property IncludeMembership() As Boolean
        Get
            Return _includeMembership
        End Get
        Set(ByVal Value As Boolean)
            _includeMembership = Value
        End Set
    End Property


    Private _auditReportInfoSelection As AuditInfoSelection
    ''' <summary>
    ''' Holds the AuditInfoSelection value exactly as the caller supplies it, alongside
    ''' IsAuditReport, which flags the audit case.
    ''' </summary>
    Public Property AuditReportInfoSelection() As AuditInfoSelection
        Get
            Return _auditReportInfoSelection
        End Get
        Set(ByVal Value As AuditInfoSelection)
            _auditReportInfoSelection = Value
        End Set
    End Property

    Private _criteriaText As String

    ''' <summary>
    ''' Only records the path in _criteriaText. BuildFolderPathCondition takes its path as an
    ''' argument, so calling this does not by itself change any condition that method returns.
    ''' </summary>
    Public Sub PutUNCFolderPathName(ByVal strPath As String)
        _criteriaText = strPath
    End Sub

    ''' <summary>
    ''' Turns a path fragment into a LIKE condition wrapped in parentheses, ready to be joined into
    ''' a larger WHERE clause. It returns Nothing when there is nothing to filter on or when an
    ''' error occurs.
    ''' </summary>
    Private Function BuildFolderPathCondition(ByVal strPath As String, Optional ByVal strFieldName As String = "[Folder Path]") As String
        On Error GoTo l_Error

        Dim strReturn As String = Nothing

        ' An empty path produces Nothing, so callers get no condition instead of a "%%" pattern
        ' that would match every row.
        If DatabaseHelpers.ISEmpty(strPath) = False Then
            If Me.IsSearchReport = False Then
                ' For example, strPath "Share\Dir" with the default field gives "([Folder Path]
                ' like " plus DatabaseHelpers.Quotes("%Share\Dir%") plus ")", which is a substring
                ' match anywhere in the path.
                strReturn = "(" & strFieldName & " like " & DatabaseHelpers.Quotes("%" & strPath & "%") & ")"
            Else
                ' Search reports always filter on [Folder/File Path] and ignore strFieldName, even
                ' when the caller passes a different field.
                strReturn = "([Folder/File Path] like " & DatabaseHelpers.Quotes("%" & strPath & "%") & ")"
            End If

        End If

Proc_Exit:
        BuildFolderPathCondition = strReturn
        Exit Function

l_Error:
        ' Logs under class "Reports" and procedure name "GetUNCFolderPathNameSQLCondition", then
        ' returns Nothing. A caller therefore cannot tell a failure apart from an empty path.
        Call mGlob.WriteToLog(Err.Number, Err.Description, "Reports", "GetUNCFolderPathNameSQLCondition")
        strReturn = Nothing
        Resume Proc_Exit

    End Function

    ''' <summary>
    ''' Takes Object so that late-bound or COM callers can pass the handler in. CType raises
    ''' InvalidCastException when the value is not a DataHandler, and Nothing passes through and
    ''' leaves the field null.
    ''' </summary>
    Public WriteOnly Property GObj_DataHandler() As Object
        Set(ByVal Value As Object)
            _dataHandler = CType(Value, DataHandler)
        End Set
    End Property

    Private _currentIndex As Integer
    ''' <summary>
    ''' Backed by _currentIndex; the integer is stored unchanged and never checked as a real window
    ''' handle.
    ''' </summary>
    Public Property PermissionsReportStatusWindowHandle() As Integer
        Get
            Return _currentIndex
        End Get
        Set(ByVal Value As Integer)
            _currentIndex = Value
        End Set
    End Property
    Private _folderNameWindowHandle As Integer
    Public Property PermissionsReportFolderNameWindowHandle() As Integer
        Get
            Return _folderNameWindowHandle
        End Get
        Set(ByVal Value As Integer)
            _folderNameWindowHandle = Value
        End Set
    End Property


    Private _folderRichTextBox As RichTextBox
    ''' <summary>
    ''' Keeps a reference to the caller's RichTextBox and creates no control of its own, so the
    ''' caller owns the control's lifetime.
    ''' </summary>
    Public Property PermissionReportFolderTexbox() As RichTextBox
        Get
            Return _folderRichTextBox
        End Get
        Set(ByVal Value As RichTextBox)
            _folderRichTextBox = Value
        End Set
    End Property

    Private _folderProcessingRichTextBox As RichTextBox
    Public Property PermissionReportFolderProcessingTexbox() As RichTextBox
        Get
            Return _folderProcessingRichTextBox
        End Get
        Set(ByVal Value As RichTextBox)
            _folderProcessingRichTextBox = Value
        End Set
    End Property

    Private _folderPowerExportTextBox As TextBox
    ''' <summary>
    ''' This and the processing variant below are the plain TextBox counterparts of the RichTextBox
    ''' properties above, stored by reference in the same way.
    ''' </summary>
    Public Property PermissionReportFolderTexbox_PowerExport() As TextBox
        Get
            Return _folderPowerExportTextBox
        End Get
        Set(ByVal Value As TextBox)
            _folderPowerExportTextBox = Value
        End Set
    End Property

    Private _folderProcessingPowerExportTextBox As TextBox
    Public Property PermissionReportFolderProcessingTexbox_PowerExport() As TextBox
        Get
            Return _folderProcessingPowerExportTextBox
        End Get
        Set(ByVal Value As TextBox)
            _folderProcessingPowerExportTextBox = Value
        End Set
    End Property


    Private _cancelWindowHandle As Integer
    Private _cancelTextBox As TextBox

    Public Property PermissionsReportCancelWindowHandle() As Integer
        Get
            Return _cancelWindowHandle
        End Get
        Set(ByVal Value As Integer)
            _cancelWindowHandle = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds a TextBox reference, separately from the integer kept by
    ''' PermissionsReportCancelWindowHandle; the two are not kept in sync.
    ''' </summary>
    Public Property PermissionReportCancel() As TextBox
        Get
            Return _cancelTextBox
        End Get
        Set(ByVal Value As TextBox)
            _cancelTextBox = Value
        End Set
    End Property


    ''' <summary>
    ''' Unlike the other handle properties, this one is typed String, so callers must pass the
    ''' handle as text.
    ''' </summary>
    Public Property CurrentWindowHandle() As String
        Get
            Return _currentWindowHandle
        End Get
        Set(ByVal Value As String)
            _currentWindowHandle = Value
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as GObj_DataHandler: the value is accepted as Object and converted with CType
    ''' to ConnectionManager, which throws if the type does not match.
    ''' </summary>
    Public WriteOnly Property ConnectionMGRObject() As Object
        Set(ByVal Value As Object)
            _connectionManager = CType(Value, ConnectionManager)
        End Set
    End Property


    ''' <summary>
    ''' Default indexed property, so reports("Report211") returns the description directly. Matching
    ''' is exact and case-sensitive because the file leaves Option Compare at Binary, and any
    ''' unknown ID returns an empty string.
    ''' </summary>
    Default Public ReadOnly Property GetReportDescription(ByVal strReportID As String) As Object
        Get
            Select Case strReportID

                'Domains
                Case "Report1"
                    GetReportDescription = "This report lists the trusted and trusting domains."


                Case "Report2"
                    GetReportDescription = "This report lists all servers with their OS Type, Server Type, Service Pack and Build Number."

                Case "Report3"
                    GetReportDescription = "This report lists all servers with the installed Windows Operating System."


                Case "Report4"
                    GetReportDescription = "This report lists all Domain Controllers (PDC and BDC)."


                Case "Report5"
                    GetReportDescription = "This report lists all Servers running with IIS, Exchange Server and SQL Server."


                Case "Report6"
                    GetReportDescription = "This report lists all Servers running with TCP/IP,FTP and Telnet services."


                Case "Report7"
                    GetReportDescription = "This report list all Servers that have AUDITING Enabled or Disabled."


                    'Users and Groups
                Case "Report8"
                    GetReportDescription = "This report lists all Built-in and Custom User accounts, and Local and Global Group accounts in a machine."


                Case "Report9"
                    GetReportDescription = "This report lists all Built-in and Custom User accounts in a machine."


                Case "Report10"
                    GetReportDescription = "This report lists all Local and Global Group accounts in a machine."


                Case "Report11"
                    GetReportDescription = "This report lists all Built-in and Custom User accounts that are Disabled or Active."


                Case "Report12"
                    GetReportDescription = "This report lists all Built-in and Custom User accounts that are locked-out or not locked-out."


                Case "Report13"
                    GetReportDescription = "This report lists all Built-in and Custom User accounts with their password settings (Password never expires, User must change password at next logon and User cannot change password)."


                ' The key is "Report114", not "Report14". GetReportName and GetReportTitles use
                ' the same key, so all three must change together.
                Case "Report114"
                    GetReportDescription = "This report lists the User and Group accounts that belong to a Built-in or Custom Group."


                Case "Report15"
                    GetReportDescription = "This report lists all User and Group accounts with their Log on rights (Log on locally, Log on as a service and Log on as a batch job)."


                    'Shares
                Case "Report16"
                    GetReportDescription = "This report lists all shares with their Path, Maximum Uses and comment."


                Case "Report17"
                    GetReportDescription = "This report lists all shares with their corresponding permissions."

                    'Resources

                Case "Report301"
                    GetReportDescription = "This report lists all machines with their currently logged on User account."


                Case "Report302"
                    GetReportDescription = "This report lists all machines with their shared Printers."


                Case "Report303"
                    GetReportDescription = "This report lists all machines with their logical drives and their size."


                Case "Report304"
                    GetReportDescription = "This report lists all scheduled tasks in a machine."


                Case "Report305"
                    GetReportDescription = "This report lists all installed applications in a machine."


                Case "Report318"
                    GetReportDescription = "This report lists the privileges assigned for all accounts in a machine."

                    'Permissions

                Case "Report222"
                    GetReportDescription = "This report lists the folder permissions assigned to a specific user/group account."


                Case "Report224"
                    GetReportDescription = "This report lists the effective permissions assigned to a specific user/group account for a set of folders."


                Case "Report225"
                    GetReportDescription = "This report lists the effective permissions assigned to a specific user/group account for files available in a set of folders."

                Case "Report211"
                    GetReportDescription = "This report lists the permissions assigned to a specific folder."
                Case "Report213"
                    GetReportDescription = "This report lists the permissions (explicit and inherit) assigned to the users for a set of folders."
                Case "Report214"
                    GetReportDescription = "This report lists the effective permissions for users and groups assigned to set of folders."
                Case "Report215"
                    GetReportDescription = "This report lists the effective permissions for users and groups assigned to files available in a set of folders."
                Case "Report223"
                    GetReportDescription = "This report lists the file permissions assigned to a specific user/group account."
                Case "Report212"
                    GetReportDescription = "This report lists the permissions assigned to files under a specific folder."

                Case Else
                    GetReportDescription = ""
            End Select
        End Get
    End Property


    ''' <summary>
    ''' Returns two category names, in a different order from GetDisplayNameOfReportCategories.
    ''' Callers should not assume the two arrays line up by index.
    ''' </summary>
    ReadOnly Property GetReportCategories() As String()
        Get
            Dim arrTemp_loc(1) As String
            arrTemp_loc(0) = "Permissions"
            arrTemp_loc(1) = "Shares and Resources"
            Return CType(VB6.CopyArray(arrTemp_loc), String())
        End Get
    End Property


    ''' <summary>
    ''' Each entry is "display text;category ID". The number after the semicolon is the ID that
    ''' GetReportCategoryIDForReport returns and GetReportCategoryNamesForID accepts.
    ''' </summary>
    ReadOnly Property GetDisplayNameOfReportCategories() As String()
        Get
            Dim strTemp(1) As String

            strTemp(0) = "Domains, Users and Groups and Shares and Resources;1"
            strTemp(1) = "Permissions;2"
            Return CType(VB6.CopyArray(strTemp), String())
        End Get
    End Property
    ''' <summary>
    ''' Maps a report ID to category 1 or 2 purely from its number; no lookup table is involved.
    ''' </summary>
    ReadOnly Property GetReportCategoryIDForReport(ByVal strReportID As String) As Short
        Get
            Dim iReportID_loc As Short
            GetReportCategoryIDForReport = 0

            ' Removes "Report" and converts the rest, so "Report213" becomes 213. A non-numeric
            ' remainder makes CShort throw an exception.
            iReportID_loc = CShort(Replace(strReportID, "Report", ""))
            ' Both bounds are exclusive, so only 201 to 299 give 2. For example, "Report213" gives
            ' 2, while "Report114", "Report301" and a hypothetical "Report200" all give 1.
            If iReportID_loc > 200 And iReportID_loc < 300 Then
                GetReportCategoryIDForReport = 2
            Else
                GetReportCategoryIDForReport = 1
            End If
        End Get
    End Property

    ''' <summary>
    ''' Expands a category ID from GetDisplayNameOfReportCategories into its sub-category names.
    ''' Category 1 gives three names and category 2 gives one.
    ''' </summary>
    ReadOnly Property GetReportCategoryNamesForID(ByVal iCategoryID As Short) As String()
        Get
            Dim arrCategory_loc() As String = Nothing

            ' Any ID other than 1 or 2 matches neither Case, so arrCategory_loc is still Nothing
            ' when it reaches VB6.CopyArray.
            Select Case iCategoryID
                Case 1
                    ReDim arrCategory_loc(2)
                    arrCategory_loc(0) = "Domains"
                    arrCategory_loc(1) = "Users and Groups"
                    arrCategory_loc(2) = "Shares and Resources"

                Case 2
                    ReDim arrCategory_loc(0)
                    arrCategory_loc(0) = "Permissions"

            End Select
            Return CType(VB6.CopyArray(arrCategory_loc), String())
        End Get
    End Property

    ''' <summary>
    ''' Lists the reports for the currently selected tab. Each entry is "title;ReportID", and the
    ''' title equals what GetReportName returns for that ID, so callers split on the semicolon to
    ''' get both parts.
    ''' </summary>
    ReadOnly Property GetReportTitles() As String()
        Get
            'Returns Reports available for a specific category

            Dim arrCategory_loc() As String = Nothing
            With _dataHandler
                ' The tab name has its "Reports-" prefix removed, so a tab of "Reports-Domains1"
                ' selects the "Domains1" branch. A tab name matching no Case leaves the array as
                ' Nothing.
                Select Case Replace(.GStr_Tab, "Reports-", "") 'Category name
                    Case "Domains1"
                        ReDim arrCategory_loc(6)
                        arrCategory_loc(0) = "List of trusted and trusting domains;Report1"
                        arrCategory_loc(1) = "List of machines with their OS and service pack;Report2"
                        arrCategory_loc(2) = "List of Windows Servers;Report3"
                        arrCategory_loc(3) = "List of Domain Controllers;Report4"
                        arrCategory_loc(4) = "List of Application Servers (IIS, Exchange Server, SQL Server etc.);Report5"
                        arrCategory_loc(5) = "List of machines that run TCPIP services (FTP, telnet etc.);Report6"
                        arrCategory_loc(6) = "List of machines that have auditing enabled (or disabled);Report7"
                    ' The Users and Groups list also includes Report301 and Report318, whose
                    ' descriptions GetReportDescription files under Resources. This list is built
                    ' by hand rather than by number range.
                    Case "Users and Groups1"
                        ReDim arrCategory_loc(9)
                        arrCategory_loc(0) = "List of Users and Groups;Report8"
                        arrCategory_loc(1) = "List of User accounts;Report9"
                        arrCategory_loc(2) = "List of Local and Global groups;Report10"
                        arrCategory_loc(3) = "List of disabled user accounts;Report11"
                        arrCategory_loc(4) = "List of locked-out user accounts;Report12"
                        arrCategory_loc(5) = "Password settings of all user accounts (Password never expires etc.);Report13"
                        arrCategory_loc(6) = "Members of Local Administrators group;Report114"
                        arrCategory_loc(7) = "Log on rights assigned for all accounts (Log on locally etc.);Report15"
                        arrCategory_loc(8) = "List of currently logged on users;Report301"
                        arrCategory_loc(9) = "Privileges assigned for all accounts;Report318"

                    ' Unlike the two keys above, these two keys have no trailing digit, so the tab
                    ' text must match "Shares and Resources" or "Permissions" exactly.
                    Case "Shares and Resources"
                        ReDim arrCategory_loc(1)
                        arrCategory_loc(0) = "List of Shares;Report16"
                        arrCategory_loc(1) = "List of Shares with permissions;Report17"

                    Case "Permissions"
                        ReDim arrCategory_loc(8)
                        arrCategory_loc(0) = "List of permissions for specific users and groups on folders;Report222"
                        arrCategory_loc(1) = "List of permissions for folders;Report211"
                        arrCategory_loc(2) = "List of permissions for specific users and groups on files;Report223"
                        arrCategory_loc(3) = "List of permissions for files;Report212"
                        arrCategory_loc(4) = "List of all permissions for folders (Inherited & Explicit);Report213"
                        arrCategory_loc(5) = "List of effective permissions for users and groups on folders;Report214"
                        arrCategory_loc(6) = "List of effective permissions for users and groups on files;Report215"
                        arrCategory_loc(7) = "List of effective permissions for specific users and groups on folders;Report224"
                        arrCategory_loc(8) = "List of effective permissions for specific users and groups on files;Report225"

                End Select
            End With
            Return CType(VB6.CopyArray(arrCategory_loc), String())
        End Get
    End Property


    ''' <summary>
    ''' Parallel lookup to GetReportDescription, keyed by the same IDs. It also returns an empty
    ''' string for unknown IDs and gives back an Object.
    ''' </summary>
    Public ReadOnly Property GetReportName(ByVal strReportID As String) As Object
        Get
            Select Case strReportID
                'Domains
                Case "Report1"
                    GetReportName = "List of trusted and trusting domains"

                Case "Report2"
                    GetReportName = "List of machines with their OS and service pack"

                Case "Report3"
                    GetReportName = "List of Windows Servers"

                Case "Report4"
                    GetReportName = "List of Domain Controllers"

                Case "Report5"
                    GetReportName = "List of Application Servers (IIS, Exchange Server, SQL Server etc.)"

                Case "Report6"
                    GetReportName = "List of machines that run TCPIP services (FTP, telnet etc.)"

                Case "Report7"
                    GetReportName = "List of machines that have auditing enabled (or disabled)"


                Case "Report8"
                    GetReportName = "List of Users and Groups"

                Case "Report9"
                    GetReportName = "List of User accounts"

                Case "Report10"
                    GetReportName = "List of Local and Global groups"

                Case "Report11"
                    GetReportName = "List of disabled user accounts"

                Case "Report12"
                    GetReportName = "List of locked-out user accounts"

                Case "Report13"
                    GetReportName = "Password settings of all user accounts (Password never expires etc.)"

                Case "Report114"
                    GetReportName = "Members of Local Administrators group"


                Case "Report15"
                    GetReportName = "Log on rights assigned for all accounts (Log on locally etc.)"

                    'Shares
                Case "Report16"
                    GetReportName = "List of Shares"

                Case "Report17"
                    GetReportName = "List of Shares with permissions"
                Case "Report301"
                    GetReportName = "List of currently logged on users"

                Case "Report302"
                    GetReportName = "List of printers"

                Case "Report303"
                    GetReportName = "List of machines with their logical drives and their size"

                Case "Report304"
                    GetReportName = "List of scheduled tasks"

                Case "Report305"
                    GetReportName = "List of applications installed in a machine"

                Case "Report318"
                    GetReportName = "Privileges assigned for all accounts"
                Case "Report222"
                    GetReportName = "List of permissions for specific users and groups on folders"

                Case "Report211"
                    GetReportName = "List of permissions for folders"
                Case "Report213"
                    GetReportName = "List of all permissions for folders (Inherited & Explicit)"
                Case "Report223"
                    GetReportName = "List of permissions for specific users and groups on files"
                Case "Report212"
                    GetReportName = "List of permissions for files"
                Case "Report214"
                    GetReportName = "List of effective permissions for users and groups on folders"
                Case "Report215"
                    GetReportName = "List of effective permissions for users and groups on files"
                Case "Report224"
                    GetReportName = "List of effective permissions for specific users and groups on folders"
                Case "Report225"
                    GetReportName = "List of effective permissions for specific users and groups on files"


                Case Else
                    GetReportName = ""
            End Select
        End Get
    End Property


    ''' <summary>
    ''' Builds human-readable criteria text such as "( Caption = value OR ... ) AND ( ... )" for
    ''' category-1 reports. The criteria are Object arrays that are indexed late-bound, and
    ''' blnDefaultCriteria is also an Object that is evaluated as a Boolean.
    ''' </summary>
    ReadOnly Property GetCriteriaDescription(ByVal strReportID As Object, ByVal varCriteria1 As Object, Optional ByVal varCriteria2 As Object = Nothing, Optional ByVal blnDefaultCriteria As Object = True) As String
        Get
            Dim strCriteria1_loc As String
            Dim strCriteria2_loc As String
            Dim strCompare_loc As String
            Dim iCriteria1Count_loc As Short
            Dim iCriteria2Count_loc As Short

            Dim i As Short


            Dim avTemp_loc As String
            Dim iTemp_loc As Short

            avTemp_loc = ""

            ' Parses the numeric part of the ID in the same way as GetReportCategoryIDForReport; a
            ' non-numeric ID throws an exception here.
            iTemp_loc = CShort(Replace(strReportID, "Report", ""))


            ' Only IDs below 200 produce text. Permission reports and the 300-range IDs fall
            ' through and return the initial empty string.
            If iTemp_loc < 200 Then
                ' When default criteria are in use, both counts stay 0, so each loop reads only
                ' element 0 of its array, however many values were passed.
                If blnDefaultCriteria Then
                    iCriteria1Count_loc = 0
                    iCriteria2Count_loc = 0
                Else
                    If IsNothing(varCriteria1) = False Then
                        ' UBound gives the last index, and the loops run from 0 to that index
                        ' inclusive. For example, a three-element array gives a count of 2 and
                        ' three iterations.
                        iCriteria1Count_loc = UBound(CType(varCriteria1, Array))
                    End If
                    If IsNothing(varCriteria2) = False Then
                        iCriteria2Count_loc = UBound(CType(varCriteria2, Array))
                    End If
                End If

                ' Report1 uses the fixed caption "Domains:", and every other report uses
                ' GetCriteria1Caption.
                If strReportID = "Report1" Then
                    strCriteria1_loc = "Domains:"
                Else
                    strCriteria1_loc = Me.GetCriteria1Caption
                End If

                ' Drops the last character of the caption, so "Domains:" becomes "Domains". This
                ' assumes every caption ends with exactly one separator character.
                strCriteria1_loc = Left(strCriteria1_loc, Len(strCriteria1_loc) - 1)

                avTemp_loc = avTemp_loc & "("

                ' Only Report2 requires all of its first criteria to hold at once; every other
                ' report accepts any one of them.
                If strReportID <> "Report2" Then
                    strCompare_loc = " OR"
                Else
                    strCompare_loc = " AND"
                End If

                For i = 0 To iCriteria1Count_loc
                    ' For example, Report1 with values A and B (non-default) builds "( Domains = "
                    ' followed by Quotes(A), then " OR Domains = " followed by Quotes(B), then "
                    ' OR".
                    avTemp_loc = avTemp_loc & " " & strCriteria1_loc & " = " & DatabaseHelpers.Quotes(varCriteria1(i)) & strCompare_loc
                Next i

                ' Cuts off the final joiner, whose length is 3 for " OR" and 4 for " AND", and
                ' then closes the group with " )".
                avTemp_loc = Left(avTemp_loc, Len(avTemp_loc) - Len(strCompare_loc)) & " )"

                ' The second group is added whenever varCriteria2 is supplied. It is always joined
                ' to the first group with AND and its values are always joined with OR, including
                ' for Report2.
                If Not IsNothing(varCriteria2) Then
                    strCriteria2_loc = Me.GetCriteria2Caption

                    strCriteria2_loc = Left(strCriteria2_loc, Len(strCriteria2_loc) - 1)
                    avTemp_loc = avTemp_loc & " AND ("
                    If strReportID <> "Report114" Then
                        For i = 0 To iCriteria2Count_loc
                            avTemp_loc = avTemp_loc & " " & strCriteria2_loc & " = " & DatabaseHelpers.Quotes(varCriteria2(i)) & " OR"
                        Next i
                    Else
                        For i = 0 To iCriteria2Count_loc
                            ' For Report114, Mid(value, 3) drops the first two characters of each
                            ' value before quoting it. For example, "xxName" is shown as "Name".
                            avTemp_loc = avTemp_loc & " " & strCriteria2_loc & " = " & DatabaseHelpers.Quotes(Mid(varCriteria2(i), 3)) & " OR"
                        Next i
                    End If
                    ' Removes only the two letters "OR", so the space before them remains and the
                    ' text ends with "  )". This differs slightly from how the first group is
                    ' trimmed.
                    avTemp_loc = Left(avTemp_loc, Len(avTemp_loc) - 2) & " )"
                End If
            End If
            ' The result is an empty string for IDs of 200 and above. Otherwise it is the first
            ' group, optionally followed by the second group.
            GetCriteriaDescription = avTemp_loc
        End Get
    End Property

End Class
