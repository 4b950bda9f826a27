' Keeps a domain tree and a scan-option table in step: it sets check marks across a node's
' descendants, stores one scan-option row per domain, and fills a TreeView with domains or with
' the computers of one domain. Both tree-filling methods use the same pattern. They show a wait
' cursor, freeze redraw of the owning form with LockWindowUpdate and raise Processing. Then they
' hand off to the browser-service or Active Directory routine chosen by
' ADConnectionManager.EnumerationMode, and undo those steps in reverse order. The scan-option
' writer picks its database and table spelling from ADConnectionManager.BackEndDatabase.
Imports VB = Microsoft.VisualBasic
Imports NTFSAuditorCommon

Namespace DomainTreeForms
Partial Public Class DomainTreeForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sets Checked to blnCheck on the children, grandchildren and great-grandchildren of ANode;
    ''' nodes deeper than that are left as they are. Returns how many of the visited nodes had a
    ''' different Checked value before the call. For example, if ANode has two leaf children, only
    ''' one of them checked, and blnCheck is True, the result is 1.
    ''' </summary>
    Public Function SetChildNodes(ByRef ANode As TreeNode, ByRef blnCheck As Boolean) As Short
        Dim o, oOther As TreeNode
        Dim childCount As Short
        SetChildNodes = 0

        o = ANode.FirstNode
        Do While Not o Is Nothing
            childCount = o.GetNodeCount(False)
            If childCount > 0 Then
                ' A child that has children of its own is set first, and then its own children are
                ' walked.
                If o.Checked <> VB.IIf(blnCheck = True, True, False) Then SetChildNodes = SetChildNodes + 1
                o.Checked = VB.IIf(blnCheck = True, True, False)
                oOther = o.FirstNode
                Do While Not oOther Is Nothing
                    If oOther.Checked <> VB.IIf(blnCheck = True, True, False) Then SetChildNodes = SetChildNodes + 1
                    oOther.Checked = VB.IIf(blnCheck = True, True, False)

                    If oOther.GetNodeCount(False) > 0 Then
                        Dim oOtherSub As TreeNode
                        oOtherSub = oOther.FirstNode
                        Do While Not oOtherSub Is Nothing
                            If oOtherSub.Checked <> VB.IIf(blnCheck = True, True, False) Then SetChildNodes = SetChildNodes + 1
                            oOtherSub.Checked = VB.IIf(blnCheck = True, True, False)
                            oOtherSub = oOtherSub.NextNode
                        Loop
                    Else
                        ' oOther was already set above, so this comparison finds no change and the
                        ' count does not grow here.
                        If oOther.Checked <> VB.IIf(blnCheck = True, True, False) Then SetChildNodes = SetChildNodes + 1
                        oOther.Checked = VB.IIf(blnCheck = True, True, False)
                    End If
                    oOther = oOther.NextNode
                Loop
            Else
                If o.Checked <> VB.IIf(blnCheck = True, True, False) Then SetChildNodes = SetChildNodes + 1
                o.Checked = VB.IIf(blnCheck = True, True, False)
            End If
            o = o.NextNode
        Loop
    End Function

    ''' <summary>
    ''' Replaces the stored scan option for a domain. It deletes the matching rows and then inserts
    ''' one new row, so the delete must come first or the old row would stay next to the new one.
    ''' blnFromSchedule switches between the TempScheduleInfo and Schedule databases.
    ''' </summary>
    Public Sub SetDomainScanOption(ByRef strDomainName As String, ByRef iScanOption As Short, Optional ByVal strReport As String = "", Optional ByVal strTaskName As String = "", Optional ByVal blnFromSchedule As Boolean = False)
        On Error GoTo Err_Handler
        Dim Conn As Object = Nothing
        Dim Rs As Object = Nothing
        Dim isConnected As Boolean
        Dim isOpen As Boolean
        isConnected = False
        isOpen = False
        Dim strSQL As String
        Dim strDatabaseName As String
        Dim strDBPath As String = String.Empty
        Dim strTemp As String

        ' An MDB back end uses the bare table name, while the SQL back end prefixes it with the
        ' resource name from GetTableResName and wraps it in brackets.
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            If blnFromSchedule Then
                strTemp = "tblDomainScanOption"
                strDatabaseName = _dataHandler.DbName("TempScheduleInfo")
            Else
                strTemp = "tblDomainScanOption"
                strDatabaseName = _dataHandler.DbName("Schedule")
            End If
        Else
            If blnFromSchedule Then
                strDBPath = _dataHandler.GetTableResName("TempScheduleInfo")
                strTemp = "[" & strDBPath & "tblDomainScanOption" & "]"
                strDatabaseName = _dataHandler.SingleSQLDbName("TempScheduleInfo")
            Else
                strDBPath = _dataHandler.GetTableResName("Schedule")
                strTemp = "[" & strDBPath & "tblDomainScanOption" & "]"
                strDatabaseName = _dataHandler.SingleSQLDbName("Schedule")
            End If
        End If
        ' The delete always filters on domain. Report and task filters are added only when those
        ' arguments are non-empty. With an empty strReport, every row for the domain is removed,
        ' whatever its report name.
        strSQL = "Delete from " & strTemp & " where [Domain Name] = " & Quotes(strDomainName)
        If Not ISEmpty(strReport) Then
            strSQL = strSQL + " And [Report Name] = " & Quotes(strReport)
        End If

        If Not ISEmpty(strTaskName) Then
            strSQL = strSQL + " And [TaskName] = " & Quotes(strTaskName)
        End If

        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            Conn = CreateObject("ADODB.Connection")
            isConnected = OpenConnection(Conn, strDatabaseName)
            If isConnected Then
                Rs = CreateObject("ADODB.Recordset")
                ' The where clause 1=2 returns no rows but gives an updatable recordset with the
                ' table's columns, ready for AddNew.
                isOpen = OpenRecordSet(Rs, "Select * from " & strTemp & " where 1=2", Conn, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic, mGlob.CursorLocationEnum.adUseClient)
            End If
        Else
            isConnected = OpenDBConnectionEx(Conn, strDatabaseName)
            If isConnected Then
                isOpen = OpenRecordsetEx(Conn, Rs, "Select * from " & strTemp & " where 1=2")
            End If
        End If
        ' Nothing is deleted or written when the connection fails. If only the recordset fails to
        ' open, the delete still runs and no new row is inserted.
        If isConnected Then
            ' The delete builds no recordset (adExecuteNoRecords).
            Conn.Execute(strSQL, , adExecuteNoRecords)
            If isOpen Then
                Rs.AddNew()
                Rs("Domain Name") = strDomainName
                Rs("Scan Option") = iScanOption
                ' Report Name and TaskName are filled only when given, matching the optional
                ' filters used by the delete.
                If Not ISEmpty(strReport) Then
                    Rs("Report Name") = strReport
                End If
                If Not ISEmpty(strTaskName) Then
                    Rs("TaskName") = strTaskName
                End If
                Rs.Update()
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    CloseRecordset(Rs, True)
                Else
                    CloseRecordsetEx(Rs)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                CloseConnection(Conn)
            Else
                CloseDBConnectionEx(Conn)
            End If
        End If
' Reached both after a normal run and after Err_Handler, so the recordset and connection are
' passed to the close routines on every path.
Exit_Handler:
        CloseRecordset(Rs, True)
        CloseConnection(Conn)
        Exit Sub
Err_Handler:
        WriteToLog(Err.Number, Err.Description, "mGlob", "SetDomainScanOption")
        Resume Exit_Handler

    End Sub

    ''' <summary>
    ''' Looks up a named scan profile's type through a ScanProfile object initialised with the
    ''' current path, the error-log path and "2.0". Returns False when initialisation fails, the
    ''' lookup fails or an error is raised. In the first two cases ProfileType keeps spTypeUnknown.
    ''' </summary>
    Public Shared Function GetScanProfileType(ByVal strProfileName As String, ByRef ProfileType As mVariables.ScanProfileTypeEnum) As Boolean
        On Error GoTo ErrHandler1
        Dim blnSuccess As Boolean

        ProfileType = mVariables.ScanProfileTypeEnum.spTypeUnknown

        Dim objScanProfile As New NTFSAuditorDomainScanner.ScanProfile()
        If objScanProfile.Initialize(CurrentPath(Nothing, True), _
            CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), "2.0") Then
            Dim szProfileType As NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum
            ' The two profile-type enums are converted through their numeric values, in and back
            ' out, so their values must line up.
            szProfileType = ProfileType
            blnSuccess = objScanProfile.GetProfileType(strProfileName, szProfileType)
            ProfileType = szProfileType
        End If
