' DESCRIPTION:    This function used for set password.

Namespace NTFSAUDITOR
Public Class frmPasswordConnect
#Region "Member Variables"
	Public Const MODULE_NAME As String = "NTFSAUDITOR-Main-frmPasswordConnect"  'This is used to write the error log.
	''' <summary>
	''' Backing field for IsForestEnum; it is read only in the Load handler, so a caller must set
	''' the property before showing the form for the label to change.
	''' </summary>
	Private m_IsForestEnum As Boolean = False
#End Region

#Region "Constructor"
	Sub New()
		' This call is required by the Windows Form Designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.
	End Sub
	''' <summary>
	''' Prefills the domain and user boxes so the user only types the password; calling Focus here,
	''' before the form is visible, has no effect, which is why Load and Activated set it again.
	''' </summary>
	Sub New(ByVal strDomianName As String, ByVal UserName As String)
		' This call is required by the Windows Form Designer.
		InitializeComponent()
		DomainNameInput.Text = strDomianName
		UserNameInput.Text = UserName
		txtPassword.Focus()
		' Add any initialization after the InitializeComponent() call.
	End Sub
#End Region

#Region "Form Loading"
	''' <summary>
	''' Runs each time the form is activated, putting the cursor back in the password box.
	''' </summary>
	Private Sub frmPasswordConnect_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Activated
		txtPassword.Focus()
	End Sub
	Private Sub frmPasswordConnect_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Try
			' For example, with IsForestEnum True the first field is labelled "DC Name:";
			' otherwise it reads "Domain Name:".
			If IsForestEnum Then
				DomainNameLabel.Text = "DC Name:"
			Else
				DomainNameLabel.Text = "Domain Name:"
			End If
			txtPassword.Focus()
		Catch ex As Exception
			' Errors are logged and not rethrown, so the form still opens.
			NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "frmPasswordConnect_Load")
		End Try
	End Sub
#End Region

#Region "Public Property"
	Public Property IsForestEnum() As Boolean
		Get
			Return m_IsForestEnum
		End Get
		Set(ByVal Value As Boolean)
			m_IsForestEnum = Value
		End Set
	End Property
#End Region

#Region "Button Click Events"
	Private Sub txtPassword_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPassword.TextChanged

	End Sub
	Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
		Try
			' The Trim makes an all-space password such as "   " count as empty.
			If (Not String.IsNullOrEmpty(txtPassword.Text.Trim())) Then
				Me.DialogResult = System.Windows.Forms.DialogResult.OK
				Me.Close()
			Else
				mGlob.ShowTip(PasswordTip, "Password cannot be empty.", txtPassword, "Set Password", ToolTipIcon.Info)
				mGlob.ShowTip(PasswordTip, "Password cannot be empty.", txtPassword, "Set Password", ToolTipIcon.Info)
			End If
		Catch ex As Exception
			NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "OK_Button_Click")
		End Try
	End Sub
	''' <summary>
	''' Closes with a Cancel result whatever has been typed.
	''' </summary>
	Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
		Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.Close()
	End Sub
#End Region


End Class
End Namespace
