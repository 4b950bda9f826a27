' Lets the user build or edit a named share profile: a list of UNC share/folder paths, each tagged
' with the NetBIOS domain of its host, saved as rows in a profile table of the back-end database.
' Paths reach the lvwFolders list in four ways: typed in, picked as checked share nodes in a
' DomainTreeForm tree, imported from a text file through a ProcessingDialog, or loaded from the
' profile's saved entries in Edit mode. Each row is keyed by its lower-cased path, which is how
' duplicates are caught, and it keeps its domain in Tag. Routes also store a SharedFolderInfo in
' colSecurityChecks under the same key. On OK the inputs are validated, any rows already saved
' under the profile name are deleted, and one row per listed path is inserted.
Imports NTFSAuditorCommon
Imports DomainTreeForms
Imports Microsoft.VisualBasic.Compatibility.VB6

Namespace NTFSAuditorDomainScanner
Public Class frmShareProfile

    ''' <summary>
    ''' Module name passed to every mGlob.WriteToLog call in this form, so log entries can be traced
    ''' back here.
    ''' </summary>
    Public Const MODULE_NAME = "frmShareProfile"
#Region "Local Variables"
    ''' <summary>
    ''' SharedFolderInfo objects keyed by the lower-cased UNC path, the same key the ListView rows
    ''' use; the Contains checks and the error-tolerant Add rely on that shared key to avoid
    ''' duplicates.
    ''' </summary>
    Private colSecurityChecks As Collection = New Collection()
    ''' <summary>
    ''' Text file chosen in cmdImportFolderUNCPathFromFile_Click; Prepare reads it, so it must be
    ''' set before Prepare runs.
    ''' </summary>
    Private strImportfileName As String
    ''' <summary>
    ''' Dialog that hosts the import; Prepare and ImportUNCFolderPathListFromFile update or close it
    ''' only while it is set.
    ''' </summary>
    Private WithEvents mobjProcessingDialog As ProcessingDialog
    ''' <summary>
    ''' Profile being created or edited; it must be supplied through the constructor or ShareInfo
    ''' before Load, because Load, ValidateInputs and cmdOK_Click all read it.
    ''' </summary>
    Private objProfileInfo As ShareProfileInfo
#End Region

#Region "Properties"
    ''' <summary>
    ''' Exposes the same ShareProfileInfo that cmdOK_Click fills with the profile name and whose
    ''' database and log paths it uses.
    ''' </summary>
    Public Property ShareInfo() As ShareProfileInfo
        Get
            Return objProfileInfo
        End Get
        Set(ByVal value As ShareProfileInfo)
            objProfileInfo = value
        End Set
    End Property
#End Region

#Region "Button Click"

    ''' <summary>
    ''' Validates the typed UNC path, rejects duplicates, resolves the host's domain, then adds a
    ''' checked row to lvwFolders and a SharedFolderInfo to colSecurityChecks; any runtime error is
    ''' only logged.
    ''' </summary>
    Private Sub cmdAddFolder_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAddFolder.Click
        On Error GoTo ErrHandler
        Dim strComputerName As String = ""
        Dim strDomainName As String = ""
        Dim strNetbiosComputerName As String = ""
        Dim varErrorInfo As Object = Nothing
        Dim strErrorDesc As String = ""
        Dim strNewShareFolderUNCPath As String
        Dim ShareFolderUNCPath As String = Trim(txtFolderPath.Text)
        ' The trailing backslash is removed before validation because IsValidUNCPath rejects paths
        ' ending in "\"; for example "\\srv\share\" becomes "\\srv\share".
        If Strings.Right(ShareFolderUNCPath, 1) = "\" Then
            ShareFolderUNCPath = Mid(ShareFolderUNCPath, 1, (Len(ShareFolderUNCPath) - 1))
        End If
        If Not IsValidUNCPath(ShareFolderUNCPath) = True Then
            MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
            Exit Sub
        End If

        ' The lookup is by lower-cased key, so "\\SRV\Share" counts as a duplicate of
        ' "\\srv\share".
        If ListItemPresent(lvwFolders, ShareFolderUNCPath) Then
            MsgBox("The specified share/folder UNC path already exists in the list.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
            Exit Sub
        End If

        ' When GB_FullVersion is False, a path is accepted only if its host's domain can be
        ' resolved; an empty domain or a failed lookup shows a message and adds nothing.
        If Not NTFSAuditorCommon.mGlob.GB_FullVersion Then       'If demo version
            If GetComputerNameFromUncPath(ShareFolderUNCPath, strComputerName) Then
                If GetComputerDomainName(strComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, strDomainName, strNetbiosComputerName, varErrorInfo) Then
                    If DomainScanFunctions.ISEmpty(strDomainName) Then
                        MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                        Exit Sub
                    End If
                Else
                    strErrorDesc = "An unknown error occurred."
                    If Not IsNothing(varErrorInfo) Then
                        ' Index 1 holds the description, because GetComputerDomainName fills
                        ' varErrorInfo as a two-element array of number and description.
                        strErrorDesc = varErrorInfo(1)
                        varErrorInfo = Nothing
                    End If
                    MsgBox("Unable to determine domain name to which the computer belongs." & vbNewLine & vbNewLine & _
                    "The following error occurred while connecting to " & Trim(strComputerName) & ":" & vbNewLine & _
                    strErrorDesc, MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                    Exit Sub
                End If
            End If
        End If

        ' In this path a failed domain lookup is not an error: the row is still added, but with an
        ' empty domain.
        GetComputerNameFromUncPath(ShareFolderUNCPath, strComputerName)
        GetComputerDomainName(strComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, strDomainName, strNetbiosComputerName, varErrorInfo)
        ' Both the domain and the NetBIOS computer name must come back non-empty; otherwise the
        ' row gets an empty domain Tag.
        If Not DomainScanFunctions.ISEmpty(strDomainName) And Not DomainScanFunctions.ISEmpty(strNetbiosComputerName) Then
            strNewShareFolderUNCPath = String.Empty
            strNewShareFolderUNCPath = "D" & strDomainName & "\" & strNetbiosComputerName
            AddFolderToListview(lvwFolders, ShareFolderUNCPath, colSecurityChecks, strDomainName)
        Else
            AddFolderToListview(lvwFolders, ShareFolderUNCPath, colSecurityChecks, "")
        End If

        ' The row was added under LCase of the path, so it is fetched with the same key to tick
        ' it.
        lvwFolders.Items.Item(LCase(ShareFolderUNCPath)).Checked = True
        ' Remove is usable only while at least one row exists; the same rule is reapplied after
        ' every change to the list.
        cmdRemove.Enabled = lvwFolders.Items.Count > 0
        txtFolderPath.Text = Nothing

        If Not IsNothing(varErrorInfo) Then
            varErrorInfo = Nothing
        End If

        Exit Sub
ErrHandler:
        mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdAddFolder_Click")
    End Sub

    ''' <summary>
    ''' Returns True only for a path that starts with "\\", does not end with "\", contains "\\"
    ''' exactly once, has a further "\" from character 3 on, and has none of / [ ] : | &lt; &gt; + ;
    ''' , ? * =. Example: "\\srv\share" passes, "\\srv" fails because it has no separator after the
    ''' host.
    ''' </summary>
    Public Function IsValidUNCPath(ByRef strUncpath As String) As Boolean
        IsValidUNCPath = False
        If DomainScanFunctions.ISEmpty(strUncpath) Then Exit Function
        If Not Strings.Left(strUncpath, 2) = "\\" Then Exit Function
        If Strings.Right(strUncpath, 1) = "\" Then Exit Function
        ' Occurs also counts overlapping matches, so "\\\srv\x" gives 2 and is rejected, just like
        ' a second "\\" further along the path.
        If Occurs(strUncpath, "\\") > 1 Then Exit Function
        If Not InStr(strUncpath, "/") = 0 Then Exit Function
        If Not InStr(strUncpath, "[") = 0 Then Exit Function
        If Not InStr(strUncpath, "]") = 0 Then Exit Function
        If Not InStr(strUncpath, ":") = 0 Then Exit Function
        If Not InStr(strUncpath, "|") = 0 Then Exit Function
        If Not InStr(strUncpath, "<") = 0 Then Exit Function
        If Not InStr(strUncpath, ">") = 0 Then Exit Function
        If Not InStr(strUncpath, "+") = 0 Then Exit Function
        If Not InStr(strUncpath, ";") = 0 Then Exit Function
        If Not InStr(strUncpath, ",") = 0 Then Exit Function
        If Not InStr(strUncpath, "?") = 0 Then Exit Function
        If Not InStr(strUncpath, "*") = 0 Then Exit Function
        If Not InStr(strUncpath, "=") = 0 Then Exit Function
        ' Requires a backslash after the leading "\\", so that a host and at least one share
        ' component exist; GetComputerNameFromUncPath relies on this separator too.
        If InStr(3, strUncpath, "\") = 0 Then Exit Function
        IsValidUNCPath = True
    End Function

    ''' <summary>
    ''' Returns True only when a non-empty name matches a row key after lower-casing; an empty name
    ''' or a failed lookup gives False, because errors are suppressed.
    ''' </summary>
    Public Function ListItemPresent(ByRef objListView As System.Windows.Forms.ListView, ByRef strAccountName As String) As Boolean
        On Error Resume Next
        Dim objListItem As System.Windows.Forms.ListViewItem
        If Not DomainScanFunctions.ISEmpty(strAccountName) Then
            Err.Clear()
            ' Row keys are always the lower-cased path, so the search text is lower-cased as well.
            objListItem = objListView.Items.Item(LCase(strAccountName))
            If Err.Number = 0 And Not objListItem Is Nothing Then
                ListItemPresent = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Extracts the host part of a UNC path and returns True only when a backslash follows the
    ''' host. Example: "\\srv\share" gives InStr = 6, and Mid(path, 3, 6 - 3) yields "srv". With no
    ''' such backslash, strComputerName is left as it was and False is returned.
    ''' </summary>
    Public Function GetComputerNameFromUncPath(ByVal strUncpath As String, ByRef strComputerName As String) As Boolean
        Dim Count As Short
        On Error GoTo ErrHandler
        ' Count is a Short, so a separator position above 32767 raises an overflow, which is
        ' logged and returns False.
        Count = InStr(3, strUncpath, "\")
        If Count > 0 Then
            strComputerName = Mid$(strUncpath, 3, Count - 3)
            GetComputerNameFromUncPath = True
        End If
ExitHandler:
        Exit Function
ErrHandler:
        mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetComputerNameFromUncPath")
        GetComputerNameFromUncPath = False
        Resume ExitHandler
    End Function

'GetComputerDomainName
    'Purpose :   Retrieves the Netbios computer and domain names.
    'Inputs  :   strComputerName     -       DNS computer name or NETBIOS name.                  
    '        :   strUserName         -       User name (accepts UPN, UNC or inline domain)
    '        :   strPassword         -       Password for the user name
    '        :   blnShowConnectAsDlg -       Show/Hide Connect As dialog on failure of connect attempt
    '        :   lngHandletoWindow   -       Handle of parent window
    'outputs :   strNetbiosDomainName        -   NETBIOS Domain name
    '        :   strNetbiosComputerName      -   NETBIOS Computer name
    '        :   varErrorInfo            -       Error number & error description in case of an error
    'Return  :   TRUE on success,False on failure     
    Public Function GetComputerDomainName(ByVal strComputerName As String, _
                            ByVal strUserName As String, _
                            ByVal strPassword As String, _
                            ByVal blnShowConnectAsDlg As Boolean, _
                            ByVal lngHandletoWindow As Int32, _
                            ByRef strNetbiosDomainName As String, _
                            ByRef strNetbiosComputerName As String, _
                            ByRef varErrorInfo As Object) As Boolean
        On Error GoTo ErrHandler
        Dim lngErrorNumber As Int32
        Dim varARKInfo As Object
        Dim strErrorDesc As String = ""

        ' Late-bound COM object created by ProgID; if it is not registered, CreateObject raises an
        ' error, which lands in ErrHandler and fills varErrorInfo.
        varARKInfo = CreateObject("NTFSSecurityAuditorSupport.ARKInfo")
        With varARKInfo
            .ErrorLogFileName = mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True)
            .WindowHWND = lngHandletoWindow
            'Pass the parameters and get the netbios domain and computer name
            lngErrorNumber = .GetNETBIOSName(strComputerName, strUserName, strPassword, blnShowConnectAsDlg, strNetbiosComputerName, _
                                                strNetbiosDomainName, strErrorDesc)
        End With
        ' GetNETBIOSName returns 0 on success; any non-zero value is treated as failure, and -1 is
        ' given its own description.
        If lngErrorNumber Then
            If lngErrorNumber = -1 Then
                strErrorDesc = "An exception occurred."
            End If
            'Fillup error information variable from strErrorDesc and lngErrorNumber
            ReDim varErrorInfo(1)
            ' varErrorInfo becomes a two-element array: element 0 is the error number and element
            ' 1 the description. The description falls back to a generic text when empty, so
            ' callers can always show element 1.
            varErrorInfo(0) = lngErrorNumber

            If DomainScanFunctions.ISEmpty(strErrorDesc) Then
                strErrorDesc = "An unknown error occurred."
            End If

            varErrorInfo(1) = strErrorDesc
            GetComputerDomainName = False
            mGlob.WriteToLog(lngErrorNumber, strErrorDesc, MODULE_NAME, "GetComputerDomainName")
        Else
            GetComputerDomainName = True
        End If
ExitHandler:
        ' The COM object is released on both the success path and the error path, because
        ' ErrHandler resumes here.
        varARKInfo = Nothing

        Exit Function
ErrHandler:

        ' Runtime errors take the same shape as GetNETBIOSName failures, so callers handle both
        ' the same way.
        lngErrorNumber = Err.Number
        strErrorDesc = Err.Description
        'Fillup error information variable from strErrorDesc and lngErrorNumber
        ReDim varErrorInfo(1)
        varErrorInfo(0) = lngErrorNumber
        varErrorInfo(1) = strErrorDesc
        GetComputerDomainName = False
        mGlob.WriteToLog(lngErrorNumber, strErrorDesc, MODULE_NAME, "GetComputerDomainName")
        Resume ExitHandler
    End Function

    ''' <summary>
    ''' Adds a row for a path not yet in the list, with the domain in Tag, and stores a
    ''' SharedFolderInfo in colSecurityChecks under the same lower-cased key. A path already present
    ''' leaves both the row and the collection unchanged.
    ''' </summary>
    Private Sub AddFolderToListview(ByRef lvFolder As System.Windows.Forms.ListView, ByRef strFolderPath As String, ByRef colSecurityChecks As Collection, _
                ByVal strDomainName As String)
        ' Errors are ignored line by line, so a failure part way through can leave a row without
        ' its collection entry or its extra subitems.
        On Error Resume Next
        If Not lvFolder Is Nothing Then
            Err.Clear()
            Dim blnIncludeSubFolders As Boolean
            Dim iSharedFolderSubFolderLevel As Short
            Dim folderItem As ListViewItem = lvFolder.Items.Item(LCase(strFolderPath))
            ' A missing key makes the lookup return Nothing, so only new paths are added.
            If folderItem Is Nothing Then
                ' This Add overload takes key, text and image key, so the domain is passed as the
                ' image key; the domain that CollectShareFolders reads later is the one stored in
                ' Tag.
                folderItem = lvFolder.Items.Add(LCase(strFolderPath), strFolderPath, strDomainName)
                folderItem.Tag = strDomainName

                Err.Clear()
                ' A fresh SharedFolderInfo supplies the default include-subfolders flag and
                ' subfolder level shown in the row.
                Dim objSharedFolderInfo As NTFSAuditorCommon.SharedFolderInfo = New NTFSAuditorCommon.SharedFolderInfo()
                objSharedFolderInfo.SharedFolderName = strFolderPath
                blnIncludeSubFolders = objSharedFolderInfo.IncludeSubFolders
                iSharedFolderSubFolderLevel = objSharedFolderInfo.SubFolderLevel

                'Add Item to the collection
                colSecurityChecks.Add(objSharedFolderInfo, LCase(strFolderPath))
                ' A duplicate key makes the collection Add above raise an error, which Resume Next
                ' passes over, so an existing entry is kept.
                objSharedFolderInfo = Nothing
                ' A freshly added row has only one subitem, its own text, so the Insert branches
                ' are the ones taken here: column 1 gets the include-subfolders flag and column 2
                ' the level.
                If folderItem.SubItems.Count > 1 Then
                    folderItem.SubItems(0).Text = CStr(blnIncludeSubFolders)
                Else
                    folderItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, CStr(blnIncludeSubFolders)))
                End If
                ' A subfolder level of 0 is shown as "All" rather than as the number.
                If iSharedFolderSubFolderLevel = 0 Then
                    If folderItem.SubItems.Count > 2 Then
                        folderItem.SubItems(1).Text = "All"
                    Else
                        folderItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                    End If
                Else
                    If folderItem.SubItems.Count > 2 Then
                        folderItem.SubItems(1).Text = CStr(iSharedFolderSubFolderLevel)
                    Else
                        folderItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, CStr(iSharedFolderSubFolderLevel)))
                    End If

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Counts the occurrences of AStr_Search in AStr_Source by repeatedly searching from one
    ''' character past the last hit.
    ''' </summary>
    Public Function Occurs(ByVal AStr_Source As String, ByVal AStr_Search As String) As Short
        Dim Ln_Counter As Short
        Dim Ln_Position As Short
        Ln_Counter = 0
        Ln_Position = 0
        Do
            ' Starting one character after the previous hit allows overlapping matches: "\\\"
            ' contains "\\" twice, at positions 1 and 2.
            Ln_Position = InStr(Ln_Position + 1, AStr_Source, AStr_Search)
            Ln_Counter = Ln_Counter + 1
        Loop Until Ln_Position = 0
        ' The loop also counts the final miss, which returns 0, so one is subtracted. Example:
        ' with a single hit the loop runs twice and the result is 1.
        Occurs = Ln_Counter - 1
    End Function

