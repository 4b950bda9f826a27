' Gathers the hosts and domains of the scan profile chosen in ProfileCombo and stores them in
' parallel ByRef arrays of names, user names and passwords that share a running counter, then
' saves the result through ADTableZap. ADTableZap clears the tblReportConfig rows whose TaskName
' is null in whichever back end is active, then calls SaveReportConfiguration for the current
' _reportSelection.ReportKey. Which arrays are filled, and in what format, depends on
' ADConnectionManager.EnumerationMode and on the report key. The remaining members fill
' tvwDomServers with domains, and walk a tree of checked nodes to confirm or gather a host
' selection.
Imports NTFSAuditorCommon
Imports NTFSAuditorCommon.ADConnectionManager
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports Pelvera.Office.Application.WindowsManagement
Imports Pelvera.Office.Application

Namespace NTFSAUDITOR
Partial Public Class frmBRWizard
    Inherits System.Windows.Forms.Form


    'May 22, 2007: Changes as part of provisioning the enumeration methods
    Public Sub GetProfCompForNotDomReports(ByRef varServer As Object, ByRef varDomain As Object, ByRef iServerCounter As Short, ByRef iDomainCounter As Short, ByRef varServerUserName As Object, ByRef varServerPassword As Object)

        Dim varDomainCollection As New List(Of String)

        Dim objDoms As Object
        Dim varComps As Object
        Dim j As Object
        ' strDom receives the user name and strServer the password from
        ' GetUserNamePasswordForDomain, as the assignments below show.
        Dim strDom As String
        Dim strServer As String
        Dim objServers As Object
        Dim objcomps As Object


        Try
            varComps = New Object()
            objDoms = New Object()
            ' Domain names for the profile land in varComps, and the loop runs only when the call
            ' reports success and returns a collection; ADTableZap still runs afterwards, so a
            ' failed lookup saves whatever varServer already held.
            If DomainTreeForms.DomainScanFunctions.GetDomainListForScanProfile(ProfileCombo.SelectedItem.ToString, varComps, objDoms, NTFSAuditorCommon.mGlob.CurrentPathNew("", True), NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True)) Then
                If Not varComps Is Nothing Then
                    Dim i As Object
                    For Each i In varComps
                        j = New Object()
                        objcomps = New Object()
                        ' For domain i the computer names land in j, and each one is appended
                        ' below with the credentials of i.
                        DomainTreeForms.DomainScanFunctions.GetComputerListForScanProfile(ProfileCombo.SelectedItem.ToString, i, j, objcomps, NTFSAuditorCommon.mGlob.CurrentPathNew("", True), NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True))

                        For Each objServers In j
                            iServerCounter = iServerCounter + 1
                            ' Each array is grown to upper bound iServerCounter while writing at
                            ' iServerCounter - 1, so one empty slot always trails; from a counter
                            ' of 0, three servers leave entries 0 to 2 filled and slot 3 empty.
                            ReDim Preserve varServer(iServerCounter)
                            ReDim Preserve varServerUserName(iServerCounter)
                            ReDim Preserve varServerPassword(iServerCounter)
                            strDom = String.Empty
                            strServer = String.Empty
                            ' Names are stored with a leading double backslash, so HOST1 becomes
                            ' \\HOST1.
                            varServer(iServerCounter - 1) = "\\" & objServers
                            NTFSAuditorCommon.ADConnectionManager.GetUserNamePasswordForDomain(i, strDom, strServer)
                            varServerUserName(iServerCounter - 1) = strDom
                            varServerPassword(iServerCounter - 1) = strServer
                        Next
                    Next
                End If
            End If
            ADTableZap(varServer)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizard", "GetProfCompForNotDomReports")
        End Try

    End Sub
    ''' <summary>
    ''' Clears the rows with a null TaskName before saving, so each save starts without leftover
    ''' untitled configuration rows; varContentHolder is passed through unchanged.
    ''' </summary>
    Public Sub ADTableZap(ByRef varContentHolder As Object)

        Try
            ' Only the MDB and SQL options clear anything; any other back end goes straight to the
            ' save.
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                NTFSAuditorCommon.mGlob.Zap("tblReportConfig", ReportScheduling.StartupHelpers.GObj_DataHandler.DbName("Reports"), "[TaskName] is null")
            ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                ' The SQL table name is the resource prefix from GetTableResName followed by
                ' tblReportConfig, all wrapped in one pair of brackets.
                ReportScheduling.DatabaseHelper.ZapSQLTable("[" & ReportScheduling.StartupHelpers.GObj_DataHandler.GetTableResName("Reports") & "tblReportConfig]", ReportScheduling.StartupHelpers.GObj_DataHandler.SingleSQLDbName("Reports"), "[TaskName] is null")
            End If
            ' The numeric part of the key chooses the flag: Report4 gives 4 and passes True,
            ' Report305 gives 305 and passes False. A key that isn't a number once Report is
            ' removed throws here, so the error is logged and nothing is saved.
            Dim intReportKey As Short = CType(Replace(_reportSelection.ReportKey, "Report", ""), Short)
            SaveReportConfiguration(_reportSelection.ReportKey, intReportKey < 300, varContentHolder)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizard", "ADTableZap")
        End Try

    End Sub
    ''' <summary>
    ''' Fills the domain arrays in ActiveDirectory mode and the server arrays in BrowserService
    ''' mode, returning early on the domain-only paths; any other mode leaves every argument
    ''' untouched.
    ''' </summary>
    Public Sub GetDomServerForEnumeration(ByRef varServer As Object, ByRef varDomain As Object, ByRef varAdServerList As Object, ByRef iServerCounter As Short, ByRef iDomainCounter As Short, ByRef varDomUserName As Object, ByRef varDomPass As Object, ByRef varServerUserName As Object, ByRef VarServerPassword As Object)

         Try

            '19 May 2008
            'If the enumeration level is at the domain level then fill the domain resources into the database
            If NTFSAuditorCommon.ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.ActiveDirectory Then

                Dim varDomainNames As New Object()
                Dim varObjDomain As New Object()

                ' The names come back in varDomainNames and their count in varObjDomain, which
                ' sets the loop bound below.
                DomainTreeForms.DomainScanFunctions.GetDomainListForScanProfile(ProfileCombo.SelectedItem.ToString, varDomainNames, varObjDomain, NTFSAuditorCommon.mGlob.CurrentPathNew("", True), NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True))

                ' With a count of 0 the range 0 To -1 is empty, so nothing is appended, but
                ' ADTableZap still saves.
                For domainIndex As Integer = 0 To varObjDomain - 1

                    iDomainCounter = iDomainCounter + 1
                    ReDim Preserve varDomain(iDomainCounter)
                    ReDim Preserve varDomUserName(iDomainCounter)
                    ReDim Preserve varDomPass(iDomainCounter)

                    Dim strUsername As String = String.Empty
                    Dim strPassword As String = String.Empty

                    ' Domains use the same grow-then-write-at-counter-minus-one scheme as the
                    ' server arrays, with credentials looked up per domain name.
                    varDomain(iDomainCounter - 1) = varDomainNames(domainIndex)

                    NTFSAuditorCommon.ADConnectionManager.GetUserNamePasswordForDomain(varDomainNames(domainIndex), strUsername, strPassword)

                    varDomUserName(iDomainCounter - 1) = strUsername
                    varDomPass(iDomainCounter - 1) = strPassword

                Next

                ' The domain list is what gets saved, and Exit Sub skips the BrowserService block.
                ADTableZap(varDomain)

                Exit Sub

            End If

            '16 May 2008
            'If the EnumerationMode is Host only then fill the host list in the database table
            If NTFSAuditorCommon.ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.BrowserService Then

                'Add the domain list varible to the database just to keep up the database consistency
                If _reportSelection.ReportKey = "Report1" Or _reportSelection.ReportKey = "Report4" Then
                    ' Report1 and Report4 store only the domain names, without credentials, then
                    ' save and return without listing any servers.
                    Dim varDomainNames As New Object()
                    Dim varObjDomain As New Object()

                    DomainTreeForms.DomainScanFunctions.GetDomainListForScanProfile(ProfileCombo.SelectedItem.ToString, varDomainNames, varObjDomain, NTFSAuditorCommon.mGlob.CurrentPathNew("", True), NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True))

                    For domainIndex As Integer = 0 To varObjDomain - 1
                        iDomainCounter = iDomainCounter + 1
                        ReDim Preserve varDomain(iDomainCounter)
                        varDomain(iDomainCounter - 1) = varDomainNames(domainIndex)
                    Next

                    ADTableZap(varDomain)

                    Exit Sub
                End If

                Dim objServerList As New List(Of String)
                Dim varServerCount As Long


                Dim varServerNames As New Object()
                Dim varObjServer As New Object()

                ' The computer list view for the profile supplies the names that varAdServerList
                ' will hold.
                ReportScheduling.DatabaseHelper.GetComputerListView(ProfileCombo.SelectedItem.ToString, objServerList)
                varServerCount = objServerList.Count
                Dim serverIndex As Integer
                ' A count of 0 gives ReDim to -1, which produces an empty array rather than an
                ' error.
                ReDim varAdServerList(varServerCount - 1)

                ReDim Preserve varDomain(iDomainCounter)
                For serverIndex = 0 To objServerList.Count - 1
                    varAdServerList(serverIndex) = "\\" & objServerList(serverIndex).ToString
                Next

                ' Without Preserve this ReDim leaves varDomain as iDomainCounter + 1 empty slots,
                ' dropping whatever it held, including what the Preserve just above kept.
                ReDim varDomain(iDomainCounter)

                Dim varNames As New Object()
                Dim varNamesCount As New Object()
                DomainTreeForms.DomainScanFunctions.GetDomainListForScanProfile(ProfileCombo.SelectedItem.ToString, varNames, varNamesCount, NTFSAuditorCommon.mGlob.CurrentPathNew("", True), NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True))
                ' varNames holds the domain names and varNamesCount their count; for each domain,
                ' varDomObj receives the computer names and varCompList their count.
                For domainIndex As Integer = 0 To varNamesCount - 1
                    Dim varDomObj As New Object()
                    Dim varCompList As New Object()

                    DomainTreeForms.DomainScanFunctions.GetComputerListForScanProfile(ProfileCombo.SelectedItem.ToString, varNames(domainIndex), varDomObj, varCompList, NTFSAuditorCommon.mGlob.CurrentPathNew("", True), NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True))
                    For compIndex As Integer = 0 To varCompList - 1

                        iServerCounter = iServerCounter + 1
                        ReDim Preserve varServer(iServerCounter)
                        ReDim Preserve varServerUserName(iServerCounter)
                        ReDim Preserve VarServerPassword(iServerCounter)
                        ' Unlike varAdServerList, these server entries are stored without the
                        ' double-backslash prefix, and each one takes its domain's credentials.
                        varServer(iServerCounter - 1) = varDomObj(compIndex).ToString
                        Dim domainname As String = String.Empty
                        Dim password As String = String.Empty
                        NTFSAuditorCommon.ADConnectionManager.GetUserNamePasswordForDomain(varNames(domainIndex), domainname, password)
                        varServerUserName(iServerCounter - 1) = domainname
                        VarServerPassword(iServerCounter - 1) = password

                    Next
                Next
                ' The view-based varAdServerList is what gets saved, not varServer.
                ADTableZap(varAdServerList)


            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizard", "GetDomServerForEnumeration")
        End Try

    End Sub
    ''' <summary>
    ''' Lists the machines under strParentname, then fills either varServer with credentials or the
    ''' paired varServer and varAdServerList without them, depending on the report key.
    ''' </summary>
    Public Sub GetAllInDomainServersFormat(ByRef strParentname As String, ByRef varServer As Object, ByRef varDomain As Object, ByRef varAdServerList As Object, ByRef iServerCounter As Short, ByRef iDomainCounter As Short, ByRef varDomUserName As Object, ByRef varDomPass As Object, ByRef varServerUserName As Object, ByRef VarServerPassword As Object)

        Dim strDomainMachines As New Dictionary(Of String, String)
        Dim key As String
        Dim value As String
        Dim strDomain As String

        Dim domainname As String
        Dim strpassword As String

        Try
            NTFSAuditorCommon.ADConnectionManager.ShowStatusForAllDomains(strParentname, strDomainMachines)
            ' The dictionary filled by the call above is replaced by
            ' ADConnectionManager.DomainMachines; its keys are machine names and its values the
            ' domain each belongs to.
            strDomainMachines = NTFSAuditorCommon.ADConnectionManager.DomainMachines

            ' Reports 2, 3, 5, 6 and 7 take the Else branch.
            If Not (_reportSelection.ReportKey = "Report2" Or _reportSelection.ReportKey = "Report3" Or _reportSelection.ReportKey = "Report5" Or _reportSelection.ReportKey = "Report6" Or _reportSelection.ReportKey = "Report7") Then


                For Each key In strDomainMachines.Keys

                    iServerCounter = iServerCounter + 1
                    ReDim Preserve varServer(iServerCounter)
                    varServer(iServerCounter - 1) = "\\" & key
                    ReDim Preserve varServerUserName(iServerCounter)
                    ReDim Preserve VarServerPassword(iServerCounter)

                    domainname = String.Empty
                    strDomain = String.Empty
                    strpassword = String.Empty
                    ' The value is the machine's domain, and it selects which credentials are
                    ' stored for that machine.
                    strDomainMachines.TryGetValue(key, strDomain)

                    NTFSAuditorCommon.ADConnectionManager.GetUserNamePasswordForDomain(strDomain, domainname, strpassword)
                    varServerUserName(iServerCounter - 1) = domainname
                    VarServerPassword(iServerCounter - 1) = strpassword

                Next
            Else
                ' Both arrays advance on the one counter, so matching indexes describe the same
                ' machine; with parent CORP and key HOST1, varAdServerList gets \\HOST1 and
                ' varServer gets CORP\HOST1.
                For Each key In strDomainMachines.Keys

                    iServerCounter = iServerCounter + 1
                    ReDim Preserve varServer(iServerCounter)
                    ReDim Preserve varAdServerList(iServerCounter)
                    varAdServerList(iServerCounter - 1) = "\\" & key
                    varServer(iServerCounter - 1) = strParentname & "\" & key
                Next

            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizard", "GetAllInDomainServersFormat")
        End Try
    End Sub
    ''' <summary>
    ''' Asks a late-bound COM reporting object for the domain controller of strDomainName and
    ''' returns what GetDCName writes into strDCName, or an empty string if nothing is written;
    ''' errors propagate to the caller because there is no handler.
    ''' </summary>
    Private Function GetDomainControllerName(ByRef strDomainName As String) As String
        Dim strDCName As String = String.Empty
        Dim objReports As Object
        objReports = CreateObject("NTFSSecurityAuditorRPT.ARKStandardReports")
        With objReports
            .WndHandle = 0
            ' The object is configured with the error log path, the Reports database path and MDB
            ' mode before GetDCName is called.
            .ErrorLogFileName = CurrentPath("NTFSSecurityAuditorErrorLog.Log", True)
            .DBFileName = CurrentPath("Reports", True)
            .IsMDB = True
            .GetDCName(strDomainName, Nothing, strDCName)
        End With
        objReports = Nothing
        GetDomainControllerName = strDCName
    End Function

    Private Sub AddForestToolStripMenuItem_Click(ByVal e As Object, ByVal o As System.EventArgs)
        Try

            ' The tree is filled, with computer nodes, only when EnumerateDomainsInForest returns
            ' True.
            If NTFSAuditorCommon.ADConnectionManager.EnumerateDomainsInForest Then

                Call ReportScheduling.DatabaseHelper.FillTreeWithDomainsEX(tvwDomServers, True, True, "computers", False)
            End If


        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizard", "AddForestToolStripMenuItem")
        End Try

    End Sub
    Private Sub OnUnusedClick(ByVal e As Object, ByVal o As System.EventArgs)

    End Sub
    ''' <summary>
    ''' Reads the binding options first so that FillTreeWithDomainsEX adds domains using them, with
    ''' new nodes marked unchecked.
    ''' </summary>
    Private Sub AddDomainClick(ByVal e As Object, ByVal o As System.EventArgs) Handles tsAdDomain.Click
        Try
            NTFSAuditorCommon.ADConnectionManager.GetBindingOptions("", False, Nothing)
            Call ReportScheduling.DatabaseHelper.FillTreeWithDomainsEX(tvwDomServers, False, False, "unchecked", False)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizard", "cmdAddDomain_Click")
        End Try
    End Sub
    Private Sub OnToolStripItemClicked(ByVal e As Object, ByVal o As System.Windows.Forms.ToolStripItemClickedEventArgs)

    End Sub
    ''' <summary>
    ''' Does the same work as AddDomainClick, and logs under the same routine name.
    ''' </summary>
    Private Sub AddDomainFromMenuClick(ByVal e As Object, ByVal o As System.EventArgs)
        Try
            NTFSAuditorCommon.ADConnectionManager.GetBindingOptions("", False, Nothing)
            Call ReportScheduling.DatabaseHelper.FillTreeWithDomainsEX(tvwDomServers, False, False, "unchecked", False)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizard", "cmdAddDomain_Click")
        End Try

    End Sub
    ''' <summary>
    ''' Returns True whenever a starting node is found; it returns False for a missing or empty
    ''' tree, a missing starting node, or any runtime error, which the handler logs.
    ''' </summary>
    Public Function EnumerateAndValidateHostSelection(ByRef objTreeview As TreeView, ByRef blnHasRootNode As Boolean) As Boolean

        On Error GoTo ErrHandler
        EnumerateAndValidateHostSelection = False
        Dim blnIsChecked As Boolean = False
        Dim blnIsRequiredNode As Boolean = False
        Dim NumSelectedComputers As New Dictionary(Of String, String)
        Dim varDomain As Boolean
        Dim objComputerNode As TreeNode
        Dim objDomainNode As TreeNode
        Dim strCompName As String = String.Empty
        Dim DomainName As String


        If Not objTreeview Is Nothing Then
            If objTreeview.Nodes.Count > 0 Then
                ' With a root node, the walk starts at the first child of the second top-level
                ' node; a tree with fewer than two top-level nodes raises an error here and the
                ' function returns False.
                If blnHasRootNode Then 'Having a rootnode
                    objComputerNode = objTreeview.Nodes.Item(1).FirstNode
                Else
                    objComputerNode = objTreeview.Nodes.Item(0)
                End If
                If Not objComputerNode Is Nothing Then
                    Do While True
                        ' A node without children has nothing to walk, and its children are
                        ' skipped.
                        objDomainNode = objComputerNode.FirstNode
                        ' Children are walked only when the first child's ImageKey isn't torch.
                        If Not objDomainNode Is Nothing AndAlso objDomainNode.ImageKey <> "torch" Then
                            While Not objDomainNode Is Nothing

                                blnIsChecked = False
                                ' With checkboxes shown, the Checked property decides; otherwise a
                                ' node counts as checked only when its ImageKey is checked.
                                If objTreeview.CheckBoxes Then
                                    blnIsChecked = objDomainNode.Checked
                                Else
                                    blnIsChecked = IIf(objDomainNode.ImageKey = "checked", True, False)
                                End If
                                If blnIsChecked Then
                                    If objDomainNode.Parent Is Nothing = False Then
                                        DomainName = objDomainNode.Parent.Text
                                        strCompName = objDomainNode.Text
                                    End If
                                End If
                                objDomainNode = objDomainNode.NextNode
                            End While
                        End If
                        blnIsRequiredNode = False
                        If objTreeview.CheckBoxes Then
                            blnIsRequiredNode = objComputerNode.Checked
                        Else
                            blnIsRequiredNode = IIf(objComputerNode.ImageKey = "checked", True, False)
                        End If
                        ' DomainName is overwritten on each pass, so nothing collected by the walk
                        ' reaches the return value.
                        If blnIsRequiredNode Then

                            DomainName = objComputerNode.Text


                        End If
                        objComputerNode = objComputerNode.NextNode
                        If objComputerNode Is Nothing = True Then Exit Do
                    Loop
                    ' varDomain is set False just before the test, so the True branch is always
                    ' taken.
                    varDomain = False
                    If varDomain = False Then
                        EnumerateAndValidateHostSelection = True
                    Else
                        EnumerateAndValidateHostSelection = False
                    End If
                End If
            End If
        End If
        Exit Function

ErrHandler:
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizard", "EnumerateAndValidateHostSelection")

    End Function

    ''' <summary>
    ''' Adds each checked top-level node through AddSelecetedPermisisonstoDictionary and passes
    ''' every top-level node to SearchSubNodes; only the Checked property is read here, never
    ''' ImageKey.
    ''' </summary>
    Public Sub CollectSelectedEvalServers(ByRef tvwItems As TreeView, ByRef SelectedComputers As Dictionary(Of String, String))
        Dim tvwNode As TreeNode

        Try
            For Each tvwNode In tvwItems.Nodes

                If tvwNode.Checked Then

                    AddSelecetedPermisisonstoDictionary(tvwNode, SelectedComputers)

                End If

                ' Subnodes are searched whether or not their parent is checked.
                SearchSubNodes(tvwNode, SelectedComputers)

            Next

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizard", "CollectSelectedEvalServers")
        End Try

    End Sub

End Class
End Namespace
