' Lets the user choose which columns of the current resource view to show, and saves that choice
' as one row per view in the tblCustomView table. On load, the form runs the resource manager's
' default query to list every column, all checked. It then unchecks any column missing from the
' saved field list. OK replaces the saved row, using the same RLevel/STab/Domain/Host keys as on
' load, and refreshes the active child window. The local and SQL Server back ends take separate
' open and close helpers, picked each time by the back-end setting.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Namespace ReportScheduling
Friend Class CustomViewForm
	
    ''' <summary>
    ''' Default query from the resource manager, set on load and run by FillRecordset to find the
    ''' column names.
    ''' </summary>
    Private StrFind As String
    Private strViewRtype As String
    Private strViewDomain As String
    Private strViewHost As String
    Private strViewTab As String
    ''' <summary>
    ''' Connection and recordset reused by the load and save steps; each step opens them and closes
    ''' them again.
    ''' </summary>
    Private pConnectionD As Object = Nothing
    Private pRecordSet As Object = Nothing
    ''' <summary>
    ''' Name of the query's first column for non-Policies resources; it is always stored in the
    ''' saved list but never shown for choosing.
    ''' </summary>
    Private strIniResField As String
	
	Private Sub CmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click
		Close()
	End Sub
	Private Sub CmdClearAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdClearAll.Click
		'Clears all the  selected items
		DatabaseHelper.SetSelected(LstFields, False)
	End Sub
	''' <summary>
	''' Builds a bracketed, comma-separated list of the checked columns, deletes the first saved row
	''' for this view and, if the list is non-empty, inserts the new one. If every column is
	''' checked, the list stays empty, so the row is only removed and the view goes back to showing
	''' all columns.
	''' </summary>
	Private Sub CmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdOk.Click
		On Error GoTo ErrHand
		Dim stritem As String = ""
		Dim bConnStat As Boolean
		Dim sSql As String
		Dim lCount As Short
		Dim bRecordSetStatus As Boolean
		Dim strPrefix As String = String.Empty

        bConnStat = False
		bRecordSetStatus = False
		' For non-Policies resources, an empty choice is still allowed, because the first column
		' is always added below.
		If LstFields.CheckedIndices.Count = 0 And StartupHelpers.GObj_DataHandler.GStr_Resource = "Policies" Then
            MsgBox("Select at least one field", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
			Exit Sub
		End If

		If LstFields.CheckedIndices.Count = LstFields.Items.Count Then GoTo FillOnly
        ' Example: for checked Path and Owner, with first column Name, the list becomes "[Name],
        ' [Path], [Owner], ". The trailing ", " is cut before saving.
        For lCount = 0 To LstFields.Items.Count - 1
            If LstFields.GetItemChecked(lCount) Then
                stritem = stritem & "[" & VB6.GetItemString(LstFields, lCount) & "], "
            End If
        Next lCount
        If StartupHelpers.GObj_DataHandler.GStr_Resource <> "Policies" Then
            stritem = "[" & strIniResField & "], " & stritem
        End If
FillOnly:
        ' Only the local or SQL Server back end opens a connection. For any other value nothing
        ' is saved and the form just closes.
        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            bConnStat = NTFSAuditorCommon.mGlob.OpenConnection(pConnectionD, StartupHelpers.GObj_DataHandler.DbName("CustomView"))
        ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            bConnStat = DatabaseHelper.OpenDBConnectionEx(pConnectionD, StartupHelpers.GObj_DataHandler.SingleSQLDbName("CustomView"))
            strPrefix = StartupHelpers.GObj_DataHandler.GetTableResName("CustomView")
        End If
        If bConnStat Then
            ' The domain and host filters are added only when those values are non-empty, matching
            ' the query in FillCustomFields, so load and save address the same rows.
            sSql = "Select * from [" & strPrefix & "tblCustomView] Where RLevel=" & NTFSAuditorCommon.mGlob.Quotes(strViewRtype) & " And STab=" & NTFSAuditorCommon.mGlob.Quotes(strViewTab)
            sSql = sSql & IIf(Len(strViewDomain) = 0, "", " And [Domain Name]=" & NTFSAuditorCommon.mGlob.Quotes(strViewDomain))
            sSql = sSql & IIf(Len(strViewHost) = 0, "", " And [Host Name]=" & NTFSAuditorCommon.mGlob.Quotes(strViewHost))
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                bRecordSetStatus = NTFSAuditorCommon.mGlob.OpenRecordSet(pRecordSet, sSql, pConnectionD, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockPessimistic)
            Else
                bRecordSetStatus = NTFSAuditorCommon.mGlob.OpenRecordsetEx(pConnectionD, pRecordSet, sSql)
            End If
            ' If the recordset fails to open, nothing is deleted or added, and only the connection
            ' is closed.
            If bRecordSetStatus Then
                'UPGRADE_WARNING: Couldn't resolve default property of object pRecordSet.EOF. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                If Not pRecordSet.EOF Then
                    'UPGRADE_WARNING: Couldn't resolve default property of object pRecordSet.Delete. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    pRecordSet.Delete()
                    'UPGRADE_WARNING: Couldn't resolve default property of object pRecordSet.requery. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    pRecordSet.requery()
                End If
                ' An empty list means either that every column was checked or that nothing was
                ' collected; in both cases no new row is written.
                If Len(stritem) > 0 Then
                    stritem = Microsoft.VisualBasic.Left(stritem, Len(stritem) - 2)
                    'UPGRADE_WARNING: Couldn't resolve default property of object pRecordSet.AddNew. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    pRecordSet.AddNew()
                    pRecordSet("RLevel") = strViewRtype
                    pRecordSet("Domain Name") = strViewDomain
                    pRecordSet("Host Name") = strViewHost
                    pRecordSet("STab") = strViewTab
                    pRecordSet("SFields") = stritem
                    'UPGRADE_WARNING: Couldn't resolve default property of object pRecordSet.Update. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    pRecordSet.Update()
                    If Err.Number Then
                        NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Update RecordSetFail-CustomizeFields", "Opeartion(OK)")
                        'UPGRADE_WARNING: Couldn't resolve default property of object pRecordSet.CancelUpdate. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        pRecordSet.CancelUpdate()
                    End If
                End If
                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    NTFSAuditorCommon.mGlob.CloseRecordset(pRecordSet, False)
                Else
                    DatabaseHelper.CloseRecordsetEx(pRecordSet)
                End If
            End If

            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                NTFSAuditorCommon.mGlob.CloseConnection(pConnectionD)
            Else
                DatabaseHelper.CloseDBConnectionEx(pConnectionD)
            End If
        End If
        ' The form closes before the active child window is refreshed, so the child reloads its
        ' view with the new saved columns.
        Close()
        If Not My.Forms.MainForm.ActiveMdiChild Is Nothing Then
            DatabaseHelper.SetDomain_Host((My.Forms.MainForm.ActiveMdiChild).tvwEnterprise, StartupHelpers.GObj_DataHandler.GStr_Resource)
        End If
        My.Forms.MainForm.ActiveMdiChild.Refresh()
        DatabaseHelper.NodeClicked(My.Forms.MainForm.ActiveMdiChild, False, "", "", False)
' Cleanup reached both after an error and by falling through from the normal path; it closes the
' recordset and connection if they are still referenced and then drops them.
Leave:
        If Not pRecordSet Is Nothing Then
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                NTFSAuditorCommon.mGlob.CloseRecordset(pRecordSet, False)
            Else
                DatabaseHelper.CloseRecordsetEx(pRecordSet)
            End If
            pRecordSet = Nothing
        End If
        If Not pConnectionD Is Nothing Then
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                NTFSAuditorCommon.mGlob.CloseConnection(pConnectionD)
            Else
                DatabaseHelper.CloseDBConnectionEx(pConnectionD)
            End If
            pConnectionD = Nothing
        End If
        Exit Sub
' Any runtime error is logged and control resumes at Leave, so the form stays open and the error
' is not raised to the caller.
ErrHand:
        NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "CustomizeFields", "Operation(Ok)")
        Resume Leave
	End Sub

    Private Sub cmdSelectAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdSelectAll.Click
        'Selects all the listed items
        DatabaseHelper.SetSelected(LstFields, True)
    End Sub

    ''' <summary>
    ''' The order matters: the view keys and StrFind must be set before FillRecordset lists the
    ''' columns and FillCustomFields unchecks the unsaved ones.
    ''' </summary>
    Private Sub Form_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim oManager As Object = Nothing
        Dim bOpenConnection As Boolean = False
        Dim bRset As Boolean = False
        Dim strTabName As String
        ' Only the local back end needs the ADO objects created here; the SQL helpers fill the
        ' references themselves.
        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            pConnectionD = CreateObject("ADODB.Connection")
            pRecordSet = CreateObject("ADODB.Recordset")
        End If
        With StartupHelpers.GObj_DataHandler
            strTabName = DatabaseHelper.GetDisplayTabNameFromInternalTabName(.GStr_Tab)
            Text = "Custom View - " & strTabName & ""
            ' The manager is chosen by the resource name without its last character, so the
            ' resource name must not be empty.
            oManager = DatabaseHelper.CreateObjectForARKManager(.GStr_Resource.Substring(0, Len(.GStr_Resource) - 1))
            If Not My.Forms.MainForm.ActiveMdiChild Is Nothing Then
                DatabaseHelper.SetDomain_Host(My.Forms.MainForm.ActiveMdiChild.tvwEnterprise, .GStr_Resource)
            End If
            oManager.GObj_DataHandler = StartupHelpers.GObj_DataHandler
            strViewRtype = .GStr_Resource
            strViewDomain = .GStr_Domain
            strViewHost = .GStr_Host
            strViewTab = .GStr_Tab
            ' Shows the domain when one is set, otherwise the host.
            TxtServerName.Text = IIf(Len(.GStr_Domain) = 0, .GStr_Host, .GStr_Domain)
            ' Registry resources and the folder and file tabs need extra properties set on the
            ' manager before its default query is read.
            If .GStr_Resource = "Registrys" Or .GStr_Tab = "Resources-Folders" Or .GStr_Tab = "Resources-Files" Then
                DatabaseHelper.SetResourceProperties(oManager, .GStr_Resource)
            End If
            StrFind = oManager.DefaultQuery

            oManager = Nothing
        End With
        FillRecordset()
        FillCustomFields()
    End Sub
    ''' <summary>
    ''' Releases the shared ADO references when the form closes.
    ''' </summary>
    Private Sub frmCustomView_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
        pConnectionD = Nothing
        pRecordSet = Nothing
    End Sub
	
    ''' <summary>
    ''' Runs the default query only to read its column names, then adds each one to the list already
    ''' checked. Any rows the query returns are not read.
    ''' </summary>
    Private Sub FillRecordset()
        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            NTFSAuditorCommon.mGlob.OpenConnection(pConnectionD, StartupHelpers.GObj_DataHandler.DbName("."))
            NTFSAuditorCommon.mGlob.OpenRecordSet(pRecordSet, StrFind, pConnectionD, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenDynamic, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockPessimistic)
        ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            If DatabaseHelper.OpenDBConnectionEx(pConnectionD, StartupHelpers.GObj_DataHandler.SingleSQLDbName(".")) Then
                NTFSAuditorCommon.mGlob.OpenRecordsetEx(pConnectionD, pRecordSet, StrFind)
            End If
        End If
        Dim lCount As Short
        LstFields.Items.Clear()
        ' Policies lists every column starting at index 0. Other resources skip column 0 and keep
        ' its name in strIniResField instead.
        lCount = IIf(StartupHelpers.GObj_DataHandler.GStr_Resource = "Policies", 0, 1)
        ' IIf evaluates both branches, so the name of field 0 is read even for Policies, and the
        ' query must return at least one column.
        strIniResField = IIf(lCount = 1, pRecordSet.Fields(0).Name, "")
        ' Example: if the query returns columns Name, Path and Owner for a non-Policies resource,
        ' the list shows Path and Owner, both checked, and Name is kept aside.
        While lCount < pRecordSet.Fields.Count
            LstFields.Items.Add(pRecordSet.Fields(lCount).Name)
            LstFields.SetItemChecked(LstFields.Items.Count - 1, True)
            lCount = lCount + 1
        End While
        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            NTFSAuditorCommon.mGlob.CloseRecordset(pRecordSet, False)
        Else
            DatabaseHelper.CloseRecordsetEx(pRecordSet)
        End If
        pConnectionD.Close()
    End Sub
    ''' <summary>
    ''' Unchecks every listed column whose bracketed name does not appear in the saved field list.
    ''' If no row matches, all columns stay checked.
    ''' </summary>
    Private Sub FillCustomFields()
        Dim lCount As Short
        Dim sSql As String
        Dim strPrefix As String = String.Empty
        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            strPrefix = StartupHelpers.GObj_DataHandler.GetTableResName("CustomView")
        End If
        sSql = "Select SFields from [" & strPrefix & "tblCustomView] Where RLevel=" & NTFSAuditorCommon.mGlob.Quotes(strViewRtype) & " And STab=" & NTFSAuditorCommon.mGlob.Quotes(strViewTab)
        sSql = sSql & IIf(Len(strViewDomain) = 0, "", " And [Domain Name]=" & NTFSAuditorCommon.mGlob.Quotes(strViewDomain))
        sSql = sSql & IIf(Len(strViewHost) = 0, "", " And [Host Name]=" & NTFSAuditorCommon.mGlob.Quotes(strViewHost))
        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            NTFSAuditorCommon.mGlob.OpenConnection(pConnectionD, StartupHelpers.GObj_DataHandler.DbName("CustomView"))
            NTFSAuditorCommon.mGlob.OpenRecordSet(pRecordSet, sSql, pConnectionD, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenDynamic, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockPessimistic)
        ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            If DatabaseHelper.OpenDBConnectionEx(pConnectionD, StartupHelpers.GObj_DataHandler.SingleSQLDbName("CustomView")) Then
                NTFSAuditorCommon.mGlob.OpenRecordsetEx(pConnectionD, pRecordSet, sSql)
            End If
        End If
        'UPGRADE_WARNING: Couldn't resolve default property of object pRecordSet.EOF. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        While Not pRecordSet.EOF
            ' The brackets stop a column from matching inside a longer one; for example, "[Name]"
            ' is not found in "[Host Name]". If several rows match, a column stays checked only if
            ' every row contains it.
            For lCount = 0 To LstFields.Items.Count - 1
                If InStr(pRecordSet("SFields").value, "[" & VB6.GetItemString(LstFields, lCount) & "]") = 0 Then
                    LstFields.SetItemChecked(lCount, False)
                End If
            Next lCount
            'UPGRADE_WARNING: Couldn't resolve default property of object pRecordSet.MoveNext. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            pRecordSet.MoveNext()
        End While
        ' Closes the recordset and connection through the helper for the active back end before
        ' the form is shown.
        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            NTFSAuditorCommon.mGlob.CloseRecordset(pRecordSet, False)
        Else
            DatabaseHelper.CloseRecordsetEx(pRecordSet)
        End If
        'UPGRADE_WARNING: Couldn't resolve default property of object pConnectionD.Close. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        pConnectionD.Close()
    End Sub
End Class
End Namespace