#End Region

#Region "frmPowerSearch"

#Region "Form Events"

    ''' <summary>
    ''' Opens a DomainTreeForm set up for shared-folder selection and, on OK, collects the checked
    ''' share nodes into the list; errors are ignored line by line.
    ''' </summary>
    Private Sub AddServer_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AddServer.Click
        On Error Resume Next
        Dim dlgResult As DialogResult
        Dim objSearchInfo As NTFSAuditorCommon.SearchInfo
        Dim frmPowerSearchObj As DomainTreeForm
        objSearchInfo = New NTFSAuditorCommon.SearchInfo()
        mGlob.IsInputAlreadyGiven = True
        objSearchInfo.IsPermissionsReport = True
        objSearchInfo.ReportID = "Report277"
        objSearchInfo.EnableApplyToOption = False
        objSearchInfo.OperationMode = True
        objSearchInfo.ReportName = "Report277"
        ' This description type makes the tree form offer shared folders for selection.
        objSearchInfo.HostSelectionDescriptionType = NTFSAuditorCommon.SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection
        objSearchInfo.EnumObjectType = CStr(GB_ENUM_OBJECT_TYPE.Application_NTFSSecurityAuditor)
        frmPowerSearchObj = New DomainTreeForm()
        frmPowerSearchObj.gobjReportInfo = objSearchInfo
        dlgResult = Nothing
        ' The tree is read only when the dialog returns OK; a cancelled dialog adds nothing.
        dlgResult = frmPowerSearchObj.ShowDialog()
        If dlgResult = Windows.Forms.DialogResult.OK Then
            ' Passing not-cancelled and collect means each selected share is both added to
            ' colSecurityChecks and listed in lvwFolders.
            CollectSelectedShares(frmPowerSearchObj.tvwEnterprise, False, True)
        End If
        frmPowerSearchObj.Dispose()
        frmPowerSearchObj = Nothing
        ' Unlike the other add paths, this one also enables OK only while rows exist.
        cmdRemove.Enabled = lvwFolders.Items.Count > 0
        cmdOK.Enabled = lvwFolders.Items.Count > 0
    End Sub

    ''' <summary>
    ''' Walks the top-level nodes of the selection tree and then each node's subtree through
    ''' SearchSharesSubNodes. A node counts as selected when its ImageKey is "checked1" and its Tag
    ''' is not "server" or "scanserver". blnCollect controls adding to colSecurityChecks, and
    ''' blnIsCanelled suppresses adding rows.
    ''' </summary>
    Public Sub CollectSelectedShares(ByRef trvShareFolder As System.Windows.Forms.TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim ShareName As String = String.Empty
        Dim Tag As String = String.Empty
        Dim blnIncludeSubFolders As Boolean = False
        Dim iSharedFolderSubFolderLevel As Integer = 0
        Dim srcShareFolder As NTFSAuditorCommon.SharedFolderInfo
        Try
            For Each node As TreeNode In trvShareFolder.Nodes
                ' Server nodes are excluded even when checked, so only nodes below a server can
                ' become entries.
                If (node IsNot Nothing And node.ImageKey = "checked1") And Not (node.Tag = "server" Or node.Tag = "scanserver") Then
                    Tag = node.Tag
                    ' At top level, a node is collected into colSecurityChecks only when its Tag
                    ' is exactly "#SHARE#".
                    If blnCollect AndAlso Not String.IsNullOrEmpty(Tag) AndAlso (Tag = "#SHARE#") Then
                        srcShareFolder = New NTFSAuditorCommon.SharedFolderInfo()
                        srcShareFolder.SharedFolderName = node.Text
                        blnIncludeSubFolders = srcShareFolder.IncludeSubFolders
                        iSharedFolderSubFolderLevel = srcShareFolder.SubFolderLevel
                        ' The Contains check keeps a share that is reached more than once from
                        ' being added twice under the same key.
                        If Not colSecurityChecks.Contains(LCase(node.Text)) Then colSecurityChecks.Add(srcShareFolder, LCase(node.Text))
                        srcShareFolder = Nothing
                    End If
                End If

                ' Rows are added only for nodes whose Tag starts with the share marker prefix; the
                ' text after the prefix is computed but not used below.
                If (node.ImageKey = "checked1") And Not (node.Tag = "server" Or node.Tag = "scanserver") Then
                    ShareName = node.Tag
                    If Not blnIsCanelled AndAlso Not String.IsNullOrEmpty(ShareName) AndAlso (ShareName.StartsWith("*$^&@")) Then
                        Dim ActualShareName As String
                        ActualShareName = ShareName.Replace("*$^&@", "").Trim
                        ' The domain is read from an ancestor's text: when the grandparent is
                        ' tagged "WKC" or "DC", the domain node is one level higher, so the
                        ' great-grandparent's text is used; otherwise the grandparent's.
                        If node.Parent.Parent.Tag = "WKC" Or node.Parent.Parent.Tag = "DC" Then
                            AddCollectedSharedFolderToListview(lvwFolders, node.Text, node.Parent.Parent.Parent.Text)
                        Else
                            AddCollectedSharedFolderToListview(lvwFolders, node.Text, node.Parent.Parent.Text)
                        End If
                    End If
                End If

                '' Search Other Nodes
                Call SearchSharesSubNodes(node, blnIsCanelled, blnCollect)
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CollectSelectedShares")
        End Try
    End Sub

    ''' <summary>
    ''' Handles PresentNode itself, then each direct child, then recurses into each child. Each
    ''' child is therefore examined twice, once in the loop and again as PresentNode; the Contains
    ''' test and the key lookup in AddCollectedSharedFolderToListview keep the second pass from
    ''' adding anything twice.
    ''' </summary>
    Public Sub SearchSharesSubNodes(ByRef PresentNode As System.Windows.Forms.TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim ShareName As String = String.Empty
        Dim Tag As String = String.Empty
        Dim blnIncludeSubFolders As Boolean = False
        Dim iSharedFolderSubFolderLevel As Integer = 0
        Dim srcShareFolder As NTFSAuditorCommon.SharedFolderInfo
        Try
            ' Below the top level, collection depends on the share marker prefix in Tag rather
            ' than on "#SHARE#".
            If (PresentNode IsNot Nothing And PresentNode.ImageKey = "checked1") And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                Tag = PresentNode.Tag
                If blnCollect AndAlso Not String.IsNullOrEmpty(Tag) AndAlso (Tag.StartsWith("*$^&@")) Then
                    srcShareFolder = New NTFSAuditorCommon.SharedFolderInfo()
                    srcShareFolder.SharedFolderName = PresentNode.Text
                    blnIncludeSubFolders = srcShareFolder.IncludeSubFolders
                    iSharedFolderSubFolderLevel = srcShareFolder.SubFolderLevel
                    If Not colSecurityChecks.Contains(LCase(PresentNode.Text)) Then colSecurityChecks.Add(srcShareFolder, LCase(PresentNode.Text))
                    srcShareFolder = Nothing
                End If
            End If

            ''Collect selected shared folder
            If (PresentNode.ImageKey = "checked1") And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                ShareName = PresentNode.Tag
            End If
            ' ShareName stays empty unless PresentNode is selected, so unselected nodes never add
            ' a row.
            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(ShareName) AndAlso (ShareName.StartsWith("*$^&@")) Then
                If PresentNode.Parent.Parent.Tag = "WKC" Or PresentNode.Parent.Parent.Tag = "DC" Then
                    AddCollectedSharedFolderToListview(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text)
                Else
                    AddCollectedSharedFolderToListview(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Text)
                End If
            End If

            ' Leaf nodes stop the recursion here.
            If PresentNode.Nodes.Count > 0 Then    '' Call If node have sub nodes
                ' Each recursive call has its own Try, so an exception in one subtree is logged
                ' and ends only that call; this loop goes on with the next child.
                For Each Node As TreeNode In PresentNode.Nodes
                    If Not Node Is Nothing Then
                        Tag = String.Empty
                        Tag = Node.Tag
                        ' The child is collected only when all conditions hold: collect mode,
                        ' checked image, not a server node, and a Tag starting with the share
                        ' marker prefix.
                        If blnCollect AndAlso (Node.ImageKey = "checked1") AndAlso Not (Node.Tag = "server" Or Node.Tag = "scanserver") AndAlso Not String.IsNullOrEmpty(Tag) AndAlso (Tag.StartsWith("*$^&@")) Then
                            srcShareFolder = New NTFSAuditorCommon.SharedFolderInfo()
                            srcShareFolder.SharedFolderName = Node.Text
                            blnIncludeSubFolders = srcShareFolder.IncludeSubFolders
                            iSharedFolderSubFolderLevel = srcShareFolder.SubFolderLevel
                            If Not colSecurityChecks.Contains(LCase(Node.Text)) Then colSecurityChecks.Add(srcShareFolder, LCase(Node.Text))
                            srcShareFolder = Nothing
                        End If
                        ShareName = String.Empty
                        If (Node.ImageKey = "checked1") And Not (Node.Tag = "server" Or Node.Tag = "scanserver") Then
                            ShareName = Node.Tag
                            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(ShareName) AndAlso (ShareName.StartsWith("*$^&@")) Then
                                If Node.Parent.Parent.Tag = "WKC" Or Node.Parent.Parent.Tag = "DC" Then
                                    AddCollectedSharedFolderToListview(lvwFolders, Node.Text, Node.Parent.Parent.Parent.Text)
                                Else
                                    AddCollectedSharedFolderToListview(lvwFolders, Node.Text, Node.Parent.Parent.Text)
                                End If
                            End If
                        End If
                    End If

                    'call for search
                    Call SearchSharesSubNodes(Node, blnIsCancelled, blnCollect)
                Next
            End If
        Catch ex As Exception
            ' The exception is logged through Err, which a Catch block also fills in VB.
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SearchSharesSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Adds a checked row for a share picked in the tree, keyed by its lower-cased name and with
    ''' the domain in Tag. An existing key leaves the list unchanged. The callers have already
    ''' stored the SharedFolderInfo in colSecurityChecks, so this method does not.
    ''' </summary>
    Private Sub AddCollectedSharedFolderToListview(ByRef lvFolder As ListView, ByRef ShareName As String, ByVal DomainName As String)
        Dim blnIncludeSubFolders As Boolean
        Dim iSharedFolderSubFolderLevel As Short
        Dim objListItem As System.Windows.Forms.ListViewItem
        Dim objSharedFolderInfo As NTFSAuditorCommon.SharedFolderInfo
        Try
            If Not lvFolder Is Nothing Then
                Err.Clear()
                ' Returns Nothing when the key is absent, which selects the add branch.
                objListItem = lvFolder.Items.Item(LCase(ShareName))
                If objListItem Is Nothing Then
                    objListItem = lvFolder.Items.Add(LCase(ShareName), ShareName, DomainName)
                    objListItem.Tag = DomainName

                    Err.Clear()
                    objSharedFolderInfo = New NTFSAuditorCommon.SharedFolderInfo()
                    objSharedFolderInfo.SharedFolderName = ShareName
                    blnIncludeSubFolders = objSharedFolderInfo.IncludeSubFolders
                    iSharedFolderSubFolderLevel = objSharedFolderInfo.SubFolderLevel
                    ' The SharedFolderInfo serves only to read the default flag and level for the
                    ' row's subitems.
                    objSharedFolderInfo = Nothing
                    If objListItem.SubItems.Count > 1 Then
                        objListItem.SubItems(0).Text = CStr(blnIncludeSubFolders)
                    Else
                        objListItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, CStr(blnIncludeSubFolders)))
                    End If
                    If iSharedFolderSubFolderLevel = 0 Then
                        If objListItem.SubItems.Count > 2 Then
                            objListItem.SubItems(1).Text = "All"
                        Else
                            objListItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                        End If
                    Else
                        If objListItem.SubItems.Count > 2 Then
                            objListItem.SubItems(1).Text = CStr(iSharedFolderSubFolderLevel)
                        Else
                            objListItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, CStr(iSharedFolderSubFolderLevel)))
                        End If
                    End If
                    ' Tree-picked rows are ticked here; typed and imported rows are ticked by
                    ' their callers instead.
                    objListItem.Checked = True
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddCollectedSharedFolderToListview")
        End Try
    End Sub

#End Region

#End Region

#Region "frmPowerExport Module"

#Region "Form Events"
    ''' <summary>
    ''' Resets lvwFolders to a details view with one "Folder Path" column, empties it, and sorts
    ''' added rows ascending.
    ''' </summary>
    Private Sub SetListViewColWidth(ByRef lv As ListView)
        ' Setup listview
        lv.Refresh()
        lv.Sorting = System.Windows.Forms.SortOrder.Ascending
        lv.Sort()
        lv.LabelEdit = False
        lv.FullRowSelect = True
        lv.HideSelection = False
        lv.View = View.Details
        ' Clearing rows here is why Load must call this before LoadExistingShares.
        lv.Items.Clear()

        'Setup Header
        lv.Columns.Clear()
        lv.Columns.Add("Folder Path")
        ' Converting pixels to twips and back cancels out, so the column is 60% of the list width:
        ' 500 px gives 300 px.
        lv.Columns(0).Width = CInt(TwipsToPixelsX(PixelsToTwipsX(lv.Width) * 0.6))
    End Sub

    ''' <summary>
    ''' Prepares the list and, in Edit mode, locks the profile name and loads its saved shares. If
    ''' objProfileInfo was never set, the exception is only logged.
    ''' </summary>
    Private Sub frmShareProfile_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Try
            ' Must run first, because it clears lvwFolders.
            SetListViewColWidth(lvwFolders)
            ' In Edit mode the name is read-only, which also lets ValidateInputs skip the
            ' name-exists check.
            If objProfileInfo.OperationMode = ShareProfileInfo.Modes.Edit Then
                txtProfileName.ReadOnly = True
                txtProfileName.Text = objProfileInfo.ProfileName
                LoadExistingShares(objProfileInfo.ShareDomWrapper)
            Else
                txtProfileName.ReadOnly = False
            End If
            cmdRemove.Enabled = lvwFolders.Items.Count > 0
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "frmShareProfile_Load")
        End Try
    End Sub

#End Region

#Region "Import Execution"

    ''' <summary>
    ''' Asks for a .txt file and, if one is chosen, shows a ProcessingDialog with this form as its
    ''' data collector object. strImportfileName and mobjProcessingDialog are set first, because
    ''' Prepare reads them.
    ''' </summary>
    Private Sub cmdImportFolderUNCPathFromFile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdImportFolderUNCPathFromFile.Click
        On Error GoTo ErrHandler
        dlgOpenFileDialog.FileName = ""
        strImportfileName = ""
        dlgOpenFileDialog.Filter = "Text Documents (*.txt)|*.txt"

        ' Cancelling leaves strImportfileName empty, so no dialog is shown.
        If dlgOpenFileDialog.ShowDialog = DialogResult.OK Then
            strImportfileName = dlgOpenFileDialog.FileName
        End If

        If Not DomainScanFunctions.ISEmpty(strImportfileName) Then
            mobjProcessingDialog = New ProcessingDialog
            mobjProcessingDialog.DialogCaption = "Importing..."
            ' The dialog is given this form as its data collector object.
            mobjProcessingDialog.DataCollectorObject = Me
            Dim objfrm As New frmProgressDialog
            mobjProcessingDialog.ProgressDialog = objfrm
            mobjProcessingDialog.ShowDialog()
        End If
        cmdRemove.Enabled = lvwFolders.Items.Count > 0
        Exit Sub
ErrHandler:
        mGlob.WriteToLog(Err.Number, Err.Description, "frmPowerExport", "cmdImportFolderUNCPathFromFile_Click")
    End Sub

    ''' <summary>
    ''' Runs the import inside the processing dialog: it hides Cancel, shows the file being
    ''' processed, imports, closes the dialog and reports the outcome.
    ''' </summary>
    Public Sub Prepare()
        Dim blnImportStatus As Boolean
        If Not mobjProcessingDialog Is Nothing Then
            mobjProcessingDialog.ShowCancelButton(False)
            mobjProcessingDialog.SetReportDescription("Processing """ & strImportfileName & """. Please wait...")
            ' blnImportStatus is True only if at least one line was a valid path.
            blnImportStatus = ImportUNCFolderPathListFromFile(strImportfileName)
        End If
        mobjProcessingDialog.CloseDialog()
        ' Reporting happens after CloseDialog, so the message box is not shown behind the progress
        ' dialog.
        If blnImportStatus Then
            MsgBox("Imported successfully.", MsgBoxStyle.Information, "NTFS Security Auditor")
        Else
            MsgBox("Unable to import list of UNC paths to folders. The file is either invalid or does not contain valid entries.", _
                MsgBoxStyle.Exclamation, "NTFS Security Auditor")
        End If
    End Sub

    ''' <summary>
    ''' Reads the file field by field, trims each entry and strips a trailing backslash, then adds
    ''' each valid path the same way as a typed path, resolving its domain. It returns True if any
    ''' entry was added. An error part way through returns False, but rows added before the error
    ''' stay in the list.
    ''' </summary>
    Public Function ImportUNCFolderPathListFromFile(ByVal strFilePathName As String) As Boolean
        Dim blnFunctionReturnValue As Boolean
        Dim lngFileHandle As Short
        On Error GoTo ErrHandler

        Dim strData As String = ""

        If Not (DomainScanFunctions.ISEmpty(strFilePathName)) Then
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            lngFileHandle = FreeFile()
            ' The handle comes from FreeFile, so it is never 0 once assigned; ExitHandler relies
            ' on that to decide whether to close the file.
            FileOpen(lngFileHandle, strFilePathName, OpenMode.Input)
            Do Until EOF(lngFileHandle)
                ' Input reads one comma- or line-delimited field, so a line with commas becomes
                ' several entries; each would be checked separately.
                Input(lngFileHandle, strData)
                strData = Trim(strData)
                ' For example, "\\srv\share\" becomes "\\srv\share" before validation.
                If Strings.Right(strData, 1) = "\" Then
                    strData = Mid(strData, 1, (Len(strData) - 1))
                End If
                ' Invalid lines are skipped silently and do not affect the return value.
                If IsValidUNCPath(Trim(strData)) Then
                    If Not mobjProcessingDialog Is Nothing Then
                        mobjProcessingDialog.SetReportItemDescription(strData)
                    End If
                    Dim strComputerName As String = String.Empty
                    Dim strDomainName As String = String.Empty
                    Dim strNetbiosComputerName As String = String.Empty
                    Dim varErrorInfo As Object = Nothing
                    ' A failed domain lookup does not stop the import; the row simply gets an
                    ' empty domain.
                    GetComputerNameFromUncPath(strData, strComputerName)
                    GetComputerDomainName(strComputerName, _
                                    Nothing, Nothing, True, _
                                    Me.Handle.ToInt32, strDomainName, strNetbiosComputerName, varErrorInfo)

                    If Not DomainScanFunctions.ISEmpty(strDomainName) And Not DomainScanFunctions.ISEmpty(strNetbiosComputerName) Then
                        Dim strNewShareFolderUNCPath As String = String.Empty
                        strNewShareFolderUNCPath = "D" & strDomainName & "\" & strNetbiosComputerName
                        AddFolderToListview(lvwFolders, strData, colSecurityChecks, strDomainName)
                    Else
                        AddFolderToListview(lvwFolders, strData, colSecurityChecks, "")
                    End If
                    ' The row is fetched by the same lower-cased key AddFolderToListview used; an
                    ' existing row is ticked as well.
                    lvwFolders.Items.Item(LCase(Trim(strData))).Checked = True
                    ' One valid entry is enough for a True result.
                    blnFunctionReturnValue = True
                End If
            Loop
        End If
ExitHandler:
        ' ExitHandler runs on both the normal and the error path, so the file is closed and the
        ' cursor restored either way.
        If lngFileHandle Then FileClose(lngFileHandle)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        ImportUNCFolderPathListFromFile = blnFunctionReturnValue
        Exit Function
ErrHandler:
        mGlob.WriteToLog(Err.Number, Err.Description, "frmPowerExport", "ImportUNCFolderPathListFromFile")
        ' ErrHandler overrides any earlier success, so a file that fails part way is reported as
        ' not imported.
        blnFunctionReturnValue = False
        Resume ExitHandler

    End Function
#End Region

    ''' <summary>
    ''' Removes the selected rows and keeps OK enabled only while rows remain.
    ''' </summary>
    Private Sub cmdRemove_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRemove.Click
        Try
            RemoveListItem(lvwFolders)
            cmdOK.Enabled = lvwFolders.Items.Count > 0
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdRemove_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Removes the selected rows from the ListView, then tries to select a remaining row. Only
    ''' ListView rows are removed; colSecurityChecks keeps its entries, while saving reads only the
    ''' ListView.
    ''' </summary>
    Public Sub RemoveListItem(ByRef lvFolder As System.Windows.Forms.ListView)
        Dim itemList As System.Windows.Forms.ListViewItem
        Dim itemSelectedIndex As Integer = 0
        Try
            If lvFolder.SelectedItems.Count > 0 Then
                For Each itemList In lvFolder.SelectedItems
                    itemSelectedIndex = itemList.Index 'Store the selected item index for later use
                    lvFolder.Items.Remove(itemList)
                Next itemList
            End If
            If lvFolder.Items.Count > 0 Then
                If itemSelectedIndex <> -1 Then
                    If itemSelectedIndex > lvFolder.Items.Count Then
                        lvFolder.Items(itemSelectedIndex).Selected = True
                    Else
                        lvFolder.Items(itemSelectedIndex - 1).Selected = True
                    End If
                Else
                    lvFolder.Items(lvFolder.Items.Count - 1).Selected = True
                End If
            End If
            cmdRemove.Enabled = lvwFolders.Items.Count > 0
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RemoveListItem")
            ' After any error the last remaining row is selected, so the list keeps a selection.
            If lvFolder.Items.Count > 0 Then
                lvFolder.Items(lvFolder.Items.Count - 1).Selected = True
            End If
        End Try
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Stores the profile that Load reads to decide between create and edit.
    ''' </summary>
    Public Sub New(ByVal objProfile As ShareProfileInfo)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        objProfileInfo = objProfile
    End Sub

    ''' <summary>
    ''' Saves the profile: validates, deletes any rows already stored under this name, then inserts
    ''' one row per listed path. On success it sets DialogResult to OK, which closes the modal form.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim ShareProfileObj As List(Of NTFSAuditorCommon.ShareDomainWrapper) = New List(Of NTFSAuditorCommon.ShareDomainWrapper)
        Try
            If ValidateInputs() Then
                ShareInfo.ProfileName = txtProfileName.Text.Trim
                ' Deleting first makes the save a full replacement, so paths removed from the list
                ' vanish from the profile. If the insert then fails, the earlier rows for this
                ' name are already gone.
                DeleteProfileDetails(ShareInfo.ProfileName, ShareInfo.DatabasePath, ShareInfo.ErrorLogFile)
                ShareProfileObj = CollectShareFolders(lvwFolders)

                ' A save with no rows inserted counts as failure, and the form stays open.
                If SaveProfileInDB(ShareInfo, ShareProfileObj) Then
                    DialogResult = Windows.Forms.DialogResult.OK
                Else
                    MsgBox("Unable to save the profile.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdOK_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Requires a non-empty trimmed name and at least one row. In create mode the name must also
    ''' not exist yet. Each failure shows a balloon tip on the field at fault, and an exception
    ''' returns False after logging.
    ''' </summary>
    Public Function ValidateInputs() As Boolean
        ValidateInputs = False
        Dim profileName As String = String.Empty
        Try
            profileName = txtProfileName.Text.Trim
            If Not String.IsNullOrEmpty(profileName) Then
                If (lvwFolders.Items.Count > 0) Then
                    ValidateInputs = True
                    ' In Edit mode the name is the profile's own, so the existence check is
                    ' skipped.
                    If ((ShareInfo.OperationMode = ShareProfileInfo.Modes.Edit) Or _
                        (Not IsSavedProfileExists(ShareInfo.DatabasePath, profileName))) Then
                        ValidateInputs = True
                    Else
                        ShowBaloonTooltip(InfoTip, "Profile already exists.", txtProfileName, "NTFS Security Auditor", ToolTipIcon.Info)
                        ShowBaloonTooltip(InfoTip, "Profile already exists.", txtProfileName, "NTFS Security Auditor", ToolTipIcon.Info)
                        ValidateInputs = False
                    End If
                Else
                    ShowBaloonTooltip(InfoTip, "Select atleast one share path to create a profile.", lvwFolders, "NTFS Security Auditor", ToolTipIcon.Warning)
                    ShowBaloonTooltip(InfoTip, "Select atleast one share path to create a profile.", lvwFolders, "NTFS Security Auditor", ToolTipIcon.Warning)
                    ValidateInputs = False
                End If
            Else
                ShowBaloonTooltip(InfoTip, "Profile name cannot be empty.", txtProfileName, "NTFS Security Auditor", ToolTipIcon.Warning)
                ShowBaloonTooltip(InfoTip, "Profile name cannot be empty.", txtProfileName, "NTFS Security Auditor", ToolTipIcon.Warning)
                ValidateInputs = False
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ValidateInputs")
        End Try
    End Function

    ''' <summary>
    ''' Opens the back-end named by ADConnectionManager.BackEndDatabase and appends one row per
    ''' wrapper with profile name, share path and domain. Returns True only if at least one row was
    ''' written, so an empty list gives False.
    ''' </summary>
    Private Function SaveProfileInDB(ByVal objProfile As ShareProfileInfo, ByVal shareDomainProfileList As List(Of NTFSAuditorCommon.ShareDomainWrapper)) As Boolean
        On Error GoTo ErrHandler
        Dim adoCon As Object = Nothing
        Dim adoRs As Object = Nothing
        Dim blnOpenConnection As Boolean
        Dim blnOpenRecordset As Boolean

        SaveProfileInDB = False
        blnOpenConnection = False
        blnOpenRecordset = False

        ' The MDB back end and the other back end use different open and close helpers and
        ' different table names, so every database step branches on this setting.
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            blnOpenConnection = OpenConnection(adoCon, objProfile.DatabasePath)        'Open connection to the database
        Else
            blnOpenConnection = OpenDBConnectionEx(adoCon, objProfile.DatabasePath)
        End If

        If blnOpenConnection Then
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                ' "WHERE 1=2" matches nothing, giving an empty recordset that is used only to
                ' append new rows.
                blnOpenRecordset = OpenRecordSet(adoRs, "SELECT * FROM [tblShareSavedProfileDetails] WHERE 1=2", adoCon, _
                mGlob.CursorTypeEnum.adOpenForwardOnly, _
                mGlob.LockTypeEnum.adLockOptimistic, mGlob.CursorLocationEnum.adUseClient)
            Else
                blnOpenRecordset = OpenRecordsetEx(adoCon, adoRs, "SELECT * FROM [SCPRSHAREtblShareSavedProfileDetails] WHERE 1=2")
            End If

            If blnOpenRecordset Then
                For Each ShareProfileObj As NTFSAuditorCommon.ShareDomainWrapper In shareDomainProfileList
                    ' Each wrapper becomes a separate row; Update writes it before the next
                    ' AddNew.
                    adoRs.AddNew()
                    adoRs("Profile Name") = objProfile.ProfileName
                    adoRs("Share Path") = ShareProfileObj.SharePath
                    adoRs("Domain Name") = ShareProfileObj.DomainName
                    adoRs.Update()
                    ' Set inside the loop, so the result is True once any row has been stored.
                    SaveProfileInDB = True
                Next
            End If

        End If

        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            CloseConnection(adoCon)
        Else
            CloseDBConnectionEx(adoCon)
        End If
ExitHandler:

        If Not (adoRs Is Nothing) Then
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                CloseRecordset(adoRs, True)
            Else
                CloseRecordsetEx(adoRs)
            End If
        End If
        If Not (adoCon Is Nothing) Then
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                CloseConnection(adoCon)
            Else
                CloseDBConnectionEx(adoCon)
            End If
        End If

        Exit Function
ErrHandler:
        ' Errors here go to the profile's own log file, and only when one is configured.
        If Not DomainScanFunctions.ISEmpty(objProfile.ErrorLogFile) Then
            WriteToLogFile(objProfile.ErrorLogFile, Err.Number, Err.Description, MODULE_NAME, "SaveProfileInDB", Nothing)
        End If
        SaveProfileInDB = False
        Resume ExitHandler
    End Function

    ''' <summary>
    ''' Builds the list to save from the ListView rows: the displayed text, in its original case,
    ''' becomes SharePath and the row's Tag becomes DomainName. An empty list gives an empty result,
    ''' and an error returns the rows gathered so far.
    ''' </summary>
    Public Function CollectShareFolders(ByRef ShareFolders As System.Windows.Forms.ListView) As List(Of NTFSAuditorCommon.ShareDomainWrapper)
        Dim ListOfShareDomains As New List(Of NTFSAuditorCommon.ShareDomainWrapper)
        Dim ObjShareDomain As NTFSAuditorCommon.ShareDomainWrapper

        Try
            If ShareFolders.Items.Count > 0 Then
                For Each ListItem As ListViewItem In ShareFolders.Items
                    ObjShareDomain = New NTFSAuditorCommon.ShareDomainWrapper()
                    ObjShareDomain.SharePath = ListItem.Text
                    ObjShareDomain.DomainName = ListItem.Tag
                    ListOfShareDomains.Add(ObjShareDomain)
                Next
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CollectShareFolder")
        End Try
        Return ListOfShareDomains
    End Function

    ''' <summary>
    ''' Deletes every saved row whose Profile Name equals strProfileName, in the table that matches
    ''' the configured back end.
    ''' </summary>
    Private Function DeleteProfileDetails(ByVal strProfileName As String, ByVal strPath As String, ByVal ErrorLogFilePath As String) As Boolean
        Dim adoCon As Object = Nothing
        Dim blnOpenConnection As Boolean = False
        If (ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB) Then
            blnOpenConnection = OpenConnection(adoCon, strPath)        'Open connection to the database
        Else
            blnOpenConnection = OpenDBConnectionEx(adoCon, strPath)
        End If

        If blnOpenConnection Then
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                ' The name is passed through DomainScanFunctions.Quotes to form the SQL literal in
                ' the WHERE clause.
                adoCon.Execute("DELETE FROM [tblShareSavedProfileDetails] WHERE [Profile Name] = " & DomainScanFunctions.Quotes(strProfileName), , mGlob.adExecuteNoRecords)
            Else
                adoCon.Execute("DELETE FROM [SCPRSHAREtblShareSavedProfileDetails] WHERE [Profile Name] = " & DomainScanFunctions.Quotes(strProfileName), , mGlob.adExecuteNoRecords)
            End If
        End If
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            CloseConnection(adoCon)
        Else
            CloseDBConnectionEx(adoCon)
        End If
    End Function

    ''' <summary>
    ''' A profile exists if the table for the current back end holds any row with this name; an
    ''' exception is logged and gives False.
    ''' </summary>
    Private Function IsSavedProfileExists(ByVal strDBPath As String, ByVal ProfileName As String) As Boolean
        Try
            Dim sqlCriteria As String = String.Empty
            Dim sqlTable As String = String.Empty
            sqlCriteria = "[Profile Name]=" & DomainScanFunctions.Quotes(ProfileName)
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                sqlTable = "[tblShareSavedProfileDetails]"
            Else
                sqlTable = "[SCPRSHAREtblShareSavedProfileDetails]"
            End If
            ' Any non-zero count means the name is taken; the number of rows does not matter.
            If mGlob.GetRecordCount(sqlTable, strDBPath, sqlCriteria) <> 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsSavedProfileExists")
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds rows from saved wrappers, using the domain stored with each path instead of
    ''' resolving it again; paths that differ only in case collapse into one row.
    ''' </summary>
    Public Sub LoadExistingShares(ByVal ShareDomainCollection As List(Of NTFSAuditorCommon.ShareDomainWrapper))
        Try
            For Each ObjShareDomain As NTFSAuditorCommon.ShareDomainWrapper In ShareDomainCollection
                AddFolderToListview(lvwFolders, ObjShareDomain.SharePath, colSecurityChecks, ObjShareDomain.DomainName)
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadExistingShares")
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        ' Setting DialogResult closes the modal form, and nothing is saved.
        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

#End Region

End Class
End Namespace
