' Collects alternate credentials for a domain and checks them with an LDAP bind before handing
' them back. The caller supplies a late-bound connection-info object through ConnectAsInfoObject.
' The form reads the domain and host names from that object and, on a successful OK, writes the
' user name, password and a Connected status back into it. Cancel, and any user close that was not
' accepted, set the object's login-canceled property instead. Load resets the connecting,
' activated and accepted flags, and Activated and FormClosing then rely on them.
Imports NTFSAuditorDataCom
Imports NTFSSecurityAuditorCommon
Imports NTFSSecurityAuditorDataCom.NTFSSecurityAuditorDataCom
Namespace Global.DataComGlobals
Friend Class frmConnectAs

    Inherits System.Windows.Forms.Form

    Private Const mconBannerInfo As String = _
        "Specify an account name that has admin privileges to " & _
        "the selected domain. The specified credentials will be used to connect to all " & _
        "computers in the domain to retrieve report information."

    ' The list that holds weak references to the form instances.
    Private Shared mcolFormInstances As New ArrayList
    ''' <summary>
    ''' Late-bound, so GetInfo and SetInfo are resolved at run time. It must be set before the form
    ''' is shown, because Activated closes the form when it is Nothing.
    ''' </summary>
    Private mobjConnectAsInfo As Object
    ''' <summary>
    ''' True only while cmdOK_Click is attempting the bind. FormClosing refuses to close the form
    ''' while it is set.
    ''' </summary>
    Private mblnConnecting As Boolean
    Private mblnActivated As Boolean
    ''' <summary>
    ''' Set only after a successful connect, so the close issued by cmdOK_Click is not recorded as a
    ''' canceled login.
    ''' </summary>
    Private mblnAccepted As Boolean

    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()

        ' Add the instance to the list of form instances.
        SyncLock mcolFormInstances
            ' A weak reference keeps the shared list from holding a closed form alive.
            mcolFormInstances.Add(New WeakReference(Me))
        End SyncLock

        ' Initialize the connection information object.
        mobjConnectAsInfo = Nothing

        'This call is required by the Windows Form Designer.
        Me.InitializeComponent()

    End Sub

    Public WriteOnly Property ConnectAsInfoObject() As Object
        Set(ByVal Value As Object)
            mobjConnectAsInfo = Value
        End Set
    End Property

    Function IsValidInput(ByVal strInputToCheck As String) As Boolean

        Dim iBackSlashPos As Short

        ' Trim leading and trailing white space.
        strInputToCheck = Trim(strInputToCheck)

        ' Don't check empty string.
        If Len(strInputToCheck) = 0 Then Exit Function

        iBackSlashPos = InStr(strInputToCheck, "\")

        ' Check for invalid back slash.
        If iBackSlashPos = 0 Or iBackSlashPos = 1 Or iBackSlashPos = Len(strInputToCheck) Then
            Exit Function
        End If

        ' The search resumes just past the first backslash, so a second backslash anywhere after
        ' it rejects the input.
        If InStr(iBackSlashPos + 1, strInputToCheck, "\") > 0 Then
            Exit Function
        End If

        IsValidInput = True

    End Function

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click

        If Not mobjConnectAsInfo Is Nothing Then
            ' Records the cancel in both properties. Me.Close then raises FormClosing with
            ' UserClosing, which sets the canceled flag again with the same value.
            Call mobjConnectAsInfo.SetInfo(ConMGRPropertyLoginCanceled, True)
            Call mobjConnectAsInfo.SetInfo(ConMGRPropertyConnectionStatus, ConMGRConnectionStatusCancelled)
        End If

        Me.Close()

    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        Dim objFrm As Object
        Dim strDomain As String
        Dim strHost As String
        Dim strUser As String
        Dim strPassword As String
        Dim objDomainInfo As Object

        ' Initialize the local variables.
        objDomainInfo = Nothing

        ' Check user name
        If IsValidInput(txtUserName.Text) = False Then

            ' The form stays open so the user can correct the name.
            Call MsgBox("Enter a valid user name.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")

        Else

            ' Get the domain name.
            strDomain = mobjConnectAsInfo.GetInfo(ConMGRPropertyDomainName)

            ' Both values are trimmed, so leading or trailing spaces in the password are dropped
            ' before the bind.
            strUser = Trim(txtUserName.Text)
            strPassword = Trim(txtPassword.Text)
            strHost = mobjConnectAsInfo.GetInfo(ConMGRPropertyHostName)

            ' A bind is attempted only when the host is not empty. Otherwise the form stays open
            ' with a message.
            If Not IsEmpty(strHost) Then

                ' The wait cursor and the connecting flag are set before the bind, so a close
                ' request made during the call is refused.
                Cursor.Current = Cursors.WaitCursor

                ' Set the connecting flag.
                mblnConnecting = True

                ' Connect to LDAP.
                If OpenLDAPConnectionEx(strHost, strUser, strPassword) = True Then

                    ' Store in the connection information.
                    Call mobjConnectAsInfo.SetInfo(ConMGRPropertyUserName, strUser)
                    ' The credentials reach the info object only after the bind succeeds, so this
                    ' form never stores credentials that failed to connect.
                    Call mobjConnectAsInfo.SetInfo(ConMGRPropertyPassword, strPassword)

                Else

                    Cursor.Current = Cursors.Default
                    ' The flag is cleared before returning, so the user can still retry, cancel or
                    ' close after a failed bind.
                    mblnConnecting = False
                    Call MsgBox("Unable to connect with the specified credentials.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                    Exit Sub

                End If

            Else

                Call MsgBox("Host name cannot be empty.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                Exit Sub

            End If

            Cursor.Current = Cursors.Default

            ' Reset the connecting flag.
            mblnConnecting = False
            objFrm = Nothing

            ' Unload the container information object.
            If IsNothing(objDomainInfo) = False Then
                objDomainInfo = Nothing
            End If

            ' The Connected status is written after the credentials, so it is set only once they
            ' are stored.
            Call mobjConnectAsInfo.SetInfo(ConMGRPropertyConnectionStatus, ConMGRConnectionStatusConnected)

            ' Set before Close, so FormClosing does not mark this accepted login as canceled.
            mblnAccepted = True
            Me.Close()

        End If

    End Sub

    Private Sub frmConnectAs_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated

        ' Activated fires each time the form regains focus, so this flag limits the setup to the
        ' first activation.
        If mblnActivated = False Then
            mblnActivated = True

            Call Me.Refresh()

            If Not mobjConnectAsInfo Is Nothing Then
                Me.lblDomainName.Text = mobjConnectAsInfo.GetInfo(ConMGRPropertyDomainName)
                If (Me.txtUserName.Enabled) Then Me.txtUserName.Focus()
            Else
                ' With no info object the dialog cannot work. FormClosing skips the canceled flag
                ' here because the object is Nothing.
                Call MsgBox("Invalid input.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                Me.Close()
            End If

        End If

    End Sub

    Private Sub frmConnectAs_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        ' Reset the state flags.
        mblnConnecting = False
        mblnActivated = False
        mblnAccepted = False

        Me.lblBanner.Text = mconBannerInfo

        If Not mobjConnectAsInfo Is Nothing Then
            ' Load runs before Activated, so a missing object leaves the default title here and is
            ' reported later by Activated.
            Me.Text = "Connect to " & Quotes(mobjConnectAsInfo.GetInfo(ConMGRPropertyDomainName))
        End If

        ' Set the default user account and domain.
        Me.txtUserName.Text = Environ("USERDOMAIN") & "\" & Environ("USERNAME")

    End Sub

    Private Sub frmConnectAs_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        ' Starting from the incoming Cancel value keeps a cancel already set by other code.
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason

        If mblnConnecting = True Then
            ' Don't let the form get closed if it's
            ' currently connecting.
            Cancel = True
        End If

        If mblnConnecting = False Then

            ' Close calls made from code also arrive as UserClosing. Closes for other reasons,
            ' such as a Windows shutdown, do not set the canceled flag.
            If UnloadMode = System.Windows.Forms.CloseReason.UserClosing And Not mblnAccepted Then
                If Not mobjConnectAsInfo Is Nothing Then
                    Call mobjConnectAsInfo.SetInfo(ConMGRPropertyLoginCanceled, True)
                End If
            End If
        End If

        eventArgs.Cancel = Cancel

    End Sub

    ' Enables or disables the credential controls on the form.
    Private Sub EnableControls(ByRef Enabled As Short)

        ' Only the value 1 enables the controls; any other value disables them and gives the text
        ' boxes the Control background.
        Me.txtUserName.Enabled = (Enabled = 1)
        Me.txtPassword.Enabled = (Enabled = 1)
        Me.lblUserName.Enabled = (Enabled = 1)
        Me.lblPassword.Enabled = (Enabled = 1)

        ' Set the background color of the controls accordingly.
        Me.txtUserName.BackColor = System.Drawing.ColorTranslator.FromOle(IIf(Enabled = 1, System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Window), System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Control)))
        Me.txtPassword.BackColor = System.Drawing.ColorTranslator.FromOle(IIf(Enabled = 1, System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Window), System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Control)))

    End Sub

    ' Enables or disables the credential controls and the OK button.
    Private Sub EnableControlsEx(ByRef Enabled As Boolean)

        ' Unlike EnableControls, this also toggles the domain label and the OK button, so no OK
        ' click is possible while the controls are disabled.
        Me.txtUserName.Enabled = Enabled
        Me.txtUserName.BackColor = System.Drawing.ColorTranslator.FromOle(IIf(Enabled = True, System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Window), System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Control)))
        Me.txtPassword.Enabled = Enabled
        Me.txtPassword.BackColor = System.Drawing.ColorTranslator.FromOle(IIf(Enabled = True, System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Window), System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Control)))
        Me.lblDomainName.Enabled = Enabled
        Me.lblUserName.Enabled = Enabled
        Me.lblPassword.Enabled = Enabled
        Me.cmdOK.Enabled = Enabled

    End Sub

    Private Sub txtPassword_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtPassword.Enter
        ' Selecting the whole text on entry lets typing replace the old value.
        Me.txtPassword.SelectionStart = 0
        Me.txtPassword.SelectionLength = Len(Me.txtPassword.Text)
    End Sub

    Private Sub txtUserName_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtUserName.Enter
        Me.txtUserName.SelectionStart = 0
        Me.txtUserName.SelectionLength = Len(Me.txtUserName.Text)
    End Sub

End Class
End Namespace
