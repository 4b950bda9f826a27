' Fills a TreeView with domain names read from the domains table of whichever back end is active,
' an Access MDB file or a SQL database. When locSkipNullDN is True, the domain and server tables
' are emptied first. If the domain query then finds no rows, the
' NTFSSecurityAuditorSupport.ARKInfo component is asked to rebuild the list. Each row becomes a
' node under a bold "Domains" header node, keyed "Slash". Depending on the flags, each domain node
' gets a placeholder child or a new Name. Both connections are closed in the cleanup block, which
' the error handler also reaches after logging.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports NTFSAuditorCommon
Imports NTFSAuditorCommon.mGlob

Namespace DomainTreeForms
Partial Public Class DomainTreeForm
    Inherits System.Windows.Forms.Form

  Private Function PopulateDomainTree(ByRef TreeCntl As System.Windows.Forms.TreeView, _
                                          ByRef locGetAllServers As Boolean, _
                                          ByRef locIsDragDrop As Boolean, _
                                          ByRef strImageKey As String, _
                                          ByRef locSkipNullDN As Boolean _
                                         ) As Boolean
    
    On Error GoTo PopulateDomainTreeErr

    Dim oRST, oCN As Object
    Dim tmpNode As New Windows.Forms.TreeNode
    Dim fNode As New Windows.Forms.TreeNode
    Dim rsOpened As Boolean
    Dim sSQLDomain As String
    Dim rc As Boolean

    Dim cnSQL As Object
    Dim rsSQL As Object


    sSQLDomain = ""
    cnSQL = Nothing
    rsSQL = Nothing
    rc = False
    rsOpened = False
    ' The result is never set to False afterwards, so every exit path, including the error path,
    ' returns True.
    PopulateDomainTree = True

    ' Emptying both tables makes the HasData check below fail, which forces the domain list to be
    ' rebuilt from scratch.
    If locSkipNullDN = True Then
      If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
        Call Zap("tblDomains", CurrentPath("ARKMain.lst", True), "")
        Call Zap("tblServers", CurrentPath("ARKMain.lst", True), "")
        sSQLDomain = "Select * from [tblDomains]"
      ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
        Call ZapSQLTable("[MainDBtblDomains]", "NTFSSecurityAuditor-" & My.Computer.Name, "")
        Call ZapSQLTable("[MainDBtblServers]", "NTFSSecurityAuditor-" & My.Computer.Name, "")
        sSQLDomain = "Select * from [MainDBtblDomains]"
      End If
    Else
      If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
        sSQLDomain = "Select * from [tblDomains]"
      ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
        sSQLDomain = "Select * from [MainDBtblDomains]"
      End If
    End If
  
    ' HasData is given the SQL connection name or the MDB file path, matching the active back end;
    ' the tree is built from whatever rows exist after this step.
    If mGlob.HasData(sSQLDomain, IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL, "NTFSSecurityAuditor-" & My.Computer.Name, CurrentPath("ARKMain.lst", True))) = False Then
      ' TreeLastRefreshed is stamped only for trees drawn with the "greencomputer" image.
      If strImageKey = "greencomputer" Then TreeLastRefreshed = VB.Now()
      Dim PreLookup As Object
      PreLookup = CreateObject("NTFSSecurityAuditorSupport.ARKInfo")
      PreLookup.ErrorLogFileName = CurrentPath("NTFSSecurityAuditorErrorLog.Log", True)
      If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
        PreLookup.IsMDB = True
      Else
        PreLookup.IsMDB = False
        ' The condition 1=2 returns no rows, so this opens only a recordset bound to the SQL
        ' connection, which is handed to the component. If it fails, the function leaves before
        ' touching the tree.
        rc = GetSQLRecordSet(cnSQL, rsSQL, "NTFSSecurityAuditor-" & My.Computer.Name, "Select * from [MainDBtblDomains] where 1=2")
        If rc = False Then
          Exit Function
        End If
        PreLookup.rsSQLConnct = rsSQL
      End If
      PreLookup.GetDomainList(CurrentPath("ARKMain.lst", True))
      If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase <> NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
        Call CloseRecordsetEx(rsSQL)
        Call CloseDBConnectionEx(cnSQL)
      End If
      PreLookup = Nothing
    End If

    oCN = CreateObject("ADODB.Connection")
    oRST = CreateObject("ADODB.Recordset")

    ' For MDB the database is opened with a forward-only, read-only, client-side cursor; for SQL
    ' the Ex helpers are used. Either way, rows are read only when both the connection and the
    ' recordset opened.
    If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
      oCN = CreateObject("ADODB.Connection")
      oRST = CreateObject("ADODB.Recordset")
      rc = OpenConnection(oCN, _dataHandler.DbName("DomainList"))
      If rc = True Then
        rsOpened = OpenRecordSet(oRST, "Select * from [tblDomains]", oCN, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly, CursorLocationEnum.adUseClient)
      End If
    ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
      rc = OpenDBConnectionEx(oCN, _dataHandler.SingleSQLDbName("DomainList"))
      If rc = True Then
        rsOpened = OpenRecordsetEx(oCN, oRST, "Select * from [MainDBtblDomains]")
      End If

    End If

    If rc = True Then
      If rsOpened = True Then
        Do While Not oRST.EOF
          If locIsDragDrop = True Then
            ' In drag-and-drop mode the header and the domain nodes become siblings under the
            ' first root node. Domains are keyed by name there, so a duplicate row adds nothing.
            If TreeCntl.Nodes(0).Nodes.ContainsKey("Slash") = False Then
              tmpNode = TreeCntl.Nodes(0).Nodes.Add("Slash", "Domains", strImageKey, strImageKey)
              tmpNode.ImageKey = "dots"
              tmpNode.SelectedImageKey = "dots"
              tmpNode.NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
              tmpNode.Text = tmpNode.Text & Chr(0)
            End If
            If TreeCntl.Nodes(0).Nodes.ContainsKey(oRST("Domain Name").Value) = False Then
              fNode = TreeCntl.Nodes(0).Nodes.Add(oRST("Domain Name").Value, oRST("Domain Name").Value, strImageKey, strImageKey)
            End If
          Else
            ' Otherwise the header is a top-level node and the domains are nested beneath it.
            If TreeCntl.Nodes.ContainsKey("Slash") = False Then
              tmpNode = TreeCntl.Nodes.Add("Slash", "Domains", strImageKey, strImageKey)
              tmpNode.ImageKey = "dots"
              tmpNode.SelectedImageKey = "dots"
              tmpNode.NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
              tmpNode.Text = tmpNode.Text & Chr(0)
            End If
            If TreeCntl.Nodes.Item("Slash").Nodes.ContainsKey(oRST("Domain Name").Value) = False Then
              fNode = TreeCntl.Nodes.Item("Slash").Nodes.Add("", oRST("Domain Name").Value, strImageKey, strImageKey)
            End If
          End If
          ' Without all servers, each domain node gets one "Searching computers..." child with the
          ' "torch" image. On the frmChooseComputers form its Name is also prefixed with D, so a
          ' domain shown as CORP is named DCORP. With all servers, Name is simply the shown text.
          If locGetAllServers = False Then
            If fNode.Nodes.ContainsKey("Searching computers...") = False Then
              fNode.Nodes.Add("Searching computers...", "Searching computers...", "torch", "torch")
            End If
            If TreeCntl.FindForm().Name = "frmChooseComputers" Then
              fNode.Name = "D" & fNode.Text
            End If
          Else
            fNode.Name = fNode.Text
          End If
          oRST.MoveNext()
        Loop
      End If
    End If
    tmpNode.Expand()
PopulateDomainTree_Cleanup:
    ' The close helpers must match the back end that opened oCN and oRST.
    If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
      CloseRecordset(oRST, True)
      CloseConnection(oCN)
    Else
      Call CloseRecordsetEx(oRST)
      Call CloseDBConnectionEx(oCN)
    End If
    Exit Function

' The error handler also closes the SQL objects used for the rebuild, which are still Nothing if
' that step never ran. It then resumes at cleanup so the main connection is closed too.
PopulateDomainTreeErr:
    WriteToLog(Err.Number, Err.Description, "mGlob", "GetDomainsEXWithSeperator")
    Call CloseRecordsetEx(rsSQL)
    Call CloseDBConnectionEx(cnSQL)
    Resume PopulateDomainTree_Cleanup
  End Function

End Class

End Namespace
