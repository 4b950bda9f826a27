' Shows an about dialog whose license panel is built from global license state imported from
' mGlob. On load it fills the product labels and folder paths, sets the close button's caption and
' weight from DialogButtonStyle, and calls ShowLicenseInfo. ShowLicenseInfo picks one message per
' license case and writes it through AppendColoredText and AppendPlainText, which insert formatted
' runs at the end of the text box. Activating re-runs the license check and then rebuilds the
' panel, so the text follows whatever that check leaves in the globals.
Imports NTFSAuditorCommon.mGlob
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace ReportScheduling
Friend Class AboutForm
	Inherits System.Windows.Forms.Form
	
	' The following routines will display license information to the user, the text will depend on the type of license
	' used to unlock the software.
	
	Const CloseCaption As String = "&Close"
	Const StartCaption As String = "&Start"
	
	''' <summary>
	''' Button style read only in AboutForm_Load, so DialogButtonStyle must be assigned before the
	''' form is first shown to take effect.
	''' </summary>
	Dim mButtonStyle As NTFSAuditorCommon.mVariables.DialogButtonStyleEnum
	
	''' <summary>
	''' Write-only: callers choose the button mode, and nothing reads it back. With a value other
	''' than Close or Start, the button keeps its designer caption and font.
	''' </summary>
	Public WriteOnly Property DialogButtonStyle() As NTFSAuditorCommon.mVariables.DialogButtonStyleEnum
		Set(ByVal value As NTFSAuditorCommon.mVariables.DialogButtonStyleEnum)
			mButtonStyle = value
		End Set
	End Property
	
	Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
		Me.Close()
	End Sub
	
	Private Sub cmdLicAgreement_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLicAgreement.Click
		My.Forms.frmLicense.ShowDialog()
	End Sub
	
	Private Sub cmdActivate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdActivate.Click
		' The license check passes True and may change the global license fields, so the panel is
		' rebuilt afterwards to show the new state.
		NTFSAuditorCommon.mGlob.CheckEval(True)
		ShowLicenseInfo()
	End Sub
	
	Private Sub cmdPurchase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPurchase.Click
		' Opens the URL held in the button's Tag. Load sets a default Tag, and ShowLicenseInfo may
		' set it again per license case.
		System.Diagnostics.Process.Start("iexplore.exe", CStr(cmdPurchase.Tag))
	End Sub
	
	Private Sub AboutForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' Set the form caption
		Me.Icon = My.Forms.MainForm.Icon
		
		' Matches the text box background to the form so the license text appears to sit on the
		' dialog.
		txtLicenseInfo.BackColor = Me.BackColor
		
		Text = "About NTFS Security Auditor"
		
		' Default a product name and copyright
		cmdPurchase.Tag = "http://www.northwind.example"
		
		' Dir returns a non-empty name only when the file exists, so the agreement button is
		' enabled only if License.txt is found.
		cmdLicAgreement.Enabled = Len(Dir(DatabaseHelper.ProgramFilePath("License.txt", True), FileAttribute.Normal)) > 0
		lblProductName.Text = "NTFS Security Auditor" & vbCrLf & "Version: 2.0"
		lblCopyright.Text = "Copyright © 2011 Northwind Labs Inc. All Rights Reserved."
		lblCopyright.Text = "Copyright © 2011 Northwind Labs Inc. All Rights Reserved." & vbCrLf & "Email: support@northwind.example   Web: www.northwind.example"
		txtProgramFolder.Text = DatabaseHelper.ProgramFilePath("", True)
		' The application data folder comes from stored install state under the "ProgramData" key,
		' not from the program path.
		txtApplicationFolder.Text = RetrieveDataFromInstallState("ProgramData")

		' according to the style, set the diplay of the button
		If mButtonStyle = NTFSAuditorCommon.mVariables.DialogButtonStyleEnum.DialogButtonClose Then
			cmdClose.Text = CloseCaption
			cmdClose.Font = New System.Drawing.Font(System.Windows.Forms.Control.DefaultFont, System.Drawing.FontStyle.Regular)
		ElseIf mButtonStyle = NTFSAuditorCommon.mVariables.DialogButtonStyleEnum.DialogButtonStart Then 
			cmdClose.Text = StartCaption
			cmdClose.Font = New System.Drawing.Font(System.Windows.Forms.Control.DefaultFont, System.Drawing.FontStyle.Bold)
		End If
		ShowLicenseInfo()
	End Sub
	
	''' <summary>
	''' Clears the box, then takes the first matching branch. An empty license type wins over every
	''' other state, and an expired state wins over any license type. If no branch matches, the box
	''' stays empty.
	''' </summary>
	Private Sub ShowLicenseInfo()
		Dim vRtn As String
		' This routine will show license information and format it in a rich text box.
		
		txtLicenseInfo.Text = vbNullString
		
		If DatabaseHelper.ISEmpty(Trim(gstrLicenseType)) Then
			AppendPlainText(txtLicenseInfo, "Unable to retrieve license information from the license files." & vbCrLf & vbCrLf & _
				  "Please uninstall and reinstall the application or contact technical support at support@northwind.example with the product name and version for more information.")
			' The license data is invalid,
		ElseIf gVssEvalType = VSSEvalType.VSSEvalTypeExpired Or gblnEvalExpired Then 
			AppendColoredText(txtLicenseInfo, "Your " & gstrLicenseDisplayName & " has expired." & vbCrLf & vbCrLf, Color.Red)
			AppendPlainText(txtLicenseInfo, "Please purchase the product to continue using the software by clicking the 'Purchase' button. " & vbCrLf & vbCrLf & "Click 'Activate' button to activate the product if you have the valid license.")
			cmdPurchase.Text = "&Purchase..."
		ElseIf gVssEvalType = VSSEvalType.VssEvalTypeFull Or gVssEvalType = VSSEvalType.VssEvalTypeCorporate Then 
			' The license data is valid, show information
			AppendPlainText(txtLicenseInfo, "License Type: " & gstrLicenseDisplayName & vbCrLf & vbCrLf & "This product is licensed to: " & gstrCustomerName & vbCrLf & vbCrLf & gstrLicenseDescription)
			cmdPurchase.Text = "&Upgrade..."
			cmdPurchase.Tag = "http://www.northwind.example"
		ElseIf gVssEvalType = VSSEvalType.VssEvalTypeFullFeature Then 
			AppendColoredText(txtLicenseInfo, "You are on day" & Space(1), Color.Black)
			' Evaluating version, with naging
			AppendColoredText(txtLicenseInfo, VB6.Format(giNthEvalDay, "###"), Color.Red)
			AppendColoredText(txtLicenseInfo, Space(1) & "of your" & Space(1), Color.Black)
			AppendColoredText(txtLicenseInfo, VB6.Format(giMaxEvalDays, "###"), Color.Red)
			AppendColoredText(txtLicenseInfo, Space(1) & "day evaluation period.", Color.Black)
			AppendPlainText(txtLicenseInfo, vbCrLf & vbCrLf & "License Type: " & gstrLicenseDisplayName & vbCrLf & vbCrLf & "This NFR version is licensed to: " & gstrCustomerName & vbCrLf & vbCrLf & gstrLicenseDescription)
			cmdPurchase.Text = "&Purchase..."
			cmdPurchase.Tag = "http://www.northwind.example"
		ElseIf gVssEvalType = VSSEvalType.VssEvalTypeEval Then 
			AppendColoredText(txtLicenseInfo, "You are on day" & Space(1), Color.Black)
			AppendColoredText(txtLicenseInfo, VB6.Format(giNthEvalDay, "###"), Color.Red)
			AppendColoredText(txtLicenseInfo, Space(1) & "of your" & Space(1), Color.Black)
			AppendColoredText(txtLicenseInfo, VB6.Format(giMaxEvalDays, "###"), Color.Red)
			AppendColoredText(txtLicenseInfo, Space(1) & "day evaluation period.", Color.Black)
			vRtn = "This evaluation version generates reports for a single domain only."
			AppendPlainText(txtLicenseInfo, vbCrLf & vbCrLf & "License Type: " & gstrLicenseDisplayName & vbCrLf & vbCrLf & gstrLicenseDescription & Space(1) & vRtn)
			cmdPurchase.Text = "&Purchase..."
			cmdPurchase.Tag = "http://www.northwind.example"
			' Evaluating version, no naging after the evaluation period
		End If
		' Moves the caret back to the start after all the appends, which leave it at the end.
		txtLicenseInfo.SelectionStart = 0
		
		' Checked again here because the activate handler reaches this method without going
		' through Load.
		cmdLicAgreement.Enabled = Len(Dir(DatabaseHelper.ProgramFilePath("License.txt", True), FileAttribute.Normal)) > 0
	End Sub
	
	
	Private Sub SetSelectionColor(ByRef ctl As Object, ByRef color As System.Drawing.Color)
		ctl.SelectionColor = color
	End Sub
	
	''' <summary>
	''' ctl is late-bound, so it must expose SelectionStart, SelectionColor, SelectionFont and
	''' SelectedText, as a RichTextBox does. The colour and bold font are set on the empty selection
	''' at the end, so the inserted text takes them. The font and colour are then reset to regular
	''' ControlText so later appends do not inherit bold.
	''' </summary>
	Private Sub AppendColoredText(ByRef ctl As Object, ByVal text As String, ByRef color As System.Drawing.Color)
		' Purpose: Append text to a rich text ctrl
		ctl.SelectionStart = Len(ctl.Text)
		ctl.SelectionColor = color
		ctl.SelectionFont = New System.Drawing.Font(System.Windows.Forms.Control.DefaultFont, System.Drawing.FontStyle.Bold)
		ctl.SelectedText = text
		ctl.SelectionStart = Len(ctl.Text)
		ctl.SelectionFont = New System.Drawing.Font(System.Windows.Forms.Control.DefaultFont, System.Drawing.FontStyle.Regular)
		SetSelectionColor(ctl, System.Drawing.SystemColors.ControlText)
	End Sub
	
	''' <summary>
	''' Inserts text in the regular font and ControlText colour. The format is set before the
	''' insertion so the text does not pick up a colour left from an earlier coloured run.
	''' </summary>
	Private Sub AppendPlainText(ByRef ctl As Object, ByVal text As String)
		' Set the font to the default gui font
		ctl.SelectionFont = New System.Drawing.Font(System.Windows.Forms.Control.DefaultFont, System.Drawing.FontStyle.Regular)
		' Change the color to normal windows gui color
		ctl.SelectionColor = System.Drawing.SystemColors.ControlText
		' Move the cursor to the end of the displayed text
		ctl.SelectionStart = Len(ctl.Text)
		' Insert the string
		ctl.SelectedText = text
		' Move the cursor to the end of the displayed text
		ctl.SelectionStart = Len(ctl.Text)
	End Sub
	
	Private Sub ApplicationFolderLabel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ApplicationFolderLabel.Click
		
	End Sub
	
	Private Sub ProgramFolderLabel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProgramFolderLabel.Click
		
	End Sub
End Class
End Namespace
