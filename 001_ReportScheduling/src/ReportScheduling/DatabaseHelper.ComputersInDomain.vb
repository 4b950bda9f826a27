' Fills a Windows Forms TreeView with the computers recorded for one domain, read from the servers
' table of either an MDB file or a SQL database, whichever back end is configured. If the table
' holds no rows for the domain, a COM support object is first asked to gather the domain's
' computers, and its result becomes the function's return value. Rows are then sorted by server
' type into a domain-controller group and a workstation group under the domain node, or added flat
' to the tree when no domain node is given. Connections are closed on a shared exit label that
' both the normal path and the error handler reach. Two small helpers build paths beside the
' executable and replace database nulls with defaults.
#Region "Import"

Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports NTFSSecurityAuditorCommon.PublicConstants
Imports NTFSSecurityAuditorCommon.PublicFunctions

#End Region

Namespace ReportScheduling
Partial Module DatabaseHelper

#Region "Declarations"

#End Region

#Region "ListView/TreeView helper functions"


    ''' <summary>
    ''' The domain name comes from the node's text when ABWithRoot is set and a node is given,
    ''' otherwise from AStr_DomainName. Returns True unless the support object reports False, or the
    ''' SQL probe recordset cannot be opened, which exits early with False.
    ''' </summary>
    Function GetComputersInDomain(ByRef ATree As System.Windows.Forms.TreeView, _
                          ByRef ANodeDomain As System.Windows.Forms.TreeNode, _
                          ByRef ABWithSelectedPicture As Boolean, _
                          ByRef AStr_SelPict As String, _
                          Optional ByRef AStr_DomainName As String = "", _
                          Optional ByRef ABWithRoot As Boolean = True) As Boolean
        On Error GoTo L1
        Dim lObjArkInfo As Object
        Dim lObjConnection As Object = Nothing
        Dim lObjRecordSet As Object = Nothing
        Dim lObjNode As System.Windows.Forms.TreeNode, lObjNodeDC As System.Windows.Forms.TreeNode
        Dim lObjConnect As Object = Nothing
        Dim lObjRecSet As Object = Nothing
        Dim lInte_Count As Short
        Dim lStr_ServerType As String
        Dim lBlnParameterCheck As Boolean
        Dim lStr_DomainName As String
        Dim lBlnData As Boolean
        Dim lQueryStr As String = String.Empty

        lObjConnect = Nothing
        lObjRecSet = Nothing

        lBlnData = False
        GetComputersInDomain = False

        If ABWithRoot And Not ANodeDomain Is Nothing Then
            lStr_DomainName = ANodeDomain.Text
        Else
            lStr_DomainName = AStr_DomainName
        End If

        ' Stays True when the table already has rows for the domain, because the support object is
        ' then never called.
        lBlnParameterCheck = True 'return value in case of input error
        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            lQueryStr = NTFS_MDB_COMPUTER_QUERY
        ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            lQueryStr = "Select * from [MainDBtblServers]"
        End If

        ' Quotes in the domain name are doubled so they stay inside the SQL literal, e.g. O'Net
        ' becomes O''Net.
        Dim lQuerystring As String = lQueryStr & " where [Domain Name]='" & Replace(lStr_DomainName, "'", "''") & "'"
        ' For MDB this is the file path of ARKMain.lst; for SQL it is a name built from the local
        ' computer name.
        Dim lDBName As String = IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, NTFSAuditorCommon.mGlob.CurrentPath("ARKMain.lst"), "NTFSSecurityAuditor-" & My.Computer.Name)
        ' Only an empty result for this domain triggers the slower collection through the support
        ' object; otherwise the stored rows are reused.
        If HasData(lQuerystring, lDBName) = False Then
            lObjArkInfo = CreateObject("NTFSSecurityAuditorSupport.ARKInfo")
            lObjArkInfo.ErrorLogFileName = NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log")
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                lObjArkInfo.IsMDB = True
            ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                lObjArkInfo.IsMDB = False
                ' The condition 1=2 matches no row, so this opens an empty recordset over the
                ' servers table that is passed to the support object instead of a file path.
                If GetSQLRecordSet(lObjConnect, lObjRecSet, "NTFSSecurityAuditor-" & My.Computer.Name, "Select * from [MainDBtblServers] where 1=2") = False Then
                    Exit Function
                End If
                lObjArkInfo.rsSQLConnct = lObjRecSet
            End If


            ' The support object's answer replaces the default True and becomes the function's
            ' return value.
            lBlnParameterCheck = lObjArkInfo.GetComputersInDomain(lStr_DomainName, NTFSAuditorCommon.mGlob.CurrentPath("ARKMain.lst"))

            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                NTFSAuditorCommon.mGlob.CloseRecordsetEx(lObjRecSet)
                NTFSAuditorCommon.mGlob.CloseDBConnectionEx(lObjConnect)
            End If

            lObjArkInfo = Nothing
        End If

        ' The query runs after any collection above, so computers gathered just now are included.
        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            lObjConnection = CreateObject("ADODB.Connection")
            lObjRecordSet = CreateObject("ADODB.Recordset")

            OpenConnection(lObjConnection, NTFSAuditorCommon.mGlob.CurrentPath("ARKMain.lst"))
            OpenRecordSet(lObjRecordSet, "Select * from tblServers where [Domain Name]='" & Replace(lStr_DomainName, "'", "''") & "'", _
                            lObjConnection, 0, 1)
        ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            ' If the SQL connection fails, no recordset is opened, and the EOF test below raises
            ' an error that the handler at L1 logs.
            If OpenDBConnectionEx(lObjConnection, "NTFSSecurityAuditor-" & My.Computer.Name) = True Then
                NTFSAuditorCommon.mGlob.OpenRecordsetEx(lObjConnection, lObjRecordSet, "Select * from [MainDBtblServers] where [Domain Name]='" & Replace(lStr_DomainName, "'", "''") & "'")
            End If
        End If

        lInte_Count = 0
        ' Same test as for the domain name. In this branch the domain node holds a placeholder
        ' child that is either relabelled or removed.
        If (ABWithRoot) And Not ANodeDomain Is Nothing Then
            'Tree View New Methods
            'Remove the dummy node and encapsulate the computer/user names under the given
            'domain node
            If lObjRecordSet.EOF Then
                ' With no rows, the placeholder child is kept and turned into a message, and both
                ' nodes get error images so the empty domain stands out.
                ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                ANodeDomain.ImageKey = "domainerror"
                ANodeDomain.FirstNode.ImageKey = "computererror"
                ANodeDomain.FirstNode.SelectedImageKey = "computererror"
            Else
                ' The placeholder is dropped before real entries are added, so it never sits
                ' beside them.
                ANodeDomain.Nodes(0).Remove()
                While Not lObjRecordSet.EOF
                    ' Any server type other than DC_KEY, including an empty one from a null field,
                    ' goes into the workstation group.
                    lStr_ServerType = lObjRecordSet("Server Type").value.ToString
                    If lStr_ServerType = DC_KEY Then
                        If (Not ANodeDomain Is Nothing) Then
                            ' The group node is created on first need, so a domain with no
                            ' controllers gets no empty controller group.
                            If Not ANodeDomain.Nodes.ContainsKey(DC_KEY) Then
                                lObjNodeDC = ANodeDomain.Nodes.Add(DC_KEY, DC_TEXT)
                                lObjNodeDC.Tag = DC_KEY
                            End If
                            ' Child keys join "D", the domain and the host, e.g. domain CORP and
                            ' host PC1 give "DCORP\PC1". A host already present under the group is
                            ' skipped, so a repeated call adds no duplicates.
                            If ANodeDomain.Nodes(DC_KEY).Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & lObjRecordSet("Host Name").value) = False Then
                                lObjNode = ANodeDomain.Nodes(DC_KEY).Nodes.Add("D" & ANodeDomain.Text & "\" & lObjRecordSet("Host Name").value, lObjRecordSet("Host Name").value, _
                                             AStr_SelPict, AStr_SelPict)
                                lObjNode.Tag = "server"
                                ' The green selected image is used only when the caller asks for
                                ' it; otherwise selection keeps the AStr_SelPict image.
                                If ABWithSelectedPicture Then lObjNode.SelectedImageKey = "greencomputersel"
                            End If
                        Else
                            ATree.Nodes.Add("D" & lStr_DomainName & "\" & lObjRecordSet("Host Name").value, lObjRecordSet("Host Name").value, _
                                     AStr_SelPict, AStr_SelPict)
                            ATree.Nodes("D" & lStr_DomainName & "\" & lObjRecordSet("Host Name").value).Tag = "server"
                        End If
                    Else
                        If (Not ANodeDomain Is Nothing) Then
                            If Not ANodeDomain.Nodes.ContainsKey(WK_KEY) Then
                                lObjNodeDC = ANodeDomain.Nodes.Add(WK_KEY, WK_TEXT)
                                lObjNodeDC.Tag = WK_KEY
                            End If
                            If ANodeDomain.Nodes(WK_KEY).Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & lObjRecordSet("Host Name").value) = False Then
                                lObjNode = ANodeDomain.Nodes(WK_KEY).Nodes.Add("D" & ANodeDomain.Text & "\" & lObjRecordSet("Host Name").value, lObjRecordSet("Host Name").value, _
                                             AStr_SelPict, AStr_SelPict)
                                lObjNode.Tag = "server"
                                If ABWithSelectedPicture Then lObjNode.SelectedImageKey = "greencomputersel"
                            End If
                        Else
                            ATree.Nodes.Add("D" & lStr_DomainName & "\" & lObjRecordSet("Host Name").value, lObjRecordSet("Host Name").value, _
                                     AStr_SelPict, AStr_SelPict)
                            ATree.Nodes("D" & lStr_DomainName & "\" & lObjRecordSet("Host Name").value).Tag = "server"
                        End If
                    End If
                    ' Without this advance the loop would never reach EOF.
                    lObjRecordSet.MoveNext()
                End While
            End If
        Else
            'Tree View Old Methods
            ' A domain node given stays in the tree, so the groups added under it below are seen.
            If ANodeDomain Is Nothing Then ATree.Nodes.Clear()
            ' Without a domain node, the message is added at the tree's root in place of the
            ' cleared entries.
            If lObjRecordSet.EOF Then
                ATree.Nodes.Add("", "No Servers/Workstations found", "domainerror")
            Else
                While Not lObjRecordSet.EOF
                    lStr_ServerType = lObjRecordSet("Server Type").value.ToString
                    If lStr_ServerType = DC_KEY Then
                        If (Not ANodeDomain Is Nothing) Then
                            If Not ANodeDomain.Nodes.ContainsKey(DC_KEY) Then
                                lObjNodeDC = ANodeDomain.Nodes.Add(DC_KEY, DC_TEXT)
                                lObjNodeDC.Tag = DC_KEY
                            End If
                            If ANodeDomain.Nodes(DC_KEY).Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & lObjRecordSet("Host Name").value) = False Then
                                lObjNode = ANodeDomain.Nodes(DC_KEY).Nodes.Add("D" & ANodeDomain.Text & "\" & lObjRecordSet("Host Name").value, lObjRecordSet("Host Name").value, _
                                             AStr_SelPict, AStr_SelPict)
                                lObjNode.Tag = "server"
                                If ABWithSelectedPicture Then lObjNode.SelectedImageKey = "greencomputersel"
                            End If
                        Else
                            ' With no domain node, each computer is added directly to the tree
                            ' root under the same "D" plus domain plus host key, without a
                            ' duplicate check.
                            lObjNode = ATree.Nodes.Add("D" & lStr_DomainName & "\" & lObjRecordSet("Host Name").value, lObjRecordSet("Host Name").value, _
                                     AStr_SelPict, AStr_SelPict)
                            ATree.Nodes("D" & lStr_DomainName & "\" & lObjRecordSet("Host Name").value).Tag = "server"
                            If ABWithSelectedPicture Then lObjNode.SelectedImageKey = "greencomputersel"
                        End If
                    Else
                        If (Not ANodeDomain Is Nothing) Then
                            If Not ANodeDomain.Nodes.ContainsKey(WK_KEY) Then
                                ' This path labels the workstation group with a literal text,
                                ' while the root-node path uses WK_TEXT.
                                lObjNodeDC = ANodeDomain.Nodes.Add(WK_KEY, "Workstation(s)")
                                lObjNodeDC.Tag = WK_KEY
                            End If
                            If ANodeDomain.Nodes(WK_KEY).Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & lObjRecordSet("Host Name").value) = False Then
                                lObjNode = ANodeDomain.Nodes(WK_KEY).Nodes.Add("D" & ANodeDomain.Text & "\" & lObjRecordSet("Host Name").value, lObjRecordSet("Host Name").value, _
                                             AStr_SelPict, AStr_SelPict)
                                lObjNode.Tag = "server"
                                If ABWithSelectedPicture Then lObjNode.SelectedImageKey = "greencomputersel"
                            End If
                        Else
                            lObjNode = ATree.Nodes.Add("D" & lStr_DomainName & "\" & lObjRecordSet("Host Name").value, lObjRecordSet("Host Name").value, _
                                     AStr_SelPict, AStr_SelPict)
                            ATree.Nodes("D" & lStr_DomainName & "\" & lObjRecordSet("Host Name").value).Tag = "server"
                            If ABWithSelectedPicture Then lObjNode.SelectedImageKey = "greencomputersel"
                        End If
                    End If

                    lObjRecordSet.MoveNext()
                End While
            End If
        End If
' Reached both after normal completion and through Resume from the error handler, so connections
' are released on either path.
LeaveHere:
        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            CloseRecordset(lObjRecordSet, True)
            CloseConnection(lObjConnection)
        Else
            NTFSAuditorCommon.mGlob.CloseRecordsetEx(lObjRecordSet)
            NTFSAuditorCommon.mGlob.CloseDBConnectionEx(lObjConnection)
            ' The support object's connection and recordset are closed here too, which covers an
            ' error that skipped the closing calls after the collection step.
            If Not lObjRecSet Is Nothing Then NTFSAuditorCommon.mGlob.CloseRecordsetEx(lObjRecSet)
            If Not lObjConnect Is Nothing Then NTFSAuditorCommon.mGlob.CloseDBConnectionEx(lObjConnect)
        End If

        ' After an error this returns whatever lBlnParameterCheck held when the error occurred.
        GetComputersInDomain = lBlnParameterCheck
        Exit Function
' Any runtime error in the function is logged with its number and description, and control then
' goes to the cleanup above instead of propagating.
L1:
        NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetComputersInDomain")
        Resume LeaveHere
    End Function


#End Region

#Region "Main Programme Functions"

    'Path and File name of File to be passed to sub procedure
    Function ProgramFilePath(ByRef AStr_FileName As String, Optional ByVal IncludeBackSlash As Boolean = True) As String
        ' With IncludeBackSlash set, a separator is added only when the startup path lacks one,
        ' e.g. C:\App and x.lst give C:\App\x.lst. Without it, the name is joined as is, e.g.
        ' C:\Appx.lst.
        If IncludeBackSlash Then
            ProgramFilePath = Application.StartupPath & IIf(Right(Application.StartupPath, 1) <> "\", "\", "") & AStr_FileName
        Else
            ProgramFilePath = Application.StartupPath & AStr_FileName
        End If
    End Function

    ''' <summary>
    ''' we passing database column to the method and 
    ''' if column have null value we replace it with dafault value and return value
    ''' </summary>
    Function Nvl(ByVal AData As Object, ByRef AStr_Default As String) As Object
        ' Only DBNull is replaced. Nothing and empty strings pass through unchanged, and the
        ' default is returned as a String while other values keep their own type.
        If IsDBNull(AData) Then
            Nvl = AStr_Default
        Else
            Nvl = AData
        End If
    End Function

#End Region

End Module
End Namespace
