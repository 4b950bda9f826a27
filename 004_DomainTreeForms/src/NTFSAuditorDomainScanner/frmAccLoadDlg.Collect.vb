' Builds the scanner's tree roots and runs a user and group enumeration for one server.
' AddRootTreeNode maps an internal resource name to an "Enterprise - " display label, adds it as a
' top-level node and hands the node back through a ByRef argument. Collect first checks the back
' end's status table to see whether the server already has an "Enumeration-UserGroups" report. If
' it has none, it fetches the domain credentials and creates a late-bound
' NTFSSecurityAuditorSupport.ARKInfo COM object. For SQL back ends it gives that object empty
' recordsets for the accounts, status and error tables, then calls EnumerateObjectsEx for the
' server.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.Win32
Imports NTFSAuditorCommon
Imports System.Reflection.Assembly
Imports System.ComponentModel

Namespace NTFSAuditorDomainScanner
Partial Public Class frmAccLoadDlg
    Inherits System.Windows.Forms.Form

#Region "Function"
    ''***************************************************************
    ''''Function Name: AddRootTreeNode (boolean)
    ''''Input:objTreeview As Treeview, ByVal strInternalResourceName As String
    ''''       , Optional strNodeImage
    ''''Output:RootNodeReference as TreeNode
    ''''Description:
    ''****************************************************************
    Public Function AddRootTreeNode(ByRef objTreeview As System.Windows.Forms.TreeView, ByVal strInternalResourceName As String, ByRef RootNodeReference As System.Windows.Forms.TreeNode, Optional ByVal strNodeImage As Object = "net") As Boolean
        On Error GoTo ErrorHandler
        AddRootTreeNode = False
        RootNodeReference = Nothing
        ' The node is added only when a tree view is given and the trimmed name is not empty.
        ' Otherwise the function returns False and RootNodeReference stays Nothing.
        If (Not objTreeview Is Nothing) And Not DomainTreeForms.DomainScanFunctions.ISEmpty(Trim(strInternalResourceName)) Then
            ' Names are compared in upper case, so "users" and "USERS" both match. Names with no
            ' special label fall through to the Else branch and are shown upper-cased, so
            ' "Printers" becomes "Enterprise - PRINTERS".
            If UCase(strInternalResourceName) = UCase("SystemInfos") Then

                ' The node key is an empty string. The same image name is used for the normal and
                ' selected images.
                RootNodeReference = objTreeview.Nodes.Add("", "Enterprise - " & UCase("SystemInfo"), strNodeImage, strNodeImage)

            ElseIf UCase(strInternalResourceName) = UCase("Registrys") Then

                RootNodeReference = objTreeview.Nodes.Add("", "Enterprise - " & UCase("Registry"), strNodeImage, strNodeImage)

            ElseIf UCase(strInternalResourceName) = UCase("Users") Then

                RootNodeReference = objTreeview.Nodes.Add("", "Enterprise - " & UCase("Users and Groups"), strNodeImage, strNodeImage)

            ElseIf UCase(strInternalResourceName) = UCase("Resources") Then


                RootNodeReference = objTreeview.Nodes.Add("", "Enterprise - " & UCase("Shares and Resources"), strNodeImage, strNodeImage)

            Else

                RootNodeReference = objTreeview.Nodes.Add("", "Enterprise - " & UCase(strInternalResourceName), strNodeImage, strNodeImage)

            End If
            AddRootTreeNode = True
        End If
CleanUp:
        Exit Function
' On any runtime error the error is logged and False is returned. RootNodeReference may still be
' Nothing or may hold a node added before the error.
ErrorHandler:
        WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddRootTreeNode")
        AddRootTreeNode = False
        Resume CleanUp
    End Function

    ''****************************************************************
    ''Function name:    collect
    ''*****************************************************************
    Public Function Collect(ByRef varServers As String, ByRef strDomainName As String, ByVal AppDatapath As String, ByVal ErrorLogFilePath As String) As Boolean
        Dim strServers() As String = Nothing
        Dim NumberOfServers As Short
        Dim count As Short
        Dim oARKInfo As Object
        Dim arrAccName() As String = Nothing
        Dim arrPasswd() As String = Nothing

        Dim objSQLConnection As Object = Nothing
        Dim rsSQLConnct As Object = Nothing
        Dim rsStatus As Object = Nothing
        Dim rsErrorInfo As Object = Nothing
        Dim StrStatustable As String = String.Empty

        Try
            Collect = True
            ' -1 means no server is queued. If it is still -1 after the status check, the function
            ' exits early and returns True, because Collect was set to True above.
            NumberOfServers = -1

            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                StrStatustable = "[Enumerationtblstatus]"
            Else
                StrStatustable = "[tblstatus]"
            End If

            ' A server is queued only when the status table has no "Enumeration-UserGroups" row
            ' whose Src is the server name with "\\" in front. For MDB back ends the database
            ' argument is a path from CurrentPath; otherwise it is a name built from the machine
            ' name.
            If Not HasData("Select [ReportStatus] from " & StrStatustable & " where [Src] = " & DomainTreeForms.DomainScanFunctions.Quotes("\\" & varServers) & " And [ReportName] = " & DomainTreeForms.DomainScanFunctions.Quotes("Enumeration-UserGroups"), IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, CurrentPath(ENUMERATION, True), "NTFSSecurityAuditor-" & My.Computer.Name)) Then
                NumberOfServers = NumberOfServers + 1
                ' The three arrays are resized together and share an index. Here they hold at most
                ' one entry, at index 0.
                ReDim strServers(NumberOfServers)
                ReDim arrAccName(NumberOfServers)
                ReDim arrPasswd(NumberOfServers)

                strServers(NumberOfServers) = varServers
                Dim strUserName As String = String.Empty
                Dim strPassword As String = String.Empty
                ' The user name and password are looked up by domain, not by server, and are
                ' stored at the same index as the server.
                ADConnectionManager.GetUserNamePasswordForDomain(strDomainName, strUserName, strPassword)
                arrAccName(NumberOfServers) = strUserName
                arrPasswd(NumberOfServers) = strPassword
            End If

            If NumberOfServers = -1 Then
                Exit Function
            End If

            oARKInfo = CreateObject("NTFSSecurityAuditorSupport.ARKInfo")

            'call arkinfo with ConnectionString
            With oARKInfo
                .bstrInteractive = "Y"
                .ErrorLogFileName = CurrentPath("NTFSSecurityAuditorErrorLog.Log", True)
                ' IsMDB starts as True. Only the SQL branch turns it off, so any back end that is
                ' neither SQL nor MDB also keeps IsMDB True.
                .IsMDB = True

                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then

                    ' The condition "where 1=2" returns no rows, so each recordset carries only
                    ' its table's columns for the COM object to write into. If any of the three
                    ' calls fails, the function returns False before enumeration starts.
                    If Not GetSQLRecordSet(objSQLConnection, rsSQLConnct, "NTFSSecurityAuditor-" & My.Computer.Name, "Select * from [EnumerationtblAllAccounts] where 1=2") Then
                        Collect = False
                        Exit Function
                    End If

                    If Not GetSQLRecordSet(objSQLConnection, rsStatus, "NTFSSecurityAuditor-" & My.Computer.Name, "Select * from [EnumerationtblStatus] where 1=2") Then
                        Collect = False
                        Exit Function
                    End If

                    If Not GetSQLRecordSet(objSQLConnection, rsErrorInfo, "NTFSSecurityAuditor-" & My.Computer.Name, "Select * from [EnumerationtblError] where 1=2") Then
                        Collect = False
                        Exit Function
                    End If

                    .IsMDB = False

                    .rsSQLConnct = rsSQLConnct
                    .rsStatus = rsStatus
                    .rsErrorInfo = rsErrorInfo
                Else
                    If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                        .IsMDB = True
                    End If
                End If

            End With

            ' UBound is 0 here, so EnumerateObjectsEx runs once, with the credentials at the same
            ' index.
            For count = 0 To UBound(strServers)
                oARKInfo.EnumerateObjectsEx(strServers(count), "Enumeration-UserGroups", CurrentPath(ENUMERATION, True), arrAccName(count), arrPasswd(count))
            Next

        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Collect")
            Collect = False

        Finally

            ' The COM object and the server array are released whether the method succeeds or
            ' fails.
            oARKInfo = Nothing
            strServers = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The delegate takes a parent node, a value string, a type string and a profile flag, which
    ''' fits adding child nodes to the tree.
    ''' </summary>
    Delegate Sub AddNodeToTree(ByVal RefeNode As TreeNode, ByVal values As String, ByVal Type As String, ByVal isProfile As Boolean)

#End Region

End Class
End Namespace
