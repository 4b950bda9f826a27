' Collects the connection flags, return codes, enumerations and resource structure used for
' network connections, plus two shared wrappers. The wrappers pass their arguments unchanged to
' the Mpr functions of the same names and return the Integer result. Callers fill a NETRESOURCE,
' pick flags from the CONNECT_ constants, and compare the returned code with NO_ERROR and the
' ERROR_ constants.
Option Strict Off
Imports std = NTFSAuditorCommon.mGlob
Public Class Connectivity
    ''' <summary>
    ''' Flag bits are combined with Or into dwFlags; for example, CONNECT_UPDATE_PROFILE Or
    ''' CONNECT_INTERACTIVE gives &amp;H9.
    ''' </summary>
    Public Const CONNECT_UPDATE_PROFILE = &H1
    Public Const CONNECT_INTERACTIVE = &H8

    ''' <summary>
    ''' These are return codes that callers check against the wrappers' result, where NO_ERROR (0)
    ''' alone means success.
    ''' </summary>
    Public Const ERROR_ACCESS_DENIED = 5
    Public Const ERROR_ALREADY_ASSIGNED = 85
    Public Const ERROR_BAD_DEV_TYPE = 66
    Public Const ERROR_BAD_DEVICE = 1200
    Public Const ERROR_BAD_NET_NAME = 67
    Public Const ERROR_BAD_PROFILE = 1206
    Public Const ERROR_BAD_PROVIDER = 1204
    Public Const ERROR_BUSY = 170
    Public Const ERROR_CANCELLED = 1223
    Public Const ERROR_CANNOT_OPEN_PROFILE = 1205
    Public Const ERROR_DEVICE_ALREADY_REMEMBERED = 1202
    Public Const ERROR_EXTENDED_ERROR = 1208
    Public Const ERROR_INVALID_PASSWORD = 86
    Public Const ERROR_NO_NET_OR_BAD_PATH = 1203
    Public Const ERROR_ALREADY_CONNECTED = 1219

    Public Const NO_ERROR = 0
    Private lngRetValue As Long

    ''' <summary>
    ''' These enumerations supply values for the Integer fields of NETRESOURCE; with Option Strict
    ''' Off a member can be assigned to those fields without a cast.
    ''' </summary>
    Public Enum NETRESOURCEUsage As Integer
        RESOURCEUSAGE_CONNECTABLE = &H1
        RESOURCEUSAGE_CONTAINER = &H2
    End Enum

    Public Enum NETRESOURCEScope As Integer
        RESOURCE_CONNECTED = &H1
        RESOURCE_GLOBALNET = &H2
        RESOURCE_REMEMBERED = &H3
    End Enum

    Public Enum NETRESOURCEType As Integer
        RESOURCETYPE_ANY = &H0
        RESOURCETYPE_DISK = &H1
        RESOURCETYPE_PRINT = &H2
    End Enum

    Public Enum NETRESOURCEDisplayType As Integer
        RESOURCEDISPLAYTYPE_GENERIC = &H0
        RESOURCEDISPLAYTYPE_DOMAIN = &H1
        RESOURCEDISPLAYTYPE_SERVER = &H2
        RESOURCEDISPLAYTYPE_SHARE = &H3
    End Enum

    ''' <summary>
    ''' Fields follow the order of the Win32 NETRESOURCE layout, so keep them in this order.
    ''' </summary>
    Structure NETRESOURCE
        Public dwScope As Integer
        Public dwType As Integer
        Public dwDisplayType As Integer
        Public dwUsage As Integer
        Public lpLocalName As String
        Public lpRemoteName As String
        Public lpComment As String
        Public lpProvider As String
    End Structure

    ''' <summary>mpr.dll's connection calls: the stand-ins of the same names (stubs/Network) answer them.</summary>
    Public Shared Function WNetAddConnection2(ByRef lpNetResource As NETRESOURCE, ByVal lpPassword As String, ByVal lpUserName As String, ByVal dwFlags As Integer) As Integer
        ' The structure is passed ByRef, so any change the callee makes to it reaches the caller's
        ' variable.
        Return Mpr.WNetAddConnection2(lpNetResource, lpPassword, lpUserName, dwFlags)
    End Function

    ''' <summary>
    ''' This differs from WNetAddConnection2 only by the leading hwndOwner handle, which is
    ''' forwarded as given.
    ''' </summary>
    Public Shared Function WNetAddConnection3(ByVal hwndOwner As Integer, ByRef lpNetResource As NETRESOURCE, ByVal lpPassword As String, ByVal lpUserName As String, ByVal dwFlags As Integer) As Integer
        Return Mpr.WNetAddConnection3(hwndOwner, lpNetResource, lpPassword, lpUserName, dwFlags)
    End Function

End Class
