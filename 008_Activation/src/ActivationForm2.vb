' A dialog that activates the product from a typed license key, or from a folder holding a license
' file, by passing either to LicenseApi.I7huvZ. Load fills a read-only text box from a text file,
' asks LicenseApi.kn for the license type and project id, and sets the labels. Load also sets the
' activation type to "USE_CONFIG_PASSWORD", which sends OK down the key branch. Cancel sets
' LicenseApi.jt to False, and a submitted key sets it to True.
Imports System.IO
Imports Microsoft.VisualBasic.Compatibility

#Region "Activation Dialog"
Friend Class ActivationForm2
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Load sets this to "USE_CONFIG_PASSWORD"; any other value sends the OK handler to the
	''' license-file branch.
	''' </summary>
	Private strActivationType As String
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CancelButton.Click
		LicenseApi.jt = False
		Me.Close()
	End Sub
	
	Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OkButton.Click
		' Under Resume Next, failures in the calls below raise nothing; only the license-file
		' check reads Err.
		On Error Resume Next
		Dim intvssret As Integer
		Dim strError As String
		If strActivationType = "USE_CONFIG_PASSWORD" Then
			Dim strnewkey As String
			strnewkey = Trim(FirstTextBox.Text)
			' A key that is empty after trimming gets DialogResult Abort, and I7huvZ is not
			' called.
			If strnewkey = "" Then
				MsgBox("Enter a valid license key.", MsgBoxStyle.Information, LicenseApi.RIlFtZ)
				Me.DialogResult = Windows.Forms.DialogResult.Abort
				GoTo ExitHandler
			End If
			LicenseApi.I7huvZ(LicenseApi.jy, LicenseApi.jz, "USE_CONFIG_PASSWORD", strnewkey, intvssret)
			' A non-zero intvssret from I7huvZ maps to OK and zero maps to Cancel, so a return of
			' 1 gives OK.
			If intvssret <> 0 Then
				Me.DialogResult = Windows.Forms.DialogResult.OK
			Else
				Me.DialogResult = Windows.Forms.DialogResult.Cancel
			End If
			LicenseApi.jt = True
			Me.Close()
		Else
			If FilePathTextBox.Text <> "" Then
				' The folder text gets a backslash, jy and the fixed .cfg name appended, so
				' "C:\Lic" becomes "C:\Lic\" & jy & the name.
				LicenseApi.isAqM = "\" & LicenseApi.jy & "Fennodex.cfg"
				' Clearing Err first means any description shown below comes from File.Exists
				' alone.
				Err.Clear()
				If Not File.Exists(FilePathTextBox.Text & LicenseApi.isAqM) Then
					strError = "Ensure the given path is valid and contains the product license file."
					If Err.Description <> "" Then
						strError = Err.Description & vbCrLf & strError
					End If
					MsgBox(strError, MsgBoxStyle.Exclamation, LicenseApi.RIlFtZ)
					GoTo ExitHandler
				End If
				' This branch does not read intvssret or set DialogResult or jt.
				LicenseApi.I7huvZ(LicenseApi.jy, LicenseApi.jz, "USE_LICENSE_FILE", FilePathTextBox.Text, intvssret)
				Me.Close()
			Else
				MsgBox("Specify a valid path that contains the product license file.", MsgBoxStyle.Exclamation, LicenseApi.RIlFtZ)
				GoTo ExitHandler
			End If
		End If
