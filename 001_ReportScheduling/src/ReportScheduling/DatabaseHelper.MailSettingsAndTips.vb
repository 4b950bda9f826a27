' Maps report titles to category labels, stores and reads back a saved SMTP server name and email
' address, and shows balloon tooltips. The two settings routines branch on
' ADConnectionManager.BackEndDatabase. With MDB they use ADODB against the file given by
' CurrentPath("ARKInfo.src", True) and table tblConfigSettings; otherwise they use the Ex helpers
' against a source named from the machine name and table InfotblConfigSettings.
' StoreConfigSettings writes the row that GetPreviousSettings later reads, and most routines send
' any error to WriteToLog.
Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports NTFSAuditorCommon

Namespace ReportScheduling
Partial Module DatabaseHelper

    ''' <summary>
    ''' Category is ByRef and is assigned only when ReportName exactly equals one of the listed
    ''' titles. For example, "List of printers" gives "Builtin-reports", "Hardware Info-BIOS Info"
    ''' gives "Domain reports" and "Events-Security" gives "Server reports". An unlisted title
    ''' leaves the caller's value unchanged, unless that value is empty.
    ''' </summary>
    Public Sub GetCategoryForReports(ByVal ReportName As String, ByRef Category As String)
        Try

            Select Case ReportName

                ' These first four Case groups all give the same label, "Builtin-reports". They
                ' are split only by subject: file and folder permissions, domains and machines,
                ' shares and resources, and accounts.
                Case "List of permissions for specific users and groups on folders", "List of permissions for folders", "List of permissions for specific users and groups on files", "List of all permissions for folders (Inherited & Explicit)", "List of effective permissions for users and groups on folders", "List of effective permissions for users and groups on files"

                    Category = "Builtin-reports"
            
                Case "List of trusted and trusting domains", "List of machines with their OS and service pack", "List of Windows Servers", "List of Domain Controllers", "List of Application Servers (IIS, Exchange Server, SQL Server etc.)", "List of machines that run TCPIP services (FTP, telnet etc.)", "List of machines that have auditing enabled (or disabled)"
                    Category = "Builtin-reports"

                Case "List of Shares", "List of Shares with permissions", "List of printers", "List of machines with their logical drives and their size", "List of scheduled tasks", "List of applications installed in a machine"
                    Category = "Builtin-reports"

                Case "List of Users and Groups", "List of User accounts", "List of Local and Global groups", "List of disabled user accounts", "List of locked-out user accounts", "Password settings of all user accounts (Password never expires etc.)", "Members of Local Administrators group", "Log on rights assigned for all accounts (Log on locally etc.)", "List of currently logged on users", "Privileges assigned for all accounts"
                    Category = "Builtin-reports"

            '-Reports are of types Domain-report and Server-report
                Case "Domains-Trust", "Current Status-Summary", "Display Configuration-Monitor Info", "Display Configuration-Video Adapter Info", "Domains-Applications", "Domains-Shares", "Domains-Summary", "Environment Info-Summary", _
                "Hardware Info-BIOS Info", "Hardware Info-Disk Drives", "Hardware Info-Physical Memory", "Hardware Info-Processors", "Hardware Info-Summary", "Internet Explorer Configuration-Summary", "Network Configuration-IP Configuration", "Network Configuration-Login Profiles", _
                "Network Configuration-Network Adapters", "Network Configuration-Network Protocols", "Operating System & Hot Fixes-Hot Fixes", "Operating System & Hot Fixes-Operating System Configuration", "Printer Info-Printers"
                    Category = "Domain reports"
                Case "Events-Application", "Events-Security", "Events-System", "Policies-Account Lockout", "Policies-Audit", "Policies-IP Security", "Policies-Password", "Policies-Security Options", "Policies-User Rights Assignment", "Services-Control", "Services-Dependency", "Services-General", "Shares and Resources-Current Sessions", "Shares and Resources-Data Sources", "Shares and Resources-Disks", _
                "Shares and Resources-Open Files", "Shares and Resources-Others", "Shares and Resources-Printers", "Shares and Resources-Replication", "Shares and Resources-Scheduled Tasks", "Shares and Resources-Shares", "Users and Groups-General", "Users and Groups-Group-Members", "Users and Groups-Logon", "Users and Groups-Privileges", "Users and Groups-Status", "Users and Groups-User-Groups"
                    Category = "Server reports"

            End Select
            ' In VB a Nothing string compares equal to "", so an unset Category also ends as
            ' "Unknown" when no title matched.
            If Category = "" Then
                Category = "Unknown"
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Retrieves the mail server name and the email address stored earlier.
    ''' </summary>
    Public Sub GetPreviousSettings(ByRef SmtpServerName As String, ByRef emailaddress As String)
        Dim ocon As Object
        Dim rstObj As Object
        Dim strSQL As String = String.Empty
        Try

            ' The backend setting selects both the database engine and the table name; the two
            ' branches read the same two columns.
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then

                ocon = CreateObject("ADODB.Connection")
                rstObj = CreateObject("ADODB.Recordset")

                ' The recordset is opened, read and closed only if this connection succeeds, but
                ' CloseConnection runs either way.
                If OpenConnection(ocon, CurrentPath("ARKInfo.src", True)) = True Then
                    strSQL = "Select * from [tblConfigSettings]"
                    If OpenRecordSet(rstObj, strSQL, ocon, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic) = True Then
                        ' Only the first row is read. On an empty table both ByRef arguments keep
                        ' the values the caller passed in.
                        If Not rstObj.Eof Then
                            ' The column names contain spaces, so fields are looked up by their
                            ' full string name.
                            SmtpServerName = rstObj("Server Name").value
                            emailaddress = rstObj("Email Address").value
                        End If
                    End If
                    CloseRecordset(rstObj, True)
                End If
                CloseConnection(ocon)
            Else
                ' The source name is built the same way as in StoreConfigSettings; on a machine
                ' named SRV01 it becomes "NTFSSecurityAuditor-SRV01".
                If OpenDBConnectionEx(ocon, "NTFSSecurityAuditor-" & My.Computer.Name) Then
                    strSQL = "Select * from [InfotblConfigSettings]"
                    If OpenRecordsetEx(ocon, rstObj, strSQL) Then
                        If Not rstObj.Eof Then
                            SmtpServerName = rstObj("Server Name").value
                            emailaddress = rstObj("Email Address").value
                        End If
                    End If
                    CloseRecordsetEx(rstObj)
                End If
                CloseDBConnectionEx(ocon)

            End If

        Catch ex As Exception
            ' Err.Number and Err.Description are filled from the caught exception, so the log
            ' names this routine as the place of failure.
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "GetPreviousSettings")
        End Try
    End Sub

    ''' <summary>
    ''' Stores the mail server name and the email address.
    ''' </summary>
    Public Sub StoreConfigSettings(ByVal SmtpServerName As String, ByVal emailaddress As String)
        Dim ocon As Object
        Dim rstObj As Object
        Dim ssql As String = String.Empty
        Dim strSQL1 As String = String.Empty
        Dim Causer As String = String.Empty
        Try
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                ocon = CreateObject("ADODB.Connection")
                rstObj = CreateObject("ADODB.Recordset")

                If OpenConnection(ocon, CurrentPath("ARKInfo.src", True)) = True Then
                    ' Zap runs on tblConfigSettings before the new row is added.
                    ' GetPreviousSettings reads only the first row it finds, so this order decides
                    ' which values are returned later.
                    Zap("tblConfigSettings", CurrentPath("ARKInfo.src", True), "")
                    ' The condition 1=2 matches no rows. This opens an empty, updatable recordset
                    ' with the table's columns, ready for AddNew without fetching any data.
                    ssql = "select * from [tblConfigSettings] where 1=2"
                    If OpenRecordSet(rstObj, ssql, ocon, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic) = True Then
                        rstObj.AddNew()
                        ' An empty or Nothing server name is written as "" rather than left unset.
                        If String.IsNullOrEmpty(SmtpServerName) Then
                            rstObj("Server Name") = ""
                        Else
                            rstObj("Server Name") = SmtpServerName.ToString
                        End If

                        ' If(emailaddress, "") replaces only Nothing; an empty string is stored as
                        ' it is.
                        rstObj("Email Address") = If(emailaddress, "")

                        ' The new row is written to the table only by this Update call; an error
                        ' before it leaves nothing added.
                        rstObj.update()
                    End If
                End If

            Else
                If OpenDBConnectionEx(ocon, "NTFSSecurityAuditor-" & My.Computer.Name) = True Then
                    ' ZapSQLTable is called with the same source name as the connection, before
                    ' the row is added, matching the MDB branch.
                    ZapSQLTable("[InfotblConfigSettings]", "NTFSSecurityAuditor-" & My.Computer.Name, "")
                    ssql = "Select * from [InfotblConfigSettings] where 1=2"
                    If OpenRecordsetEx(ocon, rstObj, ssql) Then

                        rstObj.AddNew()
                        If String.IsNullOrEmpty(SmtpServerName) Then
                            rstObj("Server Name") = ""
                        Else
                            rstObj("Server Name") = SmtpServerName.ToString
                        End If
                       
                        rstObj("Email Address") = If(emailaddress, "")

                        rstObj.update()
                    End If
                End If

            End If
        Catch eml As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "StoreConfigSettings")
        Finally
            ' Finally closes the objects whether or not an error occurred. The MDB branch checks
            ' for Nothing because ocon and rstObj stay unset if a failure happens before
            ' CreateObject.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                If rstObj IsNot Nothing Then CloseRecordset(rstObj, True)
                If ocon IsNot Nothing Then CloseConnection(ocon)
            Else
                CloseRecordsetEx(rstObj)
                CloseDBConnectionEx(ocon)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The settings are applied to the ToolTip that is passed in and stay on it afterwards. Each
    ''' call reconfigures it as a pale blue balloon with the given icon and title, then shows msg at
    ''' the default position next to wnd.
    ''' </summary>
    Public Sub ShowTip(ByVal infotip As ToolTip, ByVal msg As String, ByVal wnd As System.Windows.Forms.IWin32Window, ByVal title As String, ByVal icon As ToolTipIcon)

        Try
            With infotip
                .OwnerDraw = False
                .ToolTipIcon = icon
                .ToolTipTitle = title
                ' With ShowAlways False, the ToolTip is shown only while the form that owns it is
                ' active.
                .ShowAlways = False
                .IsBalloon = True
                .BackColor = Color.AliceBlue
                .Show(msg, wnd)
            End With
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "ShowTip")
        End Try

    End Sub

    ''' <summary>
    ''' Uses the same balloon settings as ShowTip, but places the tip at offset xpoint, ypoint
    ''' relative to wnd. There is no Try block here, so any exception goes to the caller.
    ''' </summary>
    Public Sub ShowTipTest(ByVal infotip As ToolTip, ByVal msg As String, ByVal wnd As System.Windows.Forms.IWin32Window, ByVal title As String, ByVal icon As ToolTipIcon, ByVal xpoint As Integer, ByVal ypoint As Integer)

        Dim h As Integer

        h = wnd.Handle

        With infotip
            .OwnerDraw = False
            .ToolTipIcon = icon
            .ToolTipTitle = title
            .ShowAlways = False
            .IsBalloon = True
            .BackColor = Color.AliceBlue
            ' This Show overload takes the offset in pixels from the upper-left corner of wnd's
            ' client area.
            .Show(msg, wnd, xpoint, ypoint)
        End With

    End Sub

    Public Function ResizeColumntoSetforMinimumWidth(ByVal grd As DataGridView) As Boolean
        Dim column As DataGridViewColumn
        Try
            If grd.Rows.Count = 1 Then

            ElseIf grd.Rows.Count > 1 Then
                'Get last row to resize the last row column
                Dim DataGridViewRow As Windows.Forms.DataGridViewRow = grd.Rows(grd.Rows.Count - 1)
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "ResizeColumntoSetforMinimumWidth")
            column = Nothing
        Finally
            column = Nothing
        End Try
    End Function


End Module
End Namespace