' The success path falls through this label as well, so it serves as the shared cleanup and return
' point.
ErrHandler:
        objScanProfile = Nothing
        GetScanProfileType = blnSuccess
        Exit Function
ErrHandler1:
        WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterpriseWithShare", "GetScanProfileType")
        Resume ErrHandler
    End Function

    ''' <summary>
    ''' Fills ATTreeView with domains, using the browser service or Active Directory as the
    ''' enumeration mode selects. With any other mode, only the image list is set.
    ''' </summary>
    Public Sub FillTreeWithDomainsEX(ByRef ATTreeView As System.Windows.Forms.TreeView, _
                                      ByRef ABOnlyDomains As Boolean, _
                                      Optional ByRef ABWithRoot As Boolean = True, _
                                      Optional ByRef AStr_SelPict As String = "computers", _
                                      Optional ByRef AB_Forced As Boolean = False)
        Dim Mainnode As TreeNode = Nothing

        Cursor.Current = Cursors.WaitCursor
        ATTreeView.Refresh()
        ' Redraw of the whole form is frozen until LockWindowUpdate(0) at the end, so nodes added
        ' meanwhile appear at once.
        LockWindowUpdate(ATTreeView.FindForm.Handle.ToInt32())
        Processing = True
        ' Without AB_Forced, existing nodes are kept and the populate routines work on the tree as
        ' it stands.
        If AB_Forced = True Then
            ATTreeView.Nodes.Clear()
        End If

        ATTreeView.ImageList = img16by16
        If ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.BrowserService Then
            PopulateDomainNodes(ATTreeView, ABOnlyDomains, ABWithRoot, AStr_SelPict, AB_Forced)
        ElseIf ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.ActiveDirectory Then
            ADConnectionManager.GetADDomainsEX(ATTreeView, ABOnlyDomains, ABWithRoot, _
                        AStr_SelPict, AB_Forced)
        End If

        If ABWithRoot = True Then
            If Not Mainnode Is Nothing Then
                Mainnode.Expand()
                ATTreeView.SelectedNode = Mainnode
            End If
        End If
        Processing = False
        LockWindowUpdate(0)
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Fills the computers under a domain node for share browsing. It uses the browser service,
    ''' Active Directory with stored binding credentials, or AddNodesForShares alone for any other
    ''' enumeration mode.
    ''' </summary>
    Public Sub FillTreeWithComputersEXForShares(ByRef ATTreeView As System.Windows.Forms.TreeView, _
                                                ByRef ANodeDomain As TreeNode, _
                                       Optional ByRef ABWithSelectedPicture As Boolean = True, _
                                       Optional ByRef AStr_SelPict As String = "greencomputer", _
                                       Optional ByRef AStr_DomainName As String = "", _
                                       Optional ByRef ABWithRoot As Boolean = True)
        Cursor.Current = Cursors.WaitCursor
        ATTreeView.Refresh()
        LockWindowUpdate(ATTreeView.FindForm.Handle.ToInt32())
        Processing = True
        If ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.BrowserService Then
            Call PopulateDomainNodes(ATTreeView, _
                        ANodeDomain, ABWithSelectedPicture, AStr_SelPict, _
                        AStr_DomainName, ABWithRoot)
        ElseIf ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.ActiveDirectory Then
            Dim strDomainName As String
            Dim IsLocalToDomain As Boolean
            Dim ISPasswordExist As Boolean
            strDomainName = String.Empty
            ' The node's text names the domain only when a root node is shown and given; otherwise
            ' AStr_DomainName is used.
            If ABWithRoot And Not ANodeDomain Is Nothing Then
                strDomainName = ANodeDomain.Text
            Else
                strDomainName = AStr_DomainName
            End If
            IsLocalToDomain = False
            ' When binding options exist, the enumeration credentials are cleared and reloaded for
            ' this domain before the status enumeration runs with them.
            If ADConnectionManager.GetBindingOptions(strDomainName, IsLocalToDomain, Nothing) = True Then
                ADConnectionManager.ServerEnumUserName = String.Empty
                ADConnectionManager.ServerEnumPassword = String.Empty
                ISPasswordExist = False
                Call ADConnectionManager.GetBindingCredentials(strDomainName, _
                                            ADConnectionManager.ServerEnumUserName, _
                                            ADConnectionManager.ServerEnumPassword, ISPasswordExist)
                ' The local-binding flag takes the password-found result from
                ' GetBindingCredentials.
                ADConnectionManager.IsLocalBinding = ISPasswordExist
                Call ADConnectionManager.ShowStatusEnumeration("enumerateex", ADConnectionManager.ServerEnumUserName, _
                                                    ADConnectionManager.ServerEnumPassword, _
                                                    ADConnectionManager.IsLocalBinding, ATTreeView, ANodeDomain, _
                                                    ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                Call AddNodesForShares(ATTreeView, _
                            ANodeDomain, ABWithSelectedPicture, AStr_SelPict, _
                            AStr_DomainName, ABWithRoot)

            Else
                ' Without binding options, the cached server rows for this domain are removed from
                ' tblADServers in ARKMain.lst before the nodes are rebuilt.
                Call Zap("tblADServers", CurrentPath("ARKMain.lst", True), "[Domain Name]=" & Quotes(strDomainName))

                Call AddNodesForShares(ATTreeView, _
                            ANodeDomain, ABWithSelectedPicture, AStr_SelPict, _
                            AStr_DomainName, ABWithRoot)
                ' Only with a domain node, which then has at least one child node; the first child
                ' is relabelled to show the domain has no computers.
                If Not ANodeDomain Is Nothing AndAlso ANodeDomain.ImageKey = "domainerror" Then
                    ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                    ANodeDomain.ImageKey = "domainerror"
                    ANodeDomain.FirstNode.ImageKey = "computererror"
                    ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                End If
            End If

        Else
            Call AddNodesForShares(ATTreeView, _
                       ANodeDomain, ABWithSelectedPicture, AStr_SelPict, _
                       AStr_DomainName, ABWithRoot)
            ' In this branch ANodeDomain is used without a Nothing check, so callers must pass a
            ' node; a domain marked domainerror must also have a first child.
            If ANodeDomain.ImageKey = "domainerror" Then
                ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                ANodeDomain.ImageKey = "domainerror"
                ANodeDomain.FirstNode.ImageKey = "computererror"
                ANodeDomain.FirstNode.SelectedImageKey = "computererror"
            End If
        End If
        ' The owning form is re-enabled on every path before the redraw lock is released.
        ATTreeView.FindForm.Enabled = True
        Processing = False
        LockWindowUpdate(0)
        Cursor.Current = Cursors.Default
    End Sub
End Class
End Namespace
