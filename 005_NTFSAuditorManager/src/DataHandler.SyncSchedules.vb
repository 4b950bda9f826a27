' Expands the scheduled tasks stored in a Jet database into concrete per-domain and per-computer
' rows. SyncSchedules first turns each "All" row into one "Selected" row per domain from the
' domain list database. It then swaps or expands the remaining rows, using the server list
' database, which LoadDomainComputers fills through a COM helper when a domain has no servers yet.
' Last, it normalises the Option and RLevel columns and prefixes unflagged source names with "D".
' Any error shows a message box and jumps to the cleanup block.
Option Strict Off
Option Explicit On

Imports App.SystemReport.DatabaseHelpers
Imports NTFSAuditorCommon

Partial Public Class DataHandler

    ''' <summary>
    ''' aFileName is the path of the Jet database holding tblSchedules; the domain list and server
    ''' list databases are located through DbName.
    ''' </summary>
    Private Sub SyncSchedules(ByRef aFileName As String)
        On Error GoTo ErrHandler
        Dim rsSchedules As Object
        Dim cnDomainList As Object
        Dim DomainFull As Boolean
        Dim rsDomains As Object
        Dim ARep As Reports
        Dim DBConnect As Object
        Dim cnServerList As Object
        Dim rsServers As Object
        Dim TaskName As String
        Dim TaskDomainName As String
        Dim DomainName As String
        Dim RLevelName As String

        DBConnect = CreateObject("ADODB.Connection")
        Call DBConnect.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source = " & aFileName)

        cnDomainList = CreateObject("ADODB.Connection")
        Call cnDomainList.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source = " & DbName("DomainList"))

        Call Zap("tblServers", DbName("ServerList"), "")
        Call Zap("tblDomains", DbName("ServerList"), "")

        ' A nonzero State means the connection opened; if it did not, no schedule rows are
        ' touched.
        If DBConnect.State Then
            DBConnect.execute("Delete from [tblSchedules] where [Option] = " & Quotes("Single"))
            rsSchedules = CreateObject("ADODB.Recordset")
            rsSchedules.CursorLocation = DatabaseHelpers.AdoCursorLocation.adUseClient

            rsDomains = CreateObject("ADODB.Recordset")
            rsDomains.CursorLocation = DatabaseHelpers.AdoCursorLocation.adUseClient
            Call rsSchedules.Open("Select * from tblSchedules where [Option] = " & Quotes("All"), DBConnect, DatabaseHelpers.AdoCursorType.adOpenForwardOnly, DatabaseHelpers.AdoLockType.adLockReadOnly)
            If rsSchedules.State Then
                If Not rsSchedules.EOF Then
                    ' The domain list is only ensured when at least one "All" row exists, so a
                    ' database without such rows skips that work.
                    If Not HasData("Select * from tblDomains", DbName("DomainList")) Then Call EnsureDomainList(True)
                End If
                Do While Not rsSchedules.EOF
                    RLevelName = vbNullString
                    TaskDomainName = vbNullString
                    DomainName = rsSchedules("Src Name").Value
                    TaskName = rsSchedules("TaskName").Value
                    ' rsDomains is reopened for every schedule row because it is closed at the end
                    ' of each pass.
                    Call rsDomains.Open("Select * from tblDomains", cnDomainList, DatabaseHelpers.AdoCursorType.adOpenForwardOnly, DatabaseHelpers.AdoLockType.adLockReadOnly)
                    If rsDomains.State Then
                        Do While Not rsDomains.EOF
                            Call DBConnect.execute("Insert into tblSchedules ([TaskName],[Src Name],[RLevel],[Option]) Values (" & Quotes(TaskName) & "," & Quotes(DomainName) & "," & Quotes(rsDomains("Domain Name").Value) & "," & Quotes("Selected") & ")")
                            Call rsDomains.MoveNext()
                        Loop
                        Call rsDomains.Close()
                    End If
                    ' The client-side cursor works on a snapshot, so the "Selected" rows inserted
                    ' above are not revisited by this loop, and the "All" row is dropped once it
                    ' has been expanded.
                    Call DBConnect.execute("Delete from tblSchedules where [TaskName] = " & Quotes(TaskName) & " And [Src Name] = " & Quotes(DomainName) & " And [Option] = " & Quotes("All"))
                    Call rsSchedules.MoveNext()
                Loop
                Call rsSchedules.Close()
                Call cnDomainList.Close()
            End If
            ' This second pass also picks up the rows just inserted; rows whose Option is null are
            ' not returned, because a comparison with null is never true.
            Call rsSchedules.Open("Select * from tblSchedules where [Option] <> " & Quotes("All"), DBConnect, DatabaseHelpers.AdoCursorType.adOpenForwardOnly, DatabaseHelpers.AdoLockType.adLockReadOnly)
            If rsSchedules.State Then
                Do While Not rsSchedules.EOF
                    RLevelName = vbNullString
                    TaskDomainName = vbNullString
                    DomainName = rsSchedules("Src Name").Value
                    TaskName = rsSchedules("TaskName").Value
                    ' When STab holds a value, Src Name and STab are swapped: Src Name "X" with
                    ' STab "Y" becomes Src Name "Y" with STab "X".
                    TaskDomainName = Nvl(CObj(rsSchedules("STab").Value), "")
                    ' RLevel is read only for rows without an STab value, since only those rows go
                    ' on to the domain or computer branch.
                    If ISEmpty(TaskDomainName) Then RLevelName = rsSchedules("RLevel").Value
                    If Not ISEmpty(TaskDomainName) Then
                        Call DBConnect.execute("Update tblSchedules Set [Src Name] = " & Quotes(TaskDomainName) & ", [STab] = " & Quotes(DomainName) & " Where [TaskName] = " & Quotes(TaskName) & " And [Src Name] = " & Quotes(DomainName) & "And [STab] = " & Quotes(TaskDomainName), , adExecuteNoRecords)
                    Else
                        DomainFull = False
                        ARep = New Reports
                        DomainFull = ARep.IsOnlyDomainReport(DomainName)

                        If DomainFull Then
                            ' For a domain-only report, the RLevel value becomes the new Src Name,
                            ' and the old Src Name is kept in STab.
                            Call DBConnect.execute("Update tblSchedules Set [Src Name] = " & Quotes(RLevelName) & ", [STab] = " & Quotes(DomainName) & " Where [TaskName] = " & Quotes(TaskName) & " And [Src Name] = " & Quotes(DomainName) & " And [RLevel] = " & Quotes(RLevelName), , adExecuteNoRecords)
                        Else
                            ' Domain computers are loaded only when the server list has no rows
                            ' yet for this domain.
                            If Not HasData("Select * from tblServers where [Domain name]=" & Quotes(RLevelName), DbName("ServerList")) Then Call LoadDomainComputers(RLevelName)
                            cnServerList = CreateObject("ADODB.Connection")
                            Call cnServerList.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source = " & DbName("ServerList"))
                            If cnServerList.State Then
                                rsServers = CreateObject("ADODB.Recordset")
                                Call rsServers.Open("Select * from tblServers where [Domain Name]= " & Quotes(RLevelName), cnServerList, DatabaseHelpers.AdoCursorType.adOpenForwardOnly, DatabaseHelpers.AdoLockType.adLockReadOnly)
                                If rsServers.State Then
                                    Do While Not rsServers.EOF
                                        ' Each computer becomes one row. Domain "CORP" with host
                                        ' "PC1" gives Src Name "DCORP\PC1", RLevel "Reports", and
                                        ' the original source in STab.
                                        Call DBConnect.execute("Insert into tblSchedules ([TaskName],[Src Name],[RLevel],[STab],[Option]) Values (" & Quotes(TaskName) & "," & Quotes("D" & rsServers("Domain Name").Value & "\" & rsServers("Host Name").Value) & "," & Quotes("Reports") & "," & Quotes(DomainName) & "," & Quotes("Selected") & ")")
                                        Call rsServers.MoveNext()
                                    Loop
                                    Call rsServers.Close()
                                End If
                                ' The source row is removed after it has been expanded into
                                ' computer rows.
                                Call DBConnect.execute("Delete from tblSchedules where [TaskName] = " & Quotes(TaskName) & " And [Src Name] = " & Quotes(DomainName) & " And [RLevel] = " & Quotes(RLevelName))
                                Call cnServerList.Close()
                            End If
                        End If
                    End If
                    Call rsSchedules.MoveNext()
                Loop
                Call rsSchedules.Close()
            End If
            ' Every row with a non-null Option ends up as "Selected" with RLevel "Reports".
            Call DBConnect.execute("Update tblSchedules set [Option] = " & Quotes("Selected") & " where [Option] is not null", , adExecuteNoRecords)
            Call DBConnect.execute("Update tblSchedules Set [Rlevel] = " & Quotes("Reports") & " Where [Option] is not null", , adExecuteNoRecords)
            ' Rows with a null Option whose RLevel is not "Domains" get a "D" prefix on their
            ' source name.
            Call DBConnect.execute("Update tblSchedules Set [Src Name] = 'D' & [Src Name] Where [Option] is null and [RLevel] <> 'Domains'", , adExecuteNoRecords)
            Call DBConnect.Close()
        End If
CleanUp:
        rsSchedules = Nothing
        rsServers = Nothing
        DBConnect = Nothing
        cnServerList = Nothing
        Exit Sub
ErrHandler:
        ' The error text is shown, and then control resumes at CleanUp, which releases the
        ' objects.
        MsgBox(Err.Description, MsgBoxStyle.OkOnly)
        Resume CleanUp
    End Sub

    ''' <summary>
    ''' Fills the server list database with the computers of DomainName by calling
    ''' GetComputersInDomain on the support COM object, after telling that object which backend is
    ''' in use.
    ''' </summary>
    Private Sub LoadDomainComputers(ByRef DomainName As String)
        Dim ARKinfoLocal As Object
        Dim conServers As Object = Nothing
        Dim rsServers As Object = Nothing

        ARKinfoLocal = CreateObject("NTFSSecurityAuditorSupport.ARKInfo")
        ARKinfoLocal.ErrorLogFileName = CurrentPath("NTFSSecurityAuditorErrorLog.Log", True)
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ARKinfoLocal.IsMDB = True
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            ARKinfoLocal.IsMDB = False
            ' The "1=2" filter returns no rows, only the column layout. If the recordset cannot be
            ' opened, the method exits without loading any computers.
            If Not GetSQLRecordSet(conServers, rsServers, "NTFSSecurityAuditor-" & My.Computer.Name, "Select * from [MainDBtblServers] where 1=2") Then Exit Sub
            ARKinfoLocal.rsSQLConnct = rsServers
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            Call CloseRecordsetEx(rsServers)
            Call CloseDBConnectionEx(conServers)
        End If

        ' The server list path is passed so the COM object writes the computers into the database
        ' that SyncSchedules reads next.
        Call ARKinfoLocal.GetComputersInDomain(DomainName, DbName("ServerList"))
        ARKinfoLocal = Nothing
    End Sub
End Class
