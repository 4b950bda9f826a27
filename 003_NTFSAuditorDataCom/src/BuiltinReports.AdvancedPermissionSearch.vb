' Builtin report search that matches each principal's allow and deny permissions against the
' rights the user chose, and stores the matching rows. SearchAllItemsPermissionFromDictionary
' walks the user, group and well-known SID dictionaries, turns each SID into an account name and
' passes it to one of two principal search routines. SearchForAdvancedPermissions handles one SID
' on one item in two halves: a key for inherited entries and a key with NOTINHERITED appended,
' each stored through StoreSearchCompactedPermissions. The remaining helpers split and
' de-duplicate "#"-joined permission strings, test for basic rights, and write a row either to an
' MDB store or to a SQL Server database named after this computer.
Imports System.IO
Imports System.Text
Imports System.ComponentModel
Imports System.Data.SqlClient

Imports NTFSAuditorCommon
Imports NTFSSecurityAuditorDBOperations

Partial Public Class BuiltinReports

#Region "Declarations"


#End Region

#Region "Function For Search Report "

    ''' <summary>
    ''' Returns True when at least one row was stored for this SID and item, and False otherwise.
    ''' That includes an unmatched InheritanceType, an InheritanceMode outside 0 to 2, or an
    ''' exception raised before any store. HoldingAdvancePerms is read only, looked up by SID plus
    ''' ALLOW or DENY, with NOTINHERITED appended for the second half. Example: mode 0, ALLOW_ONLY,
    ''' the inherited key holds a string, and the not-inherited key is missing while
    ''' PresentBaseNotInheritedPermissions has one entry. The inherited half stores with YES and
    ''' "I", the not-inherited half stores through its fallback with empty advanced lists, and the
    ''' result is True.
    ''' </summary>
    Public Function SearchForAdvancedPermissions( _
                                            ByVal PresentBaseInheritedPermissions As List(Of String), _
                                            ByVal PresentBaseNotInheritedPermissions As List(Of String), _
                                            ByRef HoldingAdvancePerms As Dictionary(Of String, String), _
                                            ByVal Username As String, _
                                            ByVal strFolderPath As String, _
                                            ByVal strCurrentSID As String, _
                                            ByVal InheritanceType As String, _
                                            ByVal strShareName As String, _
                                            ByVal strShareFolderName As String, _
                                            ByVal strServerName As String, _
                                            ByVal ItemObejectType As String, _
                                            ByVal PresentBaseInheritedExtraPermisions As List(Of String), _
                                            ByVal PresentBaseNotInheritedExtraPermisions As List(Of String) _
                                            ) As Boolean
        ' These two lists are shared by both halves of each Case, so they are cleared between
        ' halves. That keeps results from the inherited lookup out of the not-inherited row.
        Dim PresentAdvacedPermissions As New List(Of String)
        Dim ExtraAdvacedPermissions As New List(Of String)
        ' Not initialised, so it starts as False, and only a successful store path sets it to
        ' True.
        Dim Issearch As Boolean
        Dim Results As String = String.Empty
        Dim AdvancedmatchFound As Boolean = False
        Dim BasicmatchFound As Boolean = False
        Dim thisIsInheritedItem As Boolean = False
        Dim thisIsNotInheritedItem As Boolean = False
        Dim thisIsInheritedDirectSubFolder As Boolean = False
        Try

            ' Mode 0 enables both the inherited-key half and the not-inherited-key half. Mode 1
            ' enables only the half keyed without NOTINHERITED, and mode 2 enables only the
            ' NOTINHERITED half. Any other value leaves all three flags False, so nothing is
            ' stored.
            If (InheritanceMode = 0) Then
                'In here we check to is the search is for Inherited objects only.
                thisIsInheritedItem = True
            ElseIf (InheritanceMode = 1) Then
                'Only Not Inherited Items (ie this Scope)
                thisIsNotInheritedItem = True
            ElseIf (InheritanceMode = 2) Then
                thisIsInheritedDirectSubFolder = True
            End If


            ' Only ALLOW_ONLY and DENY_ONLY are handled, and each runs the same two-half sequence
            ' with its own ALLOW or DENY key suffix and store argument. Any other InheritanceType
            ' falls through and returns False.
            Select Case InheritanceType
                Case ALLOW_ONLY
                    ' With no advanced rights selected, the lookup is skipped entirely, and only
                    ' the fallback store below can write a row for this half.
                    If Me.AdvancedPermissions.Count > 0 Then

                        ' ContainsKey guards the TryGetValue below, so Results only changes when
                        ' the key exists. The two halves use different keys, and both are built
                        ' from the same SID.
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & ALLOW) Then
                            'Has Precise Permssions let's search for equality.
                            'This gets the actual Permissions for the number that it captured
                            'in the Holding Advanced data.

                            HoldingAdvancePerms.TryGetValue(strCurrentSID & ALLOW, Results)
                            ' An empty stored string is treated the same as a missing key, which
                            ' leaves the fallback below to decide whether to store.
                            If Not String.IsNullOrEmpty(Results) Then
                                'Then let's Match the Permissions.

                                'Searches for Both Basic and Advanced Permissions.

                                Me.SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, _
                                                                         Results, _
                                                                         PresentAdvacedPermissions, _
                                                                         ExtraAdvacedPermissions)

                                'Inherited Direct Subfolders Memeber categorisation.
                                If (thisIsInheritedItem Or thisIsNotInheritedItem) Then
                                    ' The code reads PresentAdvacedPermissions right after
                                    ' SearchForEqualityPermissions, so it relies on that call to
                                    ' fill the present and extra lists. A row is written when
                                    ' either the caller's inherited base list or the advanced
                                    ' matches are non-empty.
                                    If PresentBaseInheritedPermissions.Count > 0 Or PresentAdvacedPermissions.Count > 0 Then

                                        Me.StoreSearchCompactedPermissions( _
                                                         Username, _
                                                         strShareName, _
                                                         strShareFolderName, _
                                                         strFolderPath, _
                                                         strServerName, _
                                                         PresentAdvacedPermissions, _
                                                         ExtraAdvacedPermissions, _
                                                         PresentBaseInheritedPermissions, _
                                                         PresentBaseNotInheritedPermissions, _
                                                         strCurrentSID, _
                                                         ALLOW_ONLY, _
                                                         YES, _
                                                         ItemObejectType, _
                                                         "I", _
                                                         PresentBaseInheritedExtraPermisions, _
                                                         PresentBaseNotInheritedExtraPermisions, _
                                                         False _
                                                        )
                                        ' This flag suppresses the fallback store below. Without
                                        ' it, the same inherited row could be written twice for
                                        ' one SID.
                                        AdvancedmatchFound = True
                                        Issearch = True

                                    End If
                                End If


                            End If

                        End If

                    End If

                    'this is here because of the return Code . we first store the Advanced Inherted ones. 
                    'If we get a permission MIsmatch, then the basic inherited one gets stored.
                    If (thisIsInheritedItem Or thisIsNotInheritedItem) _
                         AndAlso PresentBaseInheritedPermissions.Count > 0 _
                         AndAlso AdvancedmatchFound = False Then
                        ' The fallback runs only when the advanced path stored nothing, which
                        ' happens when no advanced rights were selected, the key was missing or
                        ' Results was empty. It still needs inherited base permissions and the
                        ' matching mode. The advanced lists passed here may be empty.
                        Me.StoreSearchCompactedPermissions( _
                                         Username, _
                                         strShareName, _
                                         strShareFolderName, _
                                         strFolderPath, _
                                         strServerName, _
                                         PresentAdvacedPermissions, _
                                         ExtraAdvacedPermissions, _
                                         PresentBaseInheritedPermissions, _
                                         PresentBaseNotInheritedPermissions, _
                                         strCurrentSID, _
                                         ALLOW_ONLY, _
                                         YES, _
                                         ItemObejectType, _
                                         "I", _
                                         PresentBaseInheritedExtraPermisions, _
                                         PresentBaseNotInheritedExtraPermisions, _
                                         False _
                                         )
                        ' With mode 2, both this fallback and the advanced store above are
                        ' skipped, so the inherited half never sets this flag.
                        Issearch = True
                    End If

                    'Case for the Not Inherited.
                    'reset
                    PresentAdvacedPermissions.Clear()
                    ' Results is also reset, so the NOTINHERITED lookup starts from an empty
                    ' string rather than the inherited half's value.
                    ExtraAdvacedPermissions.Clear()

                    Results = String.Empty

                    If Me.AdvancedPermissions.Count > 0 Then

                        ' The key is SID & ALLOW & NOTINHERITED, which keeps these entries apart
                        ' from the inherited ones stored under SID & ALLOW for the same principal.
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & ALLOW & NOTINHERITED) Then
                            'Has Precise Permssions let's search for equality.
                            'This gets the actual Permissions for the number that it captured
                            'in the Holding Advanced data.

                            HoldingAdvancePerms.TryGetValue(strCurrentSID & ALLOW & NOTINHERITED, Results)
                            If Not String.IsNullOrEmpty(Results) Then
                                'Then let's Match the Permissions.
                                'Searches for Both Basic and Advanced Permissions.

                                Me.SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, _
                                                                         Results, _
                                                                         PresentAdvacedPermissions, _
                                                                         ExtraAdvacedPermissions)

                                ' This half runs for modes 0 and 2. It stores with NO and
                                ' NOTINHERITED, where the inherited half used YES and "I".
                                If (thisIsInheritedItem Or thisIsInheritedDirectSubFolder) Then
                                    ' The test mirrors the inherited half, but it checks the
                                    ' not-inherited base list instead of the inherited one.
                                    If PresentBaseNotInheritedPermissions.Count > 0 Or PresentAdvacedPermissions.Count > 0 Then
                                        Me.StoreSearchCompactedPermissions( _
                                                         Username, _
                                                         strShareName, _
                                                         strShareFolderName, _
                                                         strFolderPath, _
                                                         strServerName, _
                                                         PresentAdvacedPermissions, _
                                                         ExtraAdvacedPermissions, _
                                                         PresentBaseInheritedPermissions, _
                                                         PresentBaseNotInheritedPermissions, _
                                                         strCurrentSID, _
                                                         ALLOW_ONLY, _
                                                         NO, _
                                                         ItemObejectType, _
                                                         NOTINHERITED, _
                                                         PresentBaseInheritedExtraPermisions, _
                                                         PresentBaseNotInheritedExtraPermisions, _
                                                         False _
                                                        )
                                        ' Like AdvancedmatchFound above, this flag only blocks the
                                        ' fallback that follows, so each half writes at most one
                                        ' row per call.
                                        BasicmatchFound = True
                                        Issearch = True
                                    End If
                                End If


                            End If

                        End If

                    End If

                    'This must stay like this because of the right return code from MYsub , 
                    'so that we are not returning too many true values.
                    If (thisIsInheritedItem Or thisIsInheritedDirectSubFolder) _
                                        AndAlso PresentBaseNotInheritedPermissions.Count > 0 _
                                        AndAlso BasicmatchFound = False Then
                        ' The fallback for the not-inherited half mirrors the inherited one: it
                        ' stores only when no earlier store in this half happened and there are
                        ' not-inherited base permissions.
                        StoreSearchCompactedPermissions( _
                                         Username, _
                                         strShareName, _
                                         strShareFolderName, _
                                         strFolderPath, _
                                         strServerName, _
                                         PresentAdvacedPermissions, _
                                         ExtraAdvacedPermissions, _
                                         PresentBaseInheritedPermissions, _
                                         PresentBaseNotInheritedPermissions, _
                                         strCurrentSID, _
                                         ALLOW_ONLY, _
                                         NO, _
                                         ItemObejectType, _
                                         NOTINHERITED, _
                                         PresentBaseInheritedExtraPermisions, _
                                         PresentBaseNotInheritedExtraPermisions, _
                                         False _
                                         )
                        Issearch = True
                    End If

                ' The same two-half sequence as ALLOW_ONLY, keyed with DENY and stored with
                ' DENY_ONLY. Because the flags start False and each Case runs alone, the flags
                ' from the ALLOW branch never reach here.
                Case DENY_ONLY

                    ' As in the allow branch, an empty AdvancedPermissions list skips the lookup
                    ' and leaves only the fallback.
                    If Me.AdvancedPermissions.Count > 0 Then

                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & DENY) Then
                            'Has Precise Permssions let's search for equality.
                            'This gets the actual Permissions for the number that it captured
                            'in the Holding Advanced data.

                            HoldingAdvancePerms.TryGetValue(strCurrentSID & DENY, Results)
                            If Not String.IsNullOrEmpty(Results) Then
                                'Then let's Match the Permissions.

                                'Searches for Both Basic and Advanced Permissions.
                                Me.SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, _
                                                                         Results, _
                                                                         PresentAdvacedPermissions, _
                                                                         ExtraAdvacedPermissions)

                                ' This deny inherited half is enabled by modes 0 and 1, the same
                                ' as in the allow branch.
                                If (thisIsInheritedItem Or thisIsNotInheritedItem) Then
                                    If PresentBaseInheritedPermissions.Count > 0 Or PresentAdvacedPermissions.Count > 0 Then
                                        Me.StoreSearchCompactedPermissions( _
                                                         Username, _
                                                         strShareName, _
                                                         strShareFolderName, _
                                                         strFolderPath, _
                                                         strServerName, _
                                                         PresentAdvacedPermissions, _
                                                         ExtraAdvacedPermissions, _
                                                         PresentBaseInheritedPermissions, _
                                                         PresentBaseNotInheritedPermissions, _
                                                         strCurrentSID, _
                                                         DENY_ONLY, _
                                                         YES, _
                                                         ItemObejectType, _
                                                         "I", _
                                                         PresentBaseInheritedExtraPermisions, _
                                                         PresentBaseNotInheritedExtraPermisions, _
                                                         False _
                                                        )
                                        AdvancedmatchFound = True
                                        Issearch = True
                                    End If
                                End If

                            End If

                        End If

                    End If

                    ' This deny fallback stores when no advanced deny row was written and
                    ' inherited base permissions exist.
                    If (thisIsInheritedItem Or thisIsNotInheritedItem) _
                         AndAlso PresentBaseInheritedPermissions.Count > 0 _
                         AndAlso AdvancedmatchFound = False Then
                        Me.StoreSearchCompactedPermissions( _
                                         Username, _
                                         strShareName, _
                                         strShareFolderName, _
                                         strFolderPath, _
                                         strServerName, _
                                         PresentAdvacedPermissions, _
                                         ExtraAdvacedPermissions, _
                                         PresentBaseInheritedPermissions, _
                                         PresentBaseNotInheritedPermissions, _
                                         strCurrentSID, _
                                         DENY_ONLY, _
                                         YES, _
                                         ItemObejectType, _
                                         "I", _
                                         PresentBaseInheritedExtraPermisions, _
                                         PresentBaseNotInheritedExtraPermisions, _
                                         False _
                                         )
                        Issearch = True
                    End If

                    'Reset Values
                    PresentAdvacedPermissions.Clear()
                    ' Clearing here keeps the inherited deny matches out of the NOTINHERITED deny
                    ' row that may be written below.
                    ExtraAdvacedPermissions.Clear()

                    Results = String.Empty

                    If Me.AdvancedPermissions.Count > 0 Then

                        ' This deny key for not-inherited entries pairs with SID & DENY above, in
                        ' the same way the allow keys pair.
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & DENY & NOTINHERITED) Then
                            'Has Precise Permssions let's search for equality.
                            'This gets the actual Permissions for the number that it captured
                            'in the Holding Advanced data.

                            HoldingAdvancePerms.TryGetValue(strCurrentSID & DENY & NOTINHERITED, Results)
                            If Not String.IsNullOrEmpty(Results) Then
                                Me.SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, _
                                                                        Results, _
                                                                        PresentAdvacedPermissions, _
                                                                        ExtraAdvacedPermissions)

                                ' This deny not-inherited half is enabled by modes 0 and 2.
                                If (thisIsInheritedItem Or thisIsInheritedDirectSubFolder) Then
                                    If PresentBaseNotInheritedPermissions.Count > 0 Or PresentAdvacedPermissions.Count > 0 Then
                                        Me.StoreSearchCompactedPermissions( _
                                                         Username, _
                                                         strShareName, _
                                                         strShareFolderName, _
                                                         strFolderPath, _
                                                         strServerName, _
                                                         PresentAdvacedPermissions, _
                                                         ExtraAdvacedPermissions, _
                                                         PresentBaseInheritedPermissions, _
                                                         PresentBaseNotInheritedPermissions, _
                                                         strCurrentSID, _
                                                         DENY_ONLY, _
                                                         NO, _
                                                         ItemObejectType, _
                                                         NOTINHERITED, _
                                                         PresentBaseInheritedExtraPermisions, _
                                                         PresentBaseNotInheritedExtraPermisions, _
                                                         False _
                                                        )
                                        BasicmatchFound = True
                                        Issearch = True
                                    End If
                                End If
                            End If

                        End If

                    End If

                    ' The final fallback writes the not-inherited deny row when the advanced path
                    ' stored nothing for this half.
                    If (thisIsInheritedItem Or thisIsInheritedDirectSubFolder) _
                         AndAlso PresentBaseNotInheritedPermissions.Count > 0 _
                         AndAlso BasicmatchFound = False Then
                        Me.StoreSearchCompactedPermissions( _
                                         Username, _
                                         strShareName, _
                                         strShareFolderName, _
                                         strFolderPath, _
                                         strServerName, _
                                         PresentAdvacedPermissions, _
                                         ExtraAdvacedPermissions, _
                                         PresentBaseInheritedPermissions, _
                                         PresentBaseNotInheritedPermissions, _
                                         strCurrentSID, _
                                         DENY_ONLY, _
                                         NO, _
                                         ItemObejectType, _
                                         NOTINHERITED, _
                                         PresentBaseInheritedExtraPermisions, _
                                         PresentBaseNotInheritedExtraPermisions, _
                                         False _
                                         )
                        Issearch = True
                    End If
            End Select
        Catch ex As Exception
            ' The error is logged and not rethrown, so the caller sees only whatever Issearch held
            ' when the exception occurred.
            Call mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchForAdvancedPermissions")
        End Try

        ' A True result means at least one StoreSearchCompactedPermissions call was reached, not
        ' that the advanced rights matched.
        Return Issearch

    End Function

