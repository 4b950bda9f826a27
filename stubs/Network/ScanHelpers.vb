' Stand-ins for the product's COM helpers NTFSSecurityAuditorDomainScannerHelper.ScanProfileHelper and
' NTFSSecurityAuditorUtility.PingUtil, and for WMI's WbemScripting.SWbemLocator (Win32_PingStatus):
' they answer from the network stand-in (NetworkHost, the XML file).
Imports WindowsNetwork

Namespace NTFSSecurityAuditorDomainScannerHelper

    <System.Runtime.InteropServices.ProgId("NTFSSecurityAuditorDomainScannerHelper.ScanProfileHelper")>
    Public Class ScanProfileHelper

        Public Property ErrorLogFileName As String = ""

        ''' <summary>The network's domain names and their count.</summary>
        Public Function GetDomainList(ByRef varDomainList As Object, ByRef varEntriesRead As Object) As Boolean
            Dim names() As String = NetworkHost.Domains().Select(Function(d) NetworkHost.Attr(d, "name")).ToArray()
            varDomainList = names
            varEntriesRead = names.Length
            Return names.Length > 0
        End Function

        ''' <summary>Names of a domain's computers whose OS fits the scan profile's mask (0 = all), and their count.</summary>
        Public Function GetComputerList(ByVal strDomainName As String, ByRef varEntriesRead As Object, ByRef varComputerList As Object, Optional ByVal intOSMask As Integer = 0) As Boolean
            Dim names() As String = NetworkHost.Computers(strDomainName).Where(Function(c) intOSMask = 0 OrElse (OsMaskBit(NetworkHost.Attr(c, "os")) And intOSMask) <> 0).Select(Function(c) NetworkHost.Attr(c, "name")).ToArray()
            varEntriesRead = names.Length
            varComputerList = If(names.Length = 0, Nothing, names)
            Return True
        End Function

        ''' <summary>The scan profile form's OS bits (ScanProfileForm.LoadOSVersions) for an OS name.</summary>
        Private Shared Function OsMaskBit(ByVal os As String) As Integer
            os = os.ToLowerInvariant()
            If os.Contains("2008 r2") Then Return 512
            If os.Contains("windows 7") Then Return 256
            If os.Contains("2008") Then Return 128
            If os.Contains("vista") Then Return 64
            If os.Contains("2003") Then Return 32
            If os.Contains("xp") Then Return 16
            If os.Contains("2000") Then Return If(os.Contains("server"), 4, 8)
            If os.Contains("nt") Then Return If(os.Contains("server"), 1, 2)
            Return 0
        End Function

    End Class

End Namespace

Namespace NTFSSecurityAuditorUtilityLib

    <System.Runtime.InteropServices.ProgId("NTFSSecurityAuditorUtility.PingUtil")>
    Public Class PingUtil

        ''' <summary>NetBIOS domain and computer name of the computer at an address (or name) the network holds.</summary>
        Public Function LookupIPAddress(ByVal strIPAddress As String, ByVal blnEstablishSession As Boolean, ByRef strNetbiosDomainName As String, ByRef strNetbiosComputerName As String) As Boolean
            Dim c As XElement = NetworkHost.FindComputer(strIPAddress)
            If c Is Nothing Then Return False
            strNetbiosComputerName = NetworkHost.Attr(c, "name").ToUpperInvariant()
            strNetbiosDomainName = NetworkHost.Attr(NetworkHost.DomainOf(c), "name").ToUpperInvariant()
            Return True
        End Function

        ''' <summary>NetBIOS domain name of a computer the network holds.</summary>
        Public Function GetComputerDomainName(ByVal strComputerName As String, ByVal blnEstablishSession As Boolean, ByVal strUserName As String, ByVal strPassword As String, ByRef strNetbiosDomainName As String) As Boolean
            Dim c As XElement = NetworkHost.FindComputer(strComputerName)
            If c Is Nothing Then Return False
            strNetbiosDomainName = NetworkHost.Attr(NetworkHost.DomainOf(c), "name").ToUpperInvariant()
            Return True
        End Function

    End Class

End Namespace

Namespace WbemScripting

    ''' <summary>WMI locator: ConnectServer gives a services object whose ExecQuery answers Win32_PingStatus.</summary>
    <System.Runtime.InteropServices.ProgId("WbemScripting.SWbemLocator")>
    Public Class SWbemLocator
        Public Function ConnectServer(Optional ByVal strServer As String = Nothing, Optional ByVal strNamespace As String = Nothing, Optional ByVal strUser As String = Nothing, Optional ByVal strPassword As String = Nothing) As SWbemServices
            Return New SWbemServices()
        End Function
    End Class

    Public Class SWbemSecurity
        Public Property ImpersonationLevel As Integer
    End Class

    Public Class SWbemServices
        Public ReadOnly Property Security_ As New SWbemSecurity()

        ''' <summary>"SELECT * FROM Win32_PingStatus WHERE Address = 'x'": one row, StatusCode 0 when the network holds x, 11003 (unreachable) otherwise.</summary>
        Public Function ExecQuery(ByVal strQuery As String) As List(Of Win32_PingStatus)
            Dim m As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(strQuery, "FROM\s+Win32_PingStatus\s+WHERE\s+Address\s*=\s*'([^']*)'", Text.RegularExpressions.RegexOptions.IgnoreCase)
            If Not m.Success Then Throw New NotSupportedException("Only Win32_PingStatus queries are answered: " & strQuery)
            Dim address As String = m.Groups(1).Value
            Dim known As Boolean = NetworkHost.FindComputer(address) IsNot Nothing
            Return New List(Of Win32_PingStatus) From {New Win32_PingStatus With {.Address = address, .StatusCode = If(known, 0, 11003)}}
        End Function
    End Class

    Public Class Win32_PingStatus
        Public Property Address As String
        Public Property StatusCode As Object
    End Class

End Namespace
