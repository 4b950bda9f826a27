' Rewrites a task schedule table into an explicit per-target form in several passes over one
' connection. Rows marked 'All' are first expanded into one 'Selected' row per domain and then
' removed. Those new rows have no STab, so the second pass, which reads every row whose Option is
' not 'All', expands them again into one row per server of that domain unless the report is
' domain-only. Rows that already carry an STab have it swapped with Src Name. Closing bulk updates
' normalize Option, RLevel and older Src Name values, and a shared helper closes the ADO objects
' on failure.
Imports NTFSAuditorCommon
Imports App.SystemReport.DatabaseHelpers
Imports System.Runtime.InteropServices
Imports System.Security.AccessControl
Partial Public Class DataHandler

#Region "Private Functions"


    Private Sub SyncScheduleRecords(ByRef DB As String, ByVal TablePref As String)

        Dim isUsed As Boolean
        Dim cnDomainList As Object = Nothing
        Dim cnServerList As Object = Nothing
        Dim rsSchedules As Object = Nothing
        Dim rsDomains As Object
        Dim cnSchedules As Object = Nothing
        Dim rsServers As Object = Nothing
        Dim SourceName As String
        Dim STab As String
        Dim rLevel As String

        Try
            ' If either connection cannot be opened, the method returns without changing anything.
            If Not OpenDBConnectionEx(cnSchedules, DB) Then Exit Sub
            If Not OpenDBConnectionEx(cnDomainList, SingleSQLDbName("DomainList")) Then Exit Sub
            ' The server and domain tables of the ServerList database are handled here, before any
            ' schedule row is read; the HasData checks further down decide whether they need
            ' loading again.
            ZapSQLTable("[" & TablePref & "tblServers]", SingleSQLDbName("ServerList"), "")
            ZapSQLTable("[" & TablePref & "tblDomains]", SingleSQLDbName("ServerList"), "")

            If cnSchedules.State Then
                ' 'Single' rows are dropped outright and take no part in the expansion below.
                cnSchedules.execute("Delete from [" & TablePref & "tblSchedules] where [Option] = " & Quotes("Single"))
                'Open the existing tblSchedules -> 
                rsDomains = CreateObject("ADODB.Recordset")
                ' The cursor location is set once here, and rsDomains is reopened for each 'All'
                ' row further down.
                rsDomains.CursorLocation = CursorLocationEnum.adUseClient
                OpenRecordsetExWithLocation(cnSchedules, rsSchedules, "Select * from [" & TablePref & "tblSchedules] where [Option] = " & Quotes("All"), CursorLocationEnum.adUseClient)

                If rsSchedules.State Then

                    If Not rsSchedules.EOF Then

                        ' The domain list is checked only when at least one 'All' row exists. The
                        ' database name depends on the back end: the MDB name for an MDB back end,
                        ' otherwise the SQL name.
                        If Not HasData("Select * from [" & TablePref & "tblDomains]", IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, DbName("DomainList"), SingleSQLDbName("DomainList"))) Then Call EnsureDomainList(True)

                    End If

                    ' The client-side cursor iterates a fetched copy, so rows inserted or deleted
                    ' through cnSchedules during the loop do not change what it visits.
                    While Not rsSchedules.EOF

                        rLevel = Nothing
                        STab = Nothing
                        SourceName = rsSchedules("Src Name").Value
                        Dim TaskName As String = rsSchedules("TaskName").Value

                        ' Reopened for every schedule row, so each 'All' row is paired with every
                        ' domain, and the domain name becomes its RLevel.
                        OpenRecordsetEx(cnDomainList, rsDomains, "Select * from [" & TablePref & "tblDomains]")
                        If rsDomains.State Then

                            While Not rsDomains.EOF

                                cnSchedules.execute("Insert into [" & TablePref _
                                         & "tblSchedules] ([TaskName],[Src Name],[RLevel],[Option]) Values (" &
                                         Quotes(TaskName) & "," & Quotes(SourceName) & "," & Quotes(rsDomains("Domain Name").Value) & "," & Quotes("Selected") & ")")

                                rsDomains.MoveNext()
                            End While
                            rsDomains.Close()
                        End If

                        ' This runs whether or not the domain recordset opened, so with no domains
                        ' the 'All' row is removed and nothing replaces it.
                        cnSchedules.execute("Delete from [" & TablePref & "tblSchedules] where [TaskName] = " & Quotes(TaskName) & " And [Src Name] = " & Quotes(SourceName) _
                                   & " And [Option] = " & Quotes("All"))

                        rsSchedules.MoveNext()

                    End While

                    rsSchedules.Close()
                    ' The domain connection is closed only when the 'All' recordset opened.
                    cnDomainList.Close()

                End If

                'Open the existing tblSchedules where [Option] is not All-> 
                OpenRecordsetExWithLocation(cnSchedules, rsSchedules, "Select * from [" & TablePref & "tblSchedules] where [Option] <> " & Quotes("All"), CursorLocationEnum.adUseClient)

                If rsSchedules.State Then

                    While Not rsSchedules.EOF

                        rLevel = Nothing
                        STab = Nothing
                        SourceName = rsSchedules("Src Name").Value
                        Dim TaskName As String = rsSchedules("TaskName").Value
                        STab = Nvl(rsSchedules("STab").Value, "")
                        ' RLevel is read only for rows without an STab, where it holds a domain
                        ' name.
                        If ISEmpty(STab) Then rLevel = rsSchedules("RLevel").Value
                        If Not ISEmpty(STab) Then
                            ' Swaps the two columns, so Src Name X with STab Y becomes Src Name Y
                            ' with STab X.
                            cnSchedules.execute("Update [" & TablePref & "tblSchedules] Set [Src Name] = " & Quotes(STab) _
                                         & ", [STab] = " & Quotes(SourceName) & " Where [TaskName] = " & Quotes(TaskName) & " And [Src Name] = " & Quotes(SourceName) _
                                         & "And [STab] = " & Quotes(STab),
                                         , adExecuteNoRecords)

                        Else

                            isUsed = False
                            Dim r As New Reports()
                            ' Domain-only reports keep a single row: Src Name takes the domain and
                            ' STab takes the report name.
                            isUsed = r.IsOnlyDomainReport(SourceName)
                            If isUsed Then
                                cnSchedules.execute("Update [" & TablePref & "tblSchedules] Set [Src Name] = " & Quotes(rLevel) _
                                         & ", [STab] = " & Quotes(SourceName) & " Where [TaskName] = " & Quotes(TaskName) & " And [Src Name] = " & Quotes(SourceName) _
                                         & " And [RLevel] = " & Quotes(rLevel),
                                         , adExecuteNoRecords)

                            Else
                                ' Servers for the domain are loaded only when none are stored for
                                ' it yet.
                                If Not HasData("Select * from [" & TablePref & "tblServers] where [Domain name]=" & Quotes(rLevel), IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, DbName("ServerList"), SQLDbName("ServerList"))) Then LoadDomainComputers(rLevel)

                                'Save any New Server to tblServer on ServerList.mdb
                                If Not OpenDBConnectionEx(cnServerList, SingleSQLDbName("ServerList")) Then
                                    ' On failure the schedule objects are closed and the remaining
                                    ' rows are left unprocessed.
                                    CloseIfOpen(rsSchedules)
                                    CloseIfOpen(cnSchedules)
                                    Exit Sub
                                End If
                                If cnServerList.State Then

                                    'Open Domains &Server
                                    OpenRecordsetEx(cnServerList, rsServers, "Select * from [" & TablePref & "tblServers] where [Domain Name]= " & Quotes(rLevel))

                                    If rsServers.State Then

                                        While Not rsServers.EOF

                                            ' Example: task T, report Perms, domain CORP with
                                            ' hosts FS1 and FS2 gives two rows with Src Name
                                            ' DCORP\FS1 and DCORP\FS2, RLevel Reports and STab
                                            ' Perms.
                                            cnSchedules.execute("Insert into [" & TablePref _
                                                    & "tblSchedules] ([TaskName],[Src Name],[RLevel],[STab],[Option]) Values (" &
                                                    Quotes(TaskName) & "," & Quotes("D" & rsServers("Domain Name").Value & "\" & rsServers("Host Name").Value) & "," & Quotes("Reports") & "," & Quotes(SourceName) & "," & Quotes("Selected") & ")")

                                            rsServers.MoveNext()

                                        End While
                                        rsServers.Close()

                                    End If

                                    ' The source row is removed even when no servers were found.
                                    ' The new rows have a 'D'-prefixed Src Name, so this delete
                                    ' does not match them.
                                    cnSchedules.execute("Delete from [" & TablePref & "tblSchedules] where [TaskName] = " & Quotes(TaskName) _
                                                & " And [Src Name] = " & Quotes(SourceName) & " And [RLevel] = " & Quotes(rLevel))
                                    ' Closed on each row and opened again by the next row that
                                    ' needs servers.
                                    cnServerList.Close()

                                End If
                            End If
                        End If
                        rsSchedules.MoveNext()

                    End While

                    rsSchedules.Close()

                End If

                ' Update All other fields to Selected For Backwards Compatibility
                cnSchedules.execute("Update [" & TablePref & "tblSchedules] set [Option] = " & Quotes("Selected") & " where [Option] is not null", ,
                             adExecuteNoRecords)
                'For Backwards Compatibility
                cnSchedules.execute("Update [" & TablePref & "tblSchedules] Set [Rlevel] = " & Quotes("Reports") & " Where [Option] is not null", , adExecuteNoRecords)
                ' Rows with a null Option get a 'D' prefix, for example Src Name X becomes DX,
                ' except rows whose RLevel is 'Domains'.
                cnSchedules.execute("Update [" & TablePref & "tblSchedules] Set [Src Name] = 'D' & [Src Name] Where [Option] is null and [RLevel] <> 'Domains'", ,
                              adExecuteNoRecords)
                cnSchedules.Close()
            End If
        Catch ex As Exception
            ' The exception is not rethrown, so callers see a normal return after every object is
            ' released.
            CloseIfOpen(rsDomains)
            CloseIfOpen(rsSchedules)
            CloseIfOpen(rsServers)
            CloseIfOpen(cnSchedules)
            CloseIfOpen(cnServerList)
            CloseIfOpen(cnDomainList)

        End Try

    End Sub

    ''' <summary>
    ''' Closes an ADO object only when its State is non-zero (open), ignores any error from Close,
    ''' and clears the caller's variable through ByRef, so it can be called on Nothing or called
    ''' twice.
    ''' </summary>
    Private Sub CloseIfOpen(ByRef obj As Object)
        Try
            If obj IsNot Nothing AndAlso obj.State <> 0 Then obj.Close()
        Catch
        End Try
        obj = Nothing
    End Sub

#End Region

End Class
