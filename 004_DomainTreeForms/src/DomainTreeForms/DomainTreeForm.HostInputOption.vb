' Keeps each report's host input settings (the host input option, scan profile name and profile
' type) in a tblReportHostInputSettings table, and adds a few tree view and combo box helpers for
' the domain tree form. SetReportHostInputOption writes to the schedule stores and
' GetReportHostInputOption reads from them, and both filter by the same report name and optional
' task name. SavePermissionReportHostInputOption handles report and search report settings: it
' clears their old rows and passes the scan-profile case to SetPermissionReportHostInputOption.
' Each database routine picks the MDB or SQL path from BackEndDatabase. The three that open ADO
' connections log any error and resume at a label that closes the recordset and connection.
Imports System.Runtime.InteropServices
Imports NTFSAuditorCommon.mGlob
Imports NTFSAuditorCommon.ADConnectionManager


Namespace DomainTreeForms
Partial Public Class DomainTreeForm
    Inherits System.Windows.Forms.Form

#Region "HostInputOption in Saved Report"

    ''' <summary>
    ''' Replaces a report's settings row in the TempScheduleInfo store when blnFromSchedule is set,
    ''' otherwise in the Schedule store. The delete and the new row share one key: Report Name, plus
    ''' TaskName when strTaskName is not empty. With an empty task name, the delete matches every
    ''' row with that report name whatever its task, and the new row is written without a TaskName.
    ''' </summary>
    Public Shared Sub SetReportHostInputOption(ByVal strReportName As String, ByVal strTaskName As String, ByVal blnFromSchedule As Boolean, ByVal HostInputOption As NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum, ByVal strProfileName As String, ByVal ProfileType As NTFSAuditorCommon.mVariables.ScanProfileTypeEnum)
        ' Any runtime error jumps to ResumeHandler, which logs it and resumes at ErrHandler, so
        ' the recordset and connection are still closed.
        On Error GoTo ResumeHandler
        Dim blnOK As Boolean
        Dim cnTemp As Object = Nothing
        Dim rsData As Object = Nothing
        Dim strSQL As String
        blnOK = False
        Dim blnOpen As Boolean = False
        Dim strDBName As String
        Dim strTableResName As String
        Dim strResTblQry As String

        strTableResName = String.Empty
        ' On MDB the store's database name alone selects the table, so strTableResName stays
        ' empty; the SQL path also fetches a per-store prefix that is put in front of the table
        ' name below.
        If BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            If blnFromSchedule Then
                strDBName = _dataHandler.DbName("TempScheduleInfo")
            Else
                strDBName = _dataHandler.DbName("Schedule")
            End If
        Else
            If blnFromSchedule Then
                strDBName = _dataHandler.SingleSQLDbName("TempScheduleInfo")
                strTableResName = _dataHandler.GetTableResName("TempScheduleInfo")
            Else
                strDBName = _dataHandler.SingleSQLDbName("Schedule")
                strTableResName = _dataHandler.GetTableResName("Schedule")
            End If
        End If

        ' The prefix and table name sit inside one pair of brackets, so together they form a
        ' single quoted identifier.
        strResTblQry = "[" & strTableResName & "tblReportHostInputSettings]"

        strSQL = "Delete from " & strResTblQry & " WHERE " & "[Report Name] = " & DomainScanFunctions.Quotes(strReportName)
        If Not DomainScanFunctions.ISEmpty(strTaskName) Then
            strSQL = strSQL & " And " & "[TaskName] = " & DomainScanFunctions.Quotes(strTaskName)
        End If
        If BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            cnTemp = CreateObject("ADODB.Connection")
            blnOK = OpenConnection(cnTemp, strDBName)
            If blnOK Then
                rsData = CreateObject("ADODB.Recordset")
                ' WHERE 1=2 matches no rows, so this opens an empty recordset that carries the
                ' table's columns and is used only to append the new row with AddNew.
                blnOpen = OpenRecordSet(rsData, "SELECT * FROM " & strResTblQry & " WHERE 1=2", cnTemp)
            End If
        Else
            blnOK = OpenDBConnectionEx(cnTemp, strDBName)
            If blnOK Then
                blnOpen = OpenRecordsetEx(cnTemp, rsData, "SELECT * FROM " & strResTblQry & " WHERE 1=2")
            End If
        End If

        If blnOK Then

            ' The old row is removed before the insert below, so each report keeps at most
            ' one settings row.
            cnTemp.Execute(strSQL, , adExecuteNoRecords)

            ' If the connection opened but the empty recordset did not, the delete above has still
            ' run, so the report is left with no settings row.
            If blnOpen Then

                rsData.AddNew()

                rsData("Report Name") = strReportName

                rsData("Host Input Option") = HostInputOption
                ' TaskName is filled only when given, matching the delete filter, so a later call
                ' with the same arguments finds and replaces this row.
                If Not DomainScanFunctions.ISEmpty(strTaskName) Then
                    rsData("TaskName") = strTaskName
                End If
                rsData("Profile Name") = strProfileName
                rsData("Profile Type") = ProfileType

                rsData.Update()
                If BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    CloseRecordset(rsData)
                Else
                    CloseRecordsetEx(rsData)
                End If
            End If

            If BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                CloseConnection(cnTemp)
            Else
                CloseDBConnectionEx(cnTemp)
            End If
        End If
' The normal path also falls through to this label, so the close helpers run here on every exit, a
' second time after a successful run.
ErrHandler:
        If BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            CloseRecordset(rsData)
        Else
            CloseRecordsetEx(rsData)
        End If
        If BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            CloseConnection(cnTemp)
        Else
            CloseDBConnectionEx(cnTemp)
        End If
        Exit Sub
ResumeHandler:
        ' Logs under the module name "mGlob" with this method's name; Resume clears the error and
        ' continues at ErrHandler for cleanup.
        WriteToLog(Err.Number, Err.Description, "mGlob", "SetReportHostInputOption")
        Resume ErrHandler
    End Sub

    ''' <summary>
    ''' Clears the saved settings of a permission report, keyed by Report Name, in the Reports
    ''' store. When IsSearchReport is set, it clears a search report's settings instead, keyed by a
    ''' TaskName holding strSearchReportName, in the Power Search store. It then writes a new row
    ''' only for the scan-profile option. This method sets up no error handling, so anything thrown
    ''' by the calls below goes to the caller.
    ''' </summary>
    Public Sub SavePermissionReportHostInputOption(ByRef strReportName As String, ByRef ReportHostInputOption As NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum, ByRef strProfileName As String, ByRef ScanProfileType As NTFSAuditorCommon.mVariables.ScanProfileTypeEnum, ByVal Stepno As Integer, Optional ByVal IsSearchReport As Boolean = False, Optional ByVal strSearchReportName As String = Nothing)
        'Stoing report details
        Dim strSql As String
        Dim strDBName As String
        Dim strTableResName As String = String.Empty

        If BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            If Not IsSearchReport Then
                strDBName = _dataHandler.DbName("Reports")
            Else
                strDBName = _dataHandler.DbName("Power Search")
            End If
        Else
            If Not IsSearchReport Then
                strDBName = _dataHandler.SingleSQLDbName("Reports")
                strTableResName = _dataHandler.GetTableResName("Reports")
            Else
                strDBName = _dataHandler.SingleSQLDbName("Power Search")
                strTableResName = _dataHandler.GetTableResName("Power Search")
            End If
        End If

        Dim strTblResName As String = "[" & strTableResName & "tblReportHostInputSettings]"

        ' The filter key follows the store: permission reports are matched by name and search
        ' reports by task name, the same way SetPermissionReportHostInputOption deletes.
        If Not IsSearchReport Then
            strSql = "[Report Name] = " & DomainScanFunctions.Quotes(strReportName)
        Else
            strSql = "[TaskName] = " & DomainScanFunctions.Quotes(strSearchReportName)
        End If

        strSql = strSql
        ' Clears the old rows first. Only the scan-profile option writes a new row, so any other option
        ' leaves no row for this report.
        If BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            Zap(strTblResName, strDBName, strSql)
        Else
            ZapSQLTable(strTblResName, strDBName, strSql)
        End If

        ' SetPermissionReportHostInputOption deletes by the same key again before inserting, so
        ' calling it on its own also leaves a single row.
        If ReportHostInputOption = NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then
            SetPermissionReportHostInputOption(strReportName, ReportHostInputOption, strProfileName, ScanProfileType, strSearchReportName, IsSearchReport)
        End If

    End Sub

    ''' <summary>
    ''' Writes to the Reports store, replacing any row with the same Report Name; a search report
    ''' goes to the Power Search store, replacing the row with the same TaskName.
    ''' </summary>
    Public Sub SetPermissionReportHostInputOption(ByVal strReportName As String, ByVal HostInputOption As NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum, ByVal strProfileName As String, ByVal ProfileType As NTFSAuditorCommon.mVariables.ScanProfileTypeEnum, ByVal strSearchReportName As String, Optional ByVal IsSearchReport As Boolean = False)

        ' Errors are logged under "mGlob" and resumed at ErrHandler, which closes both ADO
        ' objects.
        On Error GoTo ResumeHandler
        Dim blnOK As Boolean
        Dim cnTemp As Object = Nothing
        Dim rsData As Object = Nothing
        Dim strSQL As String
        blnOK = False
        Dim blnOpen As Boolean = False
        Dim strDBName As String
        Dim strTableResName As String
        Dim strResTblQry As String
        ' IIf returns Object, which is converted to String here; the same store name drives the
        ' database name and, on SQL, the table prefix.
        Dim strStore As String = IIf(IsSearchReport, "Power Search", "Reports")

        strTableResName = String.Empty
        If BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            strDBName = _dataHandler.DbName(strStore)
        Else
            strDBName = _dataHandler.SingleSQLDbName(strStore)
            strTableResName = _dataHandler.GetTableResName(strStore)
        End If

        strResTblQry = "[" & strTableResName & "tblReportHostInputSettings]"

        ' IIf evaluates both arms, so Quotes is called on both names even though only the one for
        ' the chosen key ends up in the statement.
        strSQL = "Delete from " & strResTblQry & " WHERE " & IIf(IsSearchReport, "[TaskName] = " & DomainScanFunctions.Quotes(strSearchReportName), "[Report Name] = " & DomainScanFunctions.Quotes(strReportName))

        If BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            cnTemp = CreateObject("ADODB.Connection")
            blnOK = OpenConnection(cnTemp, strDBName)
        Else
            blnOK = OpenDBConnectionEx(cnTemp, strDBName)
        End If

        If blnOK Then

            ' The delete runs before the empty recordset opens, so only the one new row remains
            ' for this report name or task.
            cnTemp.Execute(strSQL, , adExecuteNoRecords)

            If BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                rsData = CreateObject("ADODB.Recordset")
                blnOpen = OpenRecordSet(rsData, "SELECT * FROM " & strResTblQry & " WHERE 1=2", cnTemp)
            Else
                blnOpen = OpenRecordsetEx(cnTemp, rsData, "SELECT * FROM " & strResTblQry & " WHERE 1=2")
            End If

            If blnOpen Then

                rsData.AddNew()

                ' Report Name is written for both kinds of report; TaskName is set only for search
                ' reports, since that is the key their delete uses.
                rsData("Report Name") = strReportName
                If IsSearchReport Then rsData("TaskName") = strSearchReportName
                rsData("Host Input Option") = HostInputOption
                rsData("Profile Name") = strProfileName
                rsData("Profile Type") = ProfileType
                rsData.Update()
                If BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    CloseRecordset(rsData)
                Else
                    CloseRecordsetEx(rsData)
                End If
            End If

            If BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                CloseConnection(cnTemp)
            Else
                CloseDBConnectionEx(cnTemp)
            End If
        End If
ErrHandler:
        If BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            CloseRecordset(rsData)
        Else
            CloseRecordsetEx(rsData)
        End If
        If BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            CloseConnection(cnTemp)
        Else
            CloseDBConnectionEx(cnTemp)
        End If
        Exit Sub
ResumeHandler:
        WriteToLog(Err.Number, Err.Description, "mGlob", "SetPermissionReportHostInputOption")
        Resume ErrHandler
    End Sub

#End Region

    Public Sub SetParentNodeChkImage(ByRef ANode As TreeNode)
        Dim node As TreeNode
        'Parent node of tree
        If ANode.Parent Is Nothing Then
        Else

            If ANode.ImageKey = "checked1" And (ANode.ImageKey <> "checked1") Then
            Else
                node = ANode.Parent
                ' Walks from the parent up to the root. For each ancestor it compares the number
                ' of direct children with how many carry the "checked1" image, which is whether
                ' all are checked, and tells server and scanserver nodes apart by Tag. Every
                ' ancestor has at least one child, which GetChildchkImgCount needs.
                While Not node Is Nothing
                    If node.GetNodeCount(False) = GetChildchkImgCount(node) Then
                        If (node.Tag = "server" Or node.Tag = "scanserver") Then
                        Else
                        End If
                    Else
                        If (node.Tag = "server" Or node.Tag = "scanserver") Then
                        Else
                        End If
                    End If
                    node = node.Parent
                End While
            End If

        End If
    End Sub

    ''' <summary>
    ''' Counts only the direct children of ANode whose ImageKey is "checked1"; deeper nodes are not
    ''' visited. The first child is read before the loop tests for Nothing, so ANode must have at
    ''' least one child. Example: three children with keys checked1, unchecked1 and checked1 give 2.
    ''' </summary>
    Public Function GetChildchkImgCount(ByRef ANode As TreeNode) As Short
        Dim childNode As TreeNode
        Dim count As Short
        childNode = ANode.FirstNode
        Do
            If childNode.ImageKey = "checked1" Then
                count = count + 1
            End If
            childNode = childNode.NextNode
        Loop While Not childNode Is Nothing
        GetChildchkImgCount = count
    End Function

    ''' <summary>
    ''' Sets the state below ANode to blnCheck and returns how many nodes changed. Children that
    ''' have children of their own carry the state in ImageKey ("checked1" or "unchecked1"). Leaf
    ''' children, grandchildren and great-grandchildren carry it in Checked. Nodes more than three
    ''' levels below ANode are not touched.
    ''' </summary>
    Public Function SetChildNodeschkImage(ByRef ANode As TreeNode, ByRef blnCheck As Boolean) As Short
        Dim node As TreeNode
        Dim childNode As TreeNode
        Dim grandChildNode As TreeNode
        Dim tempcount As Short
        node = ANode.FirstNode
        While Not node Is Nothing
            If node.GetNodeCount(False) > 0 Then

                ' The image is rewritten only when it already shows "checked1" or the node's box
                ' is cleared; a checked node with any other key keeps that key. A change counts
                ' only when the key actually differs, e.g. blnCheck False on a "checked1" node
                ' adds 1.
                If node.ImageKey = "checked1" Or node.Checked = False Then
                    If node.ImageKey <> IIf(blnCheck, "checked1", "unchecked1") Then
                        tempcount = tempcount + 1
                    End If
                    node.ImageKey = IIf(blnCheck, "checked1", "unchecked1")
                End If
                childNode = node.FirstNode
                While Not childNode Is Nothing
                    If childNode.Checked = True Or childNode.Checked = False Then
                        ' IIf returns Object, so this compares a Boolean with a boxed Boolean
                        ' through late binding; the count grows only for nodes whose Checked
                        ' actually flips.
                        If childNode.Checked <> IIf(blnCheck, True, False) Then
                            tempcount = tempcount + 1
                        End If
                        childNode.Checked = IIf(blnCheck, True, False)
                    End If
                    If childNode.GetNodeCount(False) > 0 Then
                        grandChildNode = childNode.FirstNode
                        While Not grandChildNode Is Nothing
                            If grandChildNode.Checked = True Or grandChildNode.Checked = False Then
                                If grandChildNode.Checked <> IIf(blnCheck, True, False) Then
                                    tempcount = tempcount + 1
                                End If
                                grandChildNode.Checked = IIf(blnCheck, True, False)
                            End If
                            grandChildNode = grandChildNode.NextNode
                        End While
                    Else
                        ' The check at the top of this loop has already set childNode.Checked, so
                        ' this branch never adds to the count.
                        If childNode.Checked = True Or childNode.Checked = False Then
                            If childNode.Checked <> IIf(blnCheck, True, False) Then
                                tempcount = tempcount + 1
                            End If
                            childNode.Checked = IIf(blnCheck, True, False)
                        End If
                    End If
                    childNode = childNode.NextNode
                End While
            Else
                If node.Checked = True Or node.Checked = False Then
                    If node.Checked <> IIf(blnCheck, True, False) Then
                        tempcount = tempcount + 1
                    End If
                    node.Checked = IIf(blnCheck, True, False)
                End If
            End If
            node = node.NextNode
        End While
        ' Example: blnCheck True with two leaf children, one checked and one not, returns 1.
        SetChildNodeschkImage = tempcount
    End Function

    ''' <summary>
    ''' Selects strProfileName in the combo box by setting its Text, but only when
    ''' IsItemPresentInList finds it and reports an index of 0 or more. A blank or whitespace-only
    ''' name does nothing, and a name not in the list shows a warning box instead. Errors are logged
    ''' and the method returns.
    ''' </summary>
    Public Shared Sub LoadSelectedScanProfile(ByVal strProfileName As String, ByRef ScanProfilesComboBox As System.Windows.Forms.ComboBox)
        Dim shtIndex As Short
        On Error GoTo ErrHandler

        If Not DomainScanFunctions.ISEmpty(Trim(strProfileName)) Then
            If DomainScanFunctions.IsItemPresentInList(ScanProfilesComboBox, strProfileName, shtIndex) Then
                If shtIndex >= 0 Then
                    ScanProfilesComboBox.Text = strProfileName
                End If
            Else
                MsgBox("The Profile " & DomainScanFunctions.Quotes(strProfileName) & " was not found.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
            End If
        Else

        End If
ExitHandler:
        Exit Sub
ErrHandler:
        WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterpriseWithShare", "LoadSelectedScanProfile")
        Resume ExitHandler
    End Sub

    ''' <summary>
    ''' Looks only at the root-level nodes, not their children, and returns True at the first
    ''' checked one; with no nodes or none checked, the function result keeps its default False.
    ''' </summary>
    Public Shared Function IsAnySharedFolderSelectedInTreeview(ByVal objListView As TreeView) As Boolean
        Dim i As Short
        For i = 0 To objListView.Nodes.Count - 1
            If objListView.Nodes.Item(i).Checked Then
                IsAnySharedFolderSelectedInTreeview = True
                Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' Reads the row written by SetReportHostInputOption, using the same store choice and the same
    ''' filter (Report Name plus an optional TaskName), and returns its Host Input Option as a
    ''' Short. The profile name and type come back through the ByRef arguments. If several rows
    ''' match, only the first one the recordset returns is read.
    ''' </summary>
    Public Shared Function GetReportHostInputOption(ByVal strReportName As String, ByVal strTaskName As String, ByVal blnFromSchedule As Boolean, ByRef strProfileName As String, ByRef ProfileType As NTFSAuditorCommon.mVariables.ScanProfileTypeEnum) As Short
        On Error GoTo ResumeHandler
        Dim blnOK As Boolean
        Dim cnTemp As Object = Nothing
        Dim rsData As Object = Nothing
        Dim strSQL As String
        Dim shtUserEnteredSharedFolders As Short
        blnOK = False
        Dim blnOpen As Boolean = False
        Dim strDBName As String

        ' Cleared first so that a missing row, a failed open or an early error leaves Nothing and
        ' the enum's zero value rather than the caller's old values.
        strProfileName = Nothing
        ProfileType = Nothing

        Dim strTableResName As String
        Dim strResTblQry As String

        strTableResName = String.Empty
        If BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            If blnFromSchedule Then
                strDBName = _dataHandler.DbName("TempScheduleInfo")
            Else
                strDBName = _dataHandler.DbName("Schedule")
            End If
        Else
            If blnFromSchedule Then
                strDBName = _dataHandler.SingleSQLDbName("TempScheduleInfo")
                strTableResName = _dataHandler.GetTableResName("TempScheduleInfo")
            Else
                strDBName = _dataHandler.SingleSQLDbName("Schedule")
                strTableResName = _dataHandler.GetTableResName("Schedule")
            End If
        End If

        strResTblQry = "[" & strTableResName & "tblReportHostInputSettings]"

        strSQL = " WHERE " & "[Report Name] = " & DomainScanFunctions.Quotes(strReportName)
        If Not DomainScanFunctions.ISEmpty(strTaskName) Then
            strSQL = strSQL & " And " & "[TaskName] = " & DomainScanFunctions.Quotes(strTaskName)
        End If
        If BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            cnTemp = CreateObject("ADODB.Connection")
            blnOK = OpenConnection(cnTemp, strDBName)
            If blnOK Then
                rsData = CreateObject("ADODB.Recordset")
                ' Opened forward-only and read-only, since only the first row is read.
                blnOpen = OpenRecordSet(rsData, "SELECT [Host Input Option], [Profile Name], [Profile Type]" & " FROM " & strResTblQry & strSQL, cnTemp, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)
            End If
        Else
            blnOK = OpenDBConnectionEx(cnTemp, strDBName)
            If blnOK Then
                blnOpen = OpenRecordsetEx(cnTemp, rsData, "SELECT [Host Input Option], [Profile Name], [Profile Type]" & " FROM " & strResTblQry & strSQL)
            End If
        End If

        ' False converts to 0, so 0 is returned when no row matches or the database cannot be
        ' opened.
        shtUserEnteredSharedFolders = False
        If blnOK Then
            If blnOpen Then
                If Not rsData.EOF Then
                    shtUserEnteredSharedFolders = rsData("Host Input Option").Value
                    strProfileName = rsData("Profile Name").Value
                    ProfileType = rsData("Profile Type").Value
                End If
                If BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    CloseRecordset(rsData)
                Else
                    CloseRecordsetEx(rsData)
                End If
            End If
            If BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                CloseConnection(cnTemp)
            Else
                CloseDBConnectionEx(cnTemp)
            End If
        End If
ErrHandler:
        ' Set at the label that both paths reach, so an error after the read still returns what
        ' was read, and an earlier error returns 0.
        GetReportHostInputOption = shtUserEnteredSharedFolders
        If BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            CloseRecordset(rsData)
        Else
            CloseRecordsetEx(rsData)
        End If
        If BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            CloseConnection(cnTemp)
        Else
            CloseDBConnectionEx(cnTemp)
        End If
        Exit Function
ResumeHandler:
        WriteToLog(Err.Number, Err.Description, "mGlob", "GetReportHostInputOption")
        Resume ErrHandler
    End Function
End Class
End Namespace
