Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic
Imports System
Imports System.IO
Imports System.Windows.Forms
Imports System.DirectoryServices
Imports Microsoft.Win32
Imports System.Security
Imports System.Security.AccessControl
Imports System.Security.Policy
Imports System.Security.Permissions
Imports NTFSAuditorCommon
Imports NTFSAuditorCommon.mGlob
Imports modGlobal.CursorTypeEnum
Imports modGlobal.LockTypeEnum
Imports modGlobal.CursorLocationEnum

Partial Public Class BuiltinReports

    Private strEveryoneString As String

    ''' <summary>
    ''' Check if the passed ACE is Protected DACL, Blank DACL, or blank SACL.
    ''' </summary>
    ''' <param name="ObjectName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsEqualACE(ByVal ObjectName As String) As Boolean
        Dim bIsEqual As Boolean = False
        Dim objSecurity As DirectorySecurity = Nothing
        Dim objACLCollection As AuthorizationRuleCollection = Nothing
        Try
            ' A name equal to strEveryoneString, compared case-insensitively, is not looked up,
            ' and the function returns False.
            If Not String.Equals(ObjectName, strEveryoneString, StringComparison.InvariantCultureIgnoreCase) Then
                objSecurity = NetworkHost.GetDirectorySecurity(ObjectName)
                ' Passing True, False returns only explicit rules. A folder whose every rule is
                ' inherited from its parent has a count of 0 and is reported as True.
                objACLCollection = objSecurity.GetAccessRules(True, False, GetType(Security.Principal.SecurityIdentifier))
                If Not objACLCollection Is Nothing Then
                    If objACLCollection.Count > 0 Then
                        'If all DACLs does not equal to Everyone then blank DACL is not found.
                        bIsEqual = False
                    Else
                        bIsEqual = True
                    End If
                Else
                    bIsEqual = True
                End If
            End If
        Catch ex As Exception
            ' Any read failure, such as a missing path or denied access, is logged and returns
            ' False. Callers cannot tell a failure apart from a folder that has rules.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsEqualACE")
        Finally
            objACLCollection = Nothing
            objSecurity = Nothing
        End Try
        Return bIsEqual
    End Function

    ''' <summary>
    ''' This call will checks for protected ACL and FileSystemAuditRules has Everyone as user
    ''' and return the bIsEqual flag. 
    ''' </summary>
    ''' <param name="FileName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsEqualACE_File(ByVal FileName As String) As Boolean
        Dim bIsEqual As Boolean = False
        Dim objSec As FileSecurity = Nothing
        Dim colAccessRules As AuthorizationRuleCollection = Nothing
        Try
            ' A name equal to strEveryoneString, compared case-insensitively, skips the lookup and
            ' gives False.
            If Not String.Equals(FileName, strEveryoneString, StringComparison.InvariantCultureIgnoreCase) Then
                objSec = NetworkHost.GetFileSecurity(FileName)
                ' Explicit access rules only. A file with only inherited rules counts as having
                ' none and gives True.
                colAccessRules = objSec.GetAccessRules(True, False, GetType(Security.Principal.SecurityIdentifier))
                If Not colAccessRules Is Nothing Then
                    If colAccessRules.Count > 0 Then
                        bIsEqual = False
                    Else
                        bIsEqual = True
                    End If
                Else
                    bIsEqual = True
                End If
            End If
        Catch ex As Exception
            ' A missing file or denied access is logged and returns False, the same as a file with
            ' explicit rules.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsEqualACE_File")
        Finally
            colAccessRules = Nothing
            objSec = Nothing
        End Try
        Return bIsEqual
    End Function

    ''' <summary>
    ''' This function checks for protectd ACL and FileSystemAuditRules has "Everyone" as user
    ''' and return the bIsEqual flag
    ''' </summary>
    ''' <param name="FileName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsEqualACEForFileAudit(ByVal FileName As String) As Boolean
        Dim bIsEqual As Boolean = False
        Dim objSec As FileSecurity = Nothing
        Dim colAuditRules As AuthorizationRuleCollection = Nothing
        Try
            If Not String.Equals(FileName, strEveryoneString, StringComparison.InvariantCultureIgnoreCase) Then
                ' Only the Audit and Owner sections are requested. Reading the audit list on
                ' Windows requires the security privilege, and a failure here is logged and
                ' returns False.
                objSec = NetworkHost.GetFileSecurity(FileName, AccessControlSections.Audit Or AccessControlSections.Owner)
                ' Counts explicit audit rules only. A file whose audit entries are all inherited
                ' is reported as True.
                colAuditRules = objSec.GetAuditRules(True, False, GetType(Security.Principal.SecurityIdentifier))
                If Not colAuditRules Is Nothing Then
                    If colAuditRules.Count > 0 Then 'If all DACLs does not equal to Everyone then blank DACL is not found.
                        bIsEqual = False
                    Else
                        bIsEqual = True
                    End If
                Else
                    bIsEqual = True
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsEqualACEForFileAudit")
        Finally
            colAuditRules = Nothing
            objSec = Nothing
        End Try
        Return bIsEqual
    End Function

    ''' <summary>
    ''' This All the DACL is verified for Blank entry.
    ''' This routine checks for the Auditing ACL has blank entry or a protected ACL for hidden folders.
    ''' </summary>
    ''' <param name="ObjectName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsEqualACEForAudit(ByVal ObjectName As String) As Boolean
        Dim bIsEqual As Boolean = False
        Dim objSecurity As DirectorySecurity = Nothing
        Dim objACLCollection As AuthorizationRuleCollection = Nothing
        Try
            If Not String.Equals(ObjectName, strEveryoneString, StringComparison.InvariantCultureIgnoreCase) Then
                ' Only the Audit section is requested. Failure to read it, for example without the
                ' security privilege, is logged and gives False.
                objSecurity = NetworkHost.GetDirectorySecurity(ObjectName, AccessControlSections.Audit)
                ' Explicit audit rules only. Inherited audit entries do not count, so an
                ' all-inherited audit list gives True.
                objACLCollection = objSecurity.GetAuditRules(True, False, GetType(Security.Principal.SecurityIdentifier))
                If Not objACLCollection Is Nothing Then
                    If objACLCollection.Count > 0 Then
                        'If all DACLs does not equals to Everyone then  then blank DACL is not found.
                        bIsEqual = False
                    Else
                        bIsEqual = True
                    End If
                Else
                    bIsEqual = True
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsEqualACEForAudit")
        Finally
            objACLCollection = Nothing
            objSecurity = Nothing
        End Try
        Return bIsEqual
    End Function

    ''' <summary>
    '''     Check for inherited ACL's of the passed file and if the inherited ACL is not present or user has removed from the Inherited ACL list,
    '''     then the Inherited property in the Advanced dialog will be disabled. 
    '''     In such a case this function checks the folders in the passed path whether they have the Inherited property(Allow inheritable permissions 
    '''     from Parent to propagate to this object and all child objects. Include these with entries explicitly defined here).     
    '''     This is to find out which folder has the inherited flag disabled.....This call is used in the File data comparision report
    ''' </summary>
    ''' <param name="ObjectName">File/Folder Name</param>
    ''' <param name="strFilePathQueried">Starting folder path that was queried</param>
    ''' <returns>True/False</returns>
    ''' <remarks></remarks>
    Private Function CheckISEqualAClFile(ByVal ObjectName As String, ByVal strFilePathQueried As String) As Boolean
        Dim bIsEqual As Boolean = False
        Dim objSecurity As FileSecurity = Nothing
        Dim objACLCollection As AuthorizationRuleCollection = Nothing
        Dim strObject As String = String.Empty
        Try
            If strObject = TYPE_FOLDER Then
                'If Its a folder then check then if ACE is equal to Everyone
                bIsEqual = IsEqualACE(strFilePathQueried)
            ElseIf Not String.Equals(ObjectName, strFilePathQueried) Then
                objSecurity = NetworkHost.GetFileSecurity(strFilePathQueried)
                ' Unlike the other checks, this reads both explicit and inherited rules, so that
                ' an explicit rule shows up among the inherited ones.
                objACLCollection = objSecurity.GetAccessRules(True, True, GetType(Security.Principal.SecurityIdentifier))
                ' Every rule on the file must be inherited for the result to be True. The first
                ' explicit rule returns False at once. A file with no rules at all leaves the
                ' result False, because the loop body never runs.
                For Each objAce As FileSystemAccessRule In objACLCollection
                    If objAce.IsInherited = True Then
                        bIsEqual = True 'if true check next file ace
                    Else
                        bIsEqual = False
                        Return False 'Break loop as Inherited flag is disabled here.
                    End If
                Next
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CheckISEqualAClFile")
        Finally
            objACLCollection = Nothing
            objSecurity = Nothing
            strObject = Nothing
        End Try
        Return bIsEqual
    End Function

    ''' <summary>
    '''     Get the Owner name or translated SID to account name from the passed DirectorySecurity object
    ''' </summary>
    ''' <param name="objSecurity">DirectorySecurity object</param>
    ''' <param name="strServerName">Server that translates the owner SID</param>
    ''' <param name="strAccountName">Owner account name to be sent back to the calling function</param>
    ''' <remarks></remarks>
    Private Sub GetOwnerName(ByVal objSecurity As DirectorySecurity, ByVal strServerName As String, ByRef strAccountName As String)
        Dim objSID As System.Security.Principal.SecurityIdentifier
        Dim strtempAcctName As String = String.Empty
        Try
            ' The owner is read as a SID and translated through GetNameFromSID, so an owner whose
            ' account no longer resolves still has a SID to work from.
            objSID = objSecurity.GetOwner(GetType(Security.Principal.SecurityIdentifier))
            TranslateAccountSid(objSID, strServerName, strAccountName, strtempAcctName)
            ' An empty translation becomes UNKNOWN_ACCOUNT so the report never shows a blank
            ' owner. If an exception occurs first, strAccountName keeps whatever value the caller
            ' passed in.
            If String.IsNullOrEmpty(strAccountName) Then
                strAccountName = UNKNOWN_ACCOUNT
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetOwnerName")
        Finally
            strtempAcctName = Nothing
            objSID = Nothing
        End Try
    End Sub

    ''' <summary>
    '''     Get the Owner name or translated SID to account name from the passed FileSecurity object
    ''' </summary>
    ''' <param name="objFileSecurity">FileSecurity object</param>
    ''' <param name="strServerName">Server that translates the owner SID</param>
    ''' <param name="strAccountName">Owner account name to be sent back to the calling function</param>
    ''' <remarks></remarks>
    Private Sub GetFileOwnerName(ByVal objFileSecurity As FileSecurity, ByVal strServerName As String, ByRef strAccountName As String)
        Dim objNTAccnt As System.Security.Principal.SecurityIdentifier
        Dim strtempAcctName As String = String.Empty
        Try
            objNTAccnt = objFileSecurity.GetOwner(GetType(Security.Principal.SecurityIdentifier))
            TranslateAccountSid(objNTAccnt, strServerName, strAccountName, strtempAcctName)
            ' Same rule as for folders: an empty translated name becomes UNKNOWN_ACCOUNT. An
            ' exception leaves the caller's value unchanged.
            If String.IsNullOrEmpty(strAccountName) Then
                strAccountName = UNKNOWN_ACCOUNT
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetFileOwnerName")
        Finally
            strtempAcctName = Nothing
            objNTAccnt = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Finds a domain controller host name for the domain from the local report database, filling
    ''' that database first if the domain is absent.
    ''' </summary>
    Private Function GetDCName(ByRef strDomainName As String) As String

        Dim strDCName As String = ""
        Dim adoconn As Object = Nothing
        Dim adorecset As Object = Nothing

        'Check for Data in ARKBR.ark
        'Server Type = DC indicates that the server is a DC
        If mGlob.HasData("Select * from tblServers1 where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'", CurrentPath("ARKBR.ark")) = False Then
            Dim objImportARk
            objImportARk = CreateObject("NTFSSecurityAuditorSupport.ARKInfo")
            objImportARk.ErrorLogFileName = CurrentPath("NTFSSecurityAuditorErrorLog.Log")
            objImportARk.GetComputersInDomainx(strDomainName, CurrentPath("ARKBR.ark"))
            objImportARk = Nothing
        End If

        adoconn = CreateObject("ADODB.Connection")
        adorecset = CreateObject("ADODB.Recordset")

        If mGlob.OpenConnection(adoconn, CurrentPath("ARKBR.ark")) = True Then
            adorecset.CursorLocation = adUseClient
            If mGlob.OpenRecordSet(adorecset, "Select * from tblServers1 where [Domain Name]='" & Replace(strDomainName, "'", "''") & "' and [Server Type] = 'DC'", adoconn, adOpenDynamic, adLockPessimistic, adUseServer) = True Then
                ' With no DC row, the function logs the domain and returns an empty string.
                If Not adorecset.EOF Then
                    ' Only the first DC row is used when the domain has several.
                    strDCName = adorecset("Host Name").Value
                Else
                    'Added for errorhandler as it fails if this event log is not generated.
                    'This happens sometimes when ADSI fails
                    WriteToLog(995, strDomainName & " : Could not find domain controller for this domain.", "frmARKBuiltinReport", "GetDCName")
                End If
                mGlob.CloseRecordset(adorecset)
            End If

            mGlob.CloseConnection(adoconn)
        End If

        adorecset = Nothing
        adoconn = Nothing
        ' Returns an empty string when the connection or recordset cannot be opened.
        Return strDCName

    End Function

    Private Function ConnectADWithPDCDomainInfo(ByRef strDCName As String) As Boolean
        Dim objImportARk
        Dim adoconn As Object = Nothing
        Dim adorecset As Object = Nothing

        objImportARk = CreateObject("NTFSSecurityAuditorSupport.ARKInfo")
        objImportARk.ErrorLogFileName = CurrentPath("NTFSSecurityAuditorErrorLog.Log")
        objImportARk.Conn(strDCName)
        objImportARk = Nothing
        adorecset = Nothing
        adoconn = Nothing

    End Function
    ''' <summary>
    ''' Looks up the server's domain in the local report database. The result is written to
    ''' strDomainName only on a match.
    ''' </summary>
    Private Sub GetDomainNameFromServerName(ByVal strServerName As String, ByRef strDomainName As String)

        Dim adoconn As Object = Nothing
        Dim adorecset As Object = Nothing

        Try
            If (mGlob.OpenConnection(adoconn, CurrentPath("ARKBR.ark"))) Then
                ' The host name is upper-cased before quoting, so matching relies on names being
                ' stored in upper case.
                If (mGlob.OpenRecordSet(adorecset, "Select [Domain Name] from [tblservers1] where [Host Name]=" & mGlob.Quotes(strServerName.ToUpper), adoconn, adOpenForwardOnly, adLockReadOnly, adUseServer)) Then
                    If Not adorecset.Eof Then
                        ' strDomainName is left unchanged by the caller when no row matches or the
                        ' database cannot be opened.
                        strDomainName = adorecset("Domain Name").value
                    End If
                End If
                mGlob.CloseRecordset(adorecset)
            End If
            mGlob.CloseConnection(adoconn)

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetDomainNameFromServerName")
        Finally
            adoconn = Nothing
            adorecset = Nothing
        End Try
    End Sub
    ''' <summary>
    '''     Store the required information in the ARk for displaying in the report 
    '''     There are several Key informations that are stored in the database and they are:
    '''     HostName ,ShareName,ShareFolderName,SecFolderPath,UserGroupNameor sid ,EffectivePermission, and Folder Properties
    '''     like Standard file ACL, standard file audit ACL etc. for the File report all the above stuff are stored.
    ''' </summary>
    ''' <param name="strTablename">Table formed after scanning</param>
    ''' <param name="strHostName">Name of the HostName</param>
    ''' <param name="strShareName">Name of share folder</param>
    ''' <param name="strsharedFolderName">Name of sub folder</param>
    ''' <param name="strSecFolderName">File name</param>
    ''' <param name="strUsrGrp">User/Group name or SID</param>
    ''' <param name="strEffPerm">Permissions</param>
    ''' <param name="strSecFolderPath">File path</param>
    ''' <param name="strInheritance">Access control type</param>
    ''' <param name="strAdvPerm">Filepermissions with inherited and explicit attributes</param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Private Function StoreFolderSecuritywithDataBase(ByVal strTablename As String, ByVal strHostName As String, _
       ByVal strShareName As String, ByVal strsharedFolderName As String, ByVal strSecFolderName As String, _
       ByVal strUsrGrp As String, ByVal strEffPerm As String, ByVal strSecFolderPath As String, _
       ByVal strInheritance As String, ByVal strAdvPerm As String) As Boolean
        ' Both objects are released in Finally, so an exception part-way never leaves them held by
        ' this method.
        Dim adoconn As Object = Nothing
        Dim adorecset As Object = Nothing
        Dim strSQL As String = String.Empty
        Dim strShareFolderPath As String = String.Empty

        Try
            If ADConnectionManager.BackEndDatabase = modGlobal.DatabaseType.MDB Then
                GetSharePathFromUNCPathForStoring(strSecFolderName, strShareFolderPath)
                If mGlob.OpenConnection(adoconn, CurrentPath("ARKBR.ark")) = True Then
                    ' "Where 1=2" matches no rows. It opens an empty recordset that still carries
                    ' the table's columns, so AddNew can build a row without reading existing
                    ' data.
                    strSQL = "SELECT * FROM " & strTablename & " Where 1=2"
                    If (mGlob.OpenRecordSet(adorecset, strSQL, adoconn, adOpenForwardOnly, adLockOptimistic, adUseServer)) = True Then
                        adorecset.AddNew()
                        adorecset("Host Name") = strHostName
                        adorecset("SecShareName") = strShareName
                        adorecset("SecFolderName") = strsharedFolderName
                        ' This column is filled from the path that GetSecFolderName derived from
                        ' strSecFolderName. strSecFolderPath and strInheritance are used only by
                        ' the other back end.
                        adorecset("SecFolderPath") = strShareFolderPath


                        adorecset("User/Group Name") = strUsrGrp
                        adorecset("Effective Permissions") = strEffPerm
                        adorecset("Type (Inherited & Explicit)") = strAdvPerm
                        If Err.Number <> 0 Then
                            StoreFolderSecuritywithDataBase = False
                            adorecset.CancelUpdate()
                            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFolderSecuirty-Storedata")
                        End If
                        adorecset.Update()
                        ' The function result is True only once Update has been reached. An open
                        ' failure or an exception leaves the default False.
                        StoreFolderSecuritywithDataBase = True
                    End If
                    mGlob.CloseRecordset(adorecset)
                End If

                mGlob.CloseConnection(adoconn)
            Else
                ' Back ends other than Data_Access_Provider take their own storage path, with
                ' every argument passed through unchanged.
                StoreFolderSecuritywithDataBase = StoreFolderSecuritySQL(strTablename, strHostName, strShareName, _
                    strsharedFolderName, strSecFolderName, strUsrGrp, strEffPerm, strSecFolderPath, strInheritance, strAdvPerm)
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFolderSecuirty")
        Finally
            adoconn = Nothing
            adorecset = Nothing
            strShareFolderPath = Nothing
        End Try
    End Function

    ''' <summary>
    '''     Store the required information in the ARk for displaying in the report 
    '''     There are several Key informations that are stored in the database and they are:
    '''     HostName ,ShareName,ShareFolderName and FolderProperties like Standard file ACL 
    '''     for the File report the above client information are stored.
    ''' </summary>
    ''' <param name="strTablename">Table formed after scanning</param>
    ''' <param name="strHostName">Name of the HostName</param>
    ''' <param name="strShareName">Name of share folder</param>
    ''' <param name="strsharedFolderName">Name of sub folder</param>
    ''' <param name="strSecFolderName">File name</param>
    ''' <param name="strOwner">Owner account name</param>
    ''' <param name="strSecFolderPath">File path</param>
    ''' <param name="strInheritance">Access control type</param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Private Function StoreFolderProperties(ByVal strTablename As String, ByVal strHostName As String, _
        ByVal strShareName As String, ByVal strsharedFolderName As String, ByVal strSecFolderName As String, _
        ByVal strOwner As String, ByVal strSecFolderPath As String, ByVal strInheritance As String) As Boolean
        Dim adoconn As Object = Nothing
        Dim adorecset As Object = Nothing
        Dim strSQL As String = String.Empty
        Dim strFldPath As String = String.Empty

        Try
            If ADConnectionManager.BackEndDatabase = modGlobal.DatabaseType.MDB Then
                GetSharePathFromUNCPathForStoring(strSecFolderName, strFldPath)
                If mGlob.OpenConnection(adoconn, CurrentPath("ARKBR.ark")) = True Then
                    strSQL = "SELECT * FROM " & strTablename & " Where 1=2"
                    If (mGlob.OpenRecordSet(adorecset, strSQL, adoconn, adOpenForwardOnly, adLockOptimistic, adUseServer)) = True Then
                        adorecset.AddNew()
                        adorecset("Host Name") = strHostName
                        adorecset("Share Name") = strShareName
                        adorecset("Sub-Folders") = strsharedFolderName
                        ' Folder Path comes from GetSecFolderName, not from strSecFolderPath.
                        ' strInheritance is used only by the other back end.
                        adorecset("Folder Path") = strFldPath
                        adorecset("Owner") = strOwner

                        If Err.Number <> 0 Then
                            adorecset.CancelUpdate()
                            StoreFolderProperties = False
                            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFolderProperties-RecordSetStore")

                        End If
                        adorecset.Update()
                        StoreFolderProperties = True
                    End If
                    mGlob.CloseRecordset(adorecset)
                End If

                mGlob.CloseConnection(adoconn)
            Else
                ' Back ends other than Data_Access_Provider are handled by
                ' StoreFolderPropertiesInDatabase with the same arguments.
                StoreFolderProperties = StoreBasicFolderPropertiesInSQL(strTablename, strHostName, strShareName, _
                    strsharedFolderName, strSecFolderName, strOwner, strSecFolderPath, strInheritance)
            End If

        Catch ex As Exception
            ' Any failure while storing reports False to the caller.
            StoreFolderProperties = False
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFolderProperties")
        Finally
            adoconn = Nothing
            adorecset = Nothing
            strFldPath = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Get the server name from the UNC path
    ''' </summary>
    ''' <param name="ShareFolderUNCPath">Lookup path</param>
    ''' <returns>Server name</returns>
    ''' <remarks></remarks>
    Public Function GetServerNameFromUNCPath(ByVal ShareFolderUNCPath As String) As String
        Dim strServerName As String = String.Empty
        Dim strArray() As String

        Try
            ' Only paths starting with "\\" are parsed. Any other input returns an empty string.
            If ShareFolderUNCPath.StartsWith("\\") Then
                strServerName = ShareFolderUNCPath.Remove(0, 2)
                ' Example: "\\srv\share\dir" becomes "srv\share\dir" and then "srv". A bare "\\"
                ' yields an empty name.
                strArray = Split(strServerName, "\")
                strServerName = strArray(0)
            End If

        Catch ex As Exception
            ' A Nothing path throws on StartsWith. The exception is logged and an empty string is
            ' returned.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetServerNameFromUNCPath")
        End Try

        Return strServerName
    End Function


    ''' <summary>
    ''' Get the share folder name from the UNC path
    ''' </summary>
    ''' <param name="ShareFolderUNCPath">Lookup path</param>
    ''' <returns>Server folder name</returns>
    ''' <remarks></remarks>
    Public Function GetShareFolderNameFromUNCPath(ByVal ShareFolderUNCPath As String) As String
        Dim strRet As String = String.Empty
        Dim strTempName As String = String.Empty

        Try
            If ShareFolderUNCPath.StartsWith("\\") Then
                'Get share folder name
                strTempName = ShareFolderUNCPath.Remove(0, 2)
            End If

            ' A path without a leading "\\" returns an empty string.
            strRet = strTempName
            Exit Try
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetShareFolderNameFromUNCPath")
            Exit Try
        Finally
            strTempName = Nothing
        End Try
        Return strRet
    End Function

    ''' <summary>
    ''' This routine find out various conditions with respect to which, the ACE applies to.
    ''' Based on the user's selected choice, this routine populates that value based on which 
    ''' the ace is then indicated by this routine. This routine generally handles conditions where
    ''' user's set the check mark on the "Apply changes to objects and/or containers within this container only."
    ''' </summary>
    ''' <param name="objAce">Ace for which comparison is being done.</param>
    ''' <param name="strAppliesTo">ApplyTo value that needs to be updated based on the inheritance and propagation checks.</param>
    ''' <remarks></remarks>
    Public Sub GetObjectNameToWhichACLApplies(ByVal objAce As FileSystemAccessRule, ByRef strAppliesTo As String)
        Dim bNoneChecked As Boolean = False, bOICIChecked As Boolean = False
        Dim bOIChecked As Boolean = False


        Try
            ' Cleared first so that a value passed in by the caller never carries into the result.
            strAppliesTo = String.Empty
            'Check to see what is set for the APPLIES TO COMBO as the Propagation check value is dependent on the inheritance checks value
            If (objAce.PropagationFlags And PropagationFlags.InheritOnly) <> 0 Then
                bNoneChecked = True
            End If

            If (objAce.InheritanceFlags And InheritanceFlags.ContainerInherit) <> 0 Then
                bOICIChecked = True
            End If

            If (objAce.InheritanceFlags And InheritanceFlags.ObjectInherit) <> 0 Then
                bOIChecked = True
            End If


            ' Worked results without InheritOnly. With ContainerInherit and
            ' ObjectInherit set, the text is "This folder, subfolders and files". With
            ' ContainerInherit only, it is "This folder, subfolders". With ObjectInherit only, it
            ' is "This folder, and files". With neither, it is "This folder only". An inherit-only
            ' entry (PropagationFlags.InheritOnly) leaves out "This folder" and ends in "only".
            If bNoneChecked = False Then

                If bOICIChecked = True Or bOIChecked = True Then
                    strAppliesTo = "This folder,"
                Else
                    strAppliesTo = "This folder only"
                End If

            End If

            If bOICIChecked = True Then

                If bNoneChecked = False Then
                    If bOICIChecked = True Then
                        strAppliesTo = strAppliesTo + Space(1) & "subfolders"
                    Else
                        strAppliesTo = strAppliesTo + Space(1) & "and subfolder"
                    End If
                Else
                    If bOIChecked = False Then
                        strAppliesTo = strAppliesTo + Space(1) & "subfolders only"
                    Else
                        strAppliesTo = strAppliesTo + Space(1) & "subfolders"
                    End If
                End If
            End If

            If bOIChecked = True Then

                If bNoneChecked = False Then
                    If bOICIChecked = True Then
                        strAppliesTo = strAppliesTo + Space(1) & "and files"
                    Else
                        strAppliesTo = strAppliesTo + Space(1) & "and files"
                    End If
                Else

                    If bOICIChecked = True Then
                        strAppliesTo = strAppliesTo + Space(1) & "and files only"
                    Else
                        strAppliesTo = strAppliesTo + Space(1) & "files only"
                    End If

                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetObjectNameToWhichACLApplies")
        End Try

    End Sub

End Class
