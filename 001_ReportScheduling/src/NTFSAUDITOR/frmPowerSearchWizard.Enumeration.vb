' Saves checked shared folders to a table, copies the wizard's permission-search choices into the
' form-level `_reportSelection` (DACL) or `_auditInfoSelection` (SACL) objects, checks whether any
' enumerated host lacks a status row, and drives share enumeration. Host names arrive either from
' a caller's list or from `tblHostsListForObjectEnum` rows. Each is split from "DOMAIN\HOST" into
' host and domain, and credentials are looked up per host. The enumerator tables are then ensured,
' and `CollectFolderWithDictionary` receives the credential list.
' `ADConnectionManager.BackEndDatabase` picks MDB or SQL helpers at every open and close, and SQL
' table names get a resource-name prefix. `GStr_Resource` and `GStr_Tab` on the shared
' `StartupHelpers.GObj_DataHandler` are set before the enumerator is given that handler.
Imports System.Threading.Thread

Imports NTFSAuditorCommon
Imports NTFSAuditorCommon.mGlob
Imports NTFSAuditorManager
Imports NTFSAuditorManager.DAL
Imports NTFSAuditorManager.BAL
Imports ReportScheduling

Namespace NTFSAUDITOR
Partial Public Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '' Module        : Main                                          
    '' Class         : frmPowerSearchWizard
    ''        
    '' Description   : This calss file contains definitions for the functions required
    ''                 for applying Permission searches.
    ''                 Serach options include
    ''                 Searching Users (Based on all the permissions [Basic,Advanced etc..]).
    ''                 
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    ''***********************************************************************
    ''  Procedure       : SaveSharedFolderRecords
    ''  Description     : function used to save the checked shared folders
    ''  Parameters      : 1)ByRef ThisListView As ListView-listview
    ''                    2)strReportID As String-report id string
    ''                    3)ObjShareKeys As Collection -shared kew strings
    ''                    4)strTaskName As String-task name string
    ''  Modification    : 
    ''***********************************************************************
    Private Sub SaveSharedFolderRecords(ByRef ThisListView As ListView, _
                                        ByRef strReportID As String, _
                                        ByRef ObjShareKeys As Collection, _
                                        ByRef strTaskName As String)
        ' With On Error Resume Next a failing step never stops the method, so the loop relies on
        ' Err.Clear and the Err.Number test to decide which rows get written.
        On Error Resume Next
        Dim lngIndex As Short
        Dim objAllFoldersCN As Object = Nothing
        Dim MyShareInfo As SharedFolderInfo
        Dim objAllFoldersRS As Object = Nothing

        ''Delete Previous records for the reportid if any
        Call NTFSAuditorCommon.mGlob.Zap("tblSharedFoldersList", strTaskName, "[ReportID] = " & NTFSAuditorCommon.mGlob.Quotes(strReportID))
        ' The Zap call just above removes earlier rows for this report ID, so the inserts below
        ' replace the report's folder list rather than adding to it.
        objAllFoldersCN = CreateObject("ADODB.Connection")
        If NTFSAuditorCommon.mGlob.OpenConnection(objAllFoldersCN, strTaskName) Then
            objAllFoldersRS = CreateObject("ADODB.Recordset")
            ' The condition 1=2 returns no rows; the recordset is opened only to get an updatable
            ' cursor over the table's columns for AddNew.
            If NTFSAuditorCommon.mGlob.OpenRecordSet(objAllFoldersRS, "Select * from [tblSharedFoldersList] where 1=2", objAllFoldersCN, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic) Then
                For lngIndex = 0 To ThisListView.Items.Count - 1
                    ' Clearing here and again below means Err.Number at the test only reflects the
                    ' collection lookup for the current item.
                    Err.Clear()
                    If ThisListView.Items(lngIndex).Checked = True Then
                        Err.Clear()
                        ' The collection is indexed by the item's text; a missing key raises an
                        ' error that is resumed past, leaves Err.Number non-zero, and so skips
                        ' that item.
                        MyShareInfo = ObjShareKeys(ThisListView.Items(lngIndex).Text)
                        If Err.Number = 0 Then
                            objAllFoldersRS.AddNew()
                            ' Takes the server from a UNC path: for "\\SRV01\Data" the search from
                            ' position 3 finds "\" at 8, so Mid(text, 3, 8 - 3) gives "SRV01".
                            Dim ServerName As String = Mid(ThisListView.Items(lngIndex).Text, 3, InStr(3, ThisListView.Items(lngIndex).Text, "\") - 3)
                            ' The item's ImageKey supplies the value written to the DomainName
                            ' column.
                            Dim strComputerdomain As String = ThisListView.Items(lngIndex).ImageKey
                            objAllFoldersRS.Fields("ServerName").Value = ServerName
                            objAllFoldersRS.Fields("Folder Path").Value = ThisListView.Items(lngIndex).Text
                            objAllFoldersRS.Fields("Include subFolders").Value = MyShareInfo.IncludeSubFolders
                            objAllFoldersRS.Fields("Folder Level").Value = MyShareInfo.SubFolderLevel
                            objAllFoldersRS.Fields("ReportID").Value = strReportID
                            objAllFoldersRS.Fields("DomainName").Value = strComputerdomain
                            ' Each checked item is committed with its own Update call.
                            objAllFoldersRS.Update()
                        End If
                    End If
                Next
                ' The recordset is closed only if it opened, but the connection is closed whenever
                ' it opened.
                Call NTFSAuditorCommon.mGlob.CloseRecordset(objAllFoldersRS, True)
            End If
            Call NTFSAuditorCommon.mGlob.CloseConnection(objAllFoldersCN)
        End If
    End Sub

    ''***********************************************************************
    ''  Procedure       : PrepareFolderPermissionsReport
    ''  Description     : function to collect the account details
    ''  Parameters      : 1)ByRef strTaskName As String -task name
    ''                    2)ByRef lvwcurListView As ListView -current list view
    ''                    3)ByRef myTree As TreeView -tree view
    ''                    4)ByVal strReportName As String -report name
    ''  Modification    : 13 jan 2010
    ''***********************************************************************
    Private Sub PrepareFolderPermissionsReport(ByRef strTaskName As String, _
                                               ByRef lvwcurListView As ListView, _
                                               ByRef myTree As TreeView, _
                                               ByVal strReportName As String)

        ' Any error jumps to Herr, which logs it and resumes at HError so the cursor and window
        ' lock are restored on both paths.
        On Error GoTo Herr
        Dim lngIndex As Short
        Dim lngFoldercount As Integer
        Dim AceTypes As New List(Of String)
        Dim ObjUserSIDAccountCollection As New List(Of String)
        Dim ObjServerNames() As Object = Nothing
        Dim lvi As ListViewItem
        Dim wobjFolderSharewrapper As ShareFolderWrapper
        Dim lvii As ListViewItem

        ''*************************************************************
        ''''DACL DETAILS COLLCTING
        Me.Refresh()
        ' Restored to the default cursor at HError.
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        lngFoldercount = 0

        ' ACEOption selects which selection object is filled; a value other than "DACL" or "SACL"
        ' fills neither and only sets the dialog result.
        If ACEOption = "DACL" Then
            For lngIndex = 0 To lvwcurListView.Items.Count - 1
                lngFoldercount = lngFoldercount + 1
                ' The array grows by one each pass and is always one slot longer than the items
                ' stored. With three items it ends as indices 0 to 3 with index 3 left Nothing, so
                ' SharedFolderCounter, not the array length, gives the folder count.
                ReDim Preserve ObjServerNames(lngFoldercount)
                ObjServerNames(lngFoldercount - 1) = lvwcurListView.Items(lngIndex).Text
            Next
            ' Account names are trimmed, blanks dropped and duplicates removed with List.Contains,
            ' which compares case-sensitively, so "Admin" and "admin" are both kept.
            For Each lvi In lvwSelectedAccounts.Items
                If (Not String.IsNullOrEmpty(lvi.Text.Trim())) Then
                    If (Not ObjUserSIDAccountCollection.Contains(lvi.Text.Trim())) Then ObjUserSIDAccountCollection.Add(lvi.Text.Trim())
                End If
            Next

            AceTypes = GetSelectedAceType()

            ' Runs before the With block copies BasicPermissions, CommonPermissions and
            ' AdvancedPermissions, so the copies reflect the current option state.
            CollectSelectedPermissions()
            With _reportSelection
                'This is needed to show summary.
                .SharedFolderCounter = lngFoldercount
                .GroupsRequired = False
                .SharedFolderList = ObjServerNames
                .IsDialogCancelled = False
                .SelectedAceTypes = AceTypes
                .BasicPermissions = BasicPermissions
                .CommonPermissions = CommonPermissions
                .AdvancedPermissions = AdvancedPermissions
                .SearchReportName = strReportName
                ' IIf returns Object; the result is converted to Boolean on assignment to the
                ' selection property.
                .IncludeFiles = IIf(chkFiles.CheckState = CheckState.Checked, True, False)
                .ExactPermissions = IIf(chkExactPerms.CheckState = CheckState.Checked, True, False)
                .HideIdenticalPermissions = IIf(chkHideIdenticalPermissions.CheckState = CheckState.Checked, True, False)
                .IsDialogCancelled = False
                .SelectedAccounts = ObjUserSIDAccountCollection
                .IsAuditReport = False

                If optBasicPermission.Checked = True Then
                    .IsBasic = True
                Else
                    .IsBasic = False
                End If

                ' InheritanceMode is 0 for both, 1 for inherited only and 2 for explicit only; if
                ' no option is checked the previous value is kept.
                If optShowBoth.Checked Then
                    .InheritanceMode = 0
                ElseIf optShowInherited.Checked = True Then
                    .InheritanceMode = 1
                ElseIf optShowExplicit.Checked = True Then
                    .InheritanceMode = 2
                End If

            End With
            ' Releases any window-update lock; HError calls it again, so it also runs when an
            ' error occurs.
            DatabaseHelper.LockWindowUpdate(0)
        ElseIf ACEOption = "SACL" Then
            _reportSelection.IsDialogCancelled = False
            For lngIndex = 0 To lvwcurListView.Items.Count - 1
                wobjFolderSharewrapper = New ShareFolderWrapper
                wobjFolderSharewrapper.ShareName = lvwcurListView.Items(lngIndex).Text
                ' In this branch the domain comes from the item's Tag, not its ImageKey.
                wobjFolderSharewrapper.DomainName = lvwcurListView.Items(lngIndex).Tag
                ' Wrappers are appended to whatever ShareWrapper already holds; the list is not
                ' cleared here.
                _auditInfoSelection.ShareWrapper.Add(wobjFolderSharewrapper)
            Next

            For Each lvii In lvwSelectedAccounts.Items
                If (Not String.IsNullOrEmpty(lvii.Text.Trim())) Then
                    If (Not ObjUserSIDAccountCollection.Contains(lvii.Text.Trim())) Then ObjUserSIDAccountCollection.Add(lvii.Text.Trim())
                End If
            Next

            AceTypes = GetSelectedAceType()

            ' Called before AdvancedPermissions is copied into the audit selection below.
            CollectSelectedPermissions()

            _reportSelection.SearchReportName = strReportName
            ' The audit selection takes only the advanced permission set.
            _auditInfoSelection.Permissions = AdvancedPermissions
            _auditInfoSelection.UserList = ObjUserSIDAccountCollection
            _auditInfoSelection.ReportName = strReportName
            _auditInfoSelection.IsSuccess = chkSuccess.Checked
            _auditInfoSelection.IsFailure = chkFailure.Checked
            _auditInfoSelection.IsAll = chkAll.Checked
            ' ReportID here and ReportKey below both come from _reportKey, tying the audit
            ' selection to the same report.
            _auditInfoSelection.ReportID = _reportKey

            _reportSelection.ReportKey = _reportKey
            _reportSelection.IsAuditReport = True
            ' The same checkbox also feeds IsExactPermissions below, so both selection objects
            ' carry the same exact-match flag.
            _reportSelection.ExactPermissions = IIf(chkShowExactSACL.CheckState = CheckState.Checked, True, False)

            ' Same 0/1/2 inheritance mapping as the DACL branch, read from the SACL option
            ' buttons.
            If optSaclShowBoth.Checked = True Then
                _auditInfoSelection.InheritanceMode = 0
            ElseIf optSaclInherit.Checked = True Then
                _auditInfoSelection.InheritanceMode = 1
            ElseIf optSaclExplicit.Checked = True Then
                _auditInfoSelection.InheritanceMode = 2
            End If

            _auditInfoSelection.IsExactPermissions = chkShowExactSACL.Checked
            _auditInfoSelection.IncludeFiles = chkFiles.Checked
        End If

        ' Only reached without error; the error path resumes at HError below this line, so
        ' DialogResult stays unset there.
        Me.DialogResult = DialogResult.OK
' Cleanup label reached both by falling through and by Resume from Herr.
HError:
        If Not IsNothing(ObjServerNames) Then
            Erase ObjServerNames
        End If
        Cursor.Current = Cursors.Default
        DatabaseHelper.LockWindowUpdate(0)
        Exit Sub
Herr:
        ' Logged with module and procedure name; Resume HError then clears the error state and
        ' runs the cleanup.
        WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "PrepareFolderPermissionsReport")
        Resume HError

    End Sub

    ''' <summary>
    ''' Returns True as soon as one listed host for this task and enumeration type has no tblStatus
    ''' row for the report. It returns False when every host has one, when no hosts are listed, or
    ''' when the connection or recordset fails to open.
    ''' </summary>
    Private Function HasMissingHostStatus(ByRef TaskName As String, _
                                          ByRef EnumTBLName As String, _
                                          ByRef ReportID As String) As Boolean
        Dim RetVal As Boolean
        Dim blnIsOpen As Boolean
        Dim strCn As Object = Nothing
        Dim rst As Object = Nothing
        Dim strHostName As String
        Dim strSQL As String
        Dim strReportName As String
        blnIsOpen = False
        Dim blnIsRsOpen As Boolean = False
        RetVal = False
        Dim strResName As String = String.Empty

        ' The report name is the text after the first "-": "Reports-Enumeration-Shares" gives
        ' "Enumeration-Shares". With no dash, InStr returns 0 and Mid from 1 keeps the whole
        ' string.
        strReportName = Mid(EnumTBLName, InStr(EnumTBLName, "-") + 1)
        ' On MDB strResName stays empty, so table names are unprefixed; on SQL they are prefixed
        ' with the resource name from the data handler.
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            strCn = CreateObject("ADODB.Connection")
            blnIsOpen = NTFSAuditorCommon.mGlob.OpenConnection(strCn, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
        ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            blnIsOpen = DatabaseHelper.OpenDBConnectionEx(strCn, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
            strResName = StartupHelpers.GObj_DataHandler.GetTableResName("Power Search")
        End If
        If blnIsOpen Then
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                rst = CreateObject("ADODB.Recordset")
                blnIsRsOpen = NTFSAuditorCommon.mGlob.OpenRecordSet(rst, "Select * from [tblHostsListForObjectEnum] where [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(TaskName) & " And [Enum Object Type] = " & NTFSAuditorCommon.mGlob.Quotes(EnumTBLName), strCn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                blnIsRsOpen = mGlob.OpenRecordsetEx(strCn, rst, "Select * from [" & strResName & "tblHostsListForObjectEnum] where [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(TaskName) & " And [Enum Object Type] = " & NTFSAuditorCommon.mGlob.Quotes(EnumTBLName))
            End If
            If blnIsRsOpen = True Then
                While Not rst.EOF
                    strHostName = rst("Host Name").Value
                    ' Drops a "DOMAIN\" prefix so "CORP\HOST1" becomes "HOST1", matching the UNC
                    ' form used in tblStatus.
                    If InStr(strHostName, "\") <> 0 Then
                        strHostName = Mid(strHostName, InStr(strHostName, "\") + 1)
                    End If
                    ' Status rows are matched on the host as "\\HOST" and on the derived report
                    ' name.
                    strSQL = "Select * from [" & strResName & "tblStatus] where [Src] = " & NTFSAuditorCommon.mGlob.Quotes("\\" & strHostName) & _
                       "  And [ReportName] = " & NTFSAuditorCommon.mGlob.Quotes(strReportName)
                    ' The first host without status data decides the result; Exit While skips the
                    ' rest, and the recordset is still closed below.
                    If DatabaseHelper.HasData(strSQL, ReportID) = False Then
                        RetVal = True
                        Exit While
                    End If
                    rst.MoveNext()
                End While
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    Call NTFSAuditorCommon.mGlob.CloseRecordset(rst, True)
                Else
                    Call DatabaseHelper.CloseRecordsetEx(rst)
                End If
            End If
            ' The connection is closed with the helper matching the backend that opened it.
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                Call NTFSAuditorCommon.mGlob.CloseConnection(strCn)
            Else
                Call DatabaseHelper.CloseDBConnectionEx(strCn)
            End If
        End If
        HasMissingHostStatus = RetVal
    End Function

    ''' <summary>
    ''' Builds a comma-separated list of quoted account types from the three flags, then calls
    ''' OnSearchReset whatever the flags are.
    ''' </summary>
    Private Sub BuildAccountTypeFilter(ByVal strTaskName As String, _
                                       ByRef lvwAccounts As ListView, _
                                       ByRef strReportID As String, _
                                       ByRef strAccountFilter As String, _
                                       ByVal blnUsers As Boolean, _
                                       ByVal blnLocalGroups As Boolean, _
                                       ByVal blnGlobalGroups As Boolean)
        On Error Resume Next
        Dim strAccountTypes As String = ""
        If blnUsers Then
            strAccountTypes &= "'User',"
        End If
        If blnLocalGroups Then
            strAccountTypes &= "'Local Group',"
        End If
        If blnGlobalGroups Then
            strAccountTypes &= "'Global Group',"
        End If
        If Not DatabaseHelper.ISEmpty(strAccountTypes) Then
            ' Drops the trailing comma: users and global groups give "'User','Global Group',",
            ' which becomes "'User','Global Group'". With no flags set the string stays empty.
            strAccountTypes = Strings.Left(strAccountTypes, Len(strAccountTypes) - 1)
        End If
        OnSearchReset()
    End Sub

    ''********************************************************************************
    ''Procedure Name : EnumerateShareFolders
    ''Description    : To enumerate the shared folders of the given computers
    ''Arguments      : ListComputers - List of the computer names
    ''********************************************************************************
    Private Sub EnumerateShareFolders(ByVal ListComputers As List(Of String))
        Dim objEnumeratorObject As NTFSAuditorManager.Enumerator
        Dim dicDomainInfo As List(Of NTFSAuditorCommon.DomainUserNameandPasswordInfo)
        Dim strComputerList() As String
        Dim strComputerName As String
        Dim strDomainName As String
        Dim DomainUserNameandPassWordInfo As NTFSAuditorCommon.DomainUserNameandPasswordInfo

        Dim strComputerDomainName As String

        strComputerList = Nothing
        dicDomainInfo = New List(Of NTFSAuditorCommon.DomainUserNameandPasswordInfo)
        ' These values must be set before the handler is passed to the enumerator; the tab name
        ' matches the Enum Object Type that LoadEnumeratedHosts queries.
        StartupHelpers.GObj_DataHandler.GStr_Resource = "Reports"
        StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"
        objEnumeratorObject = New NTFSAuditorManager.Enumerator
        objEnumeratorObject.GObj_DataHandler = StartupHelpers.GObj_DataHandler

        ' A Nothing list skips enumeration entirely. An empty list still ensures the tables and
        ' calls CollectFolderWithDictionary with an empty credential list.
        If Not ListComputers Is Nothing Then
            If ListComputers.Count > 0 Then
                ReDim strComputerList(ListComputers.Count - 1)
            End If
            Dim i As Integer
            For i = 0 To ListComputers.Count - 1

                strComputerName = String.Empty
                strComputerName = ListComputers.Item(i).ToString
                strComputerDomainName = String.Empty
                strComputerDomainName = strComputerName

                ' "DOMAIN\HOST" is reduced to "HOST" for the computer list and the credential
                ' lookup.
                If InStr(strComputerName, "\") <> 0 Then
                    strComputerName = Mid(strComputerName, InStr(strComputerName, "\") + 1)
                End If
                strComputerList(i) = strComputerName

                strDomainName = String.Empty

                ' The domain is the text before the first backslash; a name without one gets an
                ' empty domain.
                If (InStr(strComputerDomainName, "\") <> 0) Then
                    strDomainName = Mid(strComputerDomainName, 1, InStr(strComputerDomainName, "\") - 1)
                End If

                DomainUserNameandPassWordInfo = New NTFSAuditorCommon.DomainUserNameandPasswordInfo
                ' Credentials are looked up per host from the host name, the form's window handle
                ' and the domain, and are added in input order.
                DomainUserNameandPassWordInfo = DatabaseHelper.GetComputerDomainNameUserNamePasswordList(strComputerName, Me.Handle.ToInt32, strDomainName)

                dicDomainInfo.Add(DomainUserNameandPassWordInfo)

            Next
            ' Ensures the enumerator's database (MDB) or tables (SQL) exist before collection
            ' writes to them.
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If

            objEnumeratorObject.CollectFolderWithDictionary(dicDomainInfo, False)

        End If
        objEnumeratorObject = Nothing
        strComputerList = Nothing

    End Sub

    ''' <summary>
    ''' Enumerates shares for the hosts stored under this task with the "Reports-Enumeration-Shares"
    ''' type. It builds the same per-host credential list as EnumerateShareFolders, but from table
    ''' rows.
    ''' </summary>
    Private Sub LoadEnumeratedHosts(ByRef strTaskName As String)
        Dim strComputerList() As String
        Dim strComputerName As String
        Dim objRecordset As Object
        Dim objConnection As Object
        Dim strSql As String
        Dim objEnumeratorObject As NTFSAuditorManager.Enumerator
        Dim lngIndex As Short
        Dim strComputerDomainName As String
        Dim DomainUserNameandPassWordInfo As NTFSAuditorCommon.DomainUserNameandPasswordInfo

        Dim dicDomainInfo As List(Of NTFSAuditorCommon.DomainUserNameandPasswordInfo)
        Dim strDomainName As String
        Dim blnIsOpen As Boolean
        Dim blnIsRsOpen As Boolean
        Dim blnIsEOF As Boolean
        Dim strResName As String
        strComputerList = Nothing
        objConnection = Nothing
        objRecordset = Nothing
        dicDomainInfo = New List(Of NTFSAuditorCommon.DomainUserNameandPasswordInfo)

        blnIsOpen = False
        blnIsRsOpen = False
        strResName = String.Empty

        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            objConnection = CreateObject("ADODB.Connection")
            blnIsOpen = NTFSAuditorCommon.mGlob.OpenConnection(objConnection, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
        ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            blnIsOpen = DatabaseHelper.OpenDBConnectionEx(objConnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
            strResName = StartupHelpers.GObj_DataHandler.GetTableResName("Power Search")
        End If
        ' Created before the open check; it only receives the data handler when rows are found.
        objEnumeratorObject = New NTFSAuditorManager.Enumerator
        If blnIsOpen Then
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                objRecordset = CreateObject("ADODB.Recordset")
                ' A client cursor makes RecordCount return the real row count, which sizes
                ' strComputerList below; a forward-only server cursor would report -1.
                objRecordset.CursorLocation = NTFSAuditorCommon.mGlob.CursorLocationEnum.adUseClient
                blnIsRsOpen = NTFSAuditorCommon.mGlob.OpenRecordSet(objRecordset, "Select * from [tblHostsListForObjectEnum] where [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(strTaskName) & " And [Enum Object Type] = " & NTFSAuditorCommon.mGlob.Quotes("Reports-Enumeration-Shares"), objConnection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                strSql = "Select * from [" & strResName & "tblHostsListForObjectEnum] where [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(strTaskName) & " And [Enum Object Type] = " & NTFSAuditorCommon.mGlob.Quotes("Reports-Enumeration-Shares")
                ' The SQL path also uses a client cursor so RecordCount gives the row count used
                ' to size strComputerList.
                blnIsRsOpen = DatabaseHelper.OpenRecordsetEx_WithLocation(objConnection, objRecordset, strSql, NTFSAuditorCommon.mGlob.CursorLocationEnum.adUseClient)
            End If
            If blnIsRsOpen = True Then
                ' blnIsEOF is True only when the query opened and returned no rows; if the
                ' connection or recordset fails to open it keeps its default of False.
                blnIsEOF = objRecordset.EOF()

                ' Handler setup and the table check run only when at least one host row exists.
                If blnIsEOF = False Then
                    StartupHelpers.GObj_DataHandler.GStr_Resource = "Reports"
                    StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"

                    objEnumeratorObject.GObj_DataHandler = StartupHelpers.GObj_DataHandler
                    If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                        StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
                    ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                        StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
                    End If
                    ' Sized from RecordCount so each row fills exactly one slot.
                    ReDim strComputerList(objRecordset.recordcount - 1)
                End If
                ' Starts at -1 so the first increment stores at index 0.
                lngIndex = -1
                While Not objRecordset.EOF()
                    strComputerDomainName = String.Empty
                    strComputerName = objRecordset("Host Name").Value
                    strComputerDomainName = strComputerName
                    ' Host and domain are split from "DOMAIN\HOST" the same way as in
                    ' EnumerateShareFolders.
                    If InStr(strComputerName, "\") <> 0 Then
                        strComputerName = Mid(strComputerName, InStr(strComputerName, "\") + 1)
                    End If
                    lngIndex = lngIndex + 1
                    strComputerList(lngIndex) = strComputerName

                    strDomainName = String.Empty
                    If InStr(strComputerDomainName, "\") <> 0 Then
                        strDomainName = Mid(strComputerDomainName, 1, InStr(strComputerDomainName, "\") - 1)
                    End If
                    DomainUserNameandPassWordInfo = New NTFSAuditorCommon.DomainUserNameandPasswordInfo
                    DomainUserNameandPassWordInfo = DatabaseHelper.GetComputerDomainNameUserNamePasswordList(strComputerName, Me.Handle.ToInt32, strDomainName)
                    dicDomainInfo.Add(DomainUserNameandPassWordInfo)

                    objRecordset.MoveNext()
                End While
                ' Closed with the helper matching the backend used to open it.
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    Call NTFSAuditorCommon.mGlob.CloseRecordset(objRecordset, True)
                Else
                    Call DatabaseHelper.CloseRecordsetEx(objRecordset)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                Call NTFSAuditorCommon.mGlob.CloseConnection(objConnection)
            Else
                Call DatabaseHelper.CloseDBConnectionEx(objConnection)
            End If
        End If

        ' Collection is skipped only when the query returned no rows.
        If blnIsEOF = False Then
            objEnumeratorObject.CollectFolderWithDictionary(dicDomainInfo, False)
        End If
        objEnumeratorObject = Nothing
        strComputerList = Nothing

    End Sub

End Class
End Namespace
