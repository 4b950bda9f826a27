' Stand-in for the maker's About / licence activation component Pelvera.Office.Application.AR20
' (not served by any registry), written from 002's mGlob.ShowAboutDialog. The dialog itself is
' 008's Activation.LicenseManager.ShowRegistrationDialog (logo, product text, licence state,
' Activate, data folder), reached late bound by name (Stubs cannot reference 008, which references
' Stubs); AR20 gives it the caption, the product text, the data folder and the caller's
' data-folder-changed and licence-activated callbacks. This component grants nothing itself.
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
        ''' Shows the About / activation dialog over owner. loadAtStartup marks the activation as
        ''' required; lockDataFolder keeps the data folder (userDataPath) from being changed.
        ''' </summary>
        Public Sub ShowLicenseActivationDialog(ByVal owner As IWin32Window, ByVal loadAtStartup As Boolean, ByVal productLogo As Image,
                                               ByVal programPath As String, ByVal appDataPath As String, ByVal userDataPath As String,
                                               ByVal productShortName As String, ByVal lockDataFolder As Boolean,
                                               ByVal folderChanged As ConfirmSettingsFolderCopy, ByVal activated As LicenseActivated)
            Dim caption As String = _fullCaptions.Keys.FirstOrDefault()
            Dim title As String = If(caption IsNot Nothing AndAlso _fullCaptions(caption), caption, "About " & CustomerName)
            Dim message As String = CustomerName & " v" & VersionNumber & " (" & productShortName & ")" & vbCrLf & Copyright
            Dim managerType As Type = Type.GetType(LicenseManagerTypeName, False)
            If managerType Is Nothing Then
                MessageBox.Show(owner, message & vbCrLf & vbCrLf & "The licence component (Activation.dll) was not found.", title, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
            Dim manager As Object = Activator.CreateInstance(managerType)
            manager.SetLicenseFolder(appDataPath)
            manager.ShowRegistrationDialog(owner, loadAtStartup, productLogo, title, message, userDataPath, appDataPath, Not lockDataFolder,
                                           Adapt(managerType.GetNestedType("AppDataPathHandler"), folderChanged),
                                           Adapt(managerType.GetNestedType("LicenseTypeHandler"), activated))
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
