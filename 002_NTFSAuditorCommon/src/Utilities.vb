' Reads a computer's workstation information through Win32 networking calls, opening an
' authenticated IPC$ connection first when access is denied. GetNetBiosName drives the flow: it
' queries NetWkstaGetInfo at level 100, on access denied calls ConnectToServer with the caller's
' credentials and retries once, then copies the names out of the returned buffer and frees it.
' Errors are logged through WriteToLog.
Option Explicit On


Imports System.Runtime.InteropServices


Public Class Utilities
  ' --- NetWkstaGetInfo
  Private Const NERR_ACCESS_DENIED As Long = 5&
  Private Const NO_ERROR As Integer = 0 ' -- winerror.h 1000-1300


#Region " -- WNetAddConnection3 Rescources "
  Public Enum ResourceType As Integer
    RESOURCETYPE_ANY = 0
    RESOURCETYPE_DISK = 1
    RESOURCETYPE_PRINT = 2
    RESOURCETYPE_RESERVED = 3
  End Enum

  Public Enum ResourceUsage As Integer
    RESOURCEUSAGE_CONNECTABLE = 1
    RESOURCEUSAGE_CONTAINER = 2
    RESOURCEUSAGE_NOLOCALDEVICE = 4
    RESOURCEUSAGE_SIBLING = 8
    RESOURCEUSAGE_ATTACHED = 16
    ''' <summary>
    ''' Sum of CONNECTABLE, CONTAINER and ATTACHED: 1 + 2 + 16 = 19.
    ''' </summary>
    RESOURCEUSAGE_ALL = 19
  End Enum

  Public Enum ResourceScope As Integer
    RESOURCE_CONNECTED = 1
    RESOURCE_GLOBALNET = 2
    RESOURCE_REMEMBERED = 3
    RESOURCE_RECENT = 4
    RESOURCE_CONTEXT = 5
  End Enum

  Public Enum ResourceDisplayType As Integer
    RESOURCEDISPLAYTYPE_GENERIC = 0
    RESOURCEDISPLAYTYPE_DOMAIN = 1
    RESOURCEDISPLAYTYPE_SERVER = 2
    RESOURCEDISPLAYTYPE_SHARE = 3
    RESOURCEDISPLAYTYPE_FILE = 4
    RESOURCEDISPLAYTYPE_GROUP = 5
    RESOURCEDISPLAYTYPE_NETWORK = 6
    RESOURCEDISPLAYTYPE_ROOT = 7
    RESOURCEDISPLAYTYPE_SHAREADMIN = 8
    RESOURCEDISPLAYTYPE_DIRECTORY = 9
    RESOURCEDISPLAYTYPE_TREE = 10
    RESOURCEDISPLAYTYPE_NDSCONTAINER = 11
  End Enum

  ''' <summary>
  ''' Sequential layout matches the Win32 NETRESOURCE field order; strings are marshalled as LPTStr
  ''' pointers, and Nothing becomes a null pointer.
  ''' </summary>
  <StructLayout(LayoutKind.Sequential)> Public Structure NETRESOURCE
    Public dwScope As ResourceScope
    Public dwType As ResourceType
    Public dwDisplayType As ResourceDisplayType
    Public dwUsage As ResourceUsage
    <MarshalAs(UnmanagedType.LPTStr)> Public lpLocalName As String
    <MarshalAs(UnmanagedType.LPTStr)> Public lpRemoteName As String
    <MarshalAs(UnmanagedType.LPTStr)> Public lpComment As String
    <MarshalAs(UnmanagedType.LPTStr)> Public pProvider As String
  End Structure
#End Region
#Region " -- NetWkstaGetInfo Rescources "
  'NOTE: Use when calling method that returns a domain/workgroup
  <StructLayout(LayoutKind.Sequential)> Private Structure WKSTA_INFO_100
    ''' <summary>
    ''' Field order and types must match the Win32 WKSTA_INFO_100 returned at level 100, because
    ''' PtrToStructure copies the buffer field by field; wki100_langroup holds the domain or
    ''' workgroup name.
    ''' </summary>
    Public wki100_platform_id As Integer
    <MarshalAs(UnmanagedType.LPWStr)> Public wki100_computername As String
    <MarshalAs(UnmanagedType.LPWStr)> Public wki100_langroup As String
    Public wki100_ver_major As Integer
    Public wki100_ver_minor As Integer
  End Structure