#End Region

#Region "Filters the Exact Permisssions From Holding Dictionaries"
    ''' <summary>
    ''' Rewrites every value of the dictionary in place with RemoveRepeatedPermissionsFromString
    ''' applied to it, and leaves the keys unchanged. Errors are logged and stop the pass, which can
    ''' leave some values rewritten and others not.
    ''' </summary>
    Public Function FilterExactPermissions(ByRef HoldingPermissions As Dictionary(Of String, String)) As Boolean
        Dim strKey As String
        Dim strKeyArray As Dictionary(Of String, String).KeyCollection
        Dim StoredPresentWorkingPermissions As String
        Try

            strKeyArray = HoldingPermissions.Keys
            ' The keys are copied into a new list first. Assigning through Item while enumerating
            ' the live Keys collection can make the enumerator throw on .NET Framework.
            For Each strKey In New List(Of String)(strKeyArray)
                StoredPresentWorkingPermissions = String.Empty
                ' Each key comes from the dictionary's own key set, so this lookup always succeeds
                ' and fills the stored string.
                HoldingPermissions.TryGetValue(strKey, StoredPresentWorkingPermissions)
                'streams and brings the data to the standard level. This bit of code is the answer to 
                'crambling in report data.
                HoldingPermissions.Item(strKey) = RemoveRepeatedPermissionsFromString(StoredPresentWorkingPermissions)

            Next
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "FilterExactPermissions")
        End Try

    End Function

#End Region

#Region "Get Matching Permissions"
    ''' <summary>
    ''' Splits a "#"-joined permission string and sorts each non-empty piece into selected or extra.
    ''' Example: "Read##Write#Read#Delete" with SelectedPermissions {Read, Delete} gives Present
    ''' {Read, Delete} and Extra {Write}. Each list keeps first-seen order without duplicates, and
    ''' matching uses List.Contains, so it is case-sensitive.
    ''' </summary>
    Public Function GetMatchingPermissions(ByRef SelectedPermissions As List(Of String), _
                                                 ByVal ObjectSID As String, _
                                                 ByVal StoredPermissions As String, _
                                                 ByRef PresentPermissions As List(Of String), _
                                                 ByRef Extrapermissions As List(Of String) _
                                                ) As Boolean
        Dim StoredArrayPermissions() As String
        Dim PresentBasicPermissions As New List(Of String)
        Dim ExtraBasicPermissions As New List(Of String)
        Dim Ctr As String = String.Empty
        Try
            ' The Visual Basic Split keeps empty pieces, such as those from "##" or a trailing
            ' "#". An empty input becomes one empty element, so the loop must skip blanks.
            StoredArrayPermissions = Split(StoredPermissions, "#", , CompareMethod.Binary)

            For Each Ctr In StoredArrayPermissions

                If Not String.IsNullOrEmpty(Ctr) Then
                    ' A piece counts as present only when it equals a selected entry exactly.
                    ' Anything else goes to the extra list, so together the two lists account for
                    ' every distinct non-empty piece.
                    If SelectedPermissions.Contains(Ctr) Then

                        If Not PresentBasicPermissions.Contains(Ctr) Then
                            PresentBasicPermissions.Add(Ctr)
                        End If
                    Else
                        If Not ExtraBasicPermissions.Contains(Ctr) Then
                            ExtraBasicPermissions.Add(Ctr)
                        End If
                    End If
                End If
            Next

            ' The ByRef arguments are replaced with new list instances rather than appended to. If
            ' an exception occurs before this point, the caller's lists are left untouched.
            PresentPermissions = PresentBasicPermissions
            Extrapermissions = ExtraBasicPermissions

        Catch ex As Exception

            Call mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetMatchingPermissions")
        End Try

    End Function
#End Region

#Region "Function to Store the Search Results"
    ''' <summary>
    ''' Writes one search result row for the MDB back end, or passes the call to SaveSearchTodbSQL
    ''' for any other back end and returns its result. It returns True once the MDB update has run,
    ''' and False on an exception or when the connection or recordset could not be opened.
    ''' </summary>
    Private Function SaveSearchTodb(ByVal TableName As String, _
                                   ByVal strHostName As String, _
                                   ByVal strShareName As String, _
                                   ByVal strFolderName As String, _
                                   ByVal FolderPath As String, _
                                   ByVal Owner As String, _
                                   ByVal SecurityAppliesTo As String, _
                                   ByVal NamesuggessionID As String _
                                  ) As Boolean

        Dim RSSearchStore As Object = Nothing
        Dim strQRYSearch As String = String.Empty
        Dim CNSearchStore As Object = Nothing
        Dim strFolderPath As String = String.Empty
        Dim IsClosed As Boolean
        Try

            ' The back-end choice comes from ADConnectionManager.BackEndDatabase, so one caller
            ' covers both storage types.
            If ADConnectionManager.BackEndDatabase = modGlobal.DatabaseType.MDB Then

                ' The stored path is the value that GetSharePathFromUNCPathForStoring writes into
                ' strFolderPath, not the raw FolderPath argument. The SQL path does the same
                ' conversion.
                Call GetSharePathFromUNCPathForStoring(FolderPath, strFolderPath)

                ' The MDB store is the PowerSearch.dat file resolved through CurrentPath. If
                ' opening it fails, no row is written and the result stays False.
                If mGlob.OpenConnection(CNSearchStore, CurrentPath("PowerSearch.dat")) = True Then

                    ' The always-false predicate "1=2" returns no rows but still exposes the
                    ' table's columns, which is all AddNew needs to build a new record.
                    strQRYSearch = "SELECT * FROM " & TableName & " Where 1=2"

                    If mGlob.OpenRecordSet(RSSearchStore, strQRYSearch, CNSearchStore, modGlobal.CursorTypeEnum.adOpenForwardOnly, modGlobal.LockTypeEnum.adLockOptimistic, modGlobal.CursorLocationEnum.adUseServer) = True Then

                        ' The recordset is late-bound as Object, so these field names are checked
                        ' only at run time. They must match the table's column names exactly,
                        ' including the spaces and the slash.
                        RSSearchStore.AddNew()
                        RSSearchStore("TaskName") = Me.ReportName
                        RSSearchStore("Host Name") = strHostName
                        RSSearchStore("Share Name") = strShareName
                        RSSearchStore("Folder/File Name") = strFolderName
                        RSSearchStore("Folder/File Path") = strFolderPath
                        RSSearchStore("Owner") = Owner

                        If Err.Number <> 0 Then
                            RSSearchStore.CancelUpdate()
                            SaveSearchTodb = False
                            Call mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSearchProperties-RecordSetStore")
                        End If

                        ' Update commits the new record, and the function reports True right after
                        ' it.
                        RSSearchStore.Update()

                        SaveSearchTodb = True

                    End If
                    IsClosed = True
                    mGlob.CloseRecordset(RSSearchStore, IsClosed)
                End If
                mGlob.CloseConnection(CNSearchStore)
            Else

                ' Every argument is forwarded unchanged, and the SQL routine does its own path
                ' conversion.
                Return SaveSearchTodbSQL(TableName, strHostName, strShareName, strFolderName, _
                                  FolderPath, Owner, SecurityAppliesTo, NamesuggessionID)
            End If

        Catch ex As Exception
            ' The cleanup below wraps each step in its own Try, so a failed CancelUpdate or close
            ' does not stop the connection from being closed.
            SaveSearchTodb = False
            Call mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSearchProperties")
            If RSSearchStore IsNot Nothing Then
                Try
                    RSSearchStore.CancelUpdate()
                Catch
                End Try
                Try
                    IsClosed = True
                    mGlob.CloseRecordset(RSSearchStore, IsClosed)
                Catch
                End Try
            End If
            If CNSearchStore IsNot Nothing Then
                Try
                    mGlob.CloseConnection(CNSearchStore)
                Catch
                End Try
            End If
        Finally
            ' The references are cleared whether or not an exception occurred, and the actual
            ' close calls happen above.
            CNSearchStore = Nothing
            RSSearchStore = Nothing
            strFolderPath = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Inserts one search result row into the table in this computer's per-machine SQL Server
    ''' database, using parameters for every value. It returns True once the insert has run, and
    ''' False when the connection could not be opened or an exception was raised.
    ''' </summary>
    Private Function SaveSearchTodbSQL(ByVal TableName As String, _
                                      ByVal strHostName As String, _
                                      ByVal strShareName As String, _
                                      ByVal strFolderName As String, _
                                      ByVal FolderPath As String, _
                                      ByVal Owner As String, _
                                      ByVal SecurityAppliesTo As String, _
                                      ByVal NamesuggessionID As String _
                                      ) As Boolean

        Dim CNSearchStore As New SqlConnection
        Dim SQLCommand As SqlCommand
        Dim strQRYSearch As String = String.Empty
        Dim strSQLQuery As String
        Dim strFolderPath As String = String.Empty

        Try

            ' The same UNC-to-share conversion as the MDB path, so both back ends store the same
            ' form of the path.
            Call GetSharePathFromUNCPathForStoring(FolderPath, strFolderPath)

            strQRYSearch = "SELECT * FROM [NTFSSecurityAuditor-" & My.Computer.Name & "]" & ".dbo." & TableName & " Where 1=2"

            ' The connection is opened against Master, which is why the insert below uses a
            ' three-part name to reach the per-machine database.
            If mGlob.OpenSQLConnection(CNSearchStore, "Master") = True Then

                ' The INSERT has no column list, so the six values bind by position. The table's
                ' columns must therefore be exactly task, host, share, folder name, folder path
                ' and owner, in that order.
                strSQLQuery = "Insert into " & "[NTFSSecurityAuditor-" & My.Computer.Name & "]" & ".dbo." & _
                                TableName & " values (@TaskName, @HostName, @ShareName, @FolderName, @FolderPath, @Owner)"


                SQLCommand = New SqlCommand(strSQLQuery, CNSearchStore)
                ' Each value is coalesced to an empty string. A parameter whose Value is Nothing
                ' is treated by SqlClient as not supplied, which would make the command fail.
                SQLCommand.Parameters.AddWithValue("@TaskName", If(Me.ReportName, String.Empty))
                SQLCommand.Parameters.AddWithValue("@HostName", If(strHostName, String.Empty))
                SQLCommand.Parameters.AddWithValue("@ShareName", If(strShareName, String.Empty))
                SQLCommand.Parameters.AddWithValue("@FolderName", If(strFolderName, String.Empty))
                SQLCommand.Parameters.AddWithValue("@FolderPath", If(strFolderPath, String.Empty))
                SQLCommand.Parameters.AddWithValue("@Owner", If(Owner, String.Empty))
                ' ExecuteNonQuery throws on a failed insert, which sends control to the Catch
                ' block. There the result is set to False and the connection is closed.
                SQLCommand.ExecuteNonQuery()

                If Err.Number <> 0 Then
                    SQLCommand.Cancel()
                    SaveSearchTodbSQL = False
                    Call mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSearchPropertiesInSQL")
                End If

                SaveSearchTodbSQL = True
            End If

            ' The connection is closed here only on the success path, and the Catch block closes
            ' it itself.
            mGlob.CloseSQLConnection(CNSearchStore, True)
        Catch ex As Exception
            SaveSearchTodbSQL = False
            Call mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSearchPropertiesInSQL")
            CNSearchStore.Close()
        Finally
            CNSearchStore = Nothing
            SQLCommand = Nothing
            strFolderPath = Nothing
        End Try

    End Function

#End Region

#Region "Seperates the Combined Basic Permissions from DB"
    ''' <summary>
    ''' Splits a "#"-joined permission string into distinct, non-empty entries in first-seen order.
    ''' Example: "Read#Write##Read" gives {Read, Write}. A Nothing input throws inside the Try, is
    ''' logged, and returns an empty list.
    ''' </summary>
    Public Function GetSeperatedBasicPermissions(ByVal strCombinedPermissions As String) As List(Of String)

        Dim SeperatedBasicPermissionssArray() As String
        Dim SeperatedBasicPermissionsList As New List(Of String)
        Dim Ctr As String

        Dim separators(0) As String
        separators(0) = "#"

        Try
            ' RemoveEmptyEntries drops the blanks that come from repeated, leading or trailing "#"
            ' characters, unlike the Visual Basic Split used in GetMatchingPermissions.
            SeperatedBasicPermissionssArray = strCombinedPermissions.Split(separators, StringSplitOptions.RemoveEmptyEntries)

            For Each Ctr In SeperatedBasicPermissionssArray
                If Not String.IsNullOrEmpty(Ctr) Then
                    ' Duplicates are removed by exact, case-sensitive comparison through
                    ' List.Contains, so "Read" and "read" would both be kept.
                    If Not SeperatedBasicPermissionsList.Contains(Ctr) Then
                        SeperatedBasicPermissionsList.Add(Ctr)
                    End If
                End If
            Next

        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetSeperatedBasicPermissions")
        End Try

        ' The list is returned even after a logged exception, and then holds whatever entries were
        ' added before the failure.
        Return SeperatedBasicPermissionsList

    End Function

