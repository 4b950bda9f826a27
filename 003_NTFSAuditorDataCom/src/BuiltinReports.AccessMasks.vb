Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.DirectoryServices
Imports System.Security.AccessControl
Imports System.Security
Imports System.Security.Principal
Imports System.ComponentModel
Imports NTFSAuditorCommon
Partial Public Class BuiltinReports
#Region "Methods"

    ''' <summary>
    ''' Interpret the filesystem Access rights and present them to the user in 
    ''' a more meaning full way. This is used only to display special access.
    ''' </summary>
    ''' <param name="p_AccessMask"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function InterpretAccessMask(ByVal p_AccessMask As System.Security.AccessControl.FileSystemRights) As String
        Dim FilePermissionRights As String = String.Empty
        Dim strSpecialRights As String = String.Empty
        Dim iDashIndex As Integer
        Try

            ' Every bit of 0x1F01FF must be set, Synchronize and DeleteSubdirectoriesAndFiles
            ' included. A mask missing either one falls through to the letter codes.
            If (p_AccessMask And FileSystemRights.FullControl) = FileSystemRights.FullControl Then
                ' Calculating Full Control
                FilePermissionRights &= "Full Control"
            Else
                ' Calculating Advanced permissions

                ' Checking Read
                If (p_AccessMask And FileSystemRights.ReadAttributes) = FileSystemRights.ReadAttributes And (p_AccessMask And FileSystemRights.ReadData) = FileSystemRights.ReadData And (p_AccessMask And FileSystemRights.ReadExtendedAttributes) = FileSystemRights.ReadExtendedAttributes And (p_AccessMask And FileSystemRights.ReadPermissions) = FileSystemRights.ReadPermissions Then
                    ' This includes 
                    ' (STANDARD_RIGHTS_READ) = FileSystemRights.ReadPermissions
                    ' (FILE_READ_DATA) = FileSystemRights.ReadData
                    ' (FILE_READ_ATTRIBUTES) = FileSystemRights.ReadAttributes
                    ' (FILE_READ_EA) = FileSystemRights.ReadExtendedAttributes
                    strSpecialRights &= "R-"
                End If

                ' Checking Write
                If (p_AccessMask And FileSystemRights.AppendData) = FileSystemRights.AppendData And (p_AccessMask And FileSystemRights.WriteAttributes) = FileSystemRights.WriteAttributes And (p_AccessMask And FileSystemRights.WriteData) = FileSystemRights.WriteData And (p_AccessMask And FileSystemRights.WriteExtendedAttributes) = FileSystemRights.WriteExtendedAttributes And (p_AccessMask And FileSystemRights.ReadPermissions) = FileSystemRights.ReadPermissions Then
                    ' This includes 
                    ' (STANDARD_RIGHTS_WRITE) = FileSystemRights.ReadPermissions
                    ' (FILE_WRITE_DATA) = FileSystemRights.WriteData
                    ' (FILE_APPEND_DATA) = FileSystemRights.AppendData
                    ' (FILE_WRITE_EA) = FileSystemRights.WriteExtendedAttributes
                    ' (FILE_WRITE_ATTRIBUTES) = FileSystemRights.WriteAttributes
                    strSpecialRights &= "W-"
                End If

                ' Checking Execute 
                If (p_AccessMask And FileSystemRights.ReadAndExecute) = FileSystemRights.ReadAndExecute And (p_AccessMask And FileSystemRights.ExecuteFile) = FileSystemRights.ExecuteFile Then
                    ' This includes 
                    ' (STANDARD_RIGHTS_EXECUTE) = FileSystemRights.ReadPermissions
                    ' (FILE_READ_ATTRIBUTES) = FileSystemRights.ReadAttributes
                    ' (FILE_EXECUTE) = FileSystemRights.ExecuteFile
                    strSpecialRights &= "X-"
                End If

                ' Checking Delete
                If (p_AccessMask And FileSystemRights.Delete) = FileSystemRights.Delete Then
                    ' This includes 
                    ' (DELETE) = FileSystemRights.Delete
                    strSpecialRights &= "D-"
                End If

                ' Checking ChangePermissions
                If (p_AccessMask And FileSystemRights.ChangePermissions) = FileSystemRights.ChangePermissions Then
                    ' This includes 
                    ' (WRITE_DAC) = FileSystemRights.ChangePermissions
                    strSpecialRights &= "P-"
                End If

                ' Checking TakeOwnership
                If (p_AccessMask And FileSystemRights.TakeOwnership) = FileSystemRights.TakeOwnership Then
                    ' This includes 
                    ' (WRITE_OWNER) = FileSystemRights.TakeOwnership
                    strSpecialRights &= "O-"
                End If

                ' Checking List + 
                If (p_AccessMask And FileSystemRights.ReadData) = FileSystemRights.ReadData And ((p_AccessMask And FileSystemRights.ReadData) = FileSystemRights.ReadData And (p_AccessMask And FileSystemRights.ExecuteFile) = FileSystemRights.ExecuteFile And (p_AccessMask And FileSystemRights.ExecuteFile) = FileSystemRights.ExecuteFile And (p_AccessMask And FileSystemRights.ReadAttributes) = FileSystemRights.ReadAttributes And (p_AccessMask And FileSystemRights.ReadExtendedAttributes) = FileSystemRights.ReadExtendedAttributes And (p_AccessMask And FileSystemRights.ReadPermissions) = FileSystemRights.ReadPermissions) Then
                    ' This includes 
                    ' (STANDARD_RIGHTS_READ) = FileSystemRights.ReadPermissions
                    ' (FILE_READ_DATA) = FileSystemRights.ReadData
                    ' (FILE_EXECUTE) = FileSystemRights.ExecuteFile
                    ' (FILE_READ_ATTRIBUTES) = FileSystemRights.ReadAttributes
                    ' (FILE_READ_EA) = FileSystemRights.ReadExtendedAttributes
                    strSpecialRights &= "L-"
                End If

                ' Checking Modify
                If (p_AccessMask And FileSystemRights.Modify) = FileSystemRights.Modify Then
                    ' This includes 
                    ' (STANDARD_RIGHTS_WRITE) = FileSystemRights.ReadPermissions
                    ' (STANDARD_RIGHTS_READ) = FileSystemRights.ReadPermissions
                    ' (STANDARD_RIGHTS_EXECUTE) = FileSystemRights.ReadPermissions
                    ' (FILE_READ_DATA) = FileSystemRights.ReadData
                    ' (FILE_EXECUTE) = FileSystemRights.ExecuteFile
                    ' (FILE_READ_ATTRIBUTES) = FileSystemRights.ReadAttributes
                    ' (FILE_READ_EA) = FileSystemRights.ReadExtendedAttributes
                    ' (FILE_WRITE_DATA) = FileSystemRights.WriteData
                    ' (FILE_APPEND_DATA) = FileSystemRights.AppendData
                    ' (FILE_WRITE_EA) = FileSystemRights.WriteExtendedAttributes
                    ' (FILE_WRITE_ATTRIBUTES) = FileSystemRights.WriteAttributes
                    ' (DELETE) = FileSystemRights.Delete
                    strSpecialRights &= "M-"
                End If

                ' Removing the trailing "-"
                If strSpecialRights.EndsWith("-") Then
                    ' Only the final dash is removed, e.g. "R-X-L-" becomes "R-X-L".
                    iDashIndex = 0
                    iDashIndex = strSpecialRights.LastIndexOf("-")
                    strSpecialRights = strSpecialRights.Remove(iDashIndex)
                End If
                ' All eight letters together do not mean every FullControl bit is set. M already
                ' implies R, W, X, D and L, so this matches any mask containing 0xF01BF (Modify
                ' plus ChangePermissions and TakeOwnership). That mask lacks
                ' DeleteSubdirectoriesAndFiles (0x40) and Synchronize (0x100000), so the first
                ' check rejected it, so it is reported here as special access, not "Full Control". The exact
                ' comparison works because letters are always appended in this fixed order.
                If String.Equals(strSpecialRights, "R-W-X-D-P-O-L-M") Then
                    FilePermissionRights &= "Special Access(" & strSpecialRights & ")"
                Else
                    ' With no letters matched, e.g. a mask of 0 or of Synchronize alone, this
                    ' gives "Special Access()".
                    FilePermissionRights &= "Special Access(" & strSpecialRights & ")"
                End If

            End If
        Catch ex As Exception
            ' Failures are logged, not raised; the caller gets the text built so far, possibly
            ' empty.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "InterpretAccessMask")
        End Try
        Return FilePermissionRights
    End Function
    ''' <summary>
    ''' Call the win API to translate the sid into user name.
    ''' </summary>
    ''' <param name="objsid">The sid to translate.</param>
    ''' <param name="referencedSid">The system on which the sid is looked up.</param>
    ''' <param name="SID">Where to put the account name.</param>
    ''' <param name="SidType">The sid type. We might be the owner/trustee/user/group SID.</param>
    ''' <returns>The return value is never set and is always False.</returns>
    ''' <remarks>When the lookup gives no name, SID is set to UNKNOWN_ACCOUNT.</remarks>
    Private Function TranslateAccountSid(ByVal objsid As SecurityIdentifier, ByVal referencedSid As String, ByRef SID As String, ByRef SidType As String) As Boolean

        Dim bReturn As Boolean
        ' This gives 101 bytes. GetBinaryForm throws if the SID does not fit from offset 0, and a
        ' Windows SID is at most 68 bytes.
        Dim SidBytes(100) As Byte
        Dim accName As String = ""
        Dim lngRet As Long = 0
        Dim SidLen As Long
        Dim sDom As String = String.Empty
        Dim sSid As String = String.Empty
        Dim i As Integer = 0
        Dim nSid As Integer = 0

        Try
            ' Cleared first, so a failure anywhere below leaves SID empty rather than
            ' UNKNOWN_ACCOUNT. SidType is written only by GetSidUsage, so on failure it keeps the
            ' caller's value.
            SID = ""
            ' Calculate the SID in binary format.
            objsid.GetBinaryForm(SidBytes, 0)
            ' Query the buffer sizes.
            lngRet = LookupAccountSid(referencedSid, SidBytes, sDom, i, sSid, nSid, SidLen)

            ' i and nSid hold the sizes reported by the first call. Each buffer gets one space
            ' more than that so the second call has room.
            sDom = StrDup(i + 1, " ")
            sSid = StrDup(nSid + 1, " ")
            ' Translate the SID into a name.
            lngRet = LookupAccountSid(referencedSid, SidBytes, sDom, i, sSid, nSid, SidLen)
            ' The second call sets i and nSid to the characters written, so Substring drops the
            ' space padding. If both counts are 0, accName is just "\" and becomes UNKNOWN_ACCOUNT
            ' below.
            accName = sSid.Substring(0, nSid) & "\" & sDom.Substring(0, i)

            ' A leading "\" means the sSid part was empty. Every backslash is then removed and the
            ' rest trimmed, e.g. "\Everyone" becomes "Everyone" and "\" becomes "", which is
            ' reported as UNKNOWN_ACCOUNT.
            If accName.StartsWith("\") Then accName = Trim(accName.Replace("\", ""))
            If String.IsNullOrEmpty(accName) Then
                SID = UNKNOWN_ACCOUNT
            Else
                SID = accName
            End If

            ' SidLen is filled by the second lookup with the account-type code and is passed here
            ' as that code, not as a length. It stays 0 if the lookup never sets it, which gives
            ' an empty SidType.
            GetSidUsage(SidLen, SidType)

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "TranslateAccountSid")
            accName = ""
        Finally
            sDom = Nothing
            sSid = Nothing
        End Try

        Return bReturn
    End Function

    ''' <summary>
    ''' Interpret the integer iType into understandable account types.
    ''' </summary>
    ''' <param name="iType">Account type passed from LookupAccountSid.</param>
    ''' <param name="SidType">Interpreted account type.</param>
    ''' <remarks></remarks>
    Public Sub GetSidUsage(ByVal iType As Long, ByRef SidType As String)

        Try
            SidType = ""

            ' Codes outside 1 to 8, including 0 from an unset lookup result, give an empty
            ' SidType, which a caller cannot tell apart from a failure.
            Select Case iType
                Case 1
                    SidType = "User"

                Case 2
                    SidType = "Group"

                Case 3
                    SidType = "Domain Sid"

                Case 4
                    SidType = "Alias"

                Case 5
                    SidType = "Well Known Sid"

                Case 6
                    SidType = "Deleted Account"

                Case 7
                    SidType = "Unknown"

                Case 8
                    SidType = "Computer"

                Case Else
                    SidType = ""

            End Select

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetSidUsage")
        End Try

    End Sub
    ''' <summary>
    ''' Lists each set right by its advanced-permission label, each followed by "#". Only a mask
    ''' with every FullControl bit collapses to "Full Control#". A mask of 0 or Synchronize alone
    ''' returns an empty string.
    ''' </summary>
    Private Function InterpretAccesMaskEffectiveRights(ByVal p_AccessMask As System.Security.AccessControl.FileSystemRights) As String
        Dim FilePermissionRights As String = String.Empty
        Dim sbFilePermissionRights As New StringBuilder()
        ' Every label, the last included, is followed by "#", e.g. "List Folder / Read Data#Read
        ' Attributes#". Splitting on "#" therefore yields a trailing empty entry, which
        ' IsEmptyList and IsFullControl skip.
        Dim strSeperator As String = "#"
        Try
            ' Interpreting Full Control
            If (p_AccessMask And FileSystemRights.FullControl) = FileSystemRights.FullControl Then
                ' Calculating Full Control
                'Separated the value with # to identify individual values while 
                'tokenizing
                sbFilePermissionRights.Append("Full Control").Append(strSeperator)

            Else
                ' Interpreting Individual permissions
                ' Interpreting Traverse Folder / Execute File
                If (p_AccessMask And FileSystemRights.ExecuteFile) = FileSystemRights.ExecuteFile Then
                    If (p_AccessMask And FileSystemRights.ExecuteFile) = FileSystemRights.ExecuteFile Then
                        sbFilePermissionRights.Append("Traverse Folder / Execute File").Append(strSeperator)
                    End If
                End If

                ' Interpreting List Folder / Read Data
                If (p_AccessMask And FileSystemRights.ReadData) = FileSystemRights.ReadData Then
                    If (p_AccessMask And FileSystemRights.ReadData) = FileSystemRights.ReadData Then
                        sbFilePermissionRights.Append("List Folder / Read Data").Append(strSeperator)
                    End If
                End If

                ' Interpreting Read Attributes
                If (p_AccessMask And FileSystemRights.ReadAttributes) = FileSystemRights.ReadAttributes Then
                    sbFilePermissionRights.Append("Read Attributes").Append(strSeperator)
                End If

                ' Interpreting Read Extended Attributes
                If (p_AccessMask And FileSystemRights.ReadExtendedAttributes) = FileSystemRights.ReadExtendedAttributes Then
                    sbFilePermissionRights.Append("Read Extended Attributes").Append(strSeperator)
                End If

                ' Interpreting Create Files / Write Data
                If (p_AccessMask And FileSystemRights.WriteData) = FileSystemRights.WriteData Then
                    If (p_AccessMask And FileSystemRights.WriteData) = FileSystemRights.WriteData Then
                        sbFilePermissionRights.Append("Create Files / Write Data").Append(strSeperator)
                    End If
                End If

                ' Interpreting Create Folders / Append Data
                If (p_AccessMask And FileSystemRights.AppendData) = FileSystemRights.AppendData Then
                    If (p_AccessMask And FileSystemRights.AppendData) = FileSystemRights.AppendData Then
                        sbFilePermissionRights.Append("Create Folders / Append Data").Append(strSeperator)
                    End If
                End If

                ' Interpreting Write Attributes
                If (p_AccessMask And FileSystemRights.WriteAttributes) = FileSystemRights.WriteAttributes Then
                    sbFilePermissionRights.Append("Write Attributes").Append(strSeperator)
                End If

                ' Interpreting Write Extended Attributes
                If (p_AccessMask And FileSystemRights.WriteExtendedAttributes) = FileSystemRights.WriteExtendedAttributes Then
                    sbFilePermissionRights.Append("Write Extended Attributes").Append(strSeperator)
                End If

                ' Interpreting Delete subfolders and files
                If (p_AccessMask And FileSystemRights.DeleteSubdirectoriesAndFiles) = FileSystemRights.DeleteSubdirectoriesAndFiles Then
                    sbFilePermissionRights.Append("Delete Subfolders and Files").Append(strSeperator)
                End If

                ' Interpreting Delete
                If (p_AccessMask And FileSystemRights.Delete) = FileSystemRights.Delete Then
                    sbFilePermissionRights.Append("Delete").Append(strSeperator)
                End If

                ' Interpreting Read permissions
                If (p_AccessMask And FileSystemRights.ReadPermissions) = FileSystemRights.ReadPermissions Then
                    sbFilePermissionRights.Append("Read Permissions").Append(strSeperator)
                End If

                ' Interpreting Change permissions
                If (p_AccessMask And FileSystemRights.ChangePermissions) = FileSystemRights.ChangePermissions Then
                    sbFilePermissionRights.Append("Change Permissions").Append(strSeperator)
                End If

                ' Interpreting Take ownership
                If (p_AccessMask And FileSystemRights.TakeOwnership) = FileSystemRights.TakeOwnership Then
                    sbFilePermissionRights.Append("Take Ownership").Append(strSeperator)
                End If

            End If

            FilePermissionRights = sbFilePermissionRights.ToString()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "InterpretAccesMaskEffectiveRights")
        End Try


        Return FilePermissionRights
    End Function
    ''' <summary>
    ''' Gives the same labels as InterpretAccesMaskEffectiveRights, plus one fallback for a mask
    ''' that produced no label.
    ''' </summary>
    Private Function InterpretAccesMaskEffectiveRightsSearch(ByVal p_AccessMask As System.Security.AccessControl.FileSystemRights) As String
        Dim FilePermissionRights As String = String.Empty
        Dim sbFilePermissionRights As New StringBuilder()
        Dim strSeperator As String = "#"
        Dim iAccessmask As Long
        Try
            ' Interpreting Full Control
            If (p_AccessMask And FileSystemRights.FullControl) = FileSystemRights.FullControl Then
                ' Calculating Full Control
                'Separated the value with # to identify individual values while 
                'tokenizing
                sbFilePermissionRights.Append("Full Control").Append(strSeperator)

            Else
                ' Interpreting Individual permissions
                ' Interpreting Traverse Folder / Execute File
                If (p_AccessMask And FileSystemRights.ExecuteFile) = FileSystemRights.ExecuteFile Then
                    If (p_AccessMask And FileSystemRights.ExecuteFile) = FileSystemRights.ExecuteFile Then
                        sbFilePermissionRights.Append("Traverse Folder / Execute File").Append(strSeperator)
                    End If
                End If

                ' Interpreting List Folder / Read Data
                If (p_AccessMask And FileSystemRights.ReadData) = FileSystemRights.ReadData Then
                    If (p_AccessMask And FileSystemRights.ReadData) = FileSystemRights.ReadData Then
                        sbFilePermissionRights.Append("List Folder / Read Data").Append(strSeperator)
                    End If
                End If

                ' Interpreting Read Attributes
                If (p_AccessMask And FileSystemRights.ReadAttributes) = FileSystemRights.ReadAttributes Then
                    sbFilePermissionRights.Append("Read Attributes").Append(strSeperator)
                End If

                ' Interpreting Read Extended Attributes
                If (p_AccessMask And FileSystemRights.ReadExtendedAttributes) = FileSystemRights.ReadExtendedAttributes Then
                    sbFilePermissionRights.Append("Read Extended Attributes").Append(strSeperator)
                End If

                ' Interpreting Create Files / Write Data
                If (p_AccessMask And FileSystemRights.WriteData) = FileSystemRights.WriteData Then
                    If (p_AccessMask And FileSystemRights.WriteData) = FileSystemRights.WriteData Then
                        sbFilePermissionRights.Append("Create Files / Write Data").Append(strSeperator)
                    End If
                End If

                ' Interpreting Create Folders / Append Data
                If (p_AccessMask And FileSystemRights.AppendData) = FileSystemRights.AppendData Then
                    If (p_AccessMask And FileSystemRights.AppendData) = FileSystemRights.AppendData Then
                        sbFilePermissionRights.Append("Create Folders / Append Data").Append(strSeperator)
                    End If
                End If

                ' Interpreting Write Attributes
                If (p_AccessMask And FileSystemRights.WriteAttributes) = FileSystemRights.WriteAttributes Then
                    sbFilePermissionRights.Append("Write Attributes").Append(strSeperator)
                End If

                ' Interpreting Write Extended Attributes
                If (p_AccessMask And FileSystemRights.WriteExtendedAttributes) = FileSystemRights.WriteExtendedAttributes Then
                    sbFilePermissionRights.Append("Write Extended Attributes").Append(strSeperator)
                End If

                ' Interpreting Delete subfolders and files
                If (p_AccessMask And FileSystemRights.DeleteSubdirectoriesAndFiles) = FileSystemRights.DeleteSubdirectoriesAndFiles Then
                    sbFilePermissionRights.Append("Delete Subfolders and Files").Append(strSeperator)
                End If

                ' Interpreting Delete
                If (p_AccessMask And FileSystemRights.Delete) = FileSystemRights.Delete Then
                    sbFilePermissionRights.Append("Delete").Append(strSeperator)
                End If

                ' Interpreting Read permissions
                If (p_AccessMask And FileSystemRights.ReadPermissions) = FileSystemRights.ReadPermissions Then
                    sbFilePermissionRights.Append("Read Permissions").Append(strSeperator)
                End If

                ' Interpreting Change permissions
                If (p_AccessMask And FileSystemRights.ChangePermissions) = FileSystemRights.ChangePermissions Then
                    sbFilePermissionRights.Append("Change Permissions").Append(strSeperator)
                End If

                ' Interpreting Take ownership
                If (p_AccessMask And FileSystemRights.TakeOwnership) = FileSystemRights.TakeOwnership Then
                    sbFilePermissionRights.Append("Take Ownership").Append(strSeperator)
                End If

            End If

            If String.IsNullOrEmpty(sbFilePermissionRights.ToString()) Then
                ' This runs only when no label was added. 268435456 is 0x10000000, a bit outside
                ' every right tested above, so a mask holding only this bit builds nothing. Only
                ' an exact match is labelled "Full Control#"; the same bit together with an
                ' unlabelled one such as Synchronize still returns an empty string.
                iAccessmask = CType(p_AccessMask, Long)
                If iAccessmask = 268435456 Then
                    sbFilePermissionRights.Append("Full Control").Append(strSeperator)
                End If
            End If

            FilePermissionRights = sbFilePermissionRights.ToString()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "InterpretAccesMaskEffectiveRightsSearch")
        End Try

        Return FilePermissionRights
    End Function
    ''' <summary>
    ''' This function is used to check if the given item is nested within another 
    ''' group if that is the case then add it to the nestedMembers list.
    ''' </summary>
    ''' <param name="Sourcepath">
    ''' Path of the source item.
    ''' </param>
    ''' <param name="destpath">
    ''' Path of the destination/target group.
    ''' </param>
    ''' <param name="membershipString">
    ''' Path of the source group part which is being traversed.
    ''' </param>
    ''' <returns>
    ''' </returns>
    ''' <remarks>
    ''' srtMembership is used to accumulate the actual membership of nested 
    ''' groups.
    ''' srtMembership is of the form sourceGroup->Member|Member 
    ''' </remarks>
    Private Function CheckNestedGroupMemberShip(ByVal Sourcepath As String, ByVal destpath As String, ByRef membershipString As String) As Boolean
        ' isMember stays False wherever no check runs: when blnCollectionCancelled is True, for a local source
        ' against a domain group, in the guest cases skipped below, and after any exception.
        Dim isMember As Boolean = False
        Dim SrcName As String
        Dim DestName As String
        SrcName = String.Empty
        DestName = String.Empty
        Try


                ' To remove the domain/DC name from the path
                TranslateAccountSidwithouttype(Sourcepath, AssignedServerName, SrcName)
                ' The checks below use only the names produced here, while the guest test still
                ' uses the raw Sourcepath. DestName is appended to the caller's membershipString
                ' before any check, so the string grows even when the result is False.
                TranslateAccountSidwithouttype(destpath, AssignedServerName, DestName)

                ' Intermediary Source Groups begin with ->
                ' Unless it is an ACE level access it contains a membershipString
                membershipString += DestName

                ' Modified  a condition check if the given trustee is guest account
                ' If the trustee is guest account we need to simply check the name instead of the SID
                ' Because the SID for local guest account is identical to that of SID for guest account.
                ' For more information about tge same refer following link 
                ' http://support.microsoft.com/kb/871179 
                If Not blnCollectionCancelled Then
                    If Not IsGuestAccount(Sourcepath) Then
                        ' On the domain controller itself, every source, local or not, is checked
                        ' through the DC groups. Local groups are tried only on a member server.
                        If AssignedServerName <> AssignedDomainController Then
                            If IsLocalGroup(DestName) Then
                                DestName = DestName.Replace("\", "/")
                                SrcName = SrcName.Replace("\", "/")
                                isMember = GetMembershipForLocalGroups(DestName, SrcName, membershipString)
                            ElseIf Not IslocalMachineuser(SrcName) Then
                                ' Reached only on a member server, for a non-local destination and
                                ' a source that is not a local machine user. A local source paired
                                ' with a domain group stays False.
                                isMember = GetUserMembershipFromDCgroups(DestName, SrcName, membershipString)
                            End If
                        Else
                            isMember = GetUserMembershipFromDCgroups(DestName, SrcName, membershipString)
                        End If
                    Else
                        ' if the given trusTEE is Guest account then we simply 
                        ' List the member of those groups where guest account has been added as a member.
                        ' Since the SID of the local Guest account and GuestAccount are identical 
                        ' We do not do a explict guest account check.
                        ' Hence we do a membership inclusion check to determine the membership of 
                        ' the given Guest account.
                        If AssignedServerName <> AssignedDomainController Then
                            ' A guest source is checked only against a local destination on a
                            ' member server; otherwise the result stays False.
                            If IslocalMachineuser(DestName) Then
                                DestName = DestName.Replace("\", "/")
                                SrcName = SrcName.Replace("\", "/")
                                isMember = GetMembershipForLocalGroups(DestName, SrcName, membershipString)
                            End If
                        End If
                    End If
                End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CheckNestedGroupMemberShip")
        Finally
        End Try
        Return isMember
    End Function
    ''' <summary>
    ''' True when strList has no non-empty entry; a zero-length array or {"", ""} from splitting "#"
    ''' gives True. A Nothing list throws, is logged and gives False.
    ''' </summary>
    Private Function IsEmptyList(ByVal strList As String()) As Boolean
        ' Checks if the list of source "groups" contains any item
        Dim bReturn As Boolean
        Dim Membership As List(Of String) = New List(Of String)()
        Dim Index As Integer
        Try
            For Index = 0 To strList.Length - 1
                If strList(Index) <> "" Then
                    Membership.Add(strList(Index))
                End If
            Next
            If Membership.Count > 0 Then
                bReturn = False
            Else
                bReturn = True
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsEmptyList")
        End Try
        Return bReturn
    End Function
    ''' <summary>
    ''' Checks a "#"-split list of rights labels for the full set of thirteen special permissions.
    ''' Errors are logged and give False.
    ''' </summary>
    Private Function IsFullControl(ByRef strList As String()) As Boolean
        Dim bReturn As Boolean
        ' Checks if the list of special permissions contains all 
        ' the 13 permissions.
        Dim pType As List(Of String) = New List(Of String)()
        Dim strPermissionList As List(Of String) = New List(Of String)()
        Dim Index As String
        Dim FolderPermission As String
        Try
            ' Each string must match the label appended by InterpretAccesMaskEffectiveRights
            ' character for character, because Contains compares by equality. "Full Control" is
            ' not among them, so a list holding only "Full Control" returns False.
            pType.Add("Traverse Folder / Execute File")
            pType.Add("List Folder / Read Data")
            pType.Add("Read Attributes")
            pType.Add("Read Extended Attributes")
            pType.Add("Create Files / Write Data")
            pType.Add("Create Folders / Append Data")
            pType.Add("Write Attributes")
            pType.Add("Write Extended Attributes")
            pType.Add("Delete Subfolders and Files")
            pType.Add("Delete")
            pType.Add("Read Permissions")
            pType.Add("Change Permissions")
            pType.Add("Take Ownership")

            For Each Index In strList
                If Index <> "" Then
                    strPermissionList.Add(Index)
                End If
            Next
            ' Stops at the first missing label and is True only when all thirteen are present.
            ' Extra, duplicate or reordered entries do not change the result, and a list with no
            ' non-empty entries returns False.
            For Each FolderPermission In pType
                If strPermissionList.Contains(FolderPermission) Then
                    bReturn = True
                Else
                    bReturn = False
                    Exit For
                End If
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "ISFULLCONTROL")
        Finally
            pType = Nothing
        End Try
        Return bReturn
    End Function

    ''' <summary>
    ''' Function to check if a given userpath is a Admin of remote Machine
    ''' </summary>
    ''' <param name="userpath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsMemberOfAdminstrator(ByVal userpath As String) As Boolean
        Dim GrpType As Integer
        Dim bres As Boolean
        Dim strGrpToken As Integer
        Dim strGrppath As String
        Dim ldapDirectryentry As DirectoryEntry
        Dim membershipbool As Object
        Dim strConstructpath As String
        Dim strUsrToken As Integer
        Dim strGrptype As String
        strConstructpath = String.Empty
        bres = False
        strGrppath = String.Empty
        strGrptype = String.Empty
        strGrpToken = 0
        strUsrToken = 0
        Try
            ' Finding the token for Builtin/Administrators group
            If AssignedServerName = AssignedDomainController Then
                ' Runs only when the audited server is the domain controller; on any other server
                ' the result is False with no lookup. An empty strGrppath or strConstructpath also
                ' ends with False.
                GetGroupPathInDomainController("BUILTIN/ADMINISTRATORS", strGrppath)

                If Not strGrppath = "" Then

                    ' checks if the user is the part of the particular group.
                    GetUserPathInDomainController(userpath, strConstructpath)

                    If Not strConstructpath = "" Then
                        ' Get the token for the Administator group as well as
                        ' a token for the user.
                        GetGroupTokenFrompath(strGrppath, strGrpToken)
                        GetUserTokenFormPath(strConstructpath, strUsrToken)

                        ' If the Group Token and User Token are same then the 
                        ' users primary group is administrators 
                        If Not (strGrpToken = 0 And strUsrToken = 0) Then
                            ' A token of 0 means none was obtained. Two zero tokens would compare
                            ' equal, so that pair is skipped and falls through to the IsMember
                            ' check; a single 0 against a non-zero token simply differs.
                            If strGrpToken = strUsrToken Then
                                bres = True
                                Exit Try
                            End If
                        End If
                        ' if the users primary group is not administrators group 
                        ' then we check if the user belongs to the administrators group
                        ' by iterating through its member's property.
                        GetGroupTypeFromPath(strGrppath, GrpType)

                        ' IF the group is NOT a domain local
                        ' then proceed further.
                        ' This is because domain local groups 
                        ' do not have users as members directly
                        ' It only has other groups as members ...
                        ' which we will be taken care of in the
                        ' CheckNestedGroupmember function.
                        If GrpType <> 2 Then
                            ' With blnHasRights True the entry binds as the current process identity.
                            ' Otherwise strDomainUserName and strDomainPassword are passed as user name and password.
                            If blnHasRights Then
                                ldapDirectryentry = New DirectoryEntry(strGrppath)
                            Else
                                ldapDirectryentry = New DirectoryEntry(strGrppath, strDomainUserName, strDomainPassword)
                            End If

                            ' ADSI IsMember takes the member's path and returns a Boolean, which
                            ' is compared late-bound below. A bind or invoke failure is logged and
                            ' leaves the result False.
                            membershipbool = ldapDirectryentry.Invoke("ismember", strConstructpath)
                            If (membershipbool = True) Then
                                bres = True
                                Exit Try
                            Else
                                ' Not the member of the group we are checking for
                                ' we need not check for the user or nested group membership further
                                ' since the API CheckUserMembership will check the user membership 
                                ' and the CheckNestedGroupMembership will check the nested group's
                                ' membership the group we are checking for ...
                            End If
                        Else
                            ' not handling domain local group as explained above for administrators buitin group
                            ' if the group is a domain local it cannt have users as direct member ...
                        End If
                    End If

                End If

            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsMemberofAdministratorsGroup")
        Finally
            membershipbool = Nothing
            strConstructpath = Nothing
            strGrppath = Nothing
            strGrptype = Nothing
            If ldapDirectryentry IsNot Nothing Then ldapDirectryentry.Dispose()
            ldapDirectryentry = Nothing

        End Try
        Return bres
    End Function
    ''' <summary>
    ''' This function checks if a user is a part of a given local group 
    ''' in the particular server.
    ''' </summary>
    ''' <param name="GroupPath">
    ''' Path of the group being checked.
    ''' </param>
    ''' <param name="UserPath">
    ''' Path of the user being checked.
    ''' </param>
    ''' <returns>
    ''' True if the group contains the user as member.
    ''' </returns>
    ''' <remarks>
    ''' Old function is still used for search because the user to search for 
    ''' is not determined as of now.
    ''' </remarks>
