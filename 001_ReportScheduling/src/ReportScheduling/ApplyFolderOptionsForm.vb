' Lets the user choose which folders from a source list should receive options, and edits the
' apply-to list held in gSharedFolderInfo. Load sets up lvwFolders as a checkbox list. The first
' Activated copies every source folder into it and checks those already in the apply-to list. OK
' writes back only the checked folders, replacing the apply-to list's contents, while Cancel
' closes without touching it. gSharedFolderInfo must be assigned before the form is first
' activated, since Activated reads both of its lists.
Namespace ReportScheduling
Friend Class ApplyFolderOptionsForm
    Inherits System.Windows.Forms.Form

	''' <summary>
	''' Supplies both the source folder list and the apply-to list; the apply-to list is overwritten
	''' in place when OK is accepted.
	''' </summary>
	Public gSharedFolderInfo As NTFSAuditorCommon.SharedFolderInfo

	''' <summary>
	''' Activated fires each time the form regains focus, so this flag limits the list fill to the
	''' first activation; Load resets it to False.
	''' </summary>
	Private mbNotFirstLoad As Boolean

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

	Private Sub cmdClearAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClearAll.Click
        ' Unchecks every row, while Select All checks every row; neither changes the apply-to list
        ' until OK.
        DatabaseHelper.ModifyListItemCheckState(Me.lvwFolders, False)
	End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        ' Refuses an empty selection, so OK never leaves the apply-to list empty.
        If Not DatabaseHelper.IsAnySharedFolderSelectedInListview(Me.lvwFolders) Then
            MsgBox("Select at least one folder.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "NTFS Security Auditor")
		Else
			CopySelectedSharedFoldersListview(Me.gSharedFolderInfo.ApplyToSharedFoldersListview)
			Me.Close()
		End If
	End Sub
    Private Sub cmdSelectAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSelectAll.Click
        DatabaseHelper.ModifyListItemCheckState(Me.lvwFolders, True)
    End Sub
    Private Sub frmApplyFolderOptions_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        If Me.mbNotFirstLoad Then Exit Sub

        Me.mbNotFirstLoad = True

        ' Order matters: lvwFolders must be filled before the apply-to names can be looked up by
        ' key and checked.
        CopySourceSharedFoldersListview(Me.gSharedFolderInfo.SourceSharedFoldersListview)
        PopulateApplyToSharedFoldersListview(Me.gSharedFolderInfo.ApplyToSharedFoldersListview)
    End Sub

    Private Sub frmApplyFolderOptions_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        InitializeListview(Me.lvwFolders)
        Me.mbNotFirstLoad = False
    End Sub

	Private Sub InitializeListview(ByRef pListView As ListView)
		With pListView
			.LabelEdit = False
			.FullRowSelect = True
			.CheckBoxes = True
			.HideSelection = False
			.View = System.Windows.Forms.View.Details
			.Items.Clear()
			.Columns.Clear()
			.Columns.Add("Folder Path")
			' The round trip through twips sets the single column to about 90% of the list width;
			' for example, a 300-pixel list gives a 270-pixel column.
			.Columns(0).Width = CInt(Microsoft.VisualBasic.Compatibility.VB6.TwipsToPixelsX(Microsoft.VisualBasic.Compatibility.VB6.PixelsToTwipsX(.Width) * 0.9))
		End With
	End Sub

    Private Sub CopySourceSharedFoldersListview(ByRef pListView As ListView)
		Dim mFolder As String
		Dim i As Short
		
		If pListView Is Nothing Then Exit Sub
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
		
        Me.lvwFolders.Items.Clear()

        For i = 0 To pListView.Items.Count - 1
            mFolder = pListView.Items.Item(i).Text
            ' The key is the lowercased path, which PopulateApplyToSharedFoldersListview looks up,
            ' so matching between the two lists ignores case; for example, C:\Data gets the key
            ' c:\data while still displaying C:\Data.
            Me.lvwFolders.Items.Add(LCase(mFolder), mFolder, "")
        Next
		
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
	End Sub

    Private Sub CopySelectedSharedFoldersListview(ByRef pListView As ListView)
		Dim mFolder As String
		Dim i As Short
		
		If pListView Is Nothing Then Exit Sub
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
		
		' The list is cleared before refilling so the apply-to list ends up holding exactly the
		' checked folders, in their display order, with the same lowercased keys.
		pListView.Items.Clear()

        For i = 0 To lvwFolders.Items.Count - 1
            If lvwFolders.Items.Item(i).Checked Then
                mFolder = lvwFolders.Items.Item(i).Text
                pListView.Items.Add(LCase(mFolder), mFolder, "")
            End If
        Next

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    Private Sub PopulateApplyToSharedFoldersListview(ByRef pListview As ListView)
        Dim i As Integer

        ' An apply-to name with no matching key here makes the lookup return nothing and the
        ' Checked assignment fail; Resume Next skips it and moves on to the next name.
        On Error Resume Next

        If pListview Is Nothing Then Exit Sub

        For i = 0 To pListview.Items.Count - 1
            Me.lvwFolders.Items.Item(pListview.Items.Item(i).Name).Checked = True
        Next
    End Sub

End Class
End Namespace