#End Region

#Region "Function to Check Whether Basic Permissions"
    ''' <summary>
    ''' Returns True when any entry in the list is one of the basic permission names below, and
    ''' False for an empty list. A Nothing list raises an exception, which is logged and also gives
    ''' False.
    ''' </summary>
    Public Function IsBasicPermission(ByVal strSecurity As List(Of String)) As Boolean

        Dim thisValue As String
        Dim b As Boolean = False

        Try
            For Each thisValue In strSecurity
                Select Case thisValue
                    ' Select Case compares strings under the project's Option Compare setting.
                    ' Only exact names match, including the punctuation in "Read,Write and
                    ' Execute" and the parenthesised folder wording.
                    Case "Full Control", "Modify", "Read and Execute (List Folder Contents)", "Read,Write and Execute", READ, WRITE, READ_AND_WRITE
                        b = True
                End Select
            Next
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsBasicPermission")
        End Try
        ' The loop does not exit early, so the result is the same however many entries match.
        Return b
    End Function

#End Region

#Region "Calls the SearchAllitems for Dict Based Searches"
    ''' <summary>
    ''' Runs three passes, over the user, group and well-known SID dictionaries, and pairs each with
    ''' its own basic and advanced permission dictionaries. Only the keys of the three principal
    ''' dictionaries are used; their values are not read. One Try wraps all three passes, so an
    ''' exception in any pass skips the passes after it.
    ''' </summary>
    Private Sub SearchAllItemsPermissionFromDictionary(ByRef UsersDictionary As Dictionary(Of String, String), _
                                                    ByRef UserBasicPermDictionary As Dictionary(Of String, String), _
                                                    ByRef UserAdvancedPermDictionary As Dictionary(Of String, String), _
                                                    ByRef GroupsDictionary As Dictionary(Of String, String), _
                                                    ByRef GroupBasicPermDictionary As Dictionary(Of String, String), _
                                                    ByRef GroupAdvancedPermDictionary As Dictionary(Of String, String), _
                                                    ByRef WellknownDictionary As Dictionary(Of String, String), _
                                                    ByRef WellknownPermDictionary As Dictionary(Of String, String), _
                                                    ByRef WellknownAdvPermDictionary As Dictionary(Of String, String), _
                                                    ByRef ShareName As String, _
                                                    ByRef ItemName As String, _
                                                    ByVal ItemPath As String, _
                                                    ByVal ServerName As String, _
                                                    ByVal OwnerName As String, _
                                                    ByVal ItemObjectType As String _
                                   )


        Dim strServerName As String = String.Empty
        Dim strItemFolderName As String = String.Empty
        Dim strShareName As String = String.Empty
        Dim ShareFolder As String = String.Empty
        Dim PresentBaseInheritedPermissions As New List(Of String)
        Dim PresentBaseNotInheritedPermissions As New List(Of String)
        Dim sbPermissions As New StringBuilder
        Dim strPermissions As String = String.Empty

        Try

            ' First pass: the keys of UsersDictionary are searched against the user permission
            ' dictionaries.
            For Each ItemSID As String In UsersDictionary.Keys

                If Not String.IsNullOrEmpty(ItemSID) Then
                    Dim ItemAccountName As String = String.Empty
                    'OK Let's grab the account name of the SID.
                    Me.TranslateAccountSidwithouttype(ItemSID, ServerName, ItemAccountName)

                    ' Items whose account name cannot be found are skipped without logging.
                    If Not String.IsNullOrEmpty(ItemAccountName) Then
                        ' When any basic, common (Full Control) or advanced right was chosen, only
                        ' those rights are searched. With none chosen, all of the principal's permissions are
                        ' searched, and IsBasic is passed on.
                        If Me.BasicPermissions.Count > 0 Or Me.AdvancedPermissions.Count > 0 Or Me.CommonPermissions.Count > 0 Then
                            ' Both routines receive the same item, share, server and object type,
                            ' so every principal on this item is searched against the same
                            ' location details.
                            Me.SearchAllItemsForPrincipalPermissions(UserBasicPermDictionary, UserAdvancedPermDictionary, _
                                                                     Me.SelectedAceTypes, _
                                                                     ItemSID, _
                                                                     ItemAccountName, _
                                                                     ItemPath, _
                                                                     ShareName, _
                                                                     ItemName, _
                                                                     ServerName, _
                                                                     ItemObjectType)
                        Else
                            'Begin Basic Permissions
                            Me.SearchAllItemsForAllPrincipalPermissions(UserBasicPermDictionary, UserAdvancedPermDictionary, _
                                                                     Me.SelectedAceTypes, _
                                                                     ItemSID, _
                                                                     ItemAccountName, _
                                                                     ItemPath, _
                                                                     ShareName, _
                                                                     ItemName, _
                                                                     ServerName, _
                                                                     ItemObjectType, _
                                                                     Me.IsBasic)
                        End If
                    End If

                End If

            Next

            ' Second pass: the keys of GroupsDictionary are searched against the group
            ' permission dictionaries.
            For Each ItemSID As String In GroupsDictionary.Keys
                ' The account name is declared inside the loop, so each SID starts with an empty
                ' name. A SID that fails to translate cannot inherit the previous SID's name.
                Dim ItemAccountName As String = String.Empty

                If Not String.IsNullOrEmpty(ItemSID) Then
                    'OK Let's grab the account name of the SID.
                    Me.TranslateAccountSidwithouttype(ItemSID, ServerName, ItemAccountName)

                    If Not String.IsNullOrEmpty(ItemAccountName) Then
                        ' The same selection rule as the user pass: any chosen basic, advanced or
                        ' common right sends the search to the principal routine, and otherwise
                        ' the all-permissions routine gets IsBasic.
                        If Me.BasicPermissions.Count > 0 Or Me.AdvancedPermissions.Count > 0 Or Me.CommonPermissions.Count > 0 Then
                            Me.SearchAllItemsForPrincipalPermissions(GroupBasicPermDictionary, GroupAdvancedPermDictionary, _
                                                                     Me.SelectedAceTypes, _
                                                                     ItemSID, _
                                                                     ItemAccountName, _
                                                                     ItemPath, _
                                                                     ShareName, _
                                                                     ItemName, _
                                                                     ServerName, _
                                                                     ItemObjectType)
                        Else
                            'Begin Basic Permissions
                            Me.SearchAllItemsForAllPrincipalPermissions(GroupBasicPermDictionary, GroupAdvancedPermDictionary, _
                                                                     Me.SelectedAceTypes, _
                                                                     ItemSID, _
                                                                     ItemAccountName, _
                                                                     ItemPath, _
                                                                     ShareName, _
                                                                     ItemName, _
                                                                     ServerName, _
                                                                     ItemObjectType, _
                                                                     Me.IsBasic)
                        End If
                    End If

                End If

            Next

            ' Third pass: the keys of WellknownDictionary are searched against the
            ' well-known SID permission dictionaries.
            For Each ItemSID As String In WellknownDictionary.Keys
                ' As in the group pass, the name is reset for each well-known SID, so a failed
                ' translation leaves it empty and the SID is skipped.
                Dim ItemAccountName As String = String.Empty

                If Not String.IsNullOrEmpty(ItemSID) Then
                    'OK Let's grab the account name of the SID.
                    Me.TranslateAccountSidwithouttype(ItemSID, ServerName, ItemAccountName)

                    If Not String.IsNullOrEmpty(ItemAccountName) Then
                        ' Well-known SIDs are searched against WellknownPermDictionary and
                        ' WellknownAdvPermDictionary, under the same selection rule as users and
                        ' groups.
                        If Me.BasicPermissions.Count > 0 Or Me.AdvancedPermissions.Count > 0 Or Me.CommonPermissions.Count > 0 Then
                            Me.SearchAllItemsForPrincipalPermissions(WellknownPermDictionary, WellknownAdvPermDictionary, _
                                                                     Me.SelectedAceTypes, _
                                                                     ItemSID, _
                                                                     ItemAccountName, _
                                                                     ItemPath, _
                                                                     ShareName, _
                                                                     ItemName, _
                                                                     ServerName, _
                                                                     ItemObjectType)
                        Else
                            'Begin Basic Permissions
                            Me.SearchAllItemsForAllPrincipalPermissions(WellknownPermDictionary, WellknownAdvPermDictionary, _
                                                                     Me.SelectedAceTypes, _
                                                                     ItemSID, _
                                                                     ItemAccountName, _
                                                                     ItemPath, _
                                                                     ShareName, _
                                                                     ItemName, _
                                                                     ServerName, _
                                                                     ItemObjectType, _
                                                                     Me.IsBasic)
                        End If
                    End If

                End If

            Next

        Catch ex As Exception
            ' A failure is logged under this method's name, and no passes run after it. Principals
            ' already searched keep whatever their search routines stored.
            Call mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAllItemsPermissionFromDictionary")
        Finally
            strServerName = Nothing
            strItemFolderName = Nothing
            strShareName = Nothing
            ShareFolder = Nothing
        End Try

    End Sub
#End Region

End Class