#If False Then ' test copy of GetMembershipForLocalGroups; left out: BC30451 'RemoveDomainNameFromAuditGroup', 'GetMembershipWithNestedMembers' are not declared
    Public Function GetMembershipForLocalGroupstestcode(ByRef GroupPath As String, ByVal userpath As String, ByRef strtraversedpath As String) As Boolean
        ' Add condition statement if the local groups path contains the domain name structure 
        ' remove it and build the path in the format of machinename/localgroup 
        Dim Localgroups As DirectoryEntry
        Dim memberobject As Object
        Dim bGetMembershipForLocalGroups As Boolean
        Dim strBuiltUpPath As String
        Dim strserverName As String
        Dim strGroupPath As String = "WinNT://"
        bGetMembershipForLocalGroups = False
        strserverName = String.Empty
        Try
            ' When this returns False, the group is bound on AssignedServerName by the name
            ' GetGroupName yields. Otherwise GroupPath is taken as the rest of the WinNT path.
            If Not RemoveDomainNameFromAuditGroup(GroupPath, AssignedServerName) Then
                GetGroupName(GroupPath, strserverName)
                Localgroups = New DirectoryEntry(strGroupPath & AssignedServerName & "/" & strserverName)

            Else
                Localgroups = New DirectoryEntry(strGroupPath & GroupPath)
            End If
            ' Returns the result if the intermediary group is contains the lowest level user
            If Localgroups.SchemaClassName = "Group" Then
                strBuiltUpPath = strGroupPath & userpath
                memberobject = Localgroups.Invoke("ismember", strBuiltUpPath)

                ' if the user is a direct member in the particular group  then return if not traverse the nested gruop path for the same
                If (memberobject = True) Then
                    bGetMembershipForLocalGroups = True
                    Return bGetMembershipForLocalGroups
                Else
                    ' Code changes for performance enhancement 
                    ' If the code has traverised through the nested members 
                    ' from the search scope scan and has found a member
                    ' it breaks up the traversal 
                    ' The same fix is applied for Report and trustee analysis
                    bGetMembershipForLocalGroups = GetMembershipWithNestedMembers(GroupPath, userpath, strtraversedpath)
                    If bGetMembershipForLocalGroups Then
                        bGetMembershipForLocalGroups = True
                        Exit Try
                    End If
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetMembershipForLocalGroups")
        End Try

        Return bGetMembershipForLocalGroups
    End Function
