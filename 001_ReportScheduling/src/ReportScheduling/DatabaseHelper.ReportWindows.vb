Namespace ReportScheduling
''' <summary>
''' Glue of the standard report windows (DomainsForm, ResourcesForm): which window, resource, tab
''' and node the shared data handler works on, and the status bar flags that ShowReport leaves in
''' the window's Tag (C canceled, F filtered, V customized).
''' </summary>
Partial Module DatabaseHelper
    ''' <summary>
    ''' Points the shared data handler at the report window frm (its grid Grd1) and at its
    ''' resource and current tab.
    ''' </summary>
    Public Sub SetDataHandler(ByVal frm As Object, ByVal strResource As String)
        With StartupHelpers.GObj_DataHandler
            .GFrm = frm
            .GGrid = frm.Grd1
            .GStr_Resource = strResource
        End With
        SetTabSel(frm, strResource, False)
    End Sub

    ''' <summary>
    ''' The data handler's tab is "Resource-Tab" from the window's selected tab caption, e.g. the
    ''' " Folders" tab of Resources gives "Resources-Folders".
    ''' </summary>
    Public Sub SetTabSel(ByVal frm As Object, ByVal strResource As String, Optional ByVal blnKeepTab As Boolean = False)
        ' The built-in report windows have no tabs; their tab is set when they collect.
        If frm.Controls.Find("tabMode", True).Length = 0 Then Exit Sub
        If frm.tabMode.SelectedTab IsNot Nothing Then
            StartupHelpers.GObj_DataHandler.GStr_Tab = strResource & "-" & Trim(frm.tabMode.SelectedTab.Text)
        End If
    End Sub

    ''' <summary>
    ''' Selects the clicked node and takes its domain and host into the data handler.
    ''' </summary>
    Public Sub SetNodeSel(ByVal objNode As TreeNode)
        If objNode Is Nothing OrElse objNode.TreeView Is Nothing Then Exit Sub
        objNode.TreeView.SelectedNode = objNode
        SetDomain_Host(objNode.TreeView, StartupHelpers.GObj_DataHandler.GStr_Resource)
    End Sub

    ''' <summary>
    ''' Shows the report of the window's selected node and current tab (ShowReport collects it when
    ''' no stored result exists, or when ABForced); the report's date and status come back.
    ''' </summary>
    Public Sub NodeClicked(ByVal frm As Object, Optional ByVal ABForced As Boolean = False, Optional ByRef ReportDate As String = "", Optional ByRef ReportStatus As String = "", Optional ByVal ShowDialog As Boolean = False)
        If frm Is Nothing OrElse frm.tvwEnterprise.SelectedNode Is Nothing Then Exit Sub
        SetDataHandler(frm, frm.ResourceCategoryName)
        ' Only a domain (Domains) or a host (Resources) has a report: not the root ("Enterprise - ...",
        ' image "net"), a placeholder ("torch") nor a domain of the Resources tree, nor its Active
        ' Directory groups (Domain Controllers, Servers/Workstations).
        Dim strKey As String = frm.tvwEnterprise.SelectedNode.ImageKey
        If strKey = "net" OrElse strKey = "torch" OrElse (frm.ResourceCategoryName = "Resources" AndAlso (strKey = "computers" OrElse strKey = "domainerror" OrElse frm.tvwEnterprise.SelectedNode.Name = DC_KEY OrElse frm.tvwEnterprise.SelectedNode.Name = WK_KEY)) Then
            frm.Grd1.ColumnCount = 0
            Exit Sub
        End If
        SetDomain_Host(frm.tvwEnterprise, StartupHelpers.GObj_DataHandler.GStr_Resource)
        ' Window title and report header name ("Domains - Shares") of the tab and node shown.
        SetCaption(frm)
        Dim strDate As String = String.Empty
        Dim strStatus As String = String.Empty
        ShowReport(ABForced, ShowDialog, strDate, strStatus)
        ReportDate = strDate
        ReportStatus = strStatus
    End Sub

    ''' <summary>
    ''' Status bar of the main window for the current report window: canceled, filtered and
    ''' customized flags from its Tag, and the report actions enabled when its grid holds data.
    ''' </summary>
    Public Sub SetStatus()
        Dim frm As Object = StartupHelpers.GObj_DataHandler.GFrm
        If frm Is Nothing Then Exit Sub
        Dim strTag As String = CStr(frm.Tag & "")
        MainForm.SetCancelled(InStr(strTag, "C") > 0)
        MainForm.SetFiltered(InStr(strTag, "F") > 0)
        MainForm.SetCustomized(InStr(strTag, "V") > 0)
        MainForm.SetDataAvailable(frm.Grd1.RowCount > 0)
        ' The window's own status line above the grid (Domains, Shares and Resources), as the
        ' built-in report windows fill theirs.
        If frm.Controls.Find("lblGenerate", True).Length = 0 Then Exit Sub
        frm.lblGenerate.Text = "Generated on : " & frm.ReportDate
        frm.lblDcStatus.Text = "Status: " & IIf(InStr(strTag, "C") > 0, "Canceled", "Success")
        frm.lblFiltered.Text = "Filtered : " & IIf(InStr(strTag, "F") > 0, "Yes", "No")
    End Sub

    ''' <summary>
    ''' The domain tree of a report window or picker; the same work as FillTreeWithDomainsEX
    ''' (browser list or Active Directory by the enumeration mode).
    ''' </summary>
    Public Sub FillTreeWithDomains(ByRef ATTreeView As TreeView, ByRef ABOnlyDomains As Boolean, Optional ByRef ABWithRoot As Boolean = True, Optional ByRef AStr_SelPict As String = "computers", Optional ByRef AB_Forced As Boolean = False)
        FillTreeWithDomainsEX(ATTreeView, ABOnlyDomains, ABWithRoot, AStr_SelPict, AB_Forced)
    End Sub
End Module
End Namespace
