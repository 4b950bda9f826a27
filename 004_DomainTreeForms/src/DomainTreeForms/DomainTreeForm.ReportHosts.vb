' Writes the hosts chosen for reports into the tblHostsListForObjectEnum table, and fetches
' computer or domain lists for a named scan profile. Each save method opens an ADO connection
' whose kind follows ADConnectionManager.BackEndDatabase: either an MDB file, or an SQL database
' whose table names get a prefix. For a report it then deletes the rows for one enum object type
' and appends one row per host through a recordset opened empty. Connections and recordsets are
' closed in Finally blocks by the helper matching the same backend setting, so that setting must
' not change during a call. Trees and nodes are reached late bound, which Option Strict Off
' permits.
Option Strict Off
Option Explicit On

Imports NTFSAuditorManager
Imports Microsoft.VisualBasic.Compatibility

Namespace DomainTreeForms
Partial Public Class DomainTreeForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Gives every report node in reportTree the same host list, the Name of each node in hostTree,
    ''' for enumObjectType in the TempScheduleInfo store. It then saves each report's host input
    ''' option as taken from the network. With zero report nodes nothing is written. With zero host
    ''' nodes, each report's old rows are still deleted and none are added. An exception partway
    ''' skips the remaining reports, but the outer Finally still closes the connection.
    ''' </summary>
    Private Sub SaveScheduleHostInputs(ByRef reportTree As Object, ByRef hostTree As Object, ByRef enumObjectType As String)

        Dim isConnected As Boolean
        Dim reportIndex As Short
        Dim hostIndex As Short
        Dim connection As Object = Nothing
        Dim recordset As Object = Nothing
        Dim isRecordsetOpen As Boolean
        Dim hostName As String
        Dim reportName As String = String.Empty
        isConnected = False
        isRecordsetOpen = False
        ' Stays empty on MDB because only the SQL branch fills it, so the table names built below
        ' are unprefixed there.
        Dim tablePrefix As String = String.Empty
        Dim shortHostName As String

        ' A backend value other than MDB or SQL leaves isConnected False, and the method then
        ' writes nothing.
        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then


            connection = CreateObject("ADODB.Connection")
            isConnected = NTFSAuditorCommon.mGlob.OpenConnection(connection, _dataHandler.DbName("TempScheduleInfo"))

        ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then


            isConnected = NTFSAuditorCommon.mGlob.OpenDBConnectionEx(connection, _dataHandler.SingleSQLDbName("TempScheduleInfo"))
            tablePrefix = _dataHandler.GetTableResName("TempScheduleInfo")

        End If
        If isConnected Then
            Try
            For reportIndex = 0 To reportTree.Nodes.Count - 1
                ' The node's Name, not its displayed text, is what gets stored and matched as
                ' Report Name.
                reportName = reportTree.Nodes(reportIndex).name

                ' Deleting first makes a re-save replace the report's earlier rows for this object
                ' type instead of adding to them.
                connection.Execute("Delete from [" & tablePrefix & "tblHostsListForObjectEnum] where [Report Name] = " & _
                            DomainScanFunctions.Quotes((reportName)) & " and [Enum Object Type] = " & DomainScanFunctions.Quotes(enumObjectType), , adExecuteNoRecords)

                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then

                    recordset = CreateObject("ADODB.Recordset")
                    ' The condition 1=2 matches no row, so the recordset opens with the table's
                    ' columns and no data and serves only as a target for AddNew.
                    isRecordsetOpen = NTFSAuditorCommon.mGlob.OpenRecordSet(recordset, "Select * from tblHostsListForObjectEnum where 1=2", _
                                                                 connection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, _
                                                                 NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic, _
                                                                 NTFSAuditorCommon.mGlob.CursorLocationEnum.adUseClient)


                ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then


                    ' On SQL, OpenRecordsetEx fills recordset from the open connection, using the
                    ' same prefixed table name as the delete above.
                    isRecordsetOpen = NTFSAuditorCommon.mGlob.OpenRecordsetEx(connection, recordset, _
                                                                    "Select * from [" & tablePrefix & _
                                                                    "tblHostsListForObjectEnum] where 1=2")
                End If

                ' If the recordset failed to open, this report's rows are already deleted and it
                ' is left with none, though its input option is still saved below.
                If isRecordsetOpen Then
                    Try

                    For hostIndex = 0 To hostTree.Nodes.Count - 1
                        shortHostName = Nothing
                        hostName = hostTree.Nodes(hostIndex).Name
                        ' Mid from InStr plus one keeps the text after the first backslash, so
                        ' "DOM\PC1" gives "PC1". With no backslash InStr returns 0 and the whole
                        ' name is kept.
                        shortHostName = Mid((hostName), InStr((hostName), "\") + 1)
                        ' Each AddNew and Update pair writes one row, and Update saves it before
                        ' the next AddNew starts another.
                        recordset.AddNew()
                        recordset("Host Name") = hostName
                        recordset("Report Name") = reportName
                        recordset("Enum Object Type") = enumObjectType
                        recordset.Update()

                    Next
                    Finally
                    ' The close helper is chosen by the same backend test used when opening, and
                    ' this runs even when a row write throws.
                    If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then

                        NTFSAuditorCommon.mGlob.CloseRecordset(recordset, True)

                    Else

                        NTFSAuditorCommon.mGlob.CloseRecordsetEx(recordset)

                    End If
                    End Try
                End If
                ' Saved under the Name of every report node, as its hosts are; skipped entirely when
                ' the connection failed.
                SaveReportHostInputOption(reportName, Nothing, True, NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork, String.Empty, NTFSAuditorCommon.mVariables.ScanProfileTypeEnum.spTypeUnknown)
            Next

            Finally
            ' Runs whether the report loop finished or threw; an exception still reaches the
            ' caller after the connection is closed.
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then

                NTFSAuditorCommon.mGlob.CloseConnection(connection)

            Else

                NTFSAuditorCommon.mGlob.CloseDBConnectionEx(connection)

            End If
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Uses the same delete-then-insert save as SaveScheduleHostInputs, but the hosts come from a
    ''' list of strings, each report node getting every entry, and no host input option is saved. An
    ''' empty hostList leaves each report with no rows for this type. A Nothing hostList throws
    ''' inside the inner Try, after that report's rows were deleted, and both Finally blocks then
    ''' close the recordset and connection.
    ''' </summary>
    Private Sub SaveEnumObjectHosts(ByRef reportTree As Object, ByRef enumObjectType As String, ByRef hostList As List(Of String))

        Dim isConnected As Boolean
        Dim reportIndex As Short
        Dim connection As Object = Nothing
        Dim recordset As Object = Nothing
        isConnected = False
        Dim isRecordsetOpen As Boolean = False
        Dim hostName, reportName As String
        Dim tablePrefix As String = String.Empty
        Dim shortHostName, host As String

        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then


            connection = CreateObject("ADODB.Connection")
            isConnected = NTFSAuditorCommon.mGlob.OpenConnection(connection, _dataHandler.DbName("TempScheduleInfo"))

        ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then


            isConnected = NTFSAuditorCommon.mGlob.OpenDBConnectionEx(connection, _dataHandler.SingleSQLDbName("TempScheduleInfo"))
            tablePrefix = _dataHandler.GetTableResName("TempScheduleInfo")

        End If
        If isConnected Then
            Try
            For reportIndex = 0 To reportTree.Nodes.Count - 1
                reportName = reportTree.Nodes(reportIndex).name

                ' Report name and object type reach the SQL text only through
                ' DomainScanFunctions.Quotes, and the delete is limited to this report and this
                ' enum object type.
                connection.Execute("Delete from [" & tablePrefix & "tblHostsListForObjectEnum] where [Report Name] = " & _
                            DomainScanFunctions.Quotes((reportName)) & " and [Enum Object Type] = " & DomainScanFunctions.Quotes((enumObjectType)), , adExecuteNoRecords)

                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then


                    recordset = CreateObject("ADODB.Recordset")
                    isRecordsetOpen = NTFSAuditorCommon.mGlob.OpenRecordSet(recordset, "Select * from tblHostsListForObjectEnum where 1=2", _
                                                connection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, _
                                                NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic, _
                                                NTFSAuditorCommon.mGlob.CursorLocationEnum.adUseClient)


                ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then


                    isRecordsetOpen = NTFSAuditorCommon.mGlob.OpenRecordsetEx(connection, recordset, _
                                                                    "Select * from [" & tablePrefix & _
                                                                    "tblHostsListForObjectEnum] where 1=2")

                End If

                ' When the recordset fails to open, this report ends with no rows for the type,
                ' and the loop moves on to the next report.
                If isRecordsetOpen Then
                    Try

                    For Each host In hostList
                        shortHostName = Nothing
                        hostName = host

                        ' Same derivation as in SaveScheduleHostInputs: "DOM\PC1" gives "PC1", and
                        ' a name without a backslash is kept whole.
                        shortHostName = Mid((hostName), InStr((hostName), "\") + 1)

                        recordset.AddNew()
                        recordset("Host Name") = hostName
                        recordset("Report Name") = reportName
                        recordset("Enum Object Type") = enumObjectType
                        recordset.Update()
                    Next

                    Finally
                    If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then


                        NTFSAuditorCommon.mGlob.CloseRecordset(recordset, True)

                    Else


                        NTFSAuditorCommon.mGlob.CloseRecordsetEx(recordset)

                    End If
                    End Try
                End If

            Next
            Finally
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then


                NTFSAuditorCommon.mGlob.CloseConnection(connection)

            Else


                NTFSAuditorCommon.mGlob.CloseDBConnectionEx(connection)

            End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the ScanProfile initializes and GetProfileComputerList itself reports
    ''' success. The computers and their count come back through varComputerList and varEntriesRead.
    ''' A runtime error is logged under this method's name and control resumes at ExitFunction.
    ''' Because blnReturn is assigned only by the lookup, any error yields False.
    ''' </summary>
    Public Function GetComputerListForScanProfile(ByVal strProfileName As String, ByVal strDomainName As String, ByRef varComputerList As Object, ByRef varEntriesRead As Object) As Boolean
        Dim mobjScanProfile As NTFSAuditorDomainScanner.ScanProfile
        On Error GoTo ErrDesc
        Dim blnReturn As Boolean

        ' Cleared before the lookup so a message left by an earlier call does not remain.
        NTFSAuditorCommon.mAuditing.gstrErrorMessage = String.Empty

        blnReturn = False

        mobjScanProfile = New NTFSAuditorDomainScanner.ScanProfile

        With mobjScanProfile

            ' Initialize receives the program folder and the error log path beneath it, with the
            ' third argument empty. If it returns False, the lookup is skipped and the function
            ' returns False.
            If .Initialize(NTFSAuditorCommon.mGlob.CurrentPath(".\"), NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log"), "") Then
                blnReturn = mobjScanProfile.GetProfileComputerList(strProfileName, _
                            strDomainName, varComputerList, varEntriesRead)
            End If

        End With

ExitFunction:
        ' Reached on both the normal path and after an error, since the handler resumes here, so
        ' the profile object is always released.
        mobjScanProfile = Nothing
        GetComputerListForScanProfile = blnReturn
        Exit Function

ErrDesc:
        ' The source tag given to the log is a fixed string and does not name this form.
        NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterpriseWithShare", "GetComputerListForScanProfile")
        Resume ExitFunction
    End Function

    ''' <summary>
    ''' Follows the same flow as GetComputerListForScanProfile, without a domain argument, returning
    ''' the profile's domains and their count through varDomainList and varEntriesRead. It returns
    ''' False on a failed initialization or on any error, which is logged.
    ''' </summary>
    Public Function GetDomainListForScanProfile(ByVal strProfileName As String, ByRef varDomainList As Object, ByRef varEntriesRead As Object) As Boolean
        Dim mobjScanProfile As NTFSAuditorDomainScanner.ScanProfile
        On Error GoTo ErrDesc
        Dim blnReturn As Boolean

        NTFSAuditorCommon.mAuditing.gstrErrorMessage = String.Empty

        blnReturn = False

        mobjScanProfile = New NTFSAuditorDomainScanner.ScanProfile

        With mobjScanProfile

            If .Initialize(NTFSAuditorCommon.mGlob.CurrentPath(".\"), NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log"), "") Then
                blnReturn = .GetProfileDomainList(strProfileName, varDomainList, varEntriesRead)
            End If

        End With

ExitFunction:
        mobjScanProfile = Nothing
        GetDomainListForScanProfile = blnReturn
        Exit Function

ErrDesc:
        NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterpriseWithShare", "GetDomainListForScanProfile")
        Resume ExitFunction
    End Function

    ''' <summary>
    ''' Saves the host nodes of hostTree for the single report strReportName. The store is Reports,
    ''' or Power Search when gobjReportInfo.IsSearchReport is True. After the connection is closed,
    ''' it saves the report's host input option, passing the search flag and TempReportName along.
    ''' If anything inside the Try throws, that option save is skipped, because the exception leaves
    ''' the method once the Finally has run.
    ''' </summary>
    Private Sub SavePermissionReportHosts(ByRef hostTree As Object, ByRef enumObjectType As String, ByVal strReportName As String)

        Dim isConnected As Boolean
        Dim hostIndex As Short
        Dim connection As Object = Nothing
        Dim recordset As Object = Nothing
        Dim isRecordsetOpen As Boolean, hostName As String
        Dim reportName As String = String.Empty
        isConnected = False
        isRecordsetOpen = False
        Dim tablePrefix As String = String.Empty
        Dim shortHostName As String

        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then


            connection = CreateObject("ADODB.Connection")
            ' IsSearchReport is read again for the delete and for each row, so it must stay
            ' unchanged during the call or the store, the deleted rows and the filled columns
            ' would disagree.
            If gobjReportInfo.IsSearchReport = False Then
                isConnected = NTFSAuditorCommon.mGlob.OpenConnection(connection, _dataHandler.DbName("Reports"))
            Else
                isConnected = NTFSAuditorCommon.mGlob.OpenConnection(connection, _dataHandler.DbName("Power Search"))
            End If

        ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then

            If gobjReportInfo.IsSearchReport = False Then
                isConnected = NTFSAuditorCommon.mGlob.OpenDBConnectionEx(connection, _dataHandler.SingleSQLDbName("Reports"))
                tablePrefix = _dataHandler.GetTableResName("Reports")
            Else
                isConnected = NTFSAuditorCommon.mGlob.OpenDBConnectionEx(connection, _dataHandler.SingleSQLDbName("Power Search"))
                tablePrefix = _dataHandler.GetTableResName("Power Search")
            End If

        End If

        If isConnected Then
            Try
            reportName = strReportName
            ' Search reports are keyed by TaskName holding TempReportName, so their old rows are
            ' deleted by that value; regular reports are deleted by Report Name.
            If gobjReportInfo.IsSearchReport = False Then
                connection.Execute("Delete from [" & tablePrefix & "tblHostsListForObjectEnum] where [Report Name] = " & _
                DomainScanFunctions.Quotes((reportName)) & " and [Enum Object Type] = " & DomainScanFunctions.Quotes(enumObjectType), , adExecuteNoRecords)
            Else
                connection.Execute("Delete from [" & tablePrefix & "tblHostsListForObjectEnum] where [TaskName] = " & _
                DomainScanFunctions.Quotes(gobjReportInfo.TempReportName) & " and [Enum Object Type] = " & DomainScanFunctions.Quotes(enumObjectType), , adExecuteNoRecords)
            End If

            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then


                recordset = CreateObject("ADODB.Recordset")
                ' This MDB query includes tablePrefix, which is still empty on that backend, so
                ' the table name matches the one used in the other methods.
                isRecordsetOpen = NTFSAuditorCommon.mGlob.OpenRecordSet(recordset, "Select * from [" & tablePrefix & "tblHostsListForObjectEnum] where 1=2", _
                                            connection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, _
                                            NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic, _
                                            NTFSAuditorCommon.mGlob.CursorLocationEnum.adUseClient)


            ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then


                isRecordsetOpen = NTFSAuditorCommon.mGlob.OpenRecordsetEx(connection, recordset, _
                                                               "Select * from [" & tablePrefix & "tblHostsListForObjectEnum] where 1=2")

            End If
            If isRecordsetOpen Then
                Try

                For hostIndex = 0 To hostTree.Nodes.Count - 1
                    shortHostName = Nothing
                    hostName = hostTree.Nodes(hostIndex).Name

                    shortHostName = Mid((hostName), InStr((hostName), "\") + 1)

                    recordset.AddNew()
                    ' Only search reports fill TaskName, the column the delete above used for
                    ' them, so a later save of the same task finds and replaces these rows.
                    If gobjReportInfo.IsSearchReport = True Then recordset("TaskName") = gobjReportInfo.TempReportName
                    recordset("Host Name") = hostName
                    recordset("Report Name") = reportName
                    recordset("Enum Object Type") = enumObjectType
                    recordset.Update()
                Next
                Finally
                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then


                    NTFSAuditorCommon.mGlob.CloseRecordset(recordset, True)

                Else


                    NTFSAuditorCommon.mGlob.CloseRecordsetEx(recordset)

                End If
                End Try
            End If
            Finally
            ' Closes the connection before the option save below, whether or not the host writes
            ' completed.
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then


                NTFSAuditorCommon.mGlob.CloseConnection(connection)

            Else


                NTFSAuditorCommon.mGlob.CloseDBConnectionEx(connection)

            End If
            End Try

            ' Runs after the connection is closed, whereas SaveScheduleHostInputs saves its option
            ' while its connection is still open. reportName equals strReportName at this point.
            SavePermissionReportHostInputOption(reportName, NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork, String.Empty, NTFSAuditorCommon.mVariables.ScanProfileTypeEnum.spTypeUnknown, 0, gobjReportInfo.IsSearchReport, gobjReportInfo.TempReportName)
        End If
    End Sub

End Class
End Namespace
