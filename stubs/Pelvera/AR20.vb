' Stand-in for the maker's About / licence activation component Pelvera.Office.Application.AR20
' (not served by any registry), written from 002's mGlob.ShowAboutDialog. It shows an About dialog
' (logo, product, version, copyright, licence state, data folder) whose data-folder change is
' handed to the caller's ConfirmSettingsFolderCopy callback. The licence part is 008's
' Activation.LicenseManager, found by name at run time (Stubs cannot reference 008, which
' references Stubs): its IsLicensed answers the licence state and its ShowRegistrationDialog is
' the activation dialog. This component grants nothing itself.
Imports System.Drawing
Imports System.Linq.Expressions
Imports System.Windows.Forms

Namespace Pelvera.Office.Application

    Public Class AR20

        Private Const LicenseManagerTypeName As String = "Activation.LicenseManager, Activation"

        ''' <summary>Called with the current data folder and the folder the user picked.</summary>
        Public Delegate Sub ConfirmSettingsFolderCopy(ByVal existingPath As String, ByVal newPath As String)
        ''' <summary>Called by the activation dialog with the licence type it activated.</summary>
        Public Delegate Sub LicenseActivated(ByVal licenseType As Integer)

        Private ReadOnly _fullCaptions As New Dictionary(Of String, Boolean)

        Public Property CommonAppDataPath As String = String.Empty
        Public Property CustomerName As String = String.Empty
        Public Property ProductKey As String = String.Empty
        Public Property VersionNumber As String = String.Empty
        Public Property Copyright As String = String.Empty

        ''' <summary>True shows the caption itself as the dialog title, False "About" and the product name.</summary>
        Public Property DisplayFullCaption(ByVal caption As String) As Boolean
            Get
                Dim value As Boolean = False
                _fullCaptions.TryGetValue(caption, value)
                Return value
            End Get
            Set(ByVal value As Boolean)
                _fullCaptions(caption) = value
            End Set
        End Property

        ''' <summary>
        ''' Shows the About dialog. With loadAtStartup the activation dialog opens at once; with
        ''' lockDataFolder the data folder cannot be changed.
        ''' </summary>
        Public Sub ShowLicenseActivationDialog(ByVal owner As IWin32Window, ByVal loadAtStartup As Boolean, ByVal productLogo As Image,
                                               ByVal programPath As String, ByVal appDataPath As String, ByVal userDataPath As String,
                                               ByVal productShortName As String, ByVal lockDataFolder As Boolean,
                                               ByVal folderChanged As ConfirmSettingsFolderCopy, ByVal activated As LicenseActivated)
            Dim caption As String = _fullCaptions.Keys.FirstOrDefault()
            Dim title As String = If(caption IsNot Nothing AndAlso _fullCaptions(caption), caption, "About " & CustomerName)
            Dim dataFolder As String = userDataPath

            Using dialog As New Form(), logo As New PictureBox(), product As New Label(), copy As New Label(), licence As New Label(),
                  folderLabel As New Label(), folderBox As New TextBox(), changeButton As New Button(), activateButton As New Button(), okButton As New Button()
                dialog.Text = title
                dialog.FormBorderStyle = FormBorderStyle.FixedDialog
                dialog.MaximizeBox = False
                dialog.MinimizeBox = False
                dialog.ShowInTaskbar = False
                dialog.StartPosition = FormStartPosition.CenterParent
                dialog.ClientSize = New Size(460, 250)
                logo.SetBounds(12, 12, 96, 96)
                logo.SizeMode = PictureBoxSizeMode.Zoom
                logo.Image = productLogo
                product.SetBounds(120, 12, 328, 40)
                product.Font = New Font(dialog.Font, FontStyle.Bold)
                product.Text = CustomerName & " v" & VersionNumber & " (" & productShortName & ")"
                copy.SetBounds(120, 56, 328, 36)
                copy.Text = Copyright
                licence.SetBounds(120, 96, 328, 20)
                licence.Text = "Licence: " & LicenseState()
                folderLabel.SetBounds(12, 124, 436, 18)
                folderLabel.Text = "Application data folder:"
                folderBox.SetBounds(12, 144, 356, 22)
                folderBox.ReadOnly = True
                folderBox.Text = dataFolder
                changeButton.SetBounds(374, 143, 74, 24)
                changeButton.Text = "Change..."
                changeButton.Enabled = Not lockDataFolder AndAlso folderChanged IsNot Nothing
                activateButton.SetBounds(12, 212, 110, 26)
                activateButton.Text = "Activate..."
                okButton.SetBounds(374, 212, 74, 26)
                okButton.Text = "OK"
                okButton.DialogResult = DialogResult.OK
                dialog.AcceptButton = okButton
                dialog.Controls.AddRange(New Control() {logo, product, copy, licence, folderLabel, folderBox, changeButton, activateButton, okButton})

                AddHandler changeButton.Click,
                    Sub()
                        Using browser As New FolderBrowserDialog()
                            browser.Description = "Select the folder for the application data"
                            browser.SelectedPath = CommonAppDataPath
                            If browser.ShowDialog(dialog) = DialogResult.OK Then
                                folderChanged(dataFolder, browser.SelectedPath)
                                folderBox.Text = browser.SelectedPath
                            End If
                        End Using
                    End Sub
                Dim showActivation As Action =
                    Sub()
                        ShowActivationDialog(dialog, loadAtStartup, productLogo, title, appDataPath, userDataPath, Not lockDataFolder, folderChanged, activated)
                        licence.Text = "Licence: " & LicenseState()
                    End Sub
                AddHandler activateButton.Click, Sub() showActivation()
                If loadAtStartup Then AddHandler dialog.Shown, Sub() showActivation()
                dialog.ShowDialog(owner)
            End Using
        End Sub

        Private Shared Function CreateLicenseManager() As Object
            Dim managerType As Type = Type.GetType(LicenseManagerTypeName, False)
            If managerType Is Nothing Then Return Nothing
            Return Activator.CreateInstance(managerType)
        End Function

        Private Shared Function LicenseState() As String
            Try
                Dim manager As Object = CreateLicenseManager()
                If manager Is Nothing Then Return "licence component not found"
                Return If(CBool(manager.IsLicensed), "licensed", "not licensed")
            Catch ex As Exception
                Return "not licensed (" & ex.Message & ")"
            End Try
        End Function

        Private Shared Sub ShowActivationDialog(ByVal owner As IWin32Window, ByVal isRequired As Boolean, ByVal productLogo As Image, ByVal caption As String,
                                                ByVal appDataPath As String, ByVal userDataPath As String, ByVal allowPathChange As Boolean,
                                                ByVal folderChanged As ConfirmSettingsFolderCopy, ByVal activated As LicenseActivated)
            Try
                Dim manager As Object = CreateLicenseManager()
                If manager Is Nothing Then
                    MessageBox.Show(owner, "The licence component (Activation.dll) was not found.", caption, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return
                End If
                Dim managerType As Type = manager.GetType()
                manager.ShowRegistrationDialog(owner, isRequired, productLogo, caption, String.Empty, appDataPath, userDataPath, allowPathChange,
                                               Adapt(managerType.GetNestedType("AppDataPathHandler"), folderChanged),
                                               Adapt(managerType.GetNestedType("LicenseTypeHandler"), activated))
            Catch ex As Exception
                MessageBox.Show(owner, ex.Message, caption, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub

        ''' <summary>Wraps a callback in the delegate type the licence component declares (enums pass as numbers).</summary>
        Private Shared Function Adapt(ByVal targetType As Type, ByVal callback As [Delegate]) As [Delegate]
            If callback Is Nothing OrElse targetType Is Nothing Then Return Nothing
            Dim sourceParameters = callback.GetType().GetMethod("Invoke").GetParameters()
            Dim parameters = targetType.GetMethod("Invoke").GetParameters().Select(Function(p) Expression.Parameter(p.ParameterType, p.Name)).ToArray()
            Dim arguments = parameters.Select(Function(p, i) CType(Expression.Convert(p, sourceParameters(i).ParameterType), Expression))
            Return Expression.Lambda(targetType, Expression.Invoke(Expression.Constant(callback), arguments), parameters).Compile()
        End Function
    End Class

End Namespace