ExitHandler:
	End Sub
	
	Private Sub cmdBrowseFilePath_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BrowseButton.Click
		Dim strfolderpath As String
		' The window handle goes in as an Int32; an empty result leaves the path text unchanged.
		strfolderpath = LicenseApi.km(Me.Handle.ToInt32)
		If strfolderpath <> "" Then
			FilePathTextBox.Text = strfolderpath
		End If
	End Sub
	
	Private Sub frmPassword_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Text = "Activate " & LicenseApi.RIlFtZ
		OkButton.Text = "&Activate"
		strActivationType = "USE_CONFIG_PASSWORD"
		LicenseApi.jt = False
		Call LoadLicenseText(LicenseApi.js)
		LicenseApi.lelEpZ(LicenseApi.EpPbU)

		Dim stranyprojectid As String = ""
		Dim stranyprojectlicensetype As String = ""
		Dim strinfo As String = ""
		' Afterwards only stranyprojectid and stranyprojectlicensetype are read; an empty type
		' selects the wording that also offers to extend the evaluation period.
		Call LicenseApi.kn("USE_CONFIG_FILE", "GET", LicenseApi.nDAPvZ, LicenseApi.jy, LicenseApi.jz, "", "", "", "", "", "", stranyprojectid, stranyprojectlicensetype, "", 0, "", "", "", "", "", "", "", "", "", "", "", "", strinfo)

		LicenseTypeLabel.Text = "License Type: "
		LicenseTypeLabel.Text = LicenseTypeLabel.Text & stranyprojectlicensetype
		If stranyprojectlicensetype = "" Then
			RegisterDescLabel.Text = "To register the software or to extend the evaluation period, enter or browse a valid path that contains the license file."
		Else
			RegisterDescLabel.Text = "To register the software, enter or browse a valid path that contains the license file."
		End If
		' The id "Multi License" shows "Not applicable" instead of the value from ks.
		If stranyprojectid = "Multi License" Then
			PidLabel.Text = "Not applicable"
		Else
			PidLabel.Text = LicenseApi.ks(LicenseApi.jy, LicenseApi.jz)
		End If
		' The id is shown in PidTextBox, placed where the hidden label sat.
		PidLabel.Visible = False
		PidTextBox.Text = PidLabel.Text
		PidTextBox.Left = PidLabel.Left
		' This replaces whichever description the license-type check chose.
		RegisterDescLabel.Text = "To activate the software, copy and paste the license key in the textbox below:"
	End Sub
	
	Private Sub lblSampleLicenseKey_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SampleLicenseKeyLabel.Click
		Dim snv As SampleLicenseKeyForm
		snv = New SampleLicenseKeyForm
		' strcmd is set before ShowDialog and reset to "NONE" once the dialog returns.
		snv.strcmd = "SHOW_SAMPLELICENSEKEY"
		snv.ShowDialog()
		snv.Close()
		snv.strcmd = "NONE"
		snv = Nothing
	End Sub
	
	Private Sub lblSampleLicenseKey_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles SampleLicenseKeyLabel.MouseMove
		Dim button As Short = eventArgs.Button \ &H100000
		Dim shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
		Dim x As Single = VB6.PixelsToTwipsX(eventArgs.X)
		Dim y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
		SampleLicenseKeyLabel.Cursor = System.Windows.Forms.Cursors.Hand
		SampleLicenseKeyLabel.Cursor = System.Windows.Forms.Cursors.Default
	End Sub
	
	''' <summary>
	''' If the file is missing or fails to open, the box is left empty and still editable. Otherwise
	''' each line is appended with a CRLF, and the box is then locked and given the form's back
	''' colour.
	''' </summary>
	Public Sub LoadLicenseText(ByVal strfilepath As String)
		On Error Resume Next
		Dim strRecord As String
		ActivateInfoTextBox.ReadOnly = False
		ActivateInfoTextBox.Text = ""
		If File.Exists(strfilepath) = False Then Exit Sub
		FileOpen(1, strfilepath, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
		If Err.Number > 0 Then Exit Sub
		
		While Not EOF(1)
			strRecord = LineInput(1)
			' A read error ends the loop early, but the file is still closed and the box locked.
			If Err.Number > 0 Then Exit While
			ActivateInfoTextBox.Text = ActivateInfoTextBox.Text & strRecord & vbCrLf
			If Err.Number > 0 Then Exit While
		End While
		FileClose(1)
		ActivateInfoTextBox.ReadOnly = True
		ActivateInfoTextBox.BackColor = Me.BackColor
	End Sub
End Class
#End Region
