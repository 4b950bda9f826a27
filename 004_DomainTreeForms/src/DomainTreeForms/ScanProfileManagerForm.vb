' Shows the saved scan profiles held by a shared ScanProfile object and lets the user create,
' edit, delete, preview or apply one. The caller sets ProfileObject, DialogStyle, Flags and the
' path properties before showing the form. Load picks the button captions, and the first Activated
' event fills the list through LoadProfiles. New, Edit and Preview open child dialogs that get the
' same profile object and paths, and the results are read back from that object once the child
' closes. Apply and Cancel record a DialogResult on the shared object for the caller to read after
' this form closes.
Option Strict Off
Option Explicit On
#Region "Imports"

Imports System
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.Compatibility
Imports NTFSAuditorDomainScanner

#End Region

Namespace DomainTreeForms
Partial Friend Class ScanProfileManagerForm
    Inherits System.Windows.Forms.Form

    Private Const APPLY_CAPTION As String = "&Apply"
    Private Const CANCEL_CAPTION As String = "&Cancel"
    Private Const OK_CAPTION As String = "&OK"
    Private Const CLOSE_CAPTION As String = "&Close"
    Private m_strProfileName As String
    ''' <summary>
    ''' Passed to WriteToLogFile as the module name in every error entry this form writes.
    ''' </summary>
    Private Const MODULE_NAME As String = "frmScanProfileMgr"
    Private Const BANNER_TEXT As String = "You can setup Scan Profiles to scan a subset of computers in the network and save these profiles for repeated use." & vbCrLf & vbCrLf & "This window lists available profiles. Click New to create a new profile. Click Edit to modify selected profile. Click Delete to delete a profile. Click Preview to view the contents of a profile."
    Private Const BANNER_TEXT_APPLY As String = "This window lists available profiles. Select a Scan Profile, and then click Apply button to apply the selected profile. "
    Private Const ABOUT_TEXT As String = "You can setup Scan Profiles to scan a subset of computers in the network and save these profiles for repeated use while generating reports (useful for repeatedly scanning and reporting on different subsets of computers)." & vbCrLf & vbCrLf & "You can create Scan Profiles in one of the following ways:" & vbCrLf & "* Selecting specific computers in the network" & vbCrLf & "* Selecting specific Windows versions" & vbCrLf & "* Importing list of computers from a text file" & vbCrLf & "* Importing list of IP addresses from a text file" & vbCrLf & vbCrLf
    ''' <summary>
    ''' Shared with every child dialog, so changes they make (DialogResult, IsDirty, the saved
    ''' profile name) are visible here after they close.
    ''' </summary>
    Private m_objProfile As ScanProfile
    Private m_strErrorLogFileName As String
    Private m_strAppPath As String
    ''' <summary>
    ''' Makes the first Activated event the only one that loads the list, because Activated fires
    ''' each time the form regains focus.
    ''' </summary>
    Private m_bActivated As Boolean
    Private m_DialogStyle As ScanProfile.ScanProfileDialogStyleEnum
    ''' <summary>
    ''' Only passed on to the New and Edit dialogs; this form never reads it itself.
    ''' </summary>
    Private m_nFlags As Integer
    ''' <summary>
    ''' True while the list holds only the placeholder row, so the next real profile added first
    ''' removes row 0.
    ''' </summary>
    Private m_bNoProfiles As Boolean
    ''' <summary>
    ''' Tells tmrExpand_Tick whether to grow or shrink the form.
    ''' </summary>
    Private m_bExpand As Boolean

    Public Property Flags() As Integer
        Get
            Return m_nFlags
        End Get
        Set(ByVal Value As Integer)
            m_nFlags = Value
        End Set
    End Property

    Public Property DialogStyle() As ScanProfile.ScanProfileDialogStyleEnum
        Get
            Return m_DialogStyle
        End Get
        Set(ByVal Value As ScanProfile.ScanProfileDialogStyleEnum)
            m_DialogStyle = Value
        End Set
    End Property

    Public Property ProfileObject() As ScanProfile
        Get
            Return m_objProfile
        End Get
        Set(ByVal Value As ScanProfile)
            m_objProfile = Value
        End Set
    End Property

    Public Property ProfileName() As String
        Get
            Return m_strProfileName
        End Get
        Set(ByVal Value As String)
            m_strProfileName = Value
        End Set
    End Property

    Public Property AppPath() As String
        Get
            Return m_strAppPath
        End Get
        Set(ByVal Value As String)
            m_strAppPath = Value
        End Set
    End Property

    Public Property ErrorLogFileName() As String
        Get
            Return m_strErrorLogFileName
        End Get
        Set(ByVal Value As String)
            m_strErrorLogFileName = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads the selected profile's type, its dirty flag and, for OS-filter types, its OS version
    ''' mask, and stores them in the shared profile object for the caller. Any item data other than
    ''' -1 counts as dirty. nOsMask stays 0 for every other profile type. If GetProfileType fails,
    ''' the form still closes with DialogResult set to Apply, but no profile info is stored.
    ''' </summary>
    Private Sub cmdApply_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdApply.Click
        Dim nOsMask As Integer
        On Error GoTo L1
        Dim bIsDirty As Boolean
        Dim bClose As Boolean = False
        If Not (lstProfiles.SelectedIndex < 0) Then
            Dim profileType As ScanProfile.ScanProfileTypeEnum
            Dim strProfileName As String = VB6.GetItemString(lstProfiles, lstProfiles.SelectedIndex)
            If Not (VB6.GetItemData(lstProfiles, lstProfiles.SelectedIndex) = -1) Then
                bIsDirty = True
            Else
                bIsDirty = False
            End If
            profileType = ScanProfile.ScanProfileTypeEnum.spTypeUnknown
            If Not DomainScanFunctions.ISEmpty(strProfileName) Then
                m_objProfile.DialogResult = ScanProfile.ScanProfileDialogResultEnum.spDialogResultApply
                If m_objProfile.GetProfileType(strProfileName, profileType) Then
                    If profileType = ScanProfile.ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains Or profileType = ScanProfile.ScanProfileTypeEnum.spTypeGenericOSFilterWithoutDomains Then
                        m_objProfile.ReadProfileOsVersionMask(strProfileName, nOsMask)
                    End If
                    m_objProfile.SetProfileInfo(strProfileName, profileType, bIsDirty, nOsMask)
                End If
                ' Set only after every call above succeeds, so a runtime error jumps to L1 with
                ' bClose still False and the form stays open.
                bClose = True
            End If
        End If
L0:
        If bClose Then
            Me.Close()
        End If
        Exit Sub
L1:
        ' Errors are logged only when a log file name was supplied, and are otherwise ignored.
        If Not DomainScanFunctions.ISEmpty(m_strErrorLogFileName) Then
            DomainScanFunctions.WriteToLogFile(m_strErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "cmdApply_Click", Nothing)
        End If
        Resume L0
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        m_objProfile.DialogResult = ScanProfile.ScanProfileDialogResultEnum.spDialogResultCancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Deletes the selected profile after the user confirms, and then keeps a valid selection.
    ''' Example: with three items and index 2 deleted, nIndex 2 equals the new Count of 2, so the
    ''' selection moves to index 1. If DeleteProfile fails, no row is removed and nIndex stays 0, so
    ''' the first row is selected.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
        Dim nIndex As Short
        On Error GoTo L0
        If lstProfiles.Items.Count > 0 Then
            If Not (lstProfiles.SelectedIndex = -1) Then
                Dim strProfileName As String = VB6.GetItemString(lstProfiles, lstProfiles.SelectedIndex)
                ' DefaultButton2 makes No the default answer, so pressing Enter does not delete.
                If MsgBox("Do you want to delete profile " & DomainScanFunctions.Quotes(strProfileName) & "?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "Scan Profile (Computers)") = MsgBoxResult.Yes Then
                    If m_objProfile.DeleteProfile(strProfileName) Then
                        nIndex = CShort(lstProfiles.SelectedIndex)
                        lstProfiles.Items.RemoveAt(nIndex)
                    End If
                    If lstProfiles.Items.Count = 0 Then
                        EnableButtons(False)
                    Else
                        EnableButtons(True)
                        If nIndex = lstProfiles.Items.Count Then
                            nIndex = nIndex - 1
                        End If
                        lstProfiles.SelectedIndex = nIndex
                    End If
                End If
            End If
        End If
        ' Runs after the delete, and also when nothing was deleted, so an empty list always ends
        ' up showing the placeholder row with m_bNoProfiles set.
        If lstProfiles.Items.Count = 0 Then
            lstProfiles.Items.Add("No Profiles available. Please Click New to create a profile...")
            lstProfiles.SelectedIndex = 0
            m_bNoProfiles = True
        End If
        Exit Sub
L0:
        If Not DomainScanFunctions.ISEmpty(m_strErrorLogFileName) Then
            DomainScanFunctions.WriteToLogFile(m_strErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "cmdDelete_Click", Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Opens ScanProfileForm on the selected profile using late binding (frmProfile is declared as
    ''' Object, which Option Strict Off allows). Afterwards it copies the shared object's IsDirty
    ''' state into the row's item data as 1 or 0, which cmdApply_Click later reads.
    ''' </summary>
    Private Sub cmdEdit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEdit.Click
        On Error GoTo L0
        If lstProfiles.Items.Count > 0 Then
            If Not (lstProfiles.SelectedIndex = -1) Then
                Dim frmProfile As Object
                Dim strProfileName As String = VB6.GetItemString(lstProfiles, lstProfiles.SelectedIndex)
                frmProfile = New ScanProfileForm
                frmProfile.creationDisposition = ScanProfile.ScanProfileCreationDispositionEnum.spDispositionEditExisting
                frmProfile.AppPath = AppPath
                frmProfile.ProfileName = strProfileName
                frmProfile.ErrorLogFileName = ErrorLogFileName
                frmProfile.Flags = Flags
                frmProfile.ProfileObject = ProfileObject
                frmProfile.ShowDialog()
                frmProfile = Nothing
                If m_objProfile.IsDirty Then
                    VB6.SetItemData(lstProfiles, lstProfiles.SelectedIndex, 1)
                Else
                    VB6.SetItemData(lstProfiles, lstProfiles.SelectedIndex, 0)
                End If
            End If
        End If
        Exit Sub
L0:
        If Not DomainScanFunctions.ISEmpty(m_strErrorLogFileName) Then
            DomainScanFunctions.WriteToLogFile(m_strErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "cmdEdit_Click", Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Opens ScanProfileForm to create a profile. The list changes only if that dialog left
    ''' DialogResult set to Apply on the shared object. The new name is read from the shared object,
    ''' replaces the placeholder row if one is showing, and gets item data 1 to mark it as dirty.
    ''' </summary>
    Private Sub cmdNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNew.Click
        Dim nIndex As Integer
        Dim nNewIndex As Integer
        Dim frmProfile As ScanProfileForm
        Dim strProfileName As String = ""
        frmProfile = New ScanProfileForm
        frmProfile.AppPath = AppPath
        frmProfile.creationDisposition = ScanProfile.ScanProfileCreationDispositionEnum.spDispositionCreateNew
        frmProfile.ErrorLogFileName = m_strErrorLogFileName
        frmProfile.ProfileObject = ProfileObject
        frmProfile.Flags = Flags
        frmProfile.ShowDialog()
        frmProfile = Nothing
        ' Repaints this form before the list is updated, because the modal child dialog has just
        ' closed over it.
        Me.Refresh()
        If m_objProfile.DialogResult = ScanProfile.ScanProfileDialogResultEnum.spDialogResultApply Then
            If m_objProfile.GetProfileName(strProfileName) Then
                If m_bNoProfiles Then
                    lstProfiles.Items.RemoveAt(0)
                    m_bNoProfiles = False
                End If
                nIndex = lstProfiles.Items.Add(strProfileName)
                nNewIndex = nIndex
                VB6.SetItemData(lstProfiles, nNewIndex, 1)
            End If
            If lstProfiles.Items.Count > 0 Then
                EnableButtons(True)
                ' If GetProfileName failed, nNewIndex is still 0, so the first row is selected
                ' instead.
                lstProfiles.SelectedIndex = nNewIndex
            Else
                EnableButtons(False)
                lstProfiles.Items.Add("No Profiles available. Please Click New to create a profile...")
                lstProfiles.SelectedIndex = 0
                m_bNoProfiles = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stores the selected name in m_strProfileName, which also changes what the ProfileName
    ''' property returns, and then shows that profile in a modal preview dialog.
    ''' </summary>
    Private Sub cmdPreview_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPreview.Click
        m_strProfileName = VB6.GetItemString(lstProfiles, lstProfiles.SelectedIndex)
        Dim frmPreview As ProfilePreviewDialog = New ProfilePreviewDialog
        frmPreview.ProfileObject = ProfileObject
        frmPreview.ProfileName = m_strProfileName
        frmPreview.AppPath = AppPath
        frmPreview.ErrorLogFileName = ErrorLogFileName
        frmPreview.ShowDialog()
        frmPreview = Nothing
    End Sub

    ''' <summary>
    ''' Fills the list the first time the form is activated. With no saved profiles, the action
    ''' buttons are disabled and the placeholder row is added. The placeholder is selected so the
    ''' list never shows an empty selection.
    ''' </summary>
    Private Sub ScanProfileManagerForm_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        If Not m_bActivated Then
            m_bActivated = True
            LoadProfiles()
            If lstProfiles.Items.Count > 0 Then
                lstProfiles.SelectedIndex = 0
                EnableButtons(True)
            Else
                EnableButtons(False)
                lstProfiles.Items.Add("No Profiles available. Please Click New to create a profile...")
                lstProfiles.SelectedIndex = 0
                m_bNoProfiles = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the captions from DialogStyle before the form is shown. Close style hides Apply and
    ''' relabels Cancel as Close. An unknown style falls back to the Apply/Cancel captions. The
    ''' starting height of 370 is the collapsed size that tmrExpand_Tick grows from.
    ''' </summary>
    Private Sub ScanProfileManagerForm_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Me.Text = "Scan Profiles Manager (Computers)"
        cmdApply.Visible = True
        cmdCancel.Visible = True
        Me.Height = 370
        cmdAbout.Image = pbDown.Image
        Select Case m_DialogStyle
            Case ScanProfile.ScanProfileDialogStyleEnum.spDialogStyleApplyCancel
                cmdApply.Text = APPLY_CAPTION
                cmdCancel.Text = CANCEL_CAPTION
            Case ScanProfile.ScanProfileDialogStyleEnum.spDialogStyleOKCancel
                cmdApply.Text = OK_CAPTION
                cmdCancel.Text = CANCEL_CAPTION
            Case ScanProfile.ScanProfileDialogStyleEnum.spDialogStyleClose
                cmdCancel.Text = CLOSE_CAPTION
                cmdApply.Visible = False
            Case Else
                cmdApply.Text = APPLY_CAPTION
                cmdCancel.Text = CANCEL_CAPTION
        End Select
        ' Resetting the flag here makes the next Activated event run LoadProfiles each time the
        ' form is loaded.
        m_bActivated = False
        lblBanner.Text = BANNER_TEXT
    End Sub

    ''' <summary>
    ''' Clears the list and refills it from the array that GetSavedProfiles returns, adding each
    ''' name with item data 0 (not dirty). It returns True only when a non-Nothing array was listed.
    ''' Any runtime error is logged, and the function returns False with whatever rows were already
    ''' added.
    ''' </summary>
    Private Function LoadProfiles() As Boolean
        On Error GoTo L1
        Dim i As Integer
        Dim vProfiles As Object = Nothing
        LoadProfiles = False
        lstProfiles.Items.Clear()
        If m_objProfile.GetSavedProfiles(vProfiles) Then
            If Not IsNothing(vProfiles) Then
                If m_bNoProfiles Then
                    lstProfiles.Items.RemoveAt(0)
                    m_bNoProfiles = False
                End If
                ' vProfiles is late-bound, so UBound and the indexing rely on GetSavedProfiles
                ' returning a zero-based one-dimensional array.
                For i = 0 To UBound(vProfiles, 1)
                    lstProfiles.Items.Add(New VB6.ListBoxItem(CStr(vProfiles(i)), 0))
                Next i
                LoadProfiles = True
            End If
        End If
L0:
        If Not IsNothing(vProfiles) Then
            vProfiles = Nothing
        End If
        Exit Function
L1:
        If Not DomainScanFunctions.ISEmpty(m_strErrorLogFileName) Then
            DomainScanFunctions.WriteToLogFile(m_strErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "LoadProfiles", Nothing)
        End If
        LoadProfiles = False
        Resume L0
    End Function

    ''' <summary>
    ''' Switches Edit, Delete, Preview and Apply together, because they all need a selected real
    ''' profile. New and Cancel stay enabled so a profile can still be created or the dialog closed.
    ''' The return value is always Nothing.
    ''' </summary>
    Private Function EnableButtons(ByVal bEnable As Boolean) As Object
        cmdEdit.Enabled = bEnable
        cmdDelete.Enabled = bEnable
        cmdPreview.Enabled = bEnable
        cmdApply.Enabled = bEnable
        Return Nothing
    End Function

    Private Sub lblOPenHelpFile_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblOPenHelpFile.LinkClicked
        ' Opens the compiled HTML help file from the application's startup folder with the Windows
        ' help viewer, using the ::/ path form to go straight to the scan profile topic.
        Process.Start("hh.exe", Application.StartupPath & "\NTFS Security Auditor.chm::/HowdoI/ScanProfiles/About_Scan_Profiles.htm")
    End Sub

    ''' <summary>
    ''' The current arrow image decides the direction: the down image means expand, the up image
    ''' means collapse. The image is swapped right away while the timer animates the height.
    ''' </summary>
    Private Sub cmdAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAbout.Click
        ' Is compares object references, so this works only while cmdAbout.Image holds the same
        ' Image instance as pbDown or pbUP.
        If cmdAbout.Image Is pbDown.Image Then
            m_bExpand = True
            tmrExpand.Start()
            cmdAbout.Image = pbUP.Image
        Else
            m_bExpand = False
            tmrExpand.Start()
            cmdAbout.Image = pbDown.Image
        End If
    End Sub

    ''' <summary>
    ''' Changes the height by 10 pixels on each tick until it reaches a limit, then stops the timer.
    ''' Expanding clamps at 530. Collapsing stops once the height is 375 or less and sets it to 372.
    ''' Example: collapsing from 530 goes through 520 and so on down to 380, then to 370, and the
    ''' next tick sets 372.
    ''' </summary>
    Private Sub tmrExpand_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrExpand.Tick
        If m_bExpand Then
            If Me.Height < 530 Then
                Me.Height = Me.Height + 10
            Else
                tmrExpand.Stop()
                Me.Height = 530
            End If
        Else
            If Me.Height > 375 Then
                Me.Height = Me.Height - 10
            Else
                tmrExpand.Stop()
                Me.Height = 372
            End If
        End If
    End Sub
End Class
End Namespace
