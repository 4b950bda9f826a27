' Holds a scan profile's name, type and dirty flag as plain settable properties. The ProgId
' attribute names the class for COM registration, and Option Strict Off allows late binding in
' this file.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

Namespace NTFSAuditorDomainScanner
<ProgId("ProfileInfo_NET.ProfileInfo")> Public Class ProfileInfo

    Private mvarProfileName As String
    Private mvarProfileType As ScanProfile.ScanProfileTypeEnum
    Private mvarProfileRecID As Integer
    Private mvarIsDirty As Boolean

    Public Property ProfileName() As String
        Get
            ProfileName = mvarProfileName
        End Get
        Set(ByVal Value As String)
            mvarProfileName = Value
        End Set
    End Property

    Public Property ProfileType() As ScanProfile.ScanProfileTypeEnum
        Get
            ProfileType = mvarProfileType
        End Get
        Set(ByVal Value As ScanProfile.ScanProfileTypeEnum)
            mvarProfileType = Value
        End Set
    End Property

    ''' <summary>
    ''' Nothing here sets this flag automatically; changing ProfileName or ProfileType leaves it as
    ''' it was.
    ''' </summary>
    Public Property IsDirty() As Boolean
        Get
            IsDirty = mvarIsDirty
        End Get
        Set(ByVal Value As Boolean)
            mvarIsDirty = Value
        End Set
    End Property

End Class
End Namespace
