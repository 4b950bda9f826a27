' Connections to the audited hosts: WMI (root\cimv2) for the enumeration, an LDAP bind for the
' Connect As dialog, and the session check made before a network call is retried after "access denied".

Friend Module ConnectionHelper

    Private Const MODULE_NAME As String = "ConnectionHelper"

    ''' <summary>
    ''' Connects to WMI on strServerName. A remote host the given account cannot reach is offered, in an
    ''' interactive run (lngHwnd not 0), to the Connect As dialog; a cancelled dialog sets blnLoginCanceled.
    ''' </summary>
    Public Function ConnectToComputer(ByVal objConMGR As Object, ByVal strDomainName As String, ByVal strServerName As String, _
                                      ByVal strNamespace As String, ByRef strUserName As String, ByRef strPassword As String, _
                                      ByRef strLocalComputer As String, ByRef blnIsLocal As Boolean, ByVal lngHwnd As Integer, _
                                      ByRef enuStatus As ConMGRConnectionStatus, ByRef blnLoginCanceled As Boolean, _
                                      ByRef objService As Object) As Boolean
        Dim objInfo As NTFSAuditorCommon.ConnectAsInfo
        Dim frmConnect As frmConnectAs

        strLocalComputer = My.Computer.Name
        blnIsLocal = String.Equals(strServerName.TrimStart("\"c), strLocalComputer, StringComparison.OrdinalIgnoreCase)
        enuStatus = ConMGRConnectionStatus.ConMGRConnectionStatusNotConnected
        blnLoginCanceled = False

        If ConnectWMI(strServerName, strNamespace, IIf(blnIsLocal, "", strUserName), IIf(blnIsLocal, "", strPassword), objService) Then
            enuStatus = ConMGRConnectionStatus.ConMGRConnectionStatusConnected
            Return True
        End If
        If blnIsLocal Or lngHwnd = 0 Then Return False

        objInfo = New NTFSAuditorCommon.ConnectAsInfo
        objInfo.SetInfo(ConMGRProperty.ConMGRPropertyDomainName, strDomainName)
        objInfo.SetInfo(ConMGRProperty.ConMGRPropertyHostName, strServerName)
        frmConnect = New frmConnectAs
        frmConnect.ConnectAsInfoObject = objInfo
        frmConnect.ShowDialog()
        If CBool(objInfo.GetInfo(ConMGRProperty.ConMGRPropertyLoginCanceled)) Then
            blnLoginCanceled = True
            enuStatus = ConMGRConnectionStatus.ConMGRConnectionStatusCancelled
            Return False
        End If
        strUserName = CStr(objInfo.GetInfo(ConMGRProperty.ConMGRPropertyUserName))
        strPassword = CStr(objInfo.GetInfo(ConMGRProperty.ConMGRPropertyPassword))
        If ConnectWMI(strServerName, strNamespace, strUserName, strPassword, objService) Then
            enuStatus = ConMGRConnectionStatus.ConMGRConnectionStatusConnected
            If objConMGR IsNot Nothing Then objConMGR.AddConnection(objInfo)
            Return True
        End If
        Return False
    End Function

    Private Function ConnectWMI(ByVal strServerName As String, ByVal strNamespace As String, ByVal strUserName As String, ByVal strPassword As String, ByRef objService As Object) As Boolean
        Try
            Dim objLocator As Object = CreateObject("WbemScripting.SWbemLocator")
            objService = objLocator.ConnectServer(strServerName, strNamespace, strUserName, strPassword)
            Return objService IsNot Nothing
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description & " " & strServerName, MODULE_NAME, "ConnectToComputer")
            Return False
        End Try
    End Function

    ''' <summary>True when an LDAP bind to strHost with the given account succeeds.</summary>
    Public Function OpenLDAPConnectionEx(ByVal strHost As String, ByVal strUserName As String, ByVal strPassword As String) As Boolean
        Try
            Using objEntry As New DirectoryEntry("LDAP://" & strHost, strUserName, strPassword)
                objEntry.RefreshCache()
                Return True
            End Using
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "OpenLDAPConnectionEx")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' True when a session to the host's IPC$ share is (or, in an interactive run, after a credential
    ''' prompt becomes) open, so a call that was denied may be tried again.
    ''' </summary>
    Public Function CheckSessionStatus(ByVal strServerName As String, ByVal strIsInteractive As String) As Boolean
        Dim objResource As New Connectivity.NETRESOURCE
        Dim lngResult As Integer
        Try
            objResource.dwType = Connectivity.NETRESOURCEType.RESOURCETYPE_ANY
            objResource.lpRemoteName = "\\" & strServerName.TrimStart("\"c) & "\IPC$"
            lngResult = Connectivity.WNetAddConnection2(objResource, Nothing, Nothing, 0)
            If lngResult <> 0 And strIsInteractive = "Y" Then
                ' CONNECT_INTERACTIVE Or CONNECT_PROMPT: the system asks for other credentials
                lngResult = Connectivity.WNetAddConnection3(0, objResource, Nothing, Nothing, 24)
            End If
            Return lngResult = 0
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckSessionStatus")
            Return False
        End Try
    End Function

End Module
