' Stores and reads back credential profiles as Generic entries in the Windows credential store.
' AddProfile encrypts the password with Cryptographer.RijndaelEncrypt and saves it under the user
' name with a fixed description. IsProfileExists and GetProfiles treat only Generic entries that
' carry that description as profiles. GetNetworkCredential loads such an entry, decrypts the
' password with the same parameters and builds a NetworkCredential, falling back to the default
' credentials; GetPasswordForProfile reads the password from that result. Except in
' GetPasswordForProfile, which logs, errors are swallowed and turned into a False, empty or
' default result.
Imports Pelvera.Office.Application.WindowsManagement
Imports Pelvera.Office.Application.Text
Imports System.Net

''' <summary>
''' Keeps credential profiles as Generic Windows stored credentials with an encrypted password; only
''' entries whose description equals PELVERA_PROFILE_DESCRIPTION count as profiles.
''' </summary>
Public Class ProfileManagment
    Public Const MODULE_NAME As String = "NTFSAUDITOR-Main-ProfileManagment" 'Do not Localize
    ''' <summary>
    ''' These four string and integer parameters are passed in the same order to both encrypt and
    ''' decrypt; changing any of them makes passwords saved earlier impossible to decrypt.
    ''' </summary>
    Private Const Global_Salt As String = "<PROFILE_PASSPHRASE>"
    Private Const KEY_PROFILE As String = "<PROFILE_SALT>"
    Private Const KEY_PROFILES_ITRATION_COUNT As Integer = 1000
    Private Const KEY_PROFILES_PASSPHRASE As String = "<PROFILE_INIT_VECTOR>"
    Private Const KEY_PROFILE_SIZE As Integer = 256
    ''' <summary>
    ''' Marker description that separates this program's profiles from other Generic credentials;
    ''' every comparison against it ignores case.
    ''' </summary>
    Private Const PELVERA_PROFILE_DESCRIPTION As String = "Pelvera Stored Profile"

    ''' <summary>
    ''' This will return the networkCredential object
    ''' </summary>
    ''' <param name="profileName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetNetworkCredential(ByRef profileName As String) As ICredentials
        Dim credential As ICredentials = Nothing
        Dim PASSWORD As String
        Dim netWorkCred As NetworkCredential
        Dim _storedCredential As StoredCredential = Nothing

        ' Default result, returned when the profile is absent or when any step below throws.
        credential = CredentialCache.DefaultCredentials

        If IsProfileExists(profileName) Then
            Try
                _storedCredential = New StoredCredential(profileName, StoredCredentialType.Generic)
                _storedCredential.Load()
                Dim strPassword As String
                ' The stored password is the encrypted text. It is copied to an unmanaged BSTR to
                ' get a String, and the BSTR is freed in the Finally even if decryption fails.
                Dim psPassword As IntPtr = System.Runtime.InteropServices.Marshal.SecureStringToBSTR(_storedCredential.Password)
                Try
                    strPassword = System.Runtime.InteropServices.Marshal.PtrToStringBSTR(psPassword)
                    PASSWORD = Cryptographer.RijndaelDecrypt( _
                    strPassword, Global_Salt, _
                    KEY_PROFILE, KEY_PROFILES_ITRATION_COUNT, _
                    KEY_PROFILES_PASSPHRASE, KEY_PROFILE_SIZE)

                Finally
                    System.Runtime.InteropServices.Marshal.FreeBSTR(psPassword)
                End Try
                netWorkCred = New NetworkCredential(_storedCredential.UserName, PASSWORD)
                ' The outer Finally still runs after this Return and disposes the stored
                ' credential.
                Return netWorkCred
            Catch ex As Exception
            Finally
                If _storedCredential IsNot Nothing Then
                    _storedCredential.Dispose()
                    _storedCredential = Nothing
                End If
            End Try
        End If
        Return credential
    End Function
    Public Shared Function IsProfileExists(ByRef profileName As String) As Boolean
        Dim bRetValue As Boolean = False
        ' Checking existence first avoids calling Load on a missing entry; a Generic entry with
        ' the same name but another description gives False.
        If (Pelvera.Office.Application.WindowsManagement.StoredCredential.Exists(profileName, Pelvera.Office.Application.WindowsManagement.StoredCredentialType.Generic)) Then
            Dim objStoredCredential As StoredCredential = Nothing
            Try
                objStoredCredential = New StoredCredential(profileName, Pelvera.Office.Application.WindowsManagement.StoredCredentialType.Generic)
                objStoredCredential.Load()
                bRetValue = String.Equals(objStoredCredential.Description, PELVERA_PROFILE_DESCRIPTION, StringComparison.InvariantCultureIgnoreCase)
            Catch ex As Exception

            Finally
                If Not (objStoredCredential Is Nothing) Then
                    objStoredCredential.Dispose()
                    objStoredCredential = Nothing
                End If
            End Try
        End If
        Return bRetValue
    End Function

    ''' <summary>
    ''' This will store the user profile in the stored credentials
    ''' </summary>
    ''' <param name="userName"></param>
    ''' <param name="password"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function AddProfile(ByRef userName As String, ByRef password As String) As Boolean
        Dim pass As System.Security.SecureString = Nothing
        Dim credentials As StoredCredential = Nothing
        Dim bRetValue As Boolean = False
        Try

            ' Any Generic entry with this target is deleted whatever its description, so adding a
            ' profile again replaces the old one.
            If Pelvera.Office.Application.WindowsManagement.StoredCredential.Exists(userName, Pelvera.Office.Application.WindowsManagement.StoredCredentialType.Generic) Then
                Pelvera.Office.Application.WindowsManagement.StoredCredential.Delete(userName, Pelvera.Office.Application.WindowsManagement.StoredCredentialType.Generic)
            End If

            ' Checked again so that nothing is saved and False is returned if the delete did not
            ' remove the entry.
            If Not Pelvera.Office.Application.WindowsManagement.StoredCredential.Exists(userName, Pelvera.Office.Application.WindowsManagement.StoredCredentialType.Generic) Then
                pass = New System.Security.SecureString()
                ' password is ByRef, so the caller's variable now holds the encrypted text, not
                ' the plain password.
                password = Cryptographer.RijndaelEncrypt(password, Global_Salt, KEY_PROFILE, KEY_PROFILES_ITRATION_COUNT, KEY_PROFILES_PASSPHRASE, KEY_PROFILE_SIZE)
                For Each eachChar As Char In password
                    pass.AppendChar(eachChar)
                Next
                ' The user name serves as both target name and user name, and the description
                ' marks the entry as a profile. GetProfiles therefore returns it, and
                ' GetNetworkCredential can load it by that name; for userName "admin" the target
                ' is "admin".
                credentials = New StoredCredential(userName, Pelvera.Office.Application.WindowsManagement.StoredCredentialType.Generic, userName, pass, Pelvera.Office.Application.WindowsManagement.StoredCredentialPersistence.Enterprise, PELVERA_PROFILE_DESCRIPTION)
                credentials.Save()
                bRetValue = True
            End If
        Catch ex As Exception
            bRetValue = False
        Finally
            If (credentials IsNot Nothing) Then
                credentials.Dispose()
                credentials = Nothing
            End If
            If (Not pass Is Nothing) Then
                pass.Dispose()
                pass = Nothing
            End If
        End Try
        Return bRetValue
    End Function
    ''' <summary>
    ''' This will return the actual profileName
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetProfiles() As Generic.List(Of String)
        Dim objlstCredentials As New Generic.List(Of String)
        Try

            ' The "*" filter enumerates stored credentials; only Generic ones with the profile
            ' description are kept, and their target names are returned.
            Using lstStoredCredential As New StoredCredentialCache("*")
                For Each storedCredential As StoredCredential In lstStoredCredential
                    If (storedCredential.Type = Pelvera.Office.Application.WindowsManagement.StoredCredentialType.Generic And String.Equals(storedCredential.Description, PELVERA_PROFILE_DESCRIPTION, StringComparison.InvariantCultureIgnoreCase)) Then
                        objlstCredentials.Add(storedCredential.TargetName)
                    End If
                Next
            End Using
        Catch ex As Exception

        End Try
        ' An exception during enumeration is swallowed, so the list may hold only the names read
        ' before it; TrimExcess then drops the spare capacity.
        objlstCredentials.TrimExcess()
        Return objlstCredentials
    End Function

    ''' <summary>
    ''' This Will return the profile password
    ''' </summary>
    ''' <param name="strUserName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetPasswordForProfile(ByVal strUserName As String) As String
        Dim pass As String = String.Empty
        Try
            ' When no profile exists, the result is the default credentials, not a stored one. If
            ' the cast or the Password read throws, the error is logged and an empty string is
            ' returned.
            Dim anetWorkCred As NetworkCredential = CType(GetNetworkCredential(strUserName), NetworkCredential)
            pass = anetWorkCred.Password
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, NameOf(GetPasswordForProfile))
        End Try
        Return pass
    End Function
End Class
