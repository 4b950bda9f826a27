Imports std = NTFSAuditorCommon.mGlob
Imports System.Data.SqlClient
Imports System.Data.Sql
Imports System.Data.OleDb
Imports System.Security.Principal
Imports System.Security.AccessControl
Imports System.DirectoryServices
Imports System.Runtime.InteropServices

Partial Public Class BuiltinReports
    'These values are used for Column heading in Db report table.


    ''' <summary>
    ''' Field order and marshalling must match the native structure this is read from. Each string
    ''' field is a wide-character pointer.
    ''' </summary>
    Private Structure DS_DOMAIN_CONTROLLER_INFO
        ''' <summary>
        ''' No StructLayout attribute is given, so the structure keeps the default sequential layout
        ''' of a Visual Basic structure. The explicit LPWStr on each string field fixes
        ''' wide-character marshalling whatever the character set would otherwise be.
        ''' </summary>
        <MarshalAs(UnmanagedType.LPWStr)> Public DomainControllerName As String

        <MarshalAs(UnmanagedType.LPWStr)> Public DomainControllerAddress As String

        ''' <summary>
        ''' U4 marshals the enum as a 4-byte unsigned value, which matches the UInteger base of
        ''' DSADT. 1 and 2 are its only named values.
        ''' </summary>
        <MarshalAs(UnmanagedType.U4)> Public DomainControllerAddressType As DSADT
        ''' <summary>
        ''' The Guid is embedded by value (16 bytes), not as a pointer, so it sits inline between
        ''' the address type and DomainName.
        ''' </summary>
        Public DomainGuid As System.Guid

        ''' <summary>
        ''' DomainName and DnsForestName follow the inline Guid, so any field added or moved before
        ''' them shifts every later pointer.
        ''' </summary>
        <MarshalAs(UnmanagedType.LPWStr)> Public DomainName As String

        <MarshalAs(UnmanagedType.LPWStr)> Public DnsForestName As String

        ''' <summary>
        ''' DS_FLAGS has an Integer base, and U4 carries the same 32 bits as unsigned. The negative
        ''' DS_RETURN_FLAT_NAME member therefore still means the top bit.
        ''' </summary>
        <MarshalAs(UnmanagedType.U4)> Public Flags As DS_FLAGS

        <MarshalAs(UnmanagedType.LPWStr)> Public DcSiteName As String

        <MarshalAs(UnmanagedType.LPWStr)> Public ClientSiteName As String
    End Structure

    ''' <summary>
    ''' UInteger as the base keeps the enum the same 4-byte width as the U4 field that holds it.
    ''' </summary>
    Private Enum DSADT As UInteger
        DS_INET_ADDRESS = 1
        DS_NETBIOS_ADDRESS = 2
    End Enum


    ''' <summary>
    ''' No base type is given, so the members are Integer values. All of them fit in 32 bits,
    ''' including the top-bit member below.
    ''' </summary>
    Private Enum DS_FLAGS
        ''' <summary>
        ''' Zero means no flag. A bitwise And against zero is always zero, so test for this member
        ''' by equality, not by And.
        ''' </summary>
        DS_FLAGS_NONE = 0
        ''' <summary>
        ''' Each member from here on is a single power of two, so several can be combined with Or
        ''' and read back with And.
        ''' </summary>
        DS_FORCE_REDISCOVERY = 1
        DS_DIRECTORY_SERVICE_REQUIRED = 16
        DS_DIRECTORY_SERVICE_PREFERRED = 32
        DS_GC_SERVER_REQUIRED = 64
        DS_PDC_REQUIRED = 128
        DS_BACKGROUND_ONLY = 256
        DS_IP_REQUIRED = 512
        DS_KDC_REQUIRED = 1024
        DS_TIMESERV_REQUIRED = 2048
        DS_WRITABLE_REQUIRED = 4096
        DS_GOOD_TIMESERV_PREFERRED = 8192
        DS_AVOID_SELF = 16384
        DS_ONLY_LDAP_NEEDED = 32768
        DS_IS_FLAT_NAME = 65536
        DS_IS_DNS_NAME = 131072
        ''' <summary>
        ''' 1073741824 is 2 to the power 30, the bit just below the top bit used by
        ''' DS_RETURN_FLAT_NAME.
        ''' </summary>
        DS_RETURN_DNS_NAME = 1073741824
        ''' <summary>
        ''' This hex literal is the Integer -2147483648 and sets only the top bit. Test these flags
        ''' bitwise, not by size.
        ''' </summary>
        DS_RETURN_FLAT_NAME = &H80000000
    End Enum
    ''' <summary>
    ''' Values start at 1 and the rest follow in order, so SidTypeComputer is 9. Reordering members
    ''' changes their values.
    ''' </summary>
    Enum SID_USE
        SidTypeUser = 1
        SidTypeGroup
        SidTypeDomain
        SidTypeAlias
        SidTypeWellKnownGroup
        SidTypeDeletedAccount
        SidTypeInvalid
        SidTypeUnknown
        SidTypeComputer
    End Enum

    ''' <summary>
    ''' A Unicode layout with a single string field, so each element is one wide-string pointer.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)> _
    Structure LOCALGROUP_USERS_INFO_0
        Public GroupName As String
    End Structure


    ''' <summary>
    ''' This is the same pattern as LOCALGROUP_USERS_INFO_0: a Unicode sequential layout whose only
    ''' field is a string, marshalled as one wide-string pointer.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)> _
    Structure LOCALGROUP_MEMBERS_INFO_3
        ''' <summary>
        ''' Because this is the only field, the size of one element is the size of one pointer.
        ''' </summary>
        Public strname As String
    End Structure


    ' Function to Search all the permissions present in Given Folder for a Particular Principal 
    Public Function SearchAuditEntriesForPrincipalAllPermissions(ByRef ExistingBasicPermDict As Dictionary(Of String, String), ByRef ExistingAdvancedPermsDict As Dictionary(Of String, String), ByVal IsSuccess As Boolean, ByVal IsFailure As Boolean, ByVal SearchObjectSID As String, ByVal strUserName As String, ByVal strFolderpath As String, ByVal PrincipalobjectType As String, ByVal strShareName As String, ByVal strShareFolderName As String, ByVal strServerName As String, ByVal ItemObjectType As String, ByVal IsAll As Boolean) As Boolean
        ' Three passes follow, for success, failure and all. Each pass reads an inherited basic
        ' string and a directly set basic string from ExistingBasicPermDict and splits both into
        ' basic and extra rights. It then hands the four lists to
        ' SearchForAuditAdvancedAllPermissions, together with the pass constant.
        Try
            'Function varibels
            Dim largestPermission As String = String.Empty

            'Variables to search Basic Permissions
            'Common InheritedList
            Dim ListOfBasicPermissionsInherited As New List(Of String)
            ' Filled by the failure and the all passes. The unsuffixed lists above are filled only
            ' by the success pass.
            Dim ListOfBasicPermissionsInheritedSearched As New List(Of String)
            'All Except but inherited only
            Dim ListOfBasicPermissionsInherited1 As New List(Of String)
            ' The 1 lists hold rights from the same strings that are not in BasicPermissions. They
            ' are passed on as the last two arguments of the advanced search.
            Dim ListOfBasicPermissionsInheritedSearched1 As New List(Of String)
            'Common NotInheritedList
            Dim ListOfBasicPermissionsNotInherited As New List(Of String)
            ' This is the directly set counterpart of the Searched inherited list. The failure and
            ' all passes fill it from the NOTINHERITED keys.
            Dim ListOfBasicPermissionsNotInheritedSearched As New List(Of String)
            'All Except but NotInherited only
            Dim ListOfBasicPermissionsNotInherited1 As New List(Of String)
            Dim ListOfBasicPermissionsNotInheritedSearched1 As New List(Of String)


            ' Every lookup shares this string. It is read only right after TryGetValue has filled
            ' it for its own key, so a value from an earlier lookup is never read.
            Dim strFullBasicPermissionsString As String

            ' Both list variables are reassigned from GetSeperatedBasicPermissions in each pass.
            ' One holds the inherited string and the other the directly set string.
            Dim ListOfBasicPermissions As List(Of String)
            Dim strSinglePermission As String

            Dim ListOfBasicPermissionsNI As List(Of String)
            Dim strSinglePermissionNotInherited As String

            ' Starts empty, so the inherited success lookup begins from an empty string even
            ' before TryGetValue runs.
            strFullBasicPermissionsString = String.Empty

            ' With an empty SID nothing is searched; only a log line is written.
            If Not String.IsNullOrEmpty(SearchObjectSID) Then
                ' The success, failure and all passes are independent, and any combination may
                ' run. Each enabled pass calls the advanced search exactly once, even when its
                ' keys are missing and its lists stay empty.
                If IsSuccess Then
                    ' Keys are the SID followed by the pass constant. The directly set entry of
                    ' the same pass adds NOTINHERITED after that, for example SearchObjectSID &
                    ' SUCCESS & NOTINHERITED.
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & SUCCESS) Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & SUCCESS, strFullBasicPermissionsString)
                        If Not String.IsNullOrEmpty(strFullBasicPermissionsString) Then
                            ListOfBasicPermissions = New List(Of String)
                            ' The New list on the line above is replaced at once by the list this
                            ' call returns.
                            ListOfBasicPermissions = GetSeperatedBasicPermissions(strFullBasicPermissionsString)
                            ' IsBasicPermission judges the whole list. If it returns False, no
                            ' right from this entry is kept in either list.
                            If IsBasicPermission(ListOfBasicPermissions) Then
                                ' Example: the split list holds two basic rights, one of them
                                ' twice, plus one right not in BasicPermissions. The main list
                                ' ends with two entries and the extra list with one.
                                For Each strSinglePermission In ListOfBasicPermissions
                                    ' Rights found in BasicPermissions go to the main list and the
                                    ' rest to the extra list. The Contains checks stop a right
                                    ' that appears twice in the string from being added twice.
                                    If BasicPermissions.Contains(strSinglePermission) Then
                                        ' Add appends, so each list keeps the rights in the order
                                        ' they first appear in the string.
                                        If Not ListOfBasicPermissionsInherited.Contains(strSinglePermission) Then
                                            ListOfBasicPermissionsInherited.Add(strSinglePermission)
                                        End If
                                    Else
                                        ' Inside this Else the right is already known to be
                                        ' outside BasicPermissions, so only the duplicate test
                                        ' below decides whether it is added.
                                        If Not BasicPermissions.Contains(strSinglePermission) Then
                                            If Not ListOfBasicPermissionsInherited1.Contains(strSinglePermission) Then
                                                ListOfBasicPermissionsInherited1.Add(strSinglePermission)

                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If
                    ' This reset separates the inherited and directly set lookups of the success
                    ' pass. The next read still happens only after TryGetValue refills the string.
                    strFullBasicPermissionsString = String.Empty
                    ' The list was created at the top of the method and nothing has added to it
                    ' yet, so it is empty here either way.
                    ListOfBasicPermissionsNotInherited.Clear()
                    ' Directly set success rights go to the NotInherited lists. The advanced
                    ' search can then report them on their own row, apart from inherited ones.
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & SUCCESS & NOTINHERITED) Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & SUCCESS & NOTINHERITED, strFullBasicPermissionsString)
                        If Not String.IsNullOrEmpty(strFullBasicPermissionsString) Then
                            ListOfBasicPermissionsNI = New List(Of String)
                            ListOfBasicPermissionsNI = GetSeperatedBasicPermissions(strFullBasicPermissionsString)
                            ' As on the inherited side, a False result drops the whole directly
                            ' set string, basic and extra rights alike.
                            If IsBasicPermission(ListOfBasicPermissionsNI) Then
                                For Each strSinglePermissionNotInherited In ListOfBasicPermissionsNI
                                    If BasicPermissions.Contains(strSinglePermissionNotInherited) Then
                                        If Not ListOfBasicPermissionsNotInherited.Contains(strSinglePermissionNotInherited) Then
                                            ListOfBasicPermissionsNotInherited.Add(strSinglePermissionNotInherited)
                                        End If
                                    Else
                                        If Not BasicPermissions.Contains(strSinglePermissionNotInherited) Then
                                            If Not ListOfBasicPermissionsNotInherited1.Contains(strSinglePermissionNotInherited) Then
                                                ListOfBasicPermissionsNotInherited1.Add(strSinglePermissionNotInherited)

                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If
                    ' Inherited and directly set lists for success are sent together. SUCCESS
                    ' selects the matching Select Case branch there.
                    SearchForAuditAdvancedAllPermissions(ListOfBasicPermissionsInherited, ListOfBasicPermissionsNotInherited, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, SUCCESS, strShareName, strShareFolderName, strServerName, ItemObjectType, ListOfBasicPermissionsInherited1, ListOfBasicPermissionsNotInherited1)
                End If
                ' Uses lists separate from the success pass, so success rights never appear on
                ' failure rows.
                If IsFailure Then
                    ' Failure keys mirror the success keys, with FAILURE in place of SUCCESS. The
                    ' shared string may still hold a success value at this point, but it is read
                    ' only after TryGetValue refills it.
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & FAILURE) Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & FAILURE, strFullBasicPermissionsString)
                        If Not String.IsNullOrEmpty(strFullBasicPermissionsString) Then
                            ListOfBasicPermissions = New List(Of String)
                            ListOfBasicPermissions = GetSeperatedBasicPermissions(strFullBasicPermissionsString)
                            If IsBasicPermission(ListOfBasicPermissions) Then
                                For Each strSinglePermission In ListOfBasicPermissions
                                    If BasicPermissions.Contains(strSinglePermission) Then
                                        ' Failure rights go to the Searched lists declared at the
                                        ' top. The all pass replaces these with new lists before
                                        ' it reuses the names.
                                        If Not ListOfBasicPermissionsInheritedSearched.Contains(strSinglePermission) Then
                                            ListOfBasicPermissionsInheritedSearched.Add(strSinglePermission)
                                        End If
                                    Else
                                        If Not BasicPermissions.Contains(strSinglePermission) Then
                                            If Not ListOfBasicPermissionsInheritedSearched1.Contains(strSinglePermission) Then
                                                ListOfBasicPermissionsInheritedSearched1.Add(strSinglePermission)

                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If
                    strFullBasicPermissionsString = String.Empty
                    ' This is the directly set failure entry, with the key built as the SID, then
                    ' FAILURE, then NOTINHERITED.
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & FAILURE & NOTINHERITED) Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & FAILURE & NOTINHERITED, strFullBasicPermissionsString)
                        If Not String.IsNullOrEmpty(strFullBasicPermissionsString) Then
                            ListOfBasicPermissionsNI = New List(Of String)
                            ListOfBasicPermissionsNI = GetSeperatedBasicPermissions(strFullBasicPermissionsString)
                            If IsBasicPermission(ListOfBasicPermissionsNI) Then
                                For Each strSinglePermissionNotInherited In ListOfBasicPermissionsNI
                                    If BasicPermissions.Contains(strSinglePermissionNotInherited) Then
                                        If Not ListOfBasicPermissionsNotInheritedSearched.Contains(strSinglePermissionNotInherited) Then
                                            ListOfBasicPermissionsNotInheritedSearched.Add(strSinglePermissionNotInherited)
                                        End If
                                    Else
                                        If Not BasicPermissions.Contains(strSinglePermissionNotInherited) Then
                                            If Not ListOfBasicPermissionsNotInheritedSearched1.Contains(strSinglePermissionNotInherited) Then
                                                ListOfBasicPermissionsNotInheritedSearched1.Add(strSinglePermissionNotInherited)

                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If
                    ' The four Searched lists here carry failure rights only, and FAILURE sends
                    ' the call to the Case FAILURE branch. The extra lists are passed through
                    ' unchanged as the last two arguments.
                    SearchForAuditAdvancedAllPermissions(ListOfBasicPermissionsInheritedSearched, ListOfBasicPermissionsNotInheritedSearched, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, FAILURE, strShareName, strShareFolderName, strServerName, ItemObjectType, ListOfBasicPermissionsInheritedSearched1, ListOfBasicPermissionsNotInheritedSearched1)
                End If

                ' When enabled, this pass runs after success and failure. A call with all three
                ' flags set therefore searches in the fixed order success, failure, all.
                If IsAll Then
                    ' New lists are created rather than cleared. The lists already handed to the
                    ' failure search stay as they were, and failure rights cannot show up on the
                    ' all rows.
                    ListOfBasicPermissionsInheritedSearched = New List(Of String)
                    ListOfBasicPermissionsInheritedSearched1 = New List(Of String)
                    ListOfBasicPermissionsNotInheritedSearched = New List(Of String)
                    ListOfBasicPermissionsNotInheritedSearched1 = New List(Of String)
                    ' The keys for all are the SID followed by ALL, with NOTINHERITED added for
                    ' the directly set entry below.
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & ALL) Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & ALL, strFullBasicPermissionsString)
                        If Not String.IsNullOrEmpty(strFullBasicPermissionsString) Then
                            ListOfBasicPermissions = New List(Of String)
                            ListOfBasicPermissions = GetSeperatedBasicPermissions(strFullBasicPermissionsString)
                            ' The same whole-list check as the other passes: if IsBasicPermission
                            ' returns False, nothing from this string is kept.
                            If IsBasicPermission(ListOfBasicPermissions) Then
                                For Each strSinglePermission In ListOfBasicPermissions
                                    If BasicPermissions.Contains(strSinglePermission) Then
                                        If Not ListOfBasicPermissionsInheritedSearched.Contains(strSinglePermission) Then
                                            ListOfBasicPermissionsInheritedSearched.Add(strSinglePermission)
                                        End If
                                    Else
                                        If Not BasicPermissions.Contains(strSinglePermission) Then
                                            If Not ListOfBasicPermissionsInheritedSearched1.Contains(strSinglePermission) Then
                                                ListOfBasicPermissionsInheritedSearched1.Add(strSinglePermission)

                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If
                    ' Cleared between the inherited and directly set lookups of the all pass, as
                    ' in the other passes.
                    strFullBasicPermissionsString = String.Empty
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & ALL & NOTINHERITED) Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & ALL & NOTINHERITED, strFullBasicPermissionsString)
                        If Not String.IsNullOrEmpty(strFullBasicPermissionsString) Then
                            ListOfBasicPermissionsNI = New List(Of String)
                            ListOfBasicPermissionsNI = GetSeperatedBasicPermissions(strFullBasicPermissionsString)
                            ' A False result here drops the directly set all string entirely,
                            ' while anything already taken from the inherited all string stays.
                            If IsBasicPermission(ListOfBasicPermissionsNI) Then
                                For Each strSinglePermissionNotInherited In ListOfBasicPermissionsNI
                                    If BasicPermissions.Contains(strSinglePermissionNotInherited) Then
                                        If Not ListOfBasicPermissionsNotInheritedSearched.Contains(strSinglePermissionNotInherited) Then
                                            ListOfBasicPermissionsNotInheritedSearched.Add(strSinglePermissionNotInherited)
                                        End If
                                    Else
                                        If Not BasicPermissions.Contains(strSinglePermissionNotInherited) Then
                                            If Not ListOfBasicPermissionsNotInheritedSearched1.Contains(strSinglePermissionNotInherited) Then
                                                ListOfBasicPermissionsNotInheritedSearched1.Add(strSinglePermissionNotInherited)

                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If
                    ' ALL is matched by the Case ALL branch, which labels its rows ALL_ONLY.
                    SearchForAuditAdvancedAllPermissions(ListOfBasicPermissionsInheritedSearched, ListOfBasicPermissionsNotInheritedSearched, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, ALL, strShareName, strShareFolderName, strServerName, ItemObjectType, ListOfBasicPermissionsInheritedSearched1, ListOfBasicPermissionsNotInheritedSearched1)
                End If
            Else
                std.WriteToLog(Err.Number, "Unable to translate SID", "Built-in Reports", "SearchEntriesForPrincipalPermissions")
            End If
        Catch ex As Exception
            ' Exceptions are logged and not rethrown, so the caller cannot tell a failed search
            ' from an empty one.
            std.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAuditEntriesForPrincipalPermissions")
        End Try
    End Function


    'Function to search for Advanced and Extra Pemissions
    Public Function SearchForAuditAdvancedAllPermissions(ByVal PresentBaseInheritedPermissions As List(Of String), ByVal PresentBaseNotInheritedPermissions As List(Of String), ByRef HoldingAdvancePerms As Dictionary(Of String, String), ByVal Username As String, ByVal strFolderPath As String, ByVal strCurrentSID As String, ByVal InheritanceType As String, ByVal strShareName As String, ByVal strShareFolderName As String, ByVal strServerName As String, ByVal ItemObejectType As String, ByVal PresentBaseInheritedExtraPermisions As List(Of String), ByVal PresentBaseNotInheritedExtraPermisions As List(Of String)) As Boolean
        ' This holds the advanced string for the current lookup. Each branch resets it to empty
        ' between the inherited lookup and the directly set lookup.
        Dim strAdvancedpermissions As String = String.Empty
        ' SearchForAllEqualityPermissions fills both lists, and every
        ' StoreSearchCompactedPermissions call receives them, including the fallback calls, where
        ' they are empty.
        Dim SearchedPermissions As New List(Of String)
        Dim SearchedRemainingPermissions As New List(Of String)
        ' This is a copy of InheritanceType. Only its value decides which Case runs.
        Dim permissionTypeList As String
        'Flags to allow only one AccessRight and to stop finding after its found
        Dim IsAdvanceListAdded As Boolean = False
        ' Set after a directly set row is stored, so the fallback below does not store a second
        ' one in the same branch.
        Dim IsAdvanceListNotInheritedAdded As Boolean = False
        ' These three flags are set from AuditReportInfoSelection.InheritanceMode below. For each
        ' of the three listed modes exactly one becomes True.
        Dim IsAllInherited As Boolean = False
        Dim IsAllNotInherited As Boolean = False
        ' When this is True, both the inherited side and the directly set side can produce a row
        ' in the same call.
        Dim IsFullControlPermitNotInherited As Boolean = False
        Try
            ' This folder and files below it selects the inherited side only. This folder only
            ' selects the directly set side only. Current folder, subfolders and files selects
            ' both. Any other mode leaves all three flags False, and no rows are produced.
            If AuditReportInfoSelection.InheritanceMode = NTFSAuditorDataCom.InheritanceMode.AuditEntriesAppliedToSubFoldersAndFiles Then
                IsAllInherited = True
            ElseIf AuditReportInfoSelection.InheritanceMode = NTFSAuditorDataCom.InheritanceMode.AuditEntriesAppliedToThisFolderOnly Then
                IsAllNotInherited = True
            ElseIf AuditReportInfoSelection.InheritanceMode = NTFSAuditorDataCom.InheritanceMode.AuditEntryAppliedToCurrentFolderSubFoldersAndFiles Then
                IsFullControlPermitNotInherited = True
            End If

            ' InheritanceType must be SUCCESS, FAILURE or ALL, the $ constants. Any other value
            ' matches no Case, and the method does nothing.
            permissionTypeList = InheritanceType
            ' Each call runs only one branch, and each branch makes at most two
            ' StoreSearchCompactedPermissions calls: one inherited and one directly set. A search
            ' with all three passes enabled therefore makes at most six.
            Select Case permissionTypeList
                Case SUCCESS
                    'Executes for Inherited Permsisions
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & SUCCESS) Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & SUCCESS, strAdvancedpermissions)
                        If Not String.IsNullOrEmpty(strAdvancedpermissions) Then
                            ' The Count check below reads SearchedRemainingPermissions after this
                            ' call, so the call is expected to fill it from
                            ' strAdvancedpermissions.
                            SearchForAllEqualityPermissions(AdvancedPermissions, strCurrentSID, strAdvancedpermissions, SearchedRemainingPermissions, SearchedPermissions)
                            ' Either inherited basic rights or advanced rights left after matching
                            ' is enough to produce the inherited row.
                            If (IsAllInherited Or IsFullControlPermitNotInherited) AndAlso (PresentBaseInheritedPermissions.Count > 0 OrElse SearchedRemainingPermissions.Count > 0) Then
                                ' Both basic lists are passed on every call. What tells the
                                ' inherited row from the directly set row is YES with "I" versus
                                ' NO with NOTINHERITED. Example: the mode is subfolders and files,
                                ' there are two inherited basic rights, and nothing remains after
                                ' matching. The count of 2 satisfies the test, this call runs
                                ' once, and the flag below stops the fallback.
                                StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, SearchedRemainingPermissions, SearchedPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, SUCCESS_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                ' Without this flag the fallback below would store a second
                                ' inherited row with the same basic rights.
                                IsAdvanceListAdded = True
                            End If
                        End If
                    End If


                    ' Fallback for inherited basic rights with no advanced entry under this key:
                    ' the row is still produced, with empty advanced lists.
                    If (IsAllInherited Or IsFullControlPermitNotInherited) AndAlso PresentBaseInheritedPermissions.Count > 0 AndAlso IsAdvanceListAdded = False Then
                        ' This runs only when no row was stored above. Given the flags and the
                        ' count, that means no non-empty inherited advanced string was found, so
                        ' SearchForAllEqualityPermissions did not run and both Searched lists are
                        ' empty.
                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, SearchedRemainingPermissions, SearchedPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, SUCCESS_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                    End If
                    ' Cleared so the directly set search starts empty. Without this, inherited
                    ' advanced rights would be reported again on the NI row.
                    SearchedRemainingPermissions.Clear()
                    SearchedPermissions.Clear()
                    ' Reset along with the lists, so the directly set lookup starts from an empty
                    ' string.
                    strAdvancedpermissions = String.Empty

                    'Search for NI advancep perms
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & SUCCESS & NOTINHERITED) Then
                        ' The directly set advanced key is the SID, then SUCCESS, then
                        ' NOTINHERITED.
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & SUCCESS & NOTINHERITED, strAdvancedpermissions)
                        If Not String.IsNullOrEmpty(strAdvancedpermissions) Then
                            ' This fills the lists that were just cleared, using only the directly
                            ' set advanced string.
                            SearchForAllEqualityPermissions(AdvancedPermissions, strCurrentSID, strAdvancedpermissions, SearchedRemainingPermissions, SearchedPermissions)
                            If (IsAllNotInherited Or IsFullControlPermitNotInherited) AndAlso (PresentBaseNotInheritedPermissions.Count > 0 OrElse SearchedRemainingPermissions.Count > 0) Then
                                ' NO with NOTINHERITED marks the directly set row. The inherited
                                ' call above passes YES with "I".
                                StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, SearchedRemainingPermissions, SearchedPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, SUCCESS_ONLY, NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                ' Set so the directly set fallback below is skipped for this
                                ' branch.
                                IsAdvanceListNotInheritedAdded = True
                            End If
                        End If
                    End If
                    ' Fallback for directly set basic rights when no NI advanced entry produced a
                    ' row.
                    If (IsAllNotInherited Or IsFullControlPermitNotInherited) AndAlso PresentBaseNotInheritedPermissions.Count > 0 AndAlso IsAdvanceListNotInheritedAdded = False Then
                        ' The same reasoning as the inherited fallback applies. The lists were
                        ' cleared above and were not refilled, so this row carries only basic and
                        ' extra rights.
                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, SearchedRemainingPermissions, SearchedPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, SUCCESS_ONLY, NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                    End If
                ' The same steps as the SUCCESS branch, with FAILURE keys and the FAILURE_ONLY
                ' label.
                Case FAILURE
                    ' The inherited failure advanced key is the SID followed by FAILURE.
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & FAILURE) Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & FAILURE, strAdvancedpermissions)
                        If Not String.IsNullOrEmpty(strAdvancedpermissions) Then
                            SearchForAllEqualityPermissions(AdvancedPermissions, strCurrentSID, strAdvancedpermissions, SearchedRemainingPermissions, SearchedPermissions)
                            If (IsAllInherited Or IsFullControlPermitNotInherited) AndAlso (PresentBaseInheritedPermissions.Count > 0 OrElse SearchedRemainingPermissions.Count > 0) Then
                                ' FAILURE_ONLY with YES and "I" marks the inherited failure row.
                                StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, SearchedRemainingPermissions, SearchedPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, FAILURE_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                ' Stops the inherited failure fallback below from storing a second
                                ' row.
                                IsAdvanceListAdded = True
                            End If
                        End If
                    End If
                    ' This is reached only when no inherited failure row was stored above. The
                    ' Searched lists are still empty at this point.
                    If (IsAllInherited Or IsFullControlPermitNotInherited) AndAlso PresentBaseInheritedPermissions.Count > 0 AndAlso IsAdvanceListAdded = False Then
                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, SearchedRemainingPermissions, SearchedPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, FAILURE_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                    End If
                    ' Cleared so the failure NI search does not carry over inherited failure
                    ' rights.
                    SearchedRemainingPermissions.Clear()
                    ' Cleared together with the list above, so the failure directly set search
                    ' starts from empty lists.
                    SearchedPermissions.Clear()
                    strAdvancedpermissions = String.Empty

                    'Search for NI advancep perms
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & FAILURE & NOTINHERITED) Then
                        ' The directly set failure key is the SID, then FAILURE, then
                        ' NOTINHERITED.
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & FAILURE & NOTINHERITED, strAdvancedpermissions)
                        If Not String.IsNullOrEmpty(strAdvancedpermissions) Then
                            SearchForAllEqualityPermissions(AdvancedPermissions, strCurrentSID, strAdvancedpermissions, SearchedRemainingPermissions, SearchedPermissions)
                            If (IsAllNotInherited Or IsFullControlPermitNotInherited) AndAlso (PresentBaseNotInheritedPermissions.Count > 0 OrElse SearchedRemainingPermissions.Count > 0) Then
                                ' FAILURE_ONLY with NO and NOTINHERITED marks the directly set
                                ' failure row.
                                StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, SearchedRemainingPermissions, SearchedPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, FAILURE_ONLY, NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                IsAdvanceListNotInheritedAdded = True
                            End If
                        End If
                    End If
                    ' This runs only when no directly set failure row was stored above. It then
                    ' carries the directly set basic and extra rights with empty advanced lists.
                    If (IsAllNotInherited Or IsFullControlPermitNotInherited) AndAlso PresentBaseNotInheritedPermissions.Count > 0 AndAlso IsAdvanceListNotInheritedAdded = False Then
                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, SearchedRemainingPermissions, SearchedPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, FAILURE_ONLY, NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                    End If
                ' The same steps as the SUCCESS branch, with ALL keys and the ALL_ONLY label.
                Case ALL
                    'Executes for Inherited Permsisions
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & ALL) Then
                        ' The inherited all advanced key is the SID followed by ALL.
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & ALL, strAdvancedpermissions)
                        If Not String.IsNullOrEmpty(strAdvancedpermissions) Then
                            SearchForAllEqualityPermissions(AdvancedPermissions, strCurrentSID, strAdvancedpermissions, SearchedRemainingPermissions, SearchedPermissions)
                            If (IsAllInherited Or IsFullControlPermitNotInherited) AndAlso (PresentBaseInheritedPermissions.Count > 0 OrElse SearchedRemainingPermissions.Count > 0) Then
                                ' ALL_ONLY with YES and "I" marks the inherited all row.
                                StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, SearchedRemainingPermissions, SearchedPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALL_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                ' Stops the inherited all fallback below from storing a second
                                ' row.
                                IsAdvanceListAdded = True
                            End If
                        End If
                    End If
                    If (IsAllInherited Or IsFullControlPermitNotInherited) AndAlso PresentBaseInheritedPermissions.Count > 0 AndAlso IsAdvanceListAdded = False Then
                        ' This is reached only when no inherited all row was stored above, so both
                        ' Searched lists are still empty.
                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, SearchedRemainingPermissions, SearchedPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALL_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)

                    End If
                    ' Cleared so the NI search for ALL starts from empty lists.
                    SearchedRemainingPermissions.Clear()
                    ' Cleared together with the list above, so the directly set all search does
                    ' not carry over inherited rights.
                    SearchedPermissions.Clear()
                    strAdvancedpermissions = String.Empty

                    'Search for NI advancep perms
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & ALL & NOTINHERITED) Then
                        ' The directly set all key is the SID, then ALL, then NOTINHERITED.
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & ALL & NOTINHERITED, strAdvancedpermissions)
                        If Not String.IsNullOrEmpty(strAdvancedpermissions) Then
                            SearchForAllEqualityPermissions(AdvancedPermissions, strCurrentSID, strAdvancedpermissions, SearchedRemainingPermissions, SearchedPermissions)
                            If (IsAllNotInherited Or IsFullControlPermitNotInherited) AndAlso (PresentBaseNotInheritedPermissions.Count > 0 OrElse SearchedRemainingPermissions.Count > 0) Then
                                ' ALL_ONLY with NO and NOTINHERITED marks the directly set all
                                ' row.
                                StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, SearchedRemainingPermissions, SearchedPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALL_ONLY, NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                IsAdvanceListNotInheritedAdded = True
                            End If
                        End If
                    End If
                    ' This runs only when no directly set all row was stored above. As in the
                    ' other branches, it stores the basic rights with empty advanced lists.
                    If (IsAllNotInherited Or IsFullControlPermitNotInherited) AndAlso PresentBaseNotInheritedPermissions.Count > 0 AndAlso IsAdvanceListNotInheritedAdded = False Then
                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, SearchedRemainingPermissions, SearchedPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALL_ONLY, NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)

                    End If
            End Select

        Catch ex As Exception
            ' Logged and swallowed; rows written before the exception remain.
            std.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAuditAllAdvancedallPermissions")
        End Try
    End Function

End Class
