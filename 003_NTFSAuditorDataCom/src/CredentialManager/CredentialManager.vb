' Declares the managed shapes used to call the Windows credential-prompt API. One structure
' describes the prompt's parent window, message, caption and banner. A flag set is combined with
' Or to steer how the prompt behaves, and an enum lists the error codes the prompt can return.
' Nothing declared here calls the API.
Imports System.Runtime.InteropServices

Namespace CredentialManager

    ''' <summary>
    ''' Callers set cbSize to the structure's marshalled size, for example
    ''' Marshal.SizeOf(GetType(CREDUI_INFO)), before passing the structure to the prompt.
    ''' </summary>
    Public Structure CREDUI_INFO
        Public cbSize As Integer
        Public hwndParent As IntPtr
        <MarshalAs(UnmanagedType.LPWStr)> Public pszMessageText As String
        <MarshalAs(UnmanagedType.LPWStr)> Public pszCaptionText As String
        Public hbmBanner As IntPtr
    End Structure

    <Flags()> Public Enum CREDUI_FLAGS
        INCORRECT_PASSWORD = &H1
        DO_NOT_PERSIST = &H2
        REQUEST_ADMINISTRATOR = &H4
        EXCLUDE_CERTIFICATES = &H8
        REQUIRE_CERTIFICATE = &H10
        SHOW_SAVE_CHECK_BOX = &H40
        ALWAYS_SHOW_UI = &H80
        REQUIRE_SMARTCARD = &H100
        PASSWORD_ONLY_OK = &H200
        VALIDATE_USERNAME = &H400
        COMPLETE_USERNAME = &H800
        PERSIST = &H1000
        SERVER_CREDENTIAL = &H4000
        EXPECT_CONFIRMATION = &H20000
        GENERIC_CREDENTIALS = &H40000
        USERNAME_TARGET_CREDENTIALS = &H80000
        KEEP_USERNAME = &H100000
    End Enum

    Public Enum CredUIReturnCodes
        NO_ERROR = 0
        ERROR_CANCELLED = &H4C7
        ERROR_NO_SUCH_LOGON_SESSION = &H520
        ERROR_NOT_FOUND = &H490
        ERROR_INVALID_ACCOUNT_NAME = &H523
        ERROR_INSUFFICIENT_BUFFER = &H7A
        ERROR_INVALID_PARAMETER = &H57
        ERROR_INVALID_FLAGS = &H3EC
    End Enum

End Namespace
