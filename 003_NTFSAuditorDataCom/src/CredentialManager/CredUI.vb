' Wraps the Windows CredUI functions for prompting for, parsing and confirming credentials, and
' uses the network-provider API to open an authenticated connection to a remote server.
' PromptForCredentials and ParseUserName hand fixed 100-character StringBuilder buffers to native
' code and copy the filled text back into ByRef strings. ShowConnectionDialog first calls
' IsRegistryAccessAllowed. Only when opening the remote HKLM hive fails does it ask Windows to
' connect to \\server with an interactive credential prompt. A nonzero result becomes a
' Win32Exception through OnWin32Error, and on any exception the connection is cancelled and False
' is returned.
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports Microsoft.Win32
Namespace CredentialManager
    ''' <summary>
    ''' Class to use CredUI
    ''' </summary>
    Public Class CredUI


        ''' <summary>
        ''' Each of these serves as both the StringBuilder capacity and the maximum character count
        ''' given to the native call, so one constant keeps the two values equal.
        ''' </summary>
        Private Const CREDUI_MAX_PASSWORD_LENGTH As Integer = 100
        Private Const CREDUI_MAX_USERNAME_LENGTH As Integer = 100
        Private Const CREDUI_MAX_DOMAIN_TARGET_LENGTH As Integer = 100


        ''' <summary>
        ''' Combined as CONNECT_INTERACTIVE Or CONNECT_PROMPT (&amp;H8 Or &amp;H10 = &amp;H18),
        ''' these let the system show its own credential dialog when WNetAddConnection3 needs a
        ''' password.
        ''' </summary>
        Private Const RESOURCETYPE_DISK As Integer = &H1
        Private Const CONNECT_INTERACTIVE As Integer = &H8
        Private Const CONNECT_PROMPT As Integer = &H10
        Private Const NO_CONNECT_FLAGS As Integer = &H0


        Private Declare Unicode Function CredUIPromptForCredentials Lib "credui" Alias "CredUIPromptForCredentialsW" (ByRef pUiInfo As CREDUI_INFO, ByVal pszTargetName As String,
        ByVal pReserved As IntPtr, ByVal dwAuthError As Integer, ByVal pszUserName As StringBuilder,
        ByVal ulUserNameMaxChar As Integer, ByVal pszPassword As StringBuilder, ByVal ulPasswordMaxChar As Integer,
        ByRef pfSave As Integer, ByVal dwFlags As CREDUI_FLAGS) As CredUIReturnCodes

        Private Declare Unicode Function CredUIParseUserName Lib "credui" Alias "CredUIParseUserNameW" (ByVal pszUserName As String, ByVal pszUser As StringBuilder,
        ByVal ulUserMaxChars As Integer, ByVal pszDomain As StringBuilder, ByVal ulDomainMaxChars As Integer) As CredUIReturnCodes

        Private Declare Unicode Function CredUIConfirmCredentials Lib "credui" Alias "CredUIConfirmCredentialsW" (ByVal pszTargetName As String, ByVal bConfirm As Boolean) As CredUIReturnCodes


        Public Declare Auto Function DeleteObject Lib "Gdi32" (ByVal hObject As IntPtr) As Boolean


        Private Declare Auto Function WNetAddConnection3 Lib "mpr.dll" (ByVal Handle As IntPtr, <MarshalAs(UnmanagedType.Struct)> ByRef unc As NETRESOURCE, ByVal Password As String, ByVal UserName As String, ByVal Flags As Integer) As Int32

        Private Declare Auto Function WNetCancelConnection2 Lib "mpr.dll" (ByVal lpszName As String, ByVal dwFlags As Integer, ByVal fForce As Boolean) As Int32

        ''' <summary>
        ''' Field order and the LPTStr strings must match the native NETRESOURCE layout. The Auto
        ''' declares pick the same Unicode or ANSI form as LPTStr, so the strings marshal
        ''' consistently.
        ''' </summary>
        Private Structure NETRESOURCE
            Public dwScope As Int32
            Public dwType As Int32
            Public dwDisplayType As Int32
            Public dwUsage As Int32
            <MarshalAs(UnmanagedType.LPTStr)> Public lpLocalName As String
            <MarshalAs(UnmanagedType.LPTStr)> Public lpRemoteName As String
            <MarshalAs(UnmanagedType.LPTStr)> Public lpComment As String
            <MarshalAs(UnmanagedType.LPTStr)> Public lpProvider As String
        End Structure


        ''' <summary>
        ''' Shows the windows credential dialog
        ''' </summary>
        ''' <param name="userName">User name</param>
        ''' <param name="password">Password</param>
        ''' <returns>Result of operation</returns>
        Public Shared Function PromptForCredentials(ByRef creditUI As CREDUI_INFO, ByVal targetName As String,
ByVal netError As Integer, ByRef userName As String,
ByRef password As String, ByRef save As Boolean, ByVal flags As CREDUI_FLAGS) As CredUIReturnCodes
            Dim lUserName As New StringBuilder(CREDUI_MAX_USERNAME_LENGTH)
            Dim lPassword As New StringBuilder(CREDUI_MAX_PASSWORD_LENGTH)
            Dim lSave As Integer
            ' Convert.ToInt32(True) gives 1 and False gives 0, which the native BOOL pointer
            ' expects. Afterwards any nonzero value converts back to True.
            lSave = Convert.ToInt32(save)
            ' The native API checks cbSize, so it is set from the marshalled size just before the
            ' call.
            creditUI.cbSize = Marshal.SizeOf(creditUI)


            Dim lReturn As CredUIReturnCodes = CredUIPromptForCredentials(creditUI, targetName,
            IntPtr.Zero, netError, lUserName, CREDUI_MAX_USERNAME_LENGTH, lPassword,
            CREDUI_MAX_PASSWORD_LENGTH, lSave, flags)
            save = Convert.ToBoolean(lSave)
            userName = lUserName.ToString()
            password = lPassword.ToString()

            Return lReturn
        End Function

        ''' <summary>
        ''' Parses the username
        ''' </summary>
        ''' <param name="userName">User name</param>
        ''' <param name="userPart">User part</param>
        ''' <param name="domainPart">Domain part</param>
        ''' <returns>Result of operation</returns>
        Public Shared Function ParseUserName(ByVal userName As String, ByRef userPart As String,
        ByRef domainPart As String) As CredUIReturnCodes

            Dim lUser As New StringBuilder(CREDUI_MAX_USERNAME_LENGTH)
            Dim lDomain As New StringBuilder(CREDUI_MAX_DOMAIN_TARGET_LENGTH)


            Dim lReturn As CredUIReturnCodes = CredUIParseUserName(userName, lUser, CREDUI_MAX_USERNAME_LENGTH,
            lDomain, CREDUI_MAX_DOMAIN_TARGET_LENGTH)

            userPart = lUser.ToString()
            domainPart = lDomain.ToString()

            Return lReturn
        End Function


        ''' <summary>
        ''' Confirms the credentials
        ''' </summary>
        ''' <param name="target">Target</param>
        ''' <param name="confirm">Confirm</param>
        ''' <returns>Result of operation</returns>
        Public Shared Function ConfirmCredentials(ByVal target As String, ByVal confirm As Boolean) _
                           As CredUIReturnCodes
            ' The target and flag are passed straight through, and the native return code is
            ' returned unchanged.
            Return CredUIConfirmCredentials(target, confirm)
        End Function


        Public Function ShowConnectionDialog(ByVal handle As Integer, ByVal Servername As String) As Boolean
            Dim nr As New NETRESOURCE
            Dim Result As Boolean = False
            Dim ServerPath As String = String.Empty
            Try
                ' Servername is expected without leading backslashes; "fs01" becomes "\\fs01".
                ServerPath = "\\" & Servername
                nr.dwType = RESOURCETYPE_DISK
                nr.lpRemoteName = ServerPath
                Dim RegistryKey As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall"
                ' Being able to open the remote registry is taken as proof that the current logon
                ' already has access, so no connection or prompt is made and True is returned.
                If (IsRegistryAccessAllowed(Servername, RegistryKey) = False) Then

                    ' The password and user name are passed as Nothing, so Windows supplies them
                    ' through the prompt that the flags allow.
                    Dim intResult As Integer = WNetAddConnection3(CType(handle, IntPtr), nr, Nothing, Nothing, CONNECT_INTERACTIVE Or CONNECT_PROMPT)
                    ' A nonzero code throws here and skips Result = True, sending control to the
                    ' Catch block.
                    OnWin32Error(intResult)
                    Result = True
                Else
                    Result = True
                End If


            Catch ex As Exception
                ' Force-cancels any partial connection to \\server; its return code is ignored,
                ' and the method reports False.
                Dim intResult As Integer = WNetCancelConnection2(ServerPath, 0, True)
                Result = False
            End Try

            Return Result
        End Function
        Private Sub OnWin32Error(ByVal resultCode As Integer)
            If resultCode <> 0 Then
                Throw New Win32Exception(resultCode)
            End If
        End Sub

        Public Function IsRegistryAccessAllowed(ByVal strHostName As String, ByVal Registrypath As String) As Boolean
            Dim bAuth As Boolean = False

            Try
                ' Connect to the target computer's HKEY_LOCAL_MACHINE registry hive.

                ' Open the Desired key in the Registry
                Using rootHive As RegistryKey = RegistryKey.OpenRemoteBaseKey(RegistryHive.LocalMachine, _
                                    strHostName)
                    ' Only whether the opens succeed is tested; the subkey's values are never
                    ' read. OpenSubKey returns Nothing instead of throwing for a missing key, so
                    ' bAuth becomes True once the remote hive opens.
                    Using InstalledRegistryKey As RegistryKey = rootHive.OpenSubKey(Registrypath, False)
                        bAuth = True
                    End Using
                End Using
                Return bAuth

            Catch ex As Exception


                ' No Return follows the Catch block, so any exception makes the function return
                ' the Boolean default, False.
                Dim lngErrNum As Long = Err.Number
                Dim strErrDesc As String = Err.Description
                If Err.Number = 5 Then
                    strErrDesc = "Access is Denied for" & Space(1) & strHostName
                Else
                    strErrDesc += strHostName
                End If

                bAuth = False
            End Try

        End Function
    End Class

End Namespace
