' Stores three Y/N action-pane preferences in the Filter database's custom property table, and
' provides helpers for the grids and domain/computer trees of the browsing UI. Each setter picks
' an ADODB connection to an MDB file or the extended SQL connection, based on the configured back
' end, runs one UPDATE and closes the connection again in Finally. The two tree fillers raise the
' shared Processing flag, freeze redraw of the owning form, and then hand off to browser-service
' or Active Directory enumeration according to the enumeration mode. GetDomainHost reads the
' selected node of such a tree and splits it into domain and host parts by resource type.
#Region "Imports"

Imports Microsoft.Win32
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports NTFSAuditorCommon

#End Region

Namespace ReportScheduling
Partial Module DatabaseHelper
#Region " static variables"
    ''' <summary>
    ''' Set True at the start and False at the end of both tree-filling routines below, so other
    ''' code can tell that a tree is being filled.
    ''' </summary>
    Public Processing As Boolean

#End Region

#Region " Database "

    ''' <summary>
    ''' Writes 'Y' for True or 'N' for False into the ActionPaneAlertMSG row; the argument is only
    ''' read despite being ByRef. Being an UPDATE, it changes nothing if that row does not exist.
    ''' </summary>
    Public Sub SetActionPaneAlertSetting(ByRef blnActionPaneAlertSetting As Boolean)
        Dim ConnectionObj As Object = Nothing
        Try
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                ConnectionObj = CreateObject("ADODB.Connection")
                ' Exit Sub still runs the Finally block, so the close call there covers this early
                ' exit, exceptions and the normal path alike.
                If OpenConnection(ConnectionObj, GObj_DataHandler.DbName("Filter")) = False Then
                    Exit Sub
                End If
                ' The setting is stored as "Y" or "N".
                ConnectionObj.Execute("Update tblCustomPropertySettings set [Property Value] = '" _
                                      & IIf(blnActionPaneAlertSetting, "Y", "N") _
                                      & "' WHERE [Property Name] = 'ActionPaneAlertMSG'", , adExecuteNoRecords)
                Call CloseConnection(ConnectionObj)
            Else
                ' On the SQL back end the table name is prefixed with the resource name for
                ' "Filter" and bracketed, e.g. "[<prefix>tblCustomPropertySettings]".
                If OpenDBConnectionEx(ConnectionObj, GObj_DataHandler.SingleSQLDbName("Filter")) = False Then
                    Exit Sub
                End If
                ConnectionObj.Execute("Update [" & GObj_DataHandler.GetTableResName("Filter") _
                                      & "tblCustomPropertySettings] set [Property Value] = '" _
                                      & IIf(blnActionPaneAlertSetting, "Y", "N") _
                                      & "' WHERE [Property Name] = 'ActionPaneAlertMSG'", , adExecuteNoRecords)

                Call CloseDBConnectionEx(ConnectionObj)
            End If
        Catch ex As Exception
            ' Failures are only logged under the module name "mGlob"; nothing is rethrown, so
            ' callers cannot tell whether the value was saved.
            WriteToLog(Err.Number, Err.Description, "mGlob", "SetActionPaneAlertSetting")
        Finally
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                Call CloseConnection(ConnectionObj)
            Else
                Call CloseDBConnectionEx(ConnectionObj)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same open/update/close pattern as SetActionPaneAlertSetting, for the ShowActionPane row.
    ''' </summary>
    Public Sub SetShowActionPaneSetting(ByRef blnShowActionPaneSetting As Boolean)
        Dim ConnectionObj As Object = Nothing
        Try

            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                ConnectionObj = CreateObject("ADODB.Connection")
                If OpenConnection(ConnectionObj, GObj_DataHandler.DbName("Filter")) = False Then Exit Sub

                ConnectionObj.Execute("Update tblCustomPropertySettings set [Property Value] = '" _
                                      & IIf(blnShowActionPaneSetting, "Y", "N") _
                                      & "' WHERE [Property Name] = 'ShowActionPane'", , adExecuteNoRecords)
                Call CloseConnection(ConnectionObj)
            Else
                If OpenDBConnectionEx(ConnectionObj, GObj_DataHandler.SingleSQLDbName("Filter")) = False Then Exit Sub

                ' Here the SQL-side table name is written literally rather than built from
                ' GetTableResName.
                ConnectionObj.Execute("Update [InfotblCustomPropertySettings] set [Property Value] = '" _
                                      & IIf(blnShowActionPaneSetting, "Y", "N") _
                                      & "' WHERE [Property Name] = 'ShowActionPane'", , adExecuteNoRecords)
                Call CloseDBConnectionEx(ConnectionObj)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "mGlob", "SetShowActionPaneSetting")
        Finally
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                Call CloseConnection(ConnectionObj)
            Else
                Call CloseDBConnectionEx(ConnectionObj)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern for the AutoHideMode row; on the SQL path the table prefix is fetched before
    ''' the connection is opened.
    ''' </summary>
    Public Sub SetAutoHideModeSetting(ByRef blnAutoHideModeSetting As Boolean)
        Dim ConnectionObj As Object = Nothing
        Dim strResourceName As String
        Try
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                ConnectionObj = CreateObject("ADODB.Connection")
                If OpenConnection(ConnectionObj, GObj_DataHandler.DbName("Filter")) = False Then Exit Sub

                ConnectionObj.Execute("Update tblCustomPropertySettings set [Property Value] = '" _
                                & IIf(blnAutoHideModeSetting, "Y", "N") _
                                & "' WHERE [Property Name] = 'AutoHideMode'", , adExecuteNoRecords)

                Call CloseConnection(ConnectionObj)
            Else
                strResourceName = GObj_DataHandler.GetTableResName("Filter")
                If OpenDBConnectionEx(ConnectionObj, GObj_DataHandler.SingleSQLDbName("Filter")) = False Then Exit Sub

                ConnectionObj.Execute("Update [" & strResourceName & "tblCustomPropertySettings] set [Property Value] = '" _
                                & IIf(blnAutoHideModeSetting, "Y", "N") _
                                & "' WHERE [Property Name] = 'AutoHideMode'", , adExecuteNoRecords)

                Call CloseDBConnectionEx(ConnectionObj)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "mGlob", "SetAutoHideModeSetting")
        Finally
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                Call CloseConnection(ConnectionObj)
            Else
                Call CloseDBConnectionEx(ConnectionObj)
            End If
        End Try
    End Sub

#End Region

#Region " Others Functions & Subs "

    ''' <summary>
    ''' Makes the grid read-only and selectable by whole rows, blocks adding or deleting rows, keeps
    ''' column and row sizes fixed while letting the user resize rows, and auto-sizes only the
    ''' header height. Row headers show only when requested.
    ''' </summary>
    Public Sub InitializeDataGridView(ByRef objDataGrid As DataGridView, Optional ByVal blnShowRowHeader As Boolean = False)
        With objDataGrid
            .AllowUserToAddRows = False
            .AllowUserToResizeRows = True
            .AllowUserToDeleteRows = False
            .AllowUserToAddRows = False
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
            .ReadOnly = True
            .RowHeadersVisible = blnShowRowHeader
            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
        End With
    End Sub

    ''' <summary>
    ''' Fills strDomainName and strHostName through ByRef from the tree's selected node,
    ''' interpreting the node by AStr_Resource. Any runtime error, including a missing SelectedNode,
    ''' jumps to L0 and is logged; the outputs then keep whatever was assigned before the error.
    ''' </summary>
    Public Sub GetDomainHost(ByRef ATree As TreeView _
        , ByRef AStr_Resource As String _
        , ByRef strDomainName As String _
        , ByRef strHostName As String)
        On Error GoTo L0
        ' With no tree, the sub returns and leaves both outputs unchanged.
        If ATree Is Nothing Then
            Exit Sub
        End If

        With ATree
            If AStr_Resource = "Registrys" Then
                strDomainName = .SelectedNode.Text
                strHostName = ""
                If .SelectedNode.Name = "" And .SelectedNode.ImageKey = "computers" Then
                    strDomainName = .SelectedNode.Text
                    strHostName = ""
                ' For a computer node, the host is the text after the first backslash, and the
                ' domain is the Name from its second character up to its first backslash. For
                ' example, Name "XCORP\PC01" gives InStr 6 and Mid(Name, 2, 4) = "CORP". A Name
                ' with no backslash gives a negative length and ends in the error log.
                ElseIf .SelectedNode.ImageKey = "greencomputer" Then
                    strHostName = IIf(InStr(.SelectedNode.Text, "\") = 0, .SelectedNode.Text, Mid(.SelectedNode.Text, InStr(.SelectedNode.Text, "\") + 1))
                    strDomainName = Mid(.SelectedNode.Name, 2, InStr(.SelectedNode.Name, "\") - 2)
                End If
            ElseIf AStr_Resource = "Domains" Or AStr_Resource = "EnvironmentInfos" Then
                strDomainName = .SelectedNode.Text
                strHostName = ""
            ElseIf AStr_Resource = "Policies" Then
                strDomainName = ""
                strHostName = .SelectedNode.Text
            Else
                strHostName = IIf(InStr(.SelectedNode.Text, "\") = 0, .SelectedNode.Text, Mid(.SelectedNode.Text, InStr(.SelectedNode.Text, "\") + 1))
                strDomainName = ""
            End If
        End With
        Exit Sub
L0:
        WriteToLog(Err.Number, Err.Description, "mGlob", "GetDomain_Host")
    End Sub


    ''' <summary>
    ''' Fills the tree with domains, optionally under a bold highlighted root node, while redraw of
    ''' the owning form is suspended by LockWindowUpdate. The lock is released with 0 at the end.
    ''' Only one window can be locked this way at a time.
    ''' </summary>
    Public Sub FillTreeWithDomainsEX(ByRef ATTreeView As TreeView, ByRef ABOnlyDomains As Boolean, Optional ByRef ABWithRoot As Boolean = True, Optional ByRef AStr_SelPict As String = "computers", Optional ByRef AB_Forced As Boolean = False)
        Dim ANodeRoot As TreeNode = Nothing

        Cursor.Current = Cursors.WaitCursor
        ATTreeView.Refresh()
        LockWindowUpdate(ATTreeView.FindForm.Handle.ToInt32())
        Processing = True

        ' Without AB_Forced the existing nodes are kept, and enumeration adds to them.
        If AB_Forced Then
            ATTreeView.Nodes.Clear()
        End If

        ATTreeView.ImageList = My.Forms.MainForm.img16by16

        If ABWithRoot Then
            ' The root gets the "net" image and is renamed "Enterprise" only when the tree sits on
            ' frmChooseComputers.
            If AddRootTreeNode(ATTreeView, GObj_DataHandler.GStr_Resource, ANodeRoot, "net") Then
                If ATTreeView.FindForm.Name = "frmChooseComputers" Then
                    ANodeRoot.Text = "Enterprise"
                End If
                With ANodeRoot
                    .ForeColor = SystemColors.Highlight
                    .NodeFont = New Font(Control.DefaultFont, FontStyle.Bold)
                    .Text = .Text & String.Empty
                End With
            End If
        End If
        ' Domains are enumerated only when no domain profile name is set. An enumeration mode
        ' other than BrowserService or ActiveDirectory loads nothing under the root.
        If String.IsNullOrEmpty(DomainProfileName) Then
            If ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.BrowserService Then
                LoadDomainTree(ATTreeView, ABOnlyDomains, ABWithRoot, AStr_SelPict, AB_Forced)
            Else
                If ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.ActiveDirectory Then
                    ADConnectionManager.GetADDomainsEX(ATTreeView, ABOnlyDomains, ABWithRoot, AStr_SelPict, AB_Forced)
                End If
            End If
        End If
        ' The root is expanded and selected last, after enumeration has added its children.
        If ABWithRoot Then
            If Not ANodeRoot Is Nothing Then
                ANodeRoot.Expand()
                ATTreeView.SelectedNode = ANodeRoot
            End If
        End If
        Processing = False
        LockWindowUpdate(0)
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Fills one domain node with computers. The BrowserService mode delegates to
    ''' FillTreeWithComputers, and the ActiveDirectory mode resolves binding options and credentials
    ''' for the domain first. Every path ends by re-enabling the form, clearing Processing and
    ''' releasing the redraw lock.
    ''' </summary>
    Public Sub FillTreeWithComputersEX(ByRef ATTreeView As TreeView, ByRef ANodeDomain As TreeNode, Optional ByRef ABWithSelectedPicture As Boolean = True, Optional ByRef AStr_SelPict As String = "greencomputer", Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)

        Cursor.Current = Cursors.WaitCursor
        ATTreeView.Refresh()
        LockWindowUpdate(ATTreeView.FindForm.Handle.ToInt32())
        Processing = True

        If ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.BrowserService Then
            Call FillTreeWithComputers(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
        Else
            If ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.ActiveDirectory Then
                Dim strDomainName As String = String.Empty
                ' The domain name comes from the node text only when a root is used and a node is
                ' given; otherwise the AStr_DomainName argument is used.
                If ABWithRoot And (Not ANodeDomain Is Nothing) Then
                    strDomainName = ANodeDomain.Text
                Else
                    strDomainName = AStr_DomainName
                End If

                If ADConnectionManager.GetBindingOptions(strDomainName, False, Nothing) Then
                    ' The stored enumeration credentials are blanked before GetBindingCredentials
                    ' looks them up for this domain, and the local-binding flag it reports is
                    ' copied back afterwards.
                    ADConnectionManager.ServerEnumUserName = String.Empty
                    ADConnectionManager.ServerEnumPassword = String.Empty
                    Dim _isLocalBinding As Boolean = False
                    ADConnectionManager.GetBindingCredentials(strDomainName, ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, _isLocalBinding)
                    ADConnectionManager.IsLocalBinding = _isLocalBinding
                    ' The status enumeration runs with the "enumerateex" mode and these
                    ' credentials before AddNodes builds the child nodes.
                    ADConnectionManager.ShowStatusEnumeration("enumerateex", ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, ADConnectionManager.IsLocalBinding, ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)

                    AddNodes(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                Else
                    ' Without binding options, the cached tblADServers rows for this domain are
                    ' deleted from ARKMain.lst before AddNodes runs.
                    Call Zap("tblADServers", CurrentPath("ARKMain.lst", True), "[Domain Name]=" & Quotes(strDomainName))
                    AddNodes(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                    ' When AddNodes marks the domain as "domainerror", its first child is
                    ' relabelled with error icons. This assumes that child exists.
                    If ANodeDomain.ImageKey = "domainerror" Then
                        ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                        ANodeDomain.ImageKey = "domainerror"
                        ANodeDomain.FirstNode.ImageKey = "computererror"
                        ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                    End If
                End If
            Else
                ' Enumeration modes other than the two handled above go straight to AddNodes with
                ' the same error relabelling.
                AddNodes(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                If ANodeDomain.ImageKey = "domainerror" Then
                    ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                    ANodeDomain.ImageKey = "domainerror"
                    ANodeDomain.FirstNode.ImageKey = "computererror"
                    ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                End If
            End If
        End If
        ' The owning form is re-enabled on every path through this routine.
        ATTreeView.FindForm.Enabled = True
        Processing = False
        LockWindowUpdate(0)
        Cursor.Current = Cursors.Default
    End Sub

#End Region

End Module
End Namespace
