' Stores host lists for reports in tblHostsListForObjectEnum and schedule rows in tblSchedules,
' reading the MDB or SQL backend choice from ADConnectionManager.BackEndDatabase. The table
' writers share one sequence: open a connection, delete the current rows for the report and enum
' object type, open an empty recordset to get the table's columns, add one row per host, then
' close the recordset and the connection in nested Finally blocks. Search reports
' (gobjReportInfo.IsSearchReport) use the "Power Search" database and delete by TaskName instead
' of Report Name. Two functions wrap ScanProfile to read a profile's computer or domain list, log
' any error and return False.
Imports VB = Microsoft.VisualBasic
Imports NTFSAuditorCommon
Imports NTFSAuditorDomainScanner
Namespace ReportScheduling
Partial Friend Class DomainTreeForm
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Each node of varTree names a report, and every report gets the same host list from arrHosts,
    ''' tagged with varHostInputOption, in the TempScheduleInfo database. For example, a tree with 2
    ''' nodes and 3 hosts gives 2 deletes and 6 new rows. The method has no Catch, so a database
    ''' error goes to the caller after the Finally blocks close what was opened.
    ''' </summary>
    Private Sub ReplaceHostEntries(ByRef varTree As Object, ByRef varHostInputOption As String, ByRef arrHosts As List(Of String))

        Dim nodIndex As Short

        Dim objConnenumobj As Object = Nothing
        Dim objRSenumobj As Object = Nothing
        Dim blnErrEnumObj As Boolean = False
        Dim blnConnectionOpenEnumObj As Boolean = False

        Dim strTempReportNameEnum As String
        Dim strHostName As String
        Dim strTempReportName As String
        Dim strCopy As String
        ' Stays empty on backend MDB, so the bracketed name becomes just
        ' [tblHostsListForObjectEnum]. Backend SQL adds the table prefix from GetTableResName.
        Dim strDBTableName As String = String.Empty


        ' Only MDB and SQL are handled. With any other value no connection opens and the method
        ' does nothing.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objConnenumobj = CreateObject("ADODB.Connection")
            blnConnectionOpenEnumObj = OpenConnection(objConnenumobj, GObj_DataHandler.DbName("TempScheduleInfo"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            blnConnectionOpenEnumObj = OpenDBConnectionEx(objConnenumobj, GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            strDBTableName = GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If

        ' When the connection did not open, the Try is skipped, so the Finally never tries to
        ' close a connection that was not opened.
        If blnConnectionOpenEnumObj = True Then
            Try

            For nodIndex = 0 To varTree.Nodes.Count - 1

                ' varTree is typed Object, so Nodes and name are resolved by late binding at run
                ' time.
                strTempReportNameEnum = varTree.Nodes(nodIndex).name

                ' The delete runs before the recordset opens, so if the open fails this report is
                ' left with no host rows.
                objConnenumobj.Execute("Delete from [" & strDBTableName & "tblHostsListForObjectEnum] where [Report Name] = " & Quotes(strTempReportNameEnum) & " and [Enum Object Type] = " & Quotes(varHostInputOption), , adExecuteNoRecords)

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objRSenumobj = CreateObject("ADODB.Recordset")
                    ' The condition 1=2 matches no rows, which yields an empty but updatable
                    ' recordset whose columns are used for AddNew.
                    blnErrEnumObj = OpenRecordSet(objRSenumobj, "Select * from tblHostsListForObjectEnum where 1=2", objConnenumobj, DatabaseHelper.CursorType.adOpenForwardOnly, DatabaseHelper.LockType.adLockOptimistic)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    blnErrEnumObj = mGlob.OpenRecordsetEx(objConnenumobj, objRSenumobj, "Select * from [" & strDBTableName & "tblHostsListForObjectEnum] where 1=2")
                End If

                ' A True result here means the recordset opened and rows can be added.
                If blnErrEnumObj = True Then
                    Try

                    For Each strCopy In arrHosts

                        strHostName = Nothing
                        strTempReportName = strCopy
                        ' This takes the text after the first backslash: for "CORP\SRV01", InStr
                        ' returns 5 and Mid starts at 6, giving "SRV01". With no backslash, InStr
                        ' returns 0 and Mid starts at 1, giving the whole entry.
                        strHostName = VB.Mid(strTempReportName, InStr(strTempReportName, "\") + 1)
                        objRSenumobj.AddNew()
                        ' Host Name gets the list entry exactly as given, including any part
                        ' before a backslash.
                        objRSenumobj("Host Name") = strTempReportName
                        objRSenumobj("Report Name") = strTempReportNameEnum
                        objRSenumobj("Enum Object Type") = varHostInputOption
                        objRSenumobj.Update()

                    Next

                    Finally
                    ' The recordset is closed even when AddNew or Update throws, and the closing
                    ' call matches the backend that opened it.
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(objRSenumobj, True)
                    Else
                        CloseRecordsetEx(objRSenumobj)
                    End If
                    End Try

                End If

            Next

            Finally
            ' This runs after the inner recordset Finally, so the recordset is always closed
            ' before its connection.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(objConnenumobj)
            Else
                CloseDBConnectionEx(objConnenumobj)
            End If
            End Try

        End If

    End Sub

    ''' <summary>
    ''' The computer list and the count of entries read come back through the ByRef arguments,
    ''' filled by ScanProfile.GetProfileComputerList. The result is False when Initialize fails or
    ''' when any error occurs, because blnBoolean keeps its False default until the call returns.
    ''' </summary>
    Public Function GetComputerListForScanProfile(ByVal strProfileName As String, ByVal strDomainName As String, ByRef varComputerList As Object, ByRef varEntriesRead As Object) As Boolean

        On Error GoTo L1

        Dim blnBoolean As Boolean = False
        Dim objDomainScanner As ScanProfile
        objDomainScanner = New ScanProfile

        With objDomainScanner

            ' Initialize receives the application's current path and the path of the error log
            ' file, and the lookup runs only when Initialize returns True.
            If .Initialize(CurrentPath(), CurrentPath("NTFSSecurityAuditorErrorLog.Log")) = True Then

                blnBoolean = objDomainScanner.GetProfileComputerList(strProfileName, strDomainName, varComputerList, varEntriesRead)

            End If
        End With
' Both the normal path and the error path (via Resume L0) end here, so the scanner reference is
' always released before the result is returned.
L0:

        objDomainScanner = Nothing

        GetComputerListForScanProfile = blnBoolean
        Exit Function
' Any run-time error is logged with its number and description, and then control goes back to L0,
' so the caller sees False instead of an exception.
L1:
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterpriseWithShare", "GetComputerListForScanProfile")
        Resume L0
    End Function

    ''' <summary>
    ''' Works like GetComputerListForScanProfile but asks the profile for its domain list, so no
    ''' domain name is passed in.
    ''' </summary>
    Public Function GetDomainListForScanProfile(ByVal strProfileName As String, ByRef varDomainList As Object, ByRef varEntriesRead As Object) As Boolean

        On Error GoTo L1

        Dim blnBoolean As Boolean = False
        Dim objDomainScanner As ScanProfile
        objDomainScanner = New ScanProfile

        With objDomainScanner

            If .Initialize(CurrentPath(), CurrentPath("NTFSSecurityAuditorErrorLog.Log")) = True Then

                blnBoolean = objDomainScanner.GetProfileDomainList(strProfileName, varDomainList, varEntriesRead)

            End If
        End With
L0:

        objDomainScanner = Nothing

        GetDomainListForScanProfile = blnBoolean
        Exit Function
L1:
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterpriseWithShare", "GetDomainListForScanProfile")
        Resume L0
    End Function

    ''' <summary>
    ''' Stores the tree's nodes as the host list of one report. Here each node's Name is a host,
    ''' unlike ReplaceHostEntries where the nodes are reports. Once the rows are written and the
    ''' connection is closed, the report's host input option is saved as "from network". Any
    ''' exception is caught and logged, and the method returns without raising it.
    ''' </summary>
    Private Sub SaveReportHostEntries(ByRef varTree As Object, ByRef varHostInputOption As String, ByVal varRptType As String)

        Dim nodIndex As Short

        Dim objConPerm As Object = Nothing
        Dim objRSPerm As Object = Nothing
        Dim blnErrRSPerm As Boolean
        Dim strTempReportNamePerm As String = String.Empty
        Dim blnConnectionOpenPerm As Boolean = False
        Dim strHostNamePerm As String
        Dim strTempReportNamePermHost As String
        Dim strDBTableName As String = String.Empty

        blnErrRSPerm = False

        Try


            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objConPerm = CreateObject("ADODB.Connection")

                ' Ordinary reports use the "Reports" database and search reports use "Power
                ' Search". On SQL the table prefix comes from the same resource name.
                If gobjReportInfo.IsSearchReport = False Then
                    blnConnectionOpenPerm = OpenConnection(objConPerm, GObj_DataHandler.DbName("Reports"))
                Else
                    blnConnectionOpenPerm = OpenConnection(objConPerm, GObj_DataHandler.DbName("Power Search"))
                End If
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

                If gobjReportInfo.IsSearchReport = False Then
                    blnConnectionOpenPerm = OpenDBConnectionEx(objConPerm, GObj_DataHandler.SingleSQLDbName("Reports"))
                    strDBTableName = GObj_DataHandler.GetTableResName("Reports")
                Else
                    blnConnectionOpenPerm = OpenDBConnectionEx(objConPerm, GObj_DataHandler.SingleSQLDbName("Power Search"))
                    strDBTableName = GObj_DataHandler.GetTableResName("Power Search")
                End If

            End If

            If blnConnectionOpenPerm = True Then
                Try

                strTempReportNamePerm = varRptType

                If gobjReportInfo.IsSearchReport = False Then
                    objConPerm.Execute("Delete from [" & strDBTableName & "tblHostsListForObjectEnum] where [Report Name] = " & Quotes(strTempReportNamePerm) & " and [Enum Object Type] = " & Quotes(varHostInputOption), , adExecuteNoRecords)
                Else
                    objConPerm.Execute("Delete from [" & strDBTableName & "tblHostsListForObjectEnum] where [TaskName] = " & Quotes(gobjReportInfo.TempReportName) & " and [Enum Object Type] = " & Quotes(varHostInputOption), , adExecuteNoRecords)
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objRSPerm = CreateObject("ADODB.Recordset")
                    blnErrRSPerm = OpenRecordSet(objRSPerm, "Select * from [" & strDBTableName & "tblHostsListForObjectEnum] where 1=2", objConPerm, DatabaseHelper.CursorType.adOpenForwardOnly, DatabaseHelper.LockType.adLockOptimistic)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    blnErrRSPerm = mGlob.OpenRecordsetEx(objConPerm, objRSPerm, "Select * from [" & strDBTableName & "tblHostsListForObjectEnum] where 1=2")
                End If

                If blnErrRSPerm = True Then
                    Try

                    For nodIndex = 0 To varTree.Nodes.Count - 1
                        strHostNamePerm = Nothing

                        ' The full node Name goes into Host Name, with any text before a backslash
                        ' kept.
                        strTempReportNamePermHost = varTree.Nodes(nodIndex).Name
                        strHostNamePerm = VB.Mid(strTempReportNamePermHost, InStr(strTempReportNamePermHost, "\") + 1)
                        objRSPerm.AddNew()
                        If gobjReportInfo.IsSearchReport = True Then
                            objRSPerm("TaskName") = gobjReportInfo.TempReportName
                        End If
                        objRSPerm("Host Name") = strTempReportNamePermHost
                        objRSPerm("Report Name") = strTempReportNamePerm
                        objRSPerm("Enum Object Type") = varHostInputOption
                        objRSPerm.Update()
                    Next

                    Finally
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(objRSPerm, True)
                    Else
                        CloseRecordsetEx(objRSPerm)
                    End If
                    End Try
                End If

                Finally
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(objConPerm)
                Else
                    CloseDBConnectionEx(objConPerm)
                End If
                End Try

                ' This runs only when the connection opened and the whole write and close sequence
                ' finished without an exception, because an exception jumps to the outer Catch. It
                ' gets the same report name, search flag and task name used for the rows above.
                SavePermissionReportHostInputOption(strTempReportNamePerm, ReportConstants.HostInputOption2.HostInputOptionFromNetwork, Nothing, vbNullString, 0, gobjReportInfo.IsSearchReport, gobjReportInfo.TempReportName)

            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterpriseWithShare", "AddServerForPermissreportindb_interactive")
        End Try

    End Sub

    ''' <summary>
    ''' Same delete-then-insert sequence as SaveReportHostEntries, but the hosts come from
    ''' arrTempReportNames and the report name from varTreeName. It does not save a host input
    ''' option and does not catch exceptions, so a database error reaches the caller after the
    ''' connection is closed.
    ''' </summary>
    Private Sub InsertHostEntries(ByRef varHostInputOption As String, ByRef arrTempReportNames As List(Of String), ByVal varTreeName As String)


        Dim objConEnum As Object = Nothing

        Dim objRSEnum As Object = Nothing
        Dim blnErrEnum As Boolean = False
        Dim blnConnectionEnumOpen As Boolean = False
        Dim strTempReportNameEnum As String
        Dim strHostNameEnum As String
        Dim strCopy As String
        Dim strTempReportName As String
        Dim strDBTableName As String = String.Empty

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objConEnum = CreateObject("ADODB.Connection")

            If gobjReportInfo.IsSearchReport = False Then
                blnConnectionEnumOpen = OpenConnection(objConEnum, GObj_DataHandler.DbName("Reports"))
            Else
                blnConnectionEnumOpen = OpenConnection(objConEnum, GObj_DataHandler.DbName("Power Search"))
            End If

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

            If gobjReportInfo.IsSearchReport = False Then
                blnConnectionEnumOpen = OpenDBConnectionEx(objConEnum, GObj_DataHandler.SingleSQLDbName("Reports"))
                strDBTableName = GObj_DataHandler.GetTableResName("Reports")
            Else
                blnConnectionEnumOpen = OpenDBConnectionEx(objConEnum, GObj_DataHandler.SingleSQLDbName("Power Search"))
                strDBTableName = GObj_DataHandler.GetTableResName("Power Search")
            End If

        End If

        If blnConnectionEnumOpen = True Then
            Try

            strTempReportNameEnum = varTreeName

            If gobjReportInfo.IsSearchReport = False Then
                objConEnum.Execute("Delete from [" & strDBTableName & "tblHostsListForObjectEnum] where [Report Name] = " & Quotes(strTempReportNameEnum) & " and [Enum Object Type] = " & Quotes(varHostInputOption), , adExecuteNoRecords)
            Else
                objConEnum.Execute("Delete from [" & strDBTableName & "tblHostsListForObjectEnum] where [TaskName] = " & Quotes(gobjReportInfo.TempReportName) & " and [Enum Object Type] = " & Quotes(varHostInputOption), , adExecuteNoRecords)
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objRSEnum = CreateObject("ADODB.Recordset")
                ' For MDB, strDBTableName is empty, so this unbracketed name names the same table
                ' as the bracketed one used on SQL.
                blnErrEnum = OpenRecordSet(objRSEnum, "Select * from tblHostsListForObjectEnum where 1=2", objConEnum, DatabaseHelper.CursorType.adOpenForwardOnly, DatabaseHelper.LockType.adLockOptimistic)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnErrEnum = mGlob.OpenRecordsetEx(objConEnum, objRSEnum, "Select * from [" & strDBTableName & "tblHostsListForObjectEnum] where 1=2")
            End If


            If blnErrEnum = True Then
                Try

                For Each strCopy In arrTempReportNames
                    strHostNameEnum = Nothing
                    strTempReportName = strCopy
                    strHostNameEnum = VB.Mid(strTempReportName, InStr(strTempReportName, "\") + 1)
                    objRSEnum.AddNew()
                    ' Only search-report rows carry TaskName, which matches the TaskName delete
                    ' above.
                    If gobjReportInfo.IsSearchReport = True Then
                        objRSEnum("TaskName") = gobjReportInfo.TempReportName
                    End If
                    objRSEnum("Host Name") = strTempReportName
                    objRSEnum("Report Name") = strTempReportNameEnum
                    objRSEnum("Enum Object Type") = varHostInputOption
                    objRSEnum.Update()
                Next

                Finally
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(objRSEnum, True)
                Else
                    CloseRecordsetEx(objRSEnum)
                End If
                End Try

            End If

            Finally
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(objConEnum)
            Else
                CloseDBConnectionEx(objConEnum)
            End If
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Always uses OpenDBConnectionEx and the SQL table prefix, whatever BackEndDatabase is. For
    ''' each tree node, which is a report name, it removes that report's tblSchedules rows, saves
    ''' the host input settings, and inserts one new schedule row. On any error it logs and jumps to
    ''' L0, so the remaining nodes are not processed.
    ''' </summary>
    Private Sub ApplyProfileToSchedules(ByRef varTree As Object, ByRef varHostInputOption As ReportConstants.HostInputOption2, ByRef varHostInputTextBox As String, ByRef varHostInputSelection As ReportConstants.HostListType)

        On Error GoTo L1

        Dim nodIndex As Short
        Dim objConenumobj As Object = Nothing
        Dim objRSenumobj As Object = Nothing

        Dim strTempReportNameEnum As String
        Dim strDBTableName As String = String.Empty

        If OpenDBConnectionEx(objConenumobj, GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")) = True Then

            strDBTableName = GObj_DataHandler.GetTableResName("TempScheduleInfo")

            For nodIndex = 0 To varTree.Nodes.Count - 1

                strTempReportNameEnum = varTree.Nodes(nodIndex).Name

                ' Removing every row with this STab before the insert leaves exactly one schedule
                ' row per report once the loop succeeds.
                objConenumobj.Execute("Delete from [" & strDBTableName & "tblSchedules] where [STab] = " & Quotes(strTempReportNameEnum), , adExecuteNoRecords)

                ' The host input option, text and selection are saved for this report before its
                ' new schedule row is written.
                SetReportHostInputOption(strTempReportNameEnum, Nothing, True, varHostInputOption, varHostInputTextBox, varHostInputSelection)

                If mGlob.OpenRecordsetEx(objConenumobj, objRSenumobj, "SELECT * FROM [" & strDBTableName & "tblSchedules] WHERE 1=2") Then
                    objRSenumobj.AddNew()
                    ' The host input text box value is stored as Src Name.
                    objRSenumobj("Src Name") = varHostInputTextBox

                    Dim rptlevel As String
                    ' RLevel is the part before the first hyphen. For "Share-Daily", InStr returns
                    ' 6 and Mid(1, 5) gives "Share". A name without a hyphen is used whole.
                    If strTempReportNameEnum.Contains("-") Then
                        rptlevel = VB.Mid(strTempReportNameEnum, 1, InStr(strTempReportNameEnum, "-") - 1)
                    Else
                        rptlevel = strTempReportNameEnum
                    End If

                    objRSenumobj("RLevel") = rptlevel
                    objRSenumobj("STab") = strTempReportNameEnum
                    objRSenumobj("Host Input Option") = varHostInputOption
                    objRSenumobj.Update()
                    ' The recordset is closed on each pass so the same variable can be reopened
                    ' for the next node.
                    objRSenumobj.Close()
                End If
            Next

        End If
' Both normal and error exits pass through here, and the recordset variable is closed before the
' connection.
L0:
        CloseDBConnectionEx(objRSenumobj)
        CloseDBConnectionEx(objConenumobj)
        Exit Sub
L1:
        ' The error is logged with its number and description, and Resume L0 then releases the
        ' objects instead of raising an exception to the caller.
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterpriseWithShare", "ApplyScanProfileToSelectedReportsSQL")
        Resume L0
    End Sub
End Class
End Namespace