#End Region

  ''' <summary>
  ''' Source name passed to WriteToLog with each logged error.
  ''' </summary>
  Private DllVar As String = "NTFSAuditorCommon.Utilities"

  ''' <summary>
  ''' Returns True with DomainName set to the domain or workgroup and DCName set to the computer
  ''' name; on a non-zero Win32 code it returns False with ErrorMessage set from that code. UserName
  ''' and Password are used only if the first query is denied.
  ''' </summary>
  Public Function GetNetBiosName(ByVal ServerName As String, ByRef UserName As String, ByRef Password As String, ByRef DomainName As String, ByRef DCName As String, ByRef ErrorMessage As String) As Boolean
    Dim success As Boolean = False
    Try
      ' -- Passing a null in the first parameter will
      '    cause the call to fail. Passing a WMI-style
      '    object path will also cause the call to fail.
      '    We want to grab the local workstation's domain
      '    and computer name.
      Dim wksta As WKSTA_INFO_100
      Dim ptrBuf As New IntPtr
      Dim dReturnValue As Integer
      Dim ConnectError As Integer
      dReturnValue = NetWkstaGetInfo(ServerName, 100, ptrBuf)
      ' -- Try connecting to the remote computer once...
      If dReturnValue = NERR_ACCESS_DENIED Then
        ' Opens an IPC$ session under the supplied credentials so the retry runs with them; only
        ' the retry's return code decides the outcome.
        ConnectToServer(ServerName, UserName, Password, ConnectError)
        ' -- Attempt to connect a second time...
        dReturnValue = NetWkstaGetInfo(ServerName, 100, ptrBuf)
      End If

      If dReturnValue <> NO_ERROR Then
        Dim e As New System.ComponentModel.Win32Exception(dReturnValue)
        ErrorMessage = e.Message
        WriteToLog(dReturnValue, "Error occurred while binding to the computer: " & ServerName & "-" & e.Message, DllVar, "GetNetBiosName")
        ' -- GC hack
        e = Nothing
        success = False
      ElseIf dReturnValue = NO_ERROR Then
        Dim o As Object
        ' Copies the structure and its string pointers into managed strings before the buffer is
        ' freed below.
        o = Marshal.PtrToStructure(ptrBuf, GetType(WKSTA_INFO_100))
        wksta = DirectCast(o, WKSTA_INFO_100)
        DomainName = wksta.wki100_langroup
        DCName = wksta.wki100_computername
        success = True
      End If
      ' -- Clean house...
      wksta = Nothing
      ' The buffer comes from NetWkstaGetInfo and is released with NetApiBufferFree; this is
      ' skipped while ptrBuf is still IntPtr.Zero.
      If ptrBuf <> Nothing Then
        NetApiBufferFree(ptrBuf)
        ptrBuf = Nothing
      End If
    Catch ex As Exception
      ' Unexpected exceptions are logged with the VB Err number and description and reported as
      ' False, leaving ErrorMessage unchanged.
      WriteToLog(Err.Number, Err.Description, DllVar, "GetNetBiosName")
      Return False
    End Try
    Return success

  End Function
  ''' <summary>
  ''' Connects to the server's IPC$ share under UserName and Password and passes the
  ''' WNetAddConnection3 result, or -1 on an exception, back through ErrorInteger.
  ''' </summary>
  Private Sub ConnectToServer(ByVal Server As String, ByVal UserName As String, ByVal Password As String, ByRef ErrorInteger As Integer)
    Dim rc As Integer
    Try
      Dim rn As New NETRESOURCE
      Dim RemoteName As String = ""

      ' For a server named FS01 this gives \\FS01\IPC$; any existing connection to it is cancelled
      ' first without forcing, and that result is overwritten by the add call.
      RemoteName = "\\" & Server & "\IPC$"

      ' Cancel the connection in case
      ' it already exists.
      rc = WNetCancelConnection2(RemoteName, 0, False)

      ' Set up the NETRESOURCE data structure.
      ' Only the remote name needs to be supplied
      ' for a connect to a disk resource.
      rn.dwScope = ResourceScope.RESOURCE_GLOBALNET
      rn.dwType = ResourceType.RESOURCETYPE_ANY
      rn.dwDisplayType = ResourceDisplayType.RESOURCEDISPLAYTYPE_SERVER
      rn.dwUsage = ResourceUsage.RESOURCEUSAGE_CONNECTABLE
      rn.lpLocalName = Nothing
      rn.lpRemoteName = RemoteName
      rn.pProvider = Nothing
      ' A zero window handle and zero flags make a connection that is not remembered and never
      ' prompts; the password comes before the user name in this API's argument order.
      rc = WNetAddConnection3(0, rn, Password, UserName, 0)

    Catch ex As Exception
      rc = -1

    End Try
    ErrorInteger = rc

  End Sub
  ''' <summary>
  ''' Only cancels an existing, unforced connection to the server's IPC$ share and passes that
  ''' result, or -1 on an exception, back through ErrorInteger.
  ''' </summary>
  Private Sub ConnectToSharePath(ByVal Server As String, ByRef ErrorInteger As Integer)
    Dim rc As Integer

    Try
      Dim RemoteName As String = ""

      RemoteName = "\\" & Server & "\IPC$"

      ' Cancel the connection in case
      ' it already exists.
      rc = WNetCancelConnection2(RemoteName, 0, False)

    Catch ex As Exception
      rc = -1

    End Try
    ErrorInteger = rc

  End Sub
End Class
