' Stand-in for the hidden licence code that 008's LicenseManager and ActivationForm2 call (the
' LicenseApi module of the first commit's build, which the first commit lacks). It ALWAYS REFUSES:
' no licence file is read or decoded, no key is accepted, no evaluation period is granted, nothing
' is activated. The member names are the callers' own; none is decoded. Values are shared state
' that LicenseManager sets and reads back.
Public Module LicenseApi

    Public Enum LicenseAction
        Evaluate = 0
        Register = 1
    End Enum

    Public EpPbU As String = ""
    Public nDAPvZ As String = ""
    Public RIlFtZ As String = ""
    Public PL77wZ As String = ""
    Public SjotZ As String = ""
    Public ZJyDE As String = ""
    Public hOjN9Z As String = ""
    Public isAqM As String = ""
    Public JCVnFZ As String = ""
    Public js As String = ""
    Public ju As String = ""
    Public jv As String = ""
    Public jw As String = ""
    Public jy As String = ""
    Public jz As String = ""
    Public ka As String = ""
    Public kb As String = ""
    Public dECwmZ As Boolean
    Public jo As Boolean
    Public jp As Boolean
    Public jq As Boolean
    Public jt As Boolean
    Public jr As Short
    Public N6HFAZ As Short
    Public jx As Integer
    ''' <summary>The licence kind that the last activation gave: always 0 (none).</summary>
    Public ReadOnly zaE94 As Integer = 0

    ''' <summary>Reads (GET) or writes (PUT) the licence configuration: nothing is read, nothing written.</summary>
    Public Sub kn(ByVal source As String, ByVal action As String, ByVal path As String, ByVal companyKey As String, ByVal productKey As String,
                  ByRef a1 As String, ByRef a2 As String, ByRef a3 As String, ByRef a4 As String, ByRef a5 As String, ByRef a6 As String,
                  ByRef a7 As String, ByRef a8 As String, ByRef a9 As String, ByRef days As Short,
                  ByRef b1 As String, ByRef b2 As String, ByRef b3 As String, ByRef b4 As String, ByRef b5 As String, ByRef b6 As String,
                  ByRef b7 As String, ByRef b8 As String, ByRef b9 As String, ByRef b10 As String, ByRef b11 As String, ByRef b12 As String, ByRef b13 As String)
        If action = "GET" Then days = 0
    End Sub

    ''' <summary>Compares a stored date: every date reads as outside any evaluation period.</summary>
    Public Sub kq(ByVal dateValue As String, ByVal mode As String, ByRef usage As Short, ByRef isDateGreater As Short, ByRef isAppNumGreater As Short, ByRef dateCheck As Integer, ByRef appNumber As Integer)
        usage = Short.MaxValue
        isDateGreater = 2
        isAppNumGreater = 2
        dateCheck = -1
        appNumber = -1
    End Sub

    ''' <summary>The licence kind for a type and action: always 0 (none).</summary>
    Public Function kt(ByVal licenseType As String, ByVal action As LicenseAction) As Integer
        Return 0
    End Function

    ''' <summary>Checks a key or licence file: always refused (result 0).</summary>
    Public Sub I7huvZ(ByVal productCode As String, ByVal productVersion As String, ByVal mode As String, ByVal value As String, ByRef result As Integer)
        result = 0
    End Sub

    ''' <summary>Licence text: none is decoded.</summary>
    Public Function sjbHZ(ByVal mode As Integer, ByVal text As String) As String
        Return ""
    End Function

    ''' <summary>Expiry date check: never valid.</summary>
    Public Function ko(ByVal dateValue As String) As Boolean
        Return False
    End Function

    ''' <summary>Valid-from date check: never valid.</summary>
    Public Function kp(ByVal dateValue As String) As Boolean
        Return False
    End Function

    ''' <summary>The product id of this machine: none is made.</summary>
    Public Function ks(ByVal productCode As String, ByVal productVersion As String) As String
        Return ""
    End Function

    ''' <summary>Folder browser for a licence file: none is chosen.</summary>
    Public Function km(ByVal ownerHandle As Integer) As String
        Return ""
    End Function

    Public Sub lelEpZ(ByVal folderPath As String)
    End Sub

End Module

''' <summary>Stand-in for the hidden licence validator: finds no licence configuration.</summary>
Public Class LicenseValidator

    Public Sub p9q9mZ(ByVal folderPath As String)
    End Sub

    ''' <summary>Loads the licence; 2: none found, the product must be registered.</summary>
    Public Function lQzX0(ByVal companyName As String, ByVal productName As String) As Short
        Return 2
    End Function

    Public Sub FdCNuZ(ByVal companyName As String, ByVal productName As String)
    End Sub

    ''' <summary>The licence type text: none.</summary>
    Public Function cm(ByVal companyName As String, ByVal productName As String) As String
        Return ""
    End Function

    Public Function IsItFirstTime(ByVal companyName As String, ByVal productName As String, ByVal folderPath As String) As Boolean
        Return False
    End Function

End Class
