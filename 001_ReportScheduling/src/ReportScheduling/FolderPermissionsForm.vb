' Dialog that lists the shares of the computer selected in the main window's enterprise tree and
' collects the options for a files or folders permission scan, then writes them back to that
' active MDI child through late-bound properties. Load sets the labels and defaults, the first
' activation fills the share tree from the Resources database, and OK validates the choices and
' pushes them to the child. The share list is read from the database first; only when it holds no
' rows for the host is a COM support object asked to collect the shares and store them there.
' Check marks on shares are kept in each node's ImageKey ("checkednew" or "uncheckednew"), not in
' TreeNode.Checked, and the click, key and OK handlers all read and write that key.
Namespace ReportScheduling
Friend Class FolderPermissionsForm
    Inherits System.Windows.Forms.Form
    Const TAG_FOLDERS As String = "Files and Permissions"
    Const TAG_FILES As String = "Folders and Permissions"

    Const FORMNAME As String = "frmFolder"
    ' Private Declarations
    Dim FORM_LOADED As Boolean
    ''' <summary>
    ''' Set by KeyDown for arrow keys and read by tvwShares_NodeMouseClick.
    ''' </summary>
    Dim bIsNavigationKey As Boolean
    Dim bCancel As Boolean

    ''' <summary>
    ''' Chooses the window title, the hide-identical label, the icon and whether OK shows the memory
    ''' warning; it must be set before the form loads.
    ''' </summary>
    Private m_objectType As NTFSAuditorCommon.mVariables.ObjectTypeEnum
    Private m_sDomainName As String = String.Empty
    Private OpValue As String = String.Empty
    ''' <summary>
    ''' Passed to GetUserNamePasswordForDomain in FillTreeWithShares to look up the domain and user
    ''' name used when the COM object gathers shares.
    ''' </summary>
    Public Property DomainName() As String

        Get
            Return m_sDomainName
        End Get

        Set(ByVal Value As String)

            m_sDomainName = Value

        End Set

    End Property
    Public Property objectType() As NTFSAuditorCommon.mVariables.ObjectTypeEnum
        Get
            Return m_objectType
        End Get
        Set(ByVal Value As NTFSAuditorCommon.mVariables.ObjectTypeEnum)
            m_objectType = Value
        End Set
    End Property
    ''' <summary>
    ''' CheckState is converted to Boolean here, so Unchecked (0) disables and Checked or
    ''' Indeterminate enables; the level box ends up following chkTraverse's check state.
    ''' </summary>
    Private Sub chkinclude_CheckStateChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles chkinclude.CheckStateChanged
        chkTraverse.Enabled = chkinclude.CheckState
        lblLevel.Enabled = chkinclude.CheckState
        LevelUpDown.Enabled = chkTraverse.CheckState And chkTraverse.Enabled
        LevelUpDown.Enabled = chkTraverse.CheckState
        ' The round trip through OLE colors yields Window when the level box is enabled and
        ' Control when disabled, so it looks greyed when inactive.
        LevelUpDown.BackColor = ColorTranslator.FromOle(CInt(IIf(LevelUpDown.Enabled, ColorTranslator.ToOle(System.Drawing.SystemColors.Window), ColorTranslator.ToOle(System.Drawing.SystemColors.Control))))
    End Sub
    Private Sub chkTraverse_CheckStateChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles chkTraverse.CheckStateChanged
        LevelUpDown.Enabled = chkTraverse.CheckState And chkTraverse.Enabled
        LevelUpDown.Enabled = chkTraverse.CheckState
        LevelUpDown.BackColor = ColorTranslator.FromOle(CInt(IIf(LevelUpDown.Enabled, ColorTranslator.ToOle(System.Drawing.SystemColors.Window), ColorTranslator.ToOle(System.Drawing.SystemColors.Control))))
        ' Focus moves to the level box only when it becomes usable, so the user can type the depth
        ' at once.
        If LevelUpDown.Enabled Then
            LevelUpDown.Focus()
        End If
    End Sub
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Dim oNode As System.Windows.Forms.TreeNode
        ' Late-bound through CObj, so tvwEnterprise and the other child members are resolved only
        ' at run time; an active child without them throws here.
        oNode = CObj(My.Forms.MainForm.ActiveMdiChild).tvwEnterprise.SelectedNode
        ' Both branches leave the selected computer node with the green computer images.
        If tvwShares.Nodes.Count = 0 Then
            If oNode IsNot Nothing Then
                oNode.ImageKey = "computererror"
                oNode.SelectedImageKey = "computererror"
                oNode.ImageKey = "greencomputer"
                oNode.SelectedImageKey = "greencomputersel"
            End If
        Else
            If oNode IsNot Nothing Then
                oNode.ImageKey = "greencomputer"
                oNode.SelectedImageKey = "greencomputersel"
            End If
        End If
        ' Tells the child that no scan options were chosen; Form_Load cleared this flag.
        CObj(My.Forms.MainForm.ActiveMdiChild).IsCancelled = True
        bCancel = True
        Me.Close()
    End Sub
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim Count As Short
        Dim oNode As System.Windows.Forms.TreeNode
        Dim sListOfShares As String = ""
        Dim sListOption As String
        Dim type_Renamed As Short
        Dim iSubFolderLevel As Short
        ' Validation runs in a fixed order and each failure exits before anything is written to
        ' the child: selected shares, object type, level, then the memory warning.
        If optSelectShare1.Checked Then
            Count = -1
            ' cmdOK is enabled only when the tree has nodes (see m_set_sharesControls in
            ' Form_Activate), so item 0 exists here.
            oNode = tvwShares.Nodes.Item(0)

            ' Only needs to know whether any node is checked, so it stops at the first
            ' "checkednew" node; Count goes from -1 to 0, and stays -1 when none is checked.
            Do
                If oNode.ImageKey = "checkednew" Then
                    Count = Count + 1
                    Exit Do
                End If
                oNode = oNode.NextNode
            Loop While Not oNode Is Nothing
            If Count = -1 Then
                MsgBox("Please select at least one share.", MsgBoxStyle.Information, "NTFS Security Auditor")
                Exit Sub
            End If
        End If
        If chkFileObj1.CheckState = System.Windows.Forms.CheckState.Unchecked And chkFileObj2.CheckState = System.Windows.Forms.CheckState.Unchecked Then
            MsgBox("Please select Folders or Files to enumerate.", MsgBoxStyle.Information, "NTFS Security Auditor")
            Exit Sub
        End If
        If chkTraverse.CheckState Then
            ' The level is checked only while traversal is on, since otherwise it is not used.
            If LevelUpDown.Value <= 0 Then
                MsgBox("Please specify a valid sub-folder level.", MsgBoxStyle.Information, "NTFS Security Auditor")
                Exit Sub
            End If
        End If

        Dim ans As Short
        ' The warning is shown only for file scans with the hide option cleared; No is the default
        ' button, so pressing Enter cancels the OK.
        If chkHideIdenticalPermissions.CheckState = System.Windows.Forms.CheckState.Unchecked Then

            If m_objectType = NTFSAuditorCommon.mVariables.ObjectTypeEnum.ObjectTypeFiles Then

                ans = MsgBox("You have chosen to include files that have the same permissions as that of the parent folder for viewing. This may consume significantly high memory resources depending on the number of files processed." + vbNewLine + vbNewLine + "Do you wish to proceed?", MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, "NTFS Security Auditor")

                If (ans = MsgBoxResult.No) Then

                    Exit Sub

                End If
            End If
        End If

        ' Builds "name|path|" for each share, where Text is the share name and Name is the share
        ' path key given in FillTreeWithShares; with the all-shares option every node is taken,
        ' otherwise only checked ones.
        oNode = tvwShares.Nodes.Item(0)
        Do
            If optSelectShare0.Checked = False Then
                If oNode.ImageKey = "checkednew" Then
                    sListOfShares = sListOfShares & oNode.Text & "|" & oNode.Name & "|"
                End If
            Else
                sListOfShares = sListOfShares & oNode.Text & "|" & oNode.Name & "|"
            End If
            oNode = oNode.NextNode
        Loop While Not oNode Is Nothing
        ' Drops the trailing separator, so two shares A at PA and B at PB give "A|PA|B|PB".
        If Microsoft.VisualBasic.Right(sListOfShares, 1) = "|" Then
            sListOfShares = Mid(sListOfShares, 1, Len(sListOfShares) - 1)
        End If
        ' Optlist0 maps to "Contents" and any other choice to "Permissions"; Form_Load selects
        ' Optlist1.
        sListOption = IIf(Optlist0.Checked, "Contents", "Permissions")
        If chkFileObj1.CheckState = System.Windows.Forms.CheckState.Checked Then
            type_Renamed = type_Renamed + 1
        End If
        If chkFileObj2.CheckState = System.Windows.Forms.CheckState.Checked Then
            type_Renamed = type_Renamed + 2
        End If
        type_Renamed = type_Renamed Mod 3
        ' The level is non-zero only when both include and traverse are checked, e.g. include on,
        ' traverse on, box 3 gives 3; any other combination gives 0.
        If chkinclude.CheckState Then
            If chkTraverse.CheckState Then
                iSubFolderLevel = CShort(LevelUpDown.Value)
            Else
                iSubFolderLevel = 0
            End If
        Else
            iSubFolderLevel = 0
        End If

        ' Results are handed over only after all checks passed; the child reads these late-bound
        ' properties after the dialog closes.
        CObj(My.Forms.MainForm.ActiveMdiChild).ListOfShares = sListOfShares
        CObj(My.Forms.MainForm.ActiveMdiChild).ListOption = sListOption
        CObj(My.Forms.MainForm.ActiveMdiChild).SubFolderLevel = iSubFolderLevel
        CObj(My.Forms.MainForm.ActiveMdiChild).Enumerate = (chkinclude.CheckState = System.Windows.Forms.CheckState.Checked)
        CObj(My.Forms.MainForm.ActiveMdiChild).HideIdenticalPermissions = (chkHideIdenticalPermissions.CheckState = System.Windows.Forms.CheckState.Checked)
        ' Resets the selected computer's icon in the enterprise tree after a successful OK, as
        ' cmdCancel does.
        oNode = CObj(My.Forms.MainForm.ActiveMdiChild).tvwEnterprise.SelectedNode

        If Not (oNode Is Nothing) Then
            oNode.ImageKey = "greencomputer"
            oNode.SelectedImageKey = "greencomputersel"
        End If
        Me.Close()

    End Sub
    Private Sub Form_Activate(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated

        ' Activated fires on every focus change, so this guard keeps the share query and possible
        ' COM collection from running again.
        If FORM_LOADED Then
            Exit Sub
        End If
        FORM_LOADED = True
        ' Repaints the dialog before the possibly slow share lookup so it is not left half drawn.
        Me.Refresh()

        FillTreeWithShares(tvwShares)

        ' With no shares found, the option controls and OK are disabled so cmdOK never reads an
        ' empty tree.
        m_set_sharesControls(tvwShares.Nodes.Count > 0)

    End Sub
    Private Sub Form_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Variables and declarations for this event
        Dim oIcon As System.Drawing.Bitmap

        ' Marks the child as cancelled during setup; it is cleared at the end of Form_Load once
        ' setup finishes.
        CObj(My.Forms.MainForm.ActiveMdiChild).IsCancelled = True
        If objectType = NTFSAuditorCommon.mVariables.ObjectTypeEnum.ObjectTypeFiles Then
            ' File scans get the title "Files and Permissions", the files label and the "files"
            ' icon; folder scans get the matching folder values.
            Me.Text = TAG_FOLDERS
            lblHideIdenticalPerm.Text = "&Do not display files that have the same permissions as the parent folder"

            oIcon = CType(My.Forms.MainForm.BitmapImageList16x16.Images.Item("files"), System.Drawing.Bitmap)
            ' The icon is made from the 16x16 image list bitmap through a GDI icon handle.
            Me.Icon = System.Drawing.Icon.FromHandle(oIcon.GetHicon)
        ElseIf objectType = NTFSAuditorCommon.mVariables.ObjectTypeEnum.ObjectTypeFolders Then
            Me.Text = TAG_FILES
            lblHideIdenticalPerm.Text = "&Do not display folders that have the same permissions as the parent folder"

            oIcon = CType(My.Forms.MainForm.BitmapImageList16x16.Images.Item("folders"), System.Drawing.Bitmap)
            Me.Icon = System.Drawing.Icon.FromHandle(oIcon.GetHicon)
        End If
        ' Hiding identical permissions is on by default, so the memory warning in cmdOK appears
        ' only if the user clears it.
        chkHideIdenticalPermissions.CheckState = System.Windows.Forms.CheckState.Checked

        bCancel = False
        FORM_LOADED = False
        CObj(My.Forms.MainForm.ActiveMdiChild).IsCancelled = False
        tvwShares.ImageList = My.Forms.MainForm.img16by16
        optSelectShare0.Checked = True
        LevelUpDown.Value = 1D
        ' Setting the defaults does not necessarily raise CheckStateChanged, so the handler is
        ' called directly to bring the traverse and level controls into line with chkinclude.
        chkinclude_CheckStateChanged(chkinclude, New System.EventArgs())
        Optlist1.Checked = True
        chkFileObj1.CheckState = System.Windows.Forms.CheckState.Checked
    End Sub
    ''' <summary>
    ''' True enables the main options and OK but leaves the dependent traverse, level and hide
    ''' controls as the check handlers set them; False disables them all.
    ''' </summary>
    Private Sub m_set_sharesControls(Optional ByVal e As Boolean = True)
        optSelectShare0.Enabled = e
        optSelectShare1.Enabled = e
        Optlist0.Enabled = e
        Optlist1.Enabled = e
        chkFileObj1.Enabled = e
        chkFileObj2.Enabled = e
        cmdOK.Enabled = e
        chkinclude.Enabled = e
        If e = False Then
            chkTraverse.Enabled = e
            LevelUpDown.Enabled = e
            LevelUpDown.BackColor = ColorTranslator.FromOle(CInt(IIf(e, ColorTranslator.ToOle(System.Drawing.SystemColors.Window), ColorTranslator.ToOle(System.Drawing.SystemColors.Control))))
            LevelUpDown.Enabled = e
            lblLevel.Enabled = e
            chkHideIdenticalPermissions.Enabled = e
            lblHideIdenticalPerm.Enabled = e
        End If
    End Sub
    ''' <summary>
    ''' Only CloseReason.None marks the child as cancelled; the original Cancel value is written
    ''' back, so closing is never blocked.
    ''' </summary>
    Private Sub Form_QueryUnload(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
        Select Case UnloadMode
            Case System.Windows.Forms.CloseReason.None
                CObj(My.Forms.MainForm.ActiveMdiChild).IsCancelled = True
        End Select
        eventArgs.Cancel = Cancel
    End Sub
    ''' <summary>
    ''' Clicking the label toggles the check box, as its own label would.
    ''' </summary>
    Private Sub lblHideIdenticalPerm_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lblHideIdenticalPerm.Click
        If chkHideIdenticalPermissions.CheckState = System.Windows.Forms.CheckState.Checked Then
            chkHideIdenticalPermissions.CheckState = System.Windows.Forms.CheckState.Unchecked
        Else
            chkHideIdenticalPermissions.CheckState = System.Windows.Forms.CheckState.Checked
        End If
    End Sub
    ''' <summary>
    ''' The share tree accepts clicks only when the checked option has TabIndex 1; the other option
    ''' leaves it disabled.
    ''' </summary>
    Private Sub optSelectShare_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optSelectShare1.CheckedChanged, optSelectShare0.CheckedChanged
        If eventSender.Checked Then
            Dim Index As Short = eventSender.TabIndex
            tvwShares.Enabled = Index = 1
        End If
    End Sub
    ''' <summary>
    ''' Resolves the host from the enterprise tree's selected node, ensures its shares exist in the
    ''' Resources database and loads them into the tree as unchecked nodes keyed by path.
    ''' </summary>
    Private Sub FillTreeWithShares(ByRef tvw As System.Windows.Forms.TreeView)
        Dim App As Object,
            rs As Object = Nothing,
            Selection As Object,
            oParent As System.Windows.Forms.TreeNode,
            sParent As String,
            Con As Object = Nothing,
            nSubFolderLevel As Object = Nothing,
            sDomain As String,
            sUsername As String,
            Result As Object = Nothing,
            xRS As Object = Nothing,
            xCon As Object = Nothing,
            asStatus As Object = Nothing,
            xRSError As Object = Nothing

        Dim dTableName As String = String.Empty
        ' The form is disabled and its redraw locked while loading; the Finally block undoes both,
        ' including on the early Exit Sub paths.
        Me.Enabled = False
        LockWindowUpdate(Me.Handle.ToInt32)
        Dim sResSQL As String = String.Empty
        Try
            Selection = CObj(My.Forms.MainForm.ActiveMdiChild).tvwEnterprise

            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            ' Keeps only the text after the first backslash, so "DOMAIN\HOST" gives "HOST" and
            ' "HOST" stays "HOST".
            sParent = IIf(InStr(Selection.SelectedNode.Text, "\") = 0,
                          Selection.SelectedNode.Text,
                          Mid(Selection.SelectedNode.Text, InStr(Selection.SelectedNode.Text, "\") + 1))

            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                ' The existence check compares upper-cased host names against "\\" plus the host,
                ' using the table name for the selected back end.
                sResSQL = "Select * from tblShares Where UCase([Host Name])=" & Quotes("\\" & UCase(sParent))
            ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                sResSQL = "Select * from [ResourcetblShares] Where UPPER([Host Name])=" & Quotes("\\" & UCase(sParent))
            End If
            ' Shares are collected only when no rows exist for this host; otherwise the stored
            ' list is reused.
            If Not HasData(sResSQL, IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Resources"), GObj_DataHandler.SingleSQLDbName("Resources"))) Then

                tvw.Nodes.Clear()
                ' The COM support object writes the collected shares into the Resources database;
                ' it is given the window handle and the error log path.
                App = CreateObject("NTFSSecurityAuditorSupport.ARKInfo")
                App.bstrInteractive = GObj_DataHandler.GStr_Interactive
                App.WindowHWND = Me.Handle.ToInt32
                App.ErrorLogFileName = NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True)

                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    App.IsMDB = True
                ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                    App.IsMDB = False
                    ' Each query uses "where 1=2", which returns the table's columns with no rows;
                    ' these empty recordsets are handed to the COM object for writing shares,
                    ' status and errors.
                    If Not GetSQLRecordSet(xCon, xRS, "NTFSSecurityAuditor-" & My.Computer.Name, "Select * from [ResourcetblShares] where 1=2") Then
                        Exit Sub
                    End If
                    If Not GetSQLRecordSet(xCon, xRSError, "NTFSSecurityAuditor-" & My.Computer.Name, "Select * from [ResourcetblStatus] where 1=2") Then
                        Exit Sub
                    End If
                    If Not GetSQLRecordSet(xCon, asStatus, "NTFSSecurityAuditor-" & My.Computer.Name, "Select * from [ResourcetblError] where 1=2") Then
                        Exit Sub
                    End If
                    App.rsSQLConnct = xRS
                    App.rsStatus = xRSError
                    App.rsErrorInfo = asStatus
                End If
                sDomain = String.Empty
                sUsername = String.Empty

                ' Fills sDomain and sUsername for the configured domain before the COM call uses
                ' them.
                NTFSAuditorCommon.ADConnectionManager.GetUserNamePasswordForDomain(DomainName, sDomain, sUsername)
                App.GetSharesInComputer(sParent, sDomain, sUsername, GObj_DataHandler.DbName("Resources"))

                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                    ' In SQL mode the three recordsets and their connection are closed once the
                    ' COM object finishes.
                    CloseRecordsetEx(xRS)
                    CloseRecordsetEx(xRSError)
                    CloseRecordsetEx(asStatus)
                    CloseDBConnectionEx(xCon)
                End If
                App = Nothing
                Cursor.Current = System.Windows.Forms.Cursors.Default
                ' Brings the dialog back in front after the COM collection, which may have used
                ' this window as its owner.
                Me.BringToFront()

            End If
            Selection = Nothing
            Cursor.Current = System.Windows.Forms.Cursors.Default

            'If app is in MS Access mode then open a MS Access connection.
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                Con = CreateObject("ADODB.Connection")
                rs = CreateObject("ADODB.Recordset")
                OpenConnection(Con, GObj_DataHandler.DbName("Resources"))
                ' Reads the host's shares sorted by share name; the rows now come from the
                ' database whether or not they were just collected.
                OpenRecordSet(rs, "Select * from tblShares where [Host Name] = " & Quotes("\\" & sParent) & " order by [Shares Name]", Con, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenDynamic, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockPessimistic)
            ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                If OpenDBConnectionEx(Con, GObj_DataHandler.SingleSQLDbName("Resources")) Then
                    NTFSAuditorCommon.mGlob.OpenRecordsetEx(Con, rs, "Select * from [" & GObj_DataHandler.GetTableResName("Resources") & "tblShares] where [Host Name] = " & Quotes("\\" & sParent) & " order by [Shares Name]")
                End If

            End If
            tvwShares.Nodes.Clear()
            Do While Not rs.EOF
                ' Each node's key (Name) is the trimmed share path and its text is the share name;
                ' cmdOK sends both, and every node starts unchecked.
                oParent = tvwShares.Nodes.Add(Trim(rs("Shares Path").Value), CStr(rs("Shares Name").Value), "uncheckednew", "uncheckednew")
                rs.movenext()
            Loop
            LockWindowUpdate(0)
            Me.Enabled = True

            'Handle closing of the recordset/connection depending on the mode in which the app is operating i.e SQL Server / MSAccess.
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                CloseRecordset(rs, True)
                CloseConnection(Con)
            ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                CloseRecordsetEx(rs)
                CloseDBConnectionEx(Con)
            End If

        Catch ex As Exception
            ' Any error is logged with the form and routine name and not rethrown, so the tree may
            ' be left partly filled or empty.
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, FORMNAME, "FillTreeWithShares")
        Finally
            ' Releases the redraw lock and re-enables the form on every path, including errors.
            LockWindowUpdate(0)
            Me.Enabled = True
        End Try

    End Sub
    Private Sub tvwShares_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles tvwShares.KeyDown
        ' For key down, Left, Up, Right, Down
        Dim KeyDownVal As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        Select Case KeyDownVal
            Case System.Windows.Forms.Keys.Left, System.Windows.Forms.Keys.Up, System.Windows.Forms.Keys.Right, System.Windows.Forms.Keys.Down
                ' Arrow keys set the flag so the selection change they cause is not taken as a
                ' toggle.
                bIsNavigationKey = True
            Case Else
                bIsNavigationKey = False
        End Select
    End Sub
    Private Sub tvwShares_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles tvwShares.KeyPress
        'Will only work with Enter & Spacebar
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)

        ' Enter and Space have key codes 13 and 32, equal to their character codes, so the
        ' comparison works on KeyAscii.
        If KeyAscii = System.Windows.Forms.Keys.Enter Or KeyAscii = System.Windows.Forms.Keys.Space Then
            KeyAscii = 0
            ' The flag is cleared first so the guard in NodeMouseClick lets this keyboard toggle
            ' through.
            bIsNavigationKey = False
            ' Toggles the selected node by calling the click handler with no mouse button and zero
            ' coordinates.
            tvwShares_NodeMouseClick(tvwShares, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwShares.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
        End If

        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            ' A zeroed key is marked handled so the tree does not also process Enter or Space.
            eventArgs.Handled = True
        End If

    End Sub
    Private Sub tvwShares_NodeMouseClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwShares.NodeMouseClick
        Dim Node As System.Windows.Forms.TreeNode
        Node = eventArgs.Node
        ' The arrow keys' flag holds back only a call with no mouse button, never a click of the mouse.
        If bIsNavigationKey And eventArgs.Button = System.Windows.Forms.MouseButtons.None Then
            Exit Sub
        End If

        ' Toggles the check image; nodes with any other image key are left as they are.
        If Node.ImageKey = "uncheckednew" Then
            Node.ImageKey = "checkednew"
            ' SelectedImageKey is changed too so the node shows the same state while selected.
            Node.SelectedImageKey = "checkednew"
        ElseIf Node.ImageKey = "checkednew" Then
            Node.ImageKey = "uncheckednew"
            Node.SelectedImageKey = "uncheckednew"
        End If
    End Sub
End Class
End Namespace
