Imports NTFSAuditorCommon
Imports App.SystemReport.DatabaseHelpers
Imports System.Runtime.InteropServices
Imports System.Security.AccessControl
Partial Public Class DataHandler

#Region "Private Functions"


    Private Sub SyncScheduleRecords(ByRef DB As String, ByVal TablePref As String)

        Dim isUsed As Boolean
        Dim mDomains As Object = Nothing
        Dim mDomainsServers As Object = Nothing
        Dim mco As Object = Nothing
        Dim mcoTemp As Object
        Dim mcoDo As Object = Nothing
        Dim mcoDomain As Object = Nothing
        Dim SourceName As String
        Dim STab As String
        Dim rLevel As String

        Try
            If Not OpenDBConnectionEx(mcoDo, DB) Then Exit Sub
            If Not OpenDBConnectionEx(mDomains, SingleSQLDbName("DomainList")) Then Exit Sub
            ZapSQLTable("[" & TablePref & "tblServers]", SingleSQLDbName("ServerList"), "")
            ZapSQLTable("[" & TablePref & "tblDomains]", SingleSQLDbName("ServerList"), "")

            If mcoDo.State Then
                ' Single rows are dropped before any expansion, so none of them reach the final
                ' Option update.
                mcoDo.execute("Delete from [" & TablePref & "tblSchedules] where [Option] = " & Quotes("Single"))
                'Open the existing tblSchedules -> 
                mcoTemp = CreateObject("ADODB.Recordset")
                mcoTemp.CursorLocation = CursorLocationEnum.adUseClient
                OpenRecordsetExWithLocation(mcoDo, mco, "Select * from [" & TablePref & "tblSchedules] where [Option] = " & Quotes("All"), CursorLocationEnum.adUseClient)

                If mco.State Then

                    If Not mco.EOF Then

                        ' The domain list is filled only when at least one All row exists, since
                        ' only that pass reads tblDomains.
                        If Not HasData("Select * from [" & TablePref & "tblDomains]", IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, DbName("DomainList"), SingleSQLDbName("DomainList"))) Then Call EnsureDomainList(True)

                    End If

                    ' The client-side cursor iterates a fetched copy, so rows inserted or deleted
                    ' through mcoDo during the loop do not change what it visits.
                    While Not mco.EOF

                        rLevel = Nothing
                        STab = Nothing
                        SourceName = mco("Src Name").Value
                        Dim TaskName As String = mco("TaskName").Value

                        OpenRecordsetEx(mDomains, mcoTemp, "Select * from [" & TablePref & "tblDomains]")
                        If mcoTemp.State Then

                            While Not mcoTemp.EOF

                                mcoDo.execute("Insert into [" & TablePref _
                                         & "tblSchedules] ([TaskName],[Src Name],[RLevel],[Option]) Values (" &
                                         Quotes(TaskName) & "," & Quotes(SourceName) & "," & Quotes(mcoTemp("Domain Name").Value) & "," & Quotes("Selected") & ")")

                                mcoTemp.MoveNext()
                            End While
                            mcoTemp.Close()
                        End If

                        ' Runs even when no domain row was read, so an All task with no known
                        ' domains loses its entry.
                        mcoDo.execute("Delete from [" & TablePref & "tblSchedules] where [TaskName] = " & Quotes(TaskName) & " And [Src Name] = " & Quotes(SourceName) _
                                   & " And [Option] = " & Quotes("All"))

                        mco.MoveNext()

                    End While

                    mco.Close()
                    mDomains.Close()

                End If

                'Open the existing tblSchedules where [Option] is not All-> 
                OpenRecordsetExWithLocation(mcoDo, mco, "Select * from [" & TablePref & "tblSchedules] where [Option] <> " & Quotes("All"), CursorLocationEnum.adUseClient)

                If mco.State Then

                    While Not mco.EOF

                        rLevel = Nothing
                        STab = Nothing
                        SourceName = mco("Src Name").Value
                        Dim TaskName As String = mco("TaskName").Value
                        STab = Nvl(mco("STab").Value, "")
                        If ISEmpty(STab) Then rLevel = mco("RLevel").Value
                        If Not ISEmpty(STab) Then
                            ' Swaps the two columns, so Src Name X with STab Y becomes Src Name Y
                            ' with STab X. 128 is adExecuteNoRecords.
                            mcoDo.execute("Update [" & TablePref & "tblSchedules] Set [Src Name] = " & Quotes(STab) _
                                         & ", [STab] = " & Quotes(SourceName) & " Where [TaskName] = " & Quotes(TaskName) & " And [Src Name] = " & Quotes(SourceName) _
                                         & "And [STab] = " & Quotes(STab),
                                         , adExecuteNoRecords)

                        Else

                            isUsed = False
                            Dim r As New Reports()
                            isUsed = r.IsOnlyDomainReport(SourceName)
                            If isUsed Then
                                ' Domain-only reports get the domain as Src Name and the report
                                ' name in STab. RLevel is reset to Reports further down.
                                mcoDo.execute("Update [" & TablePref & "tblSchedules] Set [Src Name] = " & Quotes(rLevel) _
                                         & ", [STab] = " & Quotes(SourceName) & " Where [TaskName] = " & Quotes(TaskName) & " And [Src Name] = " & Quotes(SourceName) _
                                         & " And [RLevel] = " & Quotes(rLevel),
                                         , adExecuteNoRecords)

                            Else
                                If Not HasData("Select * from [" & TablePref & "tblServers] where [Domain name]=" & Quotes(rLevel), IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, DbName("ServerList"), SQLDbName("ServerList"))) Then LoadDomainComputers(rLevel)

                                'Save any New Server to tblServer on ServerList.mdb
                                If Not OpenDBConnectionEx(mDomainsServers, SingleSQLDbName("ServerList")) Then
                                    CloseIfOpen(mco)
                                    CloseIfOpen(mcoDo)
                                    Exit Sub
                                End If
                                If mDomainsServers.State Then

                                    'Open Domains &Server
                                    OpenRecordsetEx(mDomainsServers, mcoDomain, "Select * from [" & TablePref & "tblServers] where [Domain Name]= " & Quotes(rLevel))

                                    If mcoDomain.State Then

                                        While Not mcoDomain.EOF

                                            ' Src Name is a D prefix, the domain and the host:
                                            ' domain CORP and host FS01 give DCORP\FS01. The
                                            ' report name moves to STab.
                                            mcoDo.execute("Insert into [" & TablePref _
                                                    & "tblSchedules] ([TaskName],[Src Name],[RLevel],[STab],[Option]) Values (" &
                                                    Quotes(TaskName) & "," & Quotes("D" & mcoDomain("Domain Name").Value & "\" & mcoDomain("Host Name").Value) & "," & Quotes("Reports") & "," & Quotes(SourceName) & "," & Quotes("Selected") & ")")

                                            mcoDomain.MoveNext()

                                        End While
                                        mcoDomain.Close()

                                    End If

                                    ' Also runs when the domain has no servers, so that entry goes
                                    ' without a replacement.
                                    mcoDo.execute("Delete from [" & TablePref & "tblSchedules] where [TaskName] = " & Quotes(TaskName) _
                                                & " And [Src Name] = " & Quotes(SourceName) & " And [RLevel] = " & Quotes(rLevel))
                                    mDomainsServers.Close()

                                End If
                            End If
                        End If
                        mco.MoveNext()

                    End While

                    mco.Close()

                End If

                ' Update All other fields to Selected For Backwards Compatibility
                mcoDo.execute("Update [" & TablePref & "tblSchedules] set [Option] = " & Quotes("Selected") & " where [Option] is not null", ,
                             adExecuteNoRecords)
                'For Backwards Compatibility
                mcoDo.execute("Update [" & TablePref & "tblSchedules] Set [Rlevel] = " & Quotes("Reports") & " Where [Option] is not null", , adExecuteNoRecords)
                ' Touches only rows with a null Option, which none of the earlier updates change.
                ' The & here is Jet/Access string concatenation, so a Src Name of CORP becomes
                ' DCORP.
                mcoDo.execute("Update [" & TablePref & "tblSchedules] Set [Src Name] = 'D' & [Src Name] Where [Option] is null and [RLevel] <> 'Domains'", ,
                              adExecuteNoRecords)
                mcoDo.Close()
            End If
        Catch ex As Exception
            ' The exception is not rethrown, so the caller cannot tell that the sync stopped
            ' partway.
            CloseIfOpen(mcoTemp)
            CloseIfOpen(mco)
            CloseIfOpen(mcoDomain)
            CloseIfOpen(mcoDo)
            CloseIfOpen(mDomainsServers)
            CloseIfOpen(mDomains)

        End Try

    End Sub

    Private Sub CloseIfOpen(ByRef obj As Object)
        Try
            If obj IsNot Nothing AndAlso obj.State <> 0 Then obj.Close()
        Catch
        End Try
        obj = Nothing
    End Sub

#End Region

End Class
