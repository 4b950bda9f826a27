' Lets the user set subfolder options for a shared folder and copy them onto other rows of the
' shared-folder list. On load, the options from gSharedFolderInfo fill the checkboxes and the
' level spinner. On OK, the input is checked and the choices are written back to
' gSharedFolderInfo. The same choices are then copied to every folder in lvwApplyToFolders that
' has a row in the source list: the row's columns 1 and 2 are updated, along with the matching
' SharedFolderInfo in the source collection. mbDoNotFireEvent stops the traverse handler from
' moving focus while values are being loaded.
Namespace ReportScheduling
Friend Class FolderOptionsForm
	Inherits System.Windows.Forms.Form
    Public gSharedFolderInfo As NTFSAuditorCommon.SharedFolderInfo

    Private mbDoNotFireEvent As Boolean

    ''' <summary>
    ''' UDLevel is enabled only when both boxes are not unchecked, and its background switches
    ''' between the Window and Control colours to show that.
    ''' </summary>
    Private Sub evChkIncludeStateChnage(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkinclude.CheckStateChanged
        chkTraverse.Enabled = (chkinclude.CheckState <> System.Windows.Forms.CheckState.Unchecked)
        lblLevel.Enabled = (chkinclude.CheckState <> System.Windows.Forms.CheckState.Unchecked)
        UDLevel.Enabled = (chkinclude.CheckState <> System.Windows.Forms.CheckState.Unchecked) AndAlso (chkTraverse.CheckState <> System.Windows.Forms.CheckState.Unchecked)
        UDLevel.BackColor = System.Drawing.ColorTranslator.FromOle(CInt(IIf(UDLevel.Enabled, System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Window), System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Control))))
    End Sub
	
	Private Sub chkTraverse_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkTraverse.CheckStateChanged
        UDLevel.Enabled = (chkTraverse.CheckState <> System.Windows.Forms.CheckState.Unchecked)
        UDLevel.BackColor = System.Drawing.ColorTranslator.FromOle(CInt(IIf(UDLevel.Enabled, System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Window), System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Control))))
        ' While LoadFolderOptions is filling the form, mbDoNotFireEvent is True, so setting the
        ' checkbox in code does not move focus to the spinner.
        If Not mbDoNotFireEvent Then
            If UDLevel.Enabled Then
                UDLevel.Focus()
            End If
        End If
	End Sub
	
	Private Sub LoadFolderOptions(ByRef oSharedFolder As NTFSAuditorCommon.SharedFolderInfo)
        txtFolderPath.Text = oSharedFolder.SharedFolderName

        If oSharedFolder.IncludeSubFolders Then
            chkinclude.CheckState = System.Windows.Forms.CheckState.Checked
        Else
            chkinclude.CheckState = System.Windows.Forms.CheckState.Unchecked
        End If

        If oSharedFolder.TraverseFolders Then
            chkTraverse.CheckState = System.Windows.Forms.CheckState.Checked
        Else
            chkTraverse.CheckState = System.Windows.Forms.CheckState.Unchecked
        End If

        ' A positive stored level checks the traverse box whatever TraverseFolders said above. A
        ' level of 0 or less unchecks it and resets the spinner to 1.
        If oSharedFolder.SubFolderLevel > 0 Then
            mbDoNotFireEvent = True
            chkTraverse.CheckState = System.Windows.Forms.CheckState.Checked
            UDLevel.Value = CDec(oSharedFolder.SubFolderLevel)
            mbDoNotFireEvent = False
        Else
            chkTraverse.CheckState = System.Windows.Forms.CheckState.Unchecked
            UDLevel.Value = 1
        End If
	End Sub
	
	Private Sub SaveFolderOptions(ByRef oSharedFolder As NTFSAuditorCommon.SharedFolderInfo)
        If chkinclude.CheckState = System.Windows.Forms.CheckState.Checked Then
            oSharedFolder.IncludeSubFolders = True
        Else
            oSharedFolder.IncludeSubFolders = False
        End If

        If chkTraverse.CheckState = System.Windows.Forms.CheckState.Checked Then
            oSharedFolder.TraverseFolders = True
            ' If traverse is checked and the spinner is 0, the stored level keeps its previous
            ' value. cmdOK_Click blocks that case before this method is called.
            If UDLevel.Value > 0 Then
                oSharedFolder.SubFolderLevel = CShort(UDLevel.Value)
            End If
        Else
            oSharedFolder.TraverseFolders = False
            oSharedFolder.SubFolderLevel = 0
        End If
		' IsDirty is set on every save, even when nothing was changed.
		oSharedFolder.IsDirty = True
	End Sub
	
	Private Sub cmdApplyTo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdApplyTo.Click
	End Sub
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		Me.Close()
	End Sub
	
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        If chkTraverse.CheckState <> System.Windows.Forms.CheckState.Unchecked Then
            ' On a bad level, the spinner is reset to 1 and the form stays open so the user can
            ' confirm again.
            If UDLevel.Value <= 0 Then
                UDLevel.Value = 1
                MsgBox("The sub-folder level value must be at least 1.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                Exit Sub
            End If
        End If
        ' With nothing chosen to apply to, the current folder is added as the only target. Its
        ' lowercased name is the key that FolderOptionApprovedForApplyToAll looks up in the source
        ' list.
        If lvwApplyToFolders.Items.Count = 0 Then
            lvwApplyToFolders.Items.Add(LCase(gSharedFolderInfo.SharedFolderName), gSharedFolderInfo.SharedFolderName, "")
        End If

        ' Saving first means the IncludeSubFolders and SubFolderLevel passed on the next line are
        ' the values just confirmed. For example, include checked with traverse unchecked saves
        ' level 0, which is then shown as "All".
        SaveFolderOptions(gSharedFolderInfo)

        FolderOptionApprovedForApplyToAll(gSharedFolderInfo.IncludeSubFolders, gSharedFolderInfo.SubFolderLevel, lvwApplyToFolders, gSharedFolderInfo.SourceSharedFoldersListview, gSharedFolderInfo.SharedFoldersListCollection)
        Me.Close()
	End Sub
	
	Private Sub FolderOptionsForm_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        mbDoNotFireEvent = False
        LoadFolderOptions(gSharedFolderInfo)
        ' CheckStateChanged fires only on a change, so the handler is called directly to set the
        ' enabled states for the loaded values.
        evChkIncludeStateChnage(chkinclude, New System.EventArgs())
    End Sub
	
	Private Sub FolderOptionApprovedForApplyToAll(ByRef bIncludeSubFolders As Boolean, ByRef nSubFolderLevel As Short, ByRef lvDestination As System.Windows.Forms.ListView, ByRef lvSource As System.Windows.Forms.ListView, ByRef colSource As Collection)
		' Any error inside the loop, including one raised by UpdateItemFolderOptions, resumes at
		' the next statement, so later folders are still processed.
		On Error Resume Next
		If lvDestination Is Nothing Then Exit Sub
		If lvSource Is Nothing Then Exit Sub
		If colSource Is Nothing Then Exit Sub
		
		Dim iIndex As Short
		Dim itmSourceItem As System.Windows.Forms.ListViewItem
        Dim sItemKey As String
        ' Called with the source list's handle before the loop and with 0 after it, bracketing all
        ' the row updates.
        DatabaseHelper.LockWindowUpdate(lvSource.Handle.ToInt32)

        For iIndex = 0 To lvDestination.Items.Count - 1
            sItemKey = lvDestination.Items.Item(iIndex).Name
            itmSourceItem = Nothing
            ' The key is each target item's Name. If the source list has no item with that key,
            ' the indexer returns Nothing and the folder is skipped.
            itmSourceItem = lvSource.Items.Item(sItemKey)
            If (Not itmSourceItem Is Nothing) Then
                UpdateItemFolderOptions(itmSourceItem, sItemKey, bIncludeSubFolders, nSubFolderLevel, colSource)
            End If
        Next
        DatabaseHelper.LockWindowUpdate(0)
    End Sub
	
    Private Sub UpdateItemFolderOptions(ByRef itmSourceItem As System.Windows.Forms.ListViewItem, ByRef sItemKey_Renamed As String, ByRef bIncludeSubFolders As Boolean, ByRef nSubFolderLevel As Short, ByRef colSource As Collection)
        If itmSourceItem Is Nothing Then
            Exit Sub
        End If

        Dim oSharedFolder As NTFSAuditorCommon.SharedFolderInfo

        ' The collection entry is updated together with the visible row so that both stay
        ' consistent.
        oSharedFolder = CType(colSource.Item(LCase(sItemKey_Renamed)), NTFSAuditorCommon.SharedFolderInfo)

        ' Column 1 is always written before column 2. This guarantees at least two subitems exist,
        ' so inserting at index 2 below is valid.
        If CBool(itmSourceItem.SubItems.Count > 1) Then
            itmSourceItem.SubItems(1).Text = CStr(bIncludeSubFolders)
        Else
            itmSourceItem.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, CStr(bIncludeSubFolders)))
        End If

        If bIncludeSubFolders Then
            ' A positive level is shown as its number, and level 0 is shown as "All". A negative
            ' level changes neither the column nor the stored level.
            If nSubFolderLevel > 0 Then
                If CBool(itmSourceItem.SubItems.Count > 2) Then
                    itmSourceItem.SubItems(2).Text = CStr(nSubFolderLevel)
                Else
                    itmSourceItem.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, CStr(nSubFolderLevel)))
                End If
                oSharedFolder.SubFolderLevel = nSubFolderLevel
            ElseIf nSubFolderLevel = 0 Then
                If CBool(itmSourceItem.SubItems.Count > 2) Then
                    itmSourceItem.SubItems(2).Text = "All"
                Else
                    itmSourceItem.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, "All"))
                End If
                oSharedFolder.SubFolderLevel = 0
            End If
        ElseIf Not bIncludeSubFolders Then
            If CBool(itmSourceItem.SubItems.Count > 2) Then
                itmSourceItem.SubItems(2).Text = "Not Applicable"
            Else
                itmSourceItem.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, "Not Applicable"))
            End If
        End If
        oSharedFolder.IncludeSubFolders = bIncludeSubFolders
    End Sub


    Private Sub chkApplyThisoption_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ApplyToAllCheckBox.CheckedChanged
        ' This form's list view is handed to ApplyFolderOptionsForm through gSharedFolderInfo, so
        ' it is the same list object that cmdOK_Click later loops over.
        If (ApplyToAllCheckBox.Checked) Then
            gSharedFolderInfo.ApplyToSharedFoldersListview = lvwApplyToFolders
            ApplyFolderOptionsForm.gSharedFolderInfo = gSharedFolderInfo
            ApplyFolderOptionsForm.ShowDialog()
            ' Resetting the default form instance means a fresh dialog is created the next time
            ' the box is checked.
            ApplyFolderOptionsForm = Nothing
        End If
    End Sub
End Class
End Namespace