#End If
    ''' <summary>
    ''' Gets the membership for a given local group or build in
    ''' </summary>
    ''' <remarks>
    ''' This function has been modified because we did not ananlyze what
    ''' the windows native API does when checking if a user is a part
    ''' of a "BuiltIn Local Group".
    ''' </remarks>
    Public Function GetMembershipForLocalGroups(ByRef GroupPath As String, ByVal userpath As String, ByRef strtraversedpath As String) As Boolean
        ' Add condition statement if the local groups path contains the domain name structure 
        ' remove it and build the path in the format of machinename/localgroup 
        Dim Localgroups As DirectoryEntry
        Dim memberobject As Object
        Dim bGetMembershipForLocalGroups As Boolean
        Dim strSourcepath As String
        Dim strserverName As String
        Dim strUserPath As String
        Dim strGroupPath As String = "WinNT://"
        bGetMembershipForLocalGroups = False
        strserverName = String.Empty

        Try
            ' When blnCollectionCancelled is True nothing is bound and the result is False.
            If Not blnCollectionCancelled Then
                strserverName = GroupPath
                ' GroupPath is ByRef, so the caller's variable also loses the prefix, e.g.
                ' "BUILTIN/Administrators" becomes "Administrators". Replace is case-sensitive, so
                ' "builtin/" is left as is.
                GroupPath = GroupPath.Replace("BUILTIN/", "")
                If Not IsFormattedPathForDC(GroupPath, AssignedServerName) Then
                    Localgroups = New DirectoryEntry(strGroupPath & AssignedServerName & "/" & GroupPath)
                    strSourcepath = AssignedServerName & "/" & GroupPath
                Else
                    Localgroups = New DirectoryEntry(strGroupPath & GroupPath)
                    strSourcepath = GroupPath
                End If
                If Localgroups.SchemaClassName = "Group" Then
                    strUserPath = strGroupPath & userpath
                    ' Added the condition check if the user being checked
                    ' is a local machine  user.
                    ' If the user is local machine user we will need to 
                    ' compare the name 
                    If IslocalMachineuser(userpath) Then
                        Dim tempuserpath As String
                        ' For a local machine user, the server name goes to RemoveFirstOccurence
                        ' and then every "/" and "\" is removed, so CheckLocalMemberShip receives
                        ' a bare account name.
                        tempuserpath = userpath
                        tempuserpath = RemoveFirstOccurence(tempuserpath, AssignedServerName, "")
                        tempuserpath = tempuserpath.Replace("/", "")
                        tempuserpath = tempuserpath.Replace("\", "")
                        memberobject = CheckLocalMemberShip(AssignedServerName, tempuserpath, GroupPath)
                    Else
                        memberobject = Localgroups.Invoke("ismember", strUserPath)
                    End If
                    If (memberobject = True) Then
                        bGetMembershipForLocalGroups = True
                        Return bGetMembershipForLocalGroups
                    Else
                        ' Code changes for performance enhancement 
                        ' If the code has traverised through the nested members 
                        ' from the search scope scan and has found a member
                        ' it breaks up the traversal 
                        ' The same fix is applied for Report and trustee analysis
                        bGetMembershipForLocalGroups = GetUserMembershipFromDCgroups(strSourcepath, userpath, strtraversedpath)
                        If bGetMembershipForLocalGroups Then
                            bGetMembershipForLocalGroups = True
                            Exit Try
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetMembershipForLocalGroups")
        Finally
            If Localgroups IsNot Nothing Then Localgroups.Dispose()
        End Try

        Return bGetMembershipForLocalGroups
    End Function

#End Region

End Class
