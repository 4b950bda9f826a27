' Asks the user whether settings should be copied, moved or left as they are, and reports the
' choice through SettingsCopierConfirmationDialogResult once the form closes. Each button handler
' stores its choice, sets the form's DialogResult and closes the form, so a caller of ShowDialog
' can check either value.
Option Explicit On
Option Strict On

Namespace Dialogs
Public Enum SettingsCopierConfirmationType
    LeaveAsIs
    CopySettings
    MoveSettings
End Enum

Public Class SettingsCopierConfirmationDialog
    ''' <summary>
    ''' Starts as LeaveAsIs, so closing the form without pressing any button still reports
    ''' LeaveAsIs.
    ''' </summary>
    Private m_ConfirmationResult As SettingsCopierConfirmationType = SettingsCopierConfirmationType.LeaveAsIs
    Public ReadOnly Property SettingsCopierConfirmationDialogResult() As SettingsCopierConfirmationType
        Get
            Return m_ConfirmationResult

        End Get
    End Property
    Private Sub CopyButton_Click(ByVal Sender As Object, ByVal e As System.EventArgs) Handles CopyButton.Click
        m_ConfirmationResult = SettingsCopierConfirmationType.CopySettings
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub
    Private Sub MoveButton_Click(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MoveButton.Click
        m_ConfirmationResult = SettingsCopierConfirmationType.MoveSettings
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub CloseButton_Click(ByVal Sender As Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        m_ConfirmationResult = SettingsCopierConfirmationType.LeaveAsIs
        ' Cancel, unlike the OK set by Copy and Move, lets callers treat this choice as a
        ' dismissal.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub
    Sub New()
        ' -- This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Must follow InitializeComponent, which creates the picture box; the system question icon
        ' is drawn at 16 by 16 pixels.
        QueryTypePictureBox.Image = (New System.Drawing.Icon(System.Drawing.SystemIcons.Question, 16, 16)).ToBitmap
        ' -- Add any initialization after the InitializeComponent() call.

    End Sub

End Class
End Namespace
