' A wizard page that reads two cleanup check boxes, refuses to continue until at least one is
' ticked, and copies the choices into a settings object supplied by the caller. The navigation
' properties decide which buttons apply from the navigator's previous and next view names. Save
' writes the settings and then always hands off to the base Save.
Namespace UninstallWizard
Friend Class CleanupOptionsView
    Inherits Pelvera.Office.Application.UI.FormView
    Implements Pelvera.Office.Application.UI.IWizardViewTransition
    ''' <summary>
    ''' Held by reference from the constructor, so values written in Save reach whoever created the
    ''' view.
    ''' </summary>
    Private _settings As NTFSAuditorTaskCleaner.CleanupSettings
    Private Const _commonMessage As String = "Select atleast one cleanup option to proceed"
    Private Const _wizardTitle As String = "NTFS Security Auditor Uninstall Wizard"
    Friend Sub New(ByVal displayText As String, ByVal settings As NTFSAuditorTaskCleaner.CleanupSettings)

        MyBase.New(displayText)
        Me._settings = settings
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public ReadOnly Property SupportsCancel() As Boolean Implements Pelvera.Office.Application.UI.IWizardViewTransition.SupportsCancel
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property SupportsFinish() As Boolean Implements Pelvera.Office.Application.UI.IWizardViewTransition.SupportsFinish
        Get
            ' When there is a next view, the getter falls through and yields False, the Boolean
            ' default, so Finish is offered only on the last page.
            If Me.Navigator.NextViewName = String.Empty Then
                Return True
            End If
        End Get
    End Property

    Public ReadOnly Property SupportsBack() As Boolean Implements Pelvera.Office.Application.UI.IWizardViewTransition.SupportsBack
        Get
            If Me.Navigator.PreviousViewName <> String.Empty Then
                Return True
            End If
        End Get
    End Property

    Public ReadOnly Property SupportsNext() As Boolean Implements Pelvera.Office.Application.UI.IWizardViewTransition.SupportsNext
        Get
            If Me.Navigator.NextViewName <> String.Empty Then
                Return True
            End If
        End Get
    End Property

    Public ReadOnly Property ValidateOnBack() As Boolean Implements Pelvera.Office.Application.UI.IWizardViewTransition.ValidateOnBack
        Get
            Return False
        End Get
    End Property

    Public Overrides Function Validate() As Boolean
        ' Example: both boxes unchecked shows the information message and returns False. Ticking
        ' either box returns True.
        If Me.CleanupWorkerFilesOption.Checked = True Or Me.UninstallOption.Checked = True Then
            Return True
        Else
            MessageBox.Show(_commonMessage, _wizardTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False

        End If
    End Function

    Public Overrides Sub Save()
        Try
            ' Scheduled-task cleanup and worker-file cleanup both follow the same check box.
            Me._settings.CleanupScheduleTasks = Me.CleanupWorkerFilesOption.Checked
            Me._settings.CleanupStoredProfiles = False
            Me._settings.CleanupWorkerFiles = Me.CleanupWorkerFilesOption.Checked
            Me._settings.UninstallProduct = True
        Catch ex As Exception
            Pelvera.Office.Application.Logging.ErrorLog.ActiveErrorLogWriter.WriteToLog("CleanupOptionsView", "Save", ex.Message)
        Finally
            ' Runs even if an assignment above throws, after the error has been logged.
            MyBase.Save()
        End Try
    End Sub

    Private Sub LicenseHandler(ByVal sender As Object, ByVal e As System.EventArgs) Handles UninstallOption.CheckedChanged
        ' Only a change to UninstallOption marks the page dirty.
        Me.IsDirty = True
    End Sub


End Class
End Namespace
