' Lets a user create a new scan profile or edit an existing one. A profile targets one of three
' things: a hand-built list of Domain\Computer names, a Windows-version filter that may be limited
' to chosen domains, or a computer-name or IP-address list imported from a text file. The caller
' sets the disposition, profile object, name, paths and flags before showing the form. Form_Load
' resets the controls and the cached domain and server tables, and the first Activated event fills
' the controls from the stored profile when editing. Choosing a profile type shows the matching
' criteria frame and discards imported entries, and the import, verify, browse, add and remove
' handlers then edit the list boxes and m_ImportedEntries. OK validates and packs the controls,
' saves through the shared profile object and reports back through its DialogResult and
' SetProfileInfo, while Cancel only sets the cancel result.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports NTFSAuditorCommon

Namespace DomainTreeForms
''' <summary>
''' Late binding through Object variables (m_ImportedEntries, recordsets, WMI results, criteria
''' arrays) depends on Option Strict Off, so a member such as TotalItemsCount or EOF is resolved
''' only when its line runs, and a misspelt member fails at run time rather than at compile time.
''' </summary>
Friend Class ScanProfileForm
	Inherits System.Windows.Forms.Form
    '=========================================================================
    'DESCRIPTION: Create or modify user-defined Scan Profile
    '=========================================================================
    Private Const BANNER_TEXT As String = "You can specify a computer list by using either the Import option or by selecting computers from the network. Or you may select specific versions of Windows."
    ''' <summary>
    ''' This note, the next one and the banner above are copied into their labels by Form_Load each
    ''' time the form loads.
    ''' </summary>
    Private Const COMPUTER_NOTE_TEXT As String = "Note: The file should contain computer names in the format 'Domain\Computer' with each entry in a separate line."
    Private Const IP_ADDRESS_NOTE_TEXT As String = "Note: The file should contain valid IP addresses with each entry in a separate line."

    ''' <summary>
    ''' These are indexes into the optProfileType option array and the fraProfileCriteria frame
    ''' array, which share numbering: option n shows frame n. They are not ScanProfileTypeEnum
    ''' values. cmdOk_Click maps them to the enum, and option 1 becomes either OS-filter enum
    ''' depending on chkSelectDomains.
    ''' </summary>
    Private Const PROFILE_TYPE_SELECTED_COMPUTERS As Short = 0
    Private Const PROFILE_TYPE_OS_FILTER As Short = 1
    Private Const PROFILE_TYPE_IMPORTED_COMPUTERS As Short = 2
    Private Const PROFILE_TYPE_IMPORTED_IP_ADDRESSES As Short = 3

    ''' <summary>
    ''' These are indexes into the cmdBrowseFile, cmdImportEntries and cmdVerifyImportedList control
    ''' arrays: 0 is the computer-list file controls and 1 the IP-address file controls.
    ''' </summary>
    Private Const IMPORT_COMPUTER_LIST As Short = 0
    Private Const IMPORT_IP_ADDRESS_LIST As Short = 1

    ''' <summary>
    ''' Passed to WriteToLogFile as the module name in each log entry written here.
    ''' </summary>
    Private Const MODULE_NAME As String = "frmScanProfile"

    'ASCII CODES ALLOWED IN PROFILE NAMES
    Private Const ASCII_BACKSPACE As Short = 8     'Backspace
    ''' <summary>
    ''' These codes are the only characters outside letters and digits that txtProfileName_KeyPress
    ''' lets through.
    ''' </summary>
    Private Const ASCII_SPACE As Short = 32        'Space
    Private Const ASCII_OPEN_PAREN As Short = 40   '(
    Private Const ASCII_CLOSE_PAREN As Short = 41  ')
    Private Const ASCII_OPEN_BRACKET As Short = 91 '[
    Private Const ASCII_CLOSE_BRACKET As Short = 93 ']
    Private Const ASCII_HYPHEN As Short = 45       '-
    Private Const ASCII_UNDERSCORE As Short = 95   '_

    ''' <summary>
    ''' Selects create-new or edit behaviour in Form_Load, in the first Activated event and in
    ''' cmdOk_Click. It is set through creationDisposition before the form loads.
    ''' </summary>
    Private m_CreationDisposition As NTFSAuditorDomainScanner.ScanProfile.ScanProfileCreationDispositionEnum
    ''' <summary>
    ''' The profile object shared with the child dialogs opened here. It performs import, lookup and
    ''' save, and receives the dialog result. It must be set through ProfileObject before loading,
    ''' because Form_Load hands it to m_DataUtility.
    ''' </summary>
    Private m_ScanProfile As NTFSAuditorDomainScanner.ScanProfile
    ''' <summary>
    ''' The error paths write to the log only when ISEmpty does not report this name as empty.
    ''' </summary>
    Private m_ErrorLogFileName As String
    Private m_AppPath As String
    ''' <summary>
    ''' Set on the first Activated event so that profile loading runs once. Activated fires again
    ''' whenever the form regains focus, for example after a child dialog closes.
    ''' </summary>
    Private m_Activated As Boolean
    ''' <summary>
    ''' The name of the profile being edited. It supplies the window title and the settings loaded
    ''' on first activation, and it is also handed to BrowseComputersForm.
    ''' </summary>
    Private m_ProfileName As String
    ''' <summary>
    ''' Bit &amp;H1 decides whether cmdAdd_Click pings the host and checks its domain membership.
    ''' With Flags = 3, 3 And 1 = 1, so the checks run. With Flags = 2, 2 And 1 = 0, so the name is
    ''' accepted as typed.
    ''' </summary>
    Private m_Flags As Integer
    ''' <summary>
    ''' Created in Form_Load and released on FormClosed. Its data calls read and refill the cached
    ''' domain and server tables used by LoadAllDomains and cmdAdd_Click.
    ''' </summary>
    Private m_DataUtility As AuditDataUtility
    ''' <summary>
    ''' A HostRegistry holding the entries read from a file or from the saved profile, held as
    ''' Object and used late bound (TotalItemsCount, ErrorItemsCount, RemoveAll). It is created
    ''' lazily by the import methods and set to Nothing on each profile-type change, after a
    ''' successful save and on close. Nothing means no import exists for the current type.
    ''' </summary>
    Private m_ImportedEntries As Object

    ''' <summary>
    ''' Called after changes to the selected type, the file names or m_ImportedEntries, so the two
    ''' buttons follow the current state.
    ''' </summary>
    Private Sub UpdateImportButtons()
        '===============================================================
        'PURPOSE: To enable/disable 'Import' and 'Verify Imported' buttons
        'based on profile type.
        '===============================================================
        Dim importIndex As Short
        ' Import is enabled only when the file text box for the checked import type is not
        ' reported empty by ISEmpty. The Verify button at the same index depends on whether
        ' entries exist.
        If optProfileType(PROFILE_TYPE_IMPORTED_COMPUTERS).Checked = True Then
            importIndex = IMPORT_COMPUTER_LIST
            If Not ISEmpty(Trim(txtComputerListFileName.Text)) Then
                cmdImportEntries(importIndex).Enabled = True
            Else
                cmdImportEntries(importIndex).Enabled = False
            End If
        ElseIf optProfileType(PROFILE_TYPE_IMPORTED_IP_ADDRESSES).Checked = True Then
            importIndex = IMPORT_IP_ADDRESS_LIST
            If Not ISEmpty(Trim(txtIPAddressListFileName.Text)) Then
                cmdImportEntries(importIndex).Enabled = True
            Else
                cmdImportEntries(importIndex).Enabled = False
            End If
        End If

        ' When neither import option is checked, importIndex keeps its default of 0, so this block
        ' updates the computer-list Verify button. Because optProfileType_CheckedChanged has just
        ' cleared m_ImportedEntries, that button ends up disabled.
        If m_ImportedEntries Is Nothing = False Then
            ' Verify is enabled on TotalItemsCount alone. Whether enough entries are valid to save
            ' is judged later, by ValidateProfileInput.
            If m_ImportedEntries.TotalItemsCount > 0 Then
                cmdVerifyImportedList(importIndex).Enabled = True
            Else
                cmdVerifyImportedList(importIndex).Enabled = False
            End If
        Else
            cmdVerifyImportedList(importIndex).Enabled = False
        End If
    End Sub

    Private Sub cmdImportEntries_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdImportEntries.Click
        '==================================================================
        'DESCRIPTION: Import computer list or IP addresses from the specified
        'text File
        'PARAMETERS: None
        'NOTES: None
        '========================================================================
        Dim profileType As NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum
        Dim index As Short
        ' The control-array index says which Import button was pressed, but the profile type and
        ' file name come from whichever option is checked.
        index = cmdImportEntries.GetIndex(eventSender)
        On Error GoTo errhandler

        Dim messageText As String
        Dim fileName As String = ""
        messageText = ""

        Dim profileName As String
        profileName = Trim(txtProfileName.Text)

        If optProfileType(PROFILE_TYPE_IMPORTED_COMPUTERS).Checked = True Then
            profileType = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeImportedComputerList
            fileName = Trim(txtComputerListFileName.Text)
        ElseIf optProfileType(PROFILE_TYPE_IMPORTED_IP_ADDRESSES).Checked = True Then
            profileType = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeImportedIPAddressList
            fileName = Trim(txtIPAddressListFileName.Text)
        End If

        ' A new HostRegistry is created only when none exists. Otherwise the existing object is
        ' passed to ImportData again.
        If m_ImportedEntries Is Nothing Then
            m_ImportedEntries = New HostRegistry
        End If

        ' The Boolean result of ImportData picks between the success messages and the failure
        ' message that names the file as invalid.
        If m_ScanProfile.ImportData(profileName, profileType, m_ImportedEntries, ScanConstants.ImportDataSourceEnum.ImportDataFromTextFile, fileName) Then
            'Successfully imported. Now enable 'Verify Imported List' button
            UpdateImportButtons()

            ' An import with a nonzero ErrorItemsCount still counts as successful. The rejected
            ' lines are then shown by opening the verify dialog directly.
            If m_ImportedEntries.ErrorItemsCount = 0 Then
                'There are no invalid entries
                MsgBox("Imported successfully.", vbInformation, "Scan Profile (Computers)")
            Else
                MsgBox("Few errrors were encountered during the import process.", vbInformation, "Scan Profile (Computers)")
                ' Passing the Verify button at the same index as the sender lets GetIndex inside
                ' cmdVerifyImportedList_Click resolve to this import's index.
                Call cmdVerifyImportedList_Click(cmdVerifyImportedList(index), New System.EventArgs())
            End If
        Else
            ' The prefix names which kind of list failed. The second sentence is common to both
            ' types.
            If profileType = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeImportedIPAddressList Then
                messageText = "Unable to import IP addresses. "
            ElseIf profileType = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeImportedComputerList Then
                messageText = "Unable to import computer list. "
            End If
            messageText = messageText & "The file is either invalid or does not contain valid entries."
            MsgBox(messageText, vbExclamation, "Scan Profile (Computers)")
        End If

' Reached from the normal path by fall-through and from errhandler through Resume, so the buttons
' and the cursor are reset either way.
ExitHandler:
        UpdateImportButtons()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Sub

errhandler:
        ' The description is captured before the logging call, so the message box shows the
        ' original text even if that call changes Err.
        Dim errDescription As String = Err.Description
        If Not ISEmpty(m_ErrorLogFileName) Then
            WriteToLogFile(m_ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "cmdImportEntries_Click", Nothing)
        End If
        MsgBox("The following error occurred during the import:" & vbNewLine & errDescription, vbExclamation, "Scan Profile (Computers)")
        Resume ExitHandler
    End Sub

    Private Function LoadImportedList() As Boolean
        '==================================================================================
        'DESCRIPTION: Load the imported list/addresses of the respective 'Scan Profile'
        '==================================================================================
        Dim profileType As NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum
        Dim fileName As String

        Dim profileName As String = Trim(txtProfileName.Text)
        If optProfileType(PROFILE_TYPE_IMPORTED_COMPUTERS).Checked = True Then
            profileType = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeImportedComputerList
            fileName = Trim(txtComputerListFileName.Text)
        ElseIf optProfileType(PROFILE_TYPE_IMPORTED_IP_ADDRESSES).Checked = True Then
            profileType = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeImportedIPAddressList
            fileName = Trim(txtIPAddressListFileName.Text)
        End If

        If m_ImportedEntries Is Nothing Then
            m_ImportedEntries = New HostRegistry
        End If

        ' Reloads the entries saved with an existing profile instead of rereading the text file.
        ' It passes source value 0 of ImportDataSourceEnum rather than ImportDataFromTextFile. The
        ' location is the CurrentPath result for SavedProfiles.dat on the MDB back end, otherwise
        ' the data source name built from the machine name. IIf evaluates both arguments, so
        ' CurrentPath runs in either mode.
        Return m_ScanProfile.ImportData(profileName, profileType, m_ImportedEntries, CType(0, ScanConstants.ImportDataSourceEnum), IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, mGlob.CurrentPath("SavedProfiles.dat", True), "NTFSSecurityAuditor-" & My.Computer.Name))
    End Function

    ''' <summary>
    ''' Read only by cmdAdd_Click, and only for bit &amp;H1.
    ''' </summary>
    Public Property Flags() As Integer
        Get
            Flags = m_Flags
        End Get

        Set(ByVal eventValue As Integer)
            m_Flags = eventValue
        End Set
    End Property

    ''' <summary>
    ''' Used by the form's own logging and copied into m_DataUtility in Form_Load, so it must be set
    ''' before the form loads. Later assignments here do not reassign m_DataUtility's value.
    ''' </summary>
    Public Property ErrorLogFileName() As String
        Get
            ErrorLogFileName = m_ErrorLogFileName
        End Get

        Set(ByVal eventValue As String)
            m_ErrorLogFileName = eventValue
        End Set
    End Property

    ''' <summary>
    ''' Write-only. The form keeps this object, passes it to AuditDataUtility, EntryImportForm and
    ''' BrowseComputersForm, and reports results through its IsDirty, DialogResult and
    ''' SetProfileInfo members.
    ''' </summary>
    Public WriteOnly Property ProfileObject() As NTFSAuditorDomainScanner.ScanProfile
        Set(ByVal eventValue As NTFSAuditorDomainScanner.ScanProfile)
            m_ScanProfile = eventValue
        End Set
    End Property

    ''' <summary>
    ''' Must be set before Load. Form_Load uses it to lock the name box for edits, and cmdOk_Click
    ''' uses it to check for a duplicate name only when creating.
    ''' </summary>
    Public Property creationDisposition() As NTFSAuditorDomainScanner.ScanProfile.ScanProfileCreationDispositionEnum
        Get
            creationDisposition = m_CreationDisposition
        End Get

        Set(ByVal eventValue As NTFSAuditorDomainScanner.ScanProfile.ScanProfileCreationDispositionEnum)
            m_CreationDisposition = eventValue
        End Set
    End Property

    ''' <summary>
    ''' Copied to AuditDataUtility in Form_Load and passed on to EntryImportForm and
    ''' BrowseComputersForm.
    ''' </summary>
    Public Property AppPath() As String
        Get
            AppPath = m_AppPath
        End Get

        Set(ByVal eventValue As String)
            m_AppPath = eventValue
        End Set
    End Property

    ''' <summary>
    ''' In edit mode this supplies the title and the profile whose settings are loaded. In either
    ''' mode it is passed to BrowseComputersForm.
    ''' </summary>
    Public Property ProfileName() As String
        Get
            ProfileName = m_ProfileName
        End Get

        Set(ByVal eventValue As String)
            m_ProfileName = eventValue
        End Set
    End Property

    Private Sub chkSelectDomains_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkSelectDomains.CheckStateChanged
        '===================================================================
        'PURPOSE: To enable/disable domain list based on checkbox selection.
        '===================================================================
        If chkSelectDomains.CheckState = System.Windows.Forms.CheckState.Checked Then
            lstDomainList.Enabled = True
        Else
            lstDomainList.Enabled = False
        End If
    End Sub

    Private Sub cmdBrowseFile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdBrowseFile.Click
        '========================================================================================
        'DESCRIPTION: To choose file to import.
        '========================================================================================
        Dim index As Short
        ' Index 0 fills the computer-list file box and index 1 the IP-address file box.
        index = cmdBrowseFile.GetIndex(eventSender)

        dlgOpenOpen.Title = "Select File"
        dlgOpenOpen.Filter = "Text Documents (*.txt)| *.txt"
        ' With both checks set, the dialog refuses a missing file or folder before returning, so a
        ' returned name points at a file that existed when it was picked.
        dlgOpenOpen.CheckFileExists = True
        dlgOpenOpen.CheckPathExists = True
        ' Clearing the name first means a cancelled dialog leaves FileName empty, so neither text
        ' box is changed.
        dlgOpenOpen.FileName = vbNullString
        ' The dialog result itself is not inspected. Whether FileName is empty below decides
        ' whether anything was picked.
        dlgOpenOpen.ShowDialog()

        Dim selectedFileName As String
        selectedFileName = Trim(dlgOpenOpen.FileName)
        If Not ISEmpty(selectedFileName) Then
            'Successfully selected 
            If index = IMPORT_COMPUTER_LIST Then
                txtComputerListFileName.Text = selectedFileName
            ElseIf index = IMPORT_IP_ADDRESS_LIST Then
                txtIPAddressListFileName.Text = selectedFileName
            End If
            'Enable 'Import' button
            UpdateImportButtons()
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        '========================================================================================
        'DESCRIPTION: Close this form.
        '========================================================================================

        m_ScanProfile.IsDirty = False
        ' The caller reads DialogResult from the shared profile object, not from this form, to
        ' learn that the dialog was cancelled.
        m_ScanProfile.DialogResult = NTFSAuditorDomainScanner.ScanProfile.ScanProfileDialogResultEnum.spDialogResultCancel
        Me.Close()
    End Sub

    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        '========================================================================================
        'DESCRIPTION: Save the current dialog settings as a user-defined Scan Profile
        '========================================================================================
        Dim profileSaved As Boolean
        Dim osFlags As Integer
        On Error GoTo errhandler

        Dim criteria As Object = Nothing
        Dim domains As Object = Nothing

        Dim messageText As String = ""
        Dim continueSave As Boolean = True

        ' Pressing OK while txtComputer holds text is treated as Add. The name is added and the
        ' save is abandoned, so the user must press OK again to save.
        If Not Me.ActiveControl Is Nothing Then
            If LCase(Me.ActiveControl.Name) = "txtcomputer" Then
                ' Len returns an Integer that is used here as a Boolean, so any nonzero length
                ' counts as true.
                If Len(Trim(txtComputer.Text)) Then
                    Call cmdAdd_Click(cmdAdd, New System.EventArgs())
                    continueSave = False
                End If
            End If
        End If

        If continueSave = False Then
            Exit Sub
        End If

        ' The dirty flag is cleared before validation, so it is already False even when the save
        ' is refused below.
        m_ScanProfile.IsDirty = False

        Dim profileName As String
        profileName = Trim(txtProfileName.Text)

        ' The checked option decides the profile type. The OS-filter option splits on
        ' chkSelectDomains into with or without domains, and no checked option gives
        ' spTypeUnknown, which ValidateProfileInput rejects.
        Dim profileType As NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum
        'Determine the type of the 'Scan Profile'
        If optProfileType(PROFILE_TYPE_IMPORTED_COMPUTERS).Checked = True Then
            profileType = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeImportedComputerList
        ElseIf optProfileType(PROFILE_TYPE_SELECTED_COMPUTERS).Checked = True Then
            profileType = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeSelectedComputerList
        ElseIf optProfileType(PROFILE_TYPE_OS_FILTER).Checked = True Then

            If chkSelectDomains.CheckState = System.Windows.Forms.CheckState.Checked Then
                profileType = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains
            Else
                profileType = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeGenericOSFilterWithoutDomains
            End If
        ElseIf optProfileType(PROFILE_TYPE_IMPORTED_IP_ADDRESSES).Checked = True Then
            profileType = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeImportedIPAddressList
        Else
            profileType = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeUnknown
        End If

        ' Checked before the type-specific validation, so an empty name is the first thing
        ' reported.
        If ISEmpty(profileName) Then
            MsgBox("Profile name cannot be empty.", vbExclamation, "Scan Profile (Computers)")
            txtProfileName.Focus()
            Exit Sub
        End If

        ' The duplicate-name check runs only when creating. In edit mode the name box is read-only
        ' and the same name is saved again with the edit disposition.
        If Me.m_CreationDisposition = NTFSAuditorDomainScanner.ScanProfile.ScanProfileCreationDispositionEnum.spDispositionCreateNew Then
            If m_ScanProfile.ScanProfileExists(profileName) Then
                MsgBox("A Profile called " & Quotes(profileName) & " already exists.", vbExclamation, "Scan Profile (Computers)")
                Exit Sub
            End If
        End If


        ' Suspends drawing of the form until the LockWindowUpdate(0) in ExitHandler, which both
        ' the normal path and the error path reach.
        Call LockWindowUpdate(Me.Handle.ToInt32)

        Dim closeForm As Boolean = False
        ' The order matters. ValidateProfileInput ensures the selections that PrepareProfileData
        ' reads, such as at least one checked domain before it sizes the domains array.
        If ValidateProfileInput(profileName, profileType) Then
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            ' PrepareProfileData turns the controls into the criteria and domains values handed to
            ' CreateProfileByType. A False result skips the save without a message.
            If PrepareProfileData(profileType, criteria, domains) = True Then
                'Save the profile details
                profileSaved = m_ScanProfile.CreateProfileByType(profileName, profileType, m_CreationDisposition, criteria, domains, m_ImportedEntries)

                ' When CreateProfileByType returns False nothing more happens here: no message is
                ' shown, closeForm stays False and the dialog stays open.
                If profileSaved Then
                    If Me.m_CreationDisposition = NTFSAuditorDomainScanner.ScanProfile.ScanProfileCreationDispositionEnum.spDispositionCreateNew Then
                        messageText = "Profile created successfully."
                    ElseIf Me.m_CreationDisposition = NTFSAuditorDomainScanner.ScanProfile.ScanProfileCreationDispositionEnum.spDispositionEditExisting Then
                        messageText = Quotes(profileName) & " has been updated."
                    End If

                    ' Only the OS-filter types put a number in criteria. For the other types
                    ' osFlags stays 0 when passed to SetProfileInfo.
                    If profileType = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains Or profileType = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeGenericOSFilterWithoutDomains Then
                        osFlags = CInt(criteria)
                    End If

                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                    MsgBox(messageText, vbOKOnly + vbInformation, "Scan Profile (Computers)")
                    ' The apply result and SetProfileInfo on the shared profile object are how the
                    ' caller learns what was saved.
                    m_ScanProfile.DialogResult = NTFSAuditorDomainScanner.ScanProfile.ScanProfileDialogResultEnum.spDialogResultApply
                    m_ScanProfile.SetProfileInfo(profileName, profileType, True, osFlags)
                    closeForm = True
                End If
            End If
        End If

ExitHandler:
        ' ExitHandler runs after success, after a validation failure and after errors. It only
        ' drops this method's references to the criteria and domain values.
        If profileType = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeSelectedComputerList Then
            If Not IsNothing(criteria) Then
                criteria = Nothing
            End If
        End If

        If profileType = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains Then
            If Not IsNothing(domains) Then
                domains = Nothing
            End If
        End If

        ' Imported entries are emptied and released only after a successful save, so a failed
        ' attempt can be retried without importing again.
        If profileSaved Then
            If Not (m_ImportedEntries Is Nothing) Then
                m_ImportedEntries.RemoveAll()
                m_ImportedEntries = Nothing
            End If
        End If

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Call LockWindowUpdate(0)


        ' Closing waits until the window is unlocked and the cursor is reset.
        If closeForm Then
            Me.Close()
        End If

        Exit Sub
' The error number and text are copied before logging. Resume ExitHandler then unlocks the window
' with closeForm still False, so the form stays open.
errhandler:
        Dim errNumber As Integer
        Dim errDescription As String

        errNumber = Err.Number
        errDescription = Err.Description
        If Not ISEmpty(m_ErrorLogFileName) Then
            WriteToLogFile(m_ErrorLogFileName, errNumber, errDescription, MODULE_NAME, "cmdOK_Click", Nothing)
        End If

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        MsgBox("The following error occurred saving the profile:" & vbNewLine & errDescription, vbExclamation, "Scan Profile (Computers)")
        Resume ExitHandler
    End Sub

    Private Function LoadAllDomains() As Boolean
        '===========================================================================
        'PURPOSE: Load domains information into the dropdown list.
        'PARAMETERS: None.
        'NOTES: None
        '===========================================================================

        On Error GoTo errhandler
        Dim blnResult As Boolean
        Dim dbConn As Object = Nothing
        Dim rsDomains As Object = Nothing
        Dim blnSucceeded As Boolean = False
        Dim blnRecordsetOpened As Boolean = False
        blnResult = False

        ' Cleared first so the list holds only what this load reads, with no entries left from an
        ' earlier load.
        lstDomainList.Items.Clear()

        ' GetDomainList runs before the table is read. If it returns False, the list stays empty
        ' and the no-domains message appears. The IIf picks the Hosts.lst path for the MDB back
        ' end, or otherwise the data source named after the machine.
        If Me.m_DataUtility.GetDomainList(IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, mGlob.CurrentPath("Hosts.lst", True), "NTFSSecurityAuditor-" & My.Computer.Name)) Then
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            ' The same back-end test chooses the open, read and close routines, so each resource
            ' is closed by the routine family that opened it.
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                blnSucceeded = Me.m_DataUtility.OpenConnection(dbConn, mGlob.CurrentPath("Hosts.lst", True))
            Else
                blnSucceeded = mGlob.OpenDBConnectionEx(dbConn, "NTFSSecurityAuditor-" & My.Computer.Name)
            End If

            If blnSucceeded Then
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    ' Reads only the Domain Name column, forward-only and read-only, in a single
                    ' pass.
                    blnRecordsetOpened = Me.m_DataUtility.OpenRecordSet(rsDomains, "SELECT [Domain Name] FROM [tblDomains]", dbConn, ScanConstants.CursorTypeEnum.adOpenForwardOnly, ScanConstants.LockTypeEnum.adLockReadOnly, ScanConstants.CursorLocationEnum.adUseServer)
                Else
                    blnRecordsetOpened = mGlob.OpenRecordsetEx(dbConn, rsDomains, "SELECT [Domain Name] FROM [SCPRCOMPtblDomains]")
                End If

                If blnRecordsetOpened Then
                    While Not rsDomains.EOF
                        lstDomainList.Items.Add(rsDomains("Domain Name").Value)
                        rsDomains.MoveNext()
                    End While
                End If
            End If
        End If

' Reached after a normal load and through Resume from errhandler, so the recordset and the
' connection are closed on every path.
ExitHandler:
        If rsDomains Is Nothing = False Then
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                Me.m_DataUtility.CloseRecordset(rsDomains, True)
            Else
                mGlob.CloseRecordsetEx(rsDomains)
            End If
        End If

        If dbConn Is Nothing = False Then
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                Me.m_DataUtility.CloseConnection(dbConn)
            Else
                mGlob.CloseDBConnectionEx(dbConn)
            End If
        End If

        'Select the first entry by default
        If lstDomainList.Items.Count > 0 Then
            ' Selecting index 0 gives the list a current item once domains exist.
            lstDomainList.SelectedIndex = 0
        Else
            ' The empty case is reported here even after an error, because errhandler resumes into
            ' this block.
            MsgBox("No domains were found.", vbExclamation, "Scan Profile (Computers)")
        End If

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        LoadAllDomains = blnResult
        Exit Function

errhandler:
        If Not ISEmpty(m_ErrorLogFileName) Then
            WriteToLogFile(m_ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "LoadAllDomains", Nothing)
        End If
        Resume ExitHandler
    End Function

    Private Sub cmdVerifyImportedList_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdVerifyImportedList.Click
        '=========================================================================================================
        'DESCRIPTION: To display imported entries for verification.
        '=========================================================================================================
        Dim importSource As ScanConstants.ImportDataSourceEnum
        Dim index As Short
        ' The sender's index is read, but the type comes from the checked option, and only the two
        ' imported-list types are mapped.
        index = cmdVerifyImportedList.GetIndex(eventSender)

        Dim importForm As EntryImportForm
        Dim profileType As NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum
        Dim dataSource As String
        Dim profileObject As Object

        If optProfileType(PROFILE_TYPE_IMPORTED_IP_ADDRESSES).Checked Then
            profileType = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeImportedIPAddressList
        ElseIf optProfileType(PROFILE_TYPE_IMPORTED_COMPUTERS).Checked Then
            profileType = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeImportedComputerList
        End If
        ' An unspecified import source and an empty data source are passed together with the
        ' existing m_ImportedEntries, which the dialog is given to show.
        importSource = ScanConstants.ImportDataSourceEnum.ImportDataSourceUnspecified
        dataSource = ""
        importForm = New EntryImportForm

        profileObject = m_ScanProfile
        importForm.SetInfo(m_AppPath,
                           m_ErrorLogFileName,
                           Trim(txtProfileName.Text),
                           profileType,
                           importSource,
                           dataSource,
                           profileObject,
                           m_ImportedEntries)

        ' m_ScanProfile is reassigned from profileObject after SetInfo, so any object left in that
        ' variable by SetInfo becomes the form's profile.
        m_ScanProfile = profileObject
        ' Shown modally. The Activated event that follows when it closes does nothing, because
        ' m_Activated is already True.
        importForm.ShowDialog()
        importForm = Nothing
    End Sub

    Private Sub Form_Activate_Renamed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        Dim profileType As NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum
        Dim strTemp As String = ""
        Dim domainData As Object = Nothing
        Dim criteriaData As Object = Nothing

        ' Activated fires on every return of focus. The flag limits loading to the first one,
        ' which comes after Form_Load has prepared the controls.
        If m_Activated = False Then
            m_Activated = True
            ' Refresh paints the form once before the window is locked and the wait cursor is
            ' shown during loading.
            Me.Refresh()
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            LockWindowUpdate(Me.Handle.ToInt32)

            If m_CreationDisposition = NTFSAuditorDomainScanner.ScanProfile.ScanProfileCreationDispositionEnum.spDispositionEditExisting Then
                ' GetProfileSettings fills profileType, criteriaData and domainData by reference.
                ' LoadProfileDetails then pushes them into the controls.
                If m_ScanProfile.GetProfileSettings(m_ProfileName, profileType, criteriaData, domainData) Then
                    If LoadProfileDetails(m_ProfileName, profileType, criteriaData, domainData) Then
                        ' Imported lists are reloaded only after LoadProfileDetails. Checking the
                        ' option inside it can run optProfileType_CheckedChanged, which sets
                        ' m_ImportedEntries to Nothing.
                        If profileType = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeImportedComputerList Or profileType = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeImportedIPAddressList Then
                            'Load imported list
                            If LoadImportedList() Then
                                'Enable 'Verify Imported List' button
                                UpdateImportButtons()
                            Else
                                MsgBox("Unable to load imported list.", vbExclamation, "Scan Profile (Computers)")
                            End If
                        End If
                    Else
                        MsgBox("Unable to load Profile Details.", vbExclamation, "Scan Profile (Computers)")
                    End If
                Else
                    MsgBox("Unable to load Profile Details.", vbExclamation, "Scan Profile (Computers)")
                End If
            Else
                ' For a new profile, checking Selected Computers fires
                ' optProfileType_CheckedChanged when the option was not already checked, which
                ' shows that frame and updates the import buttons.
                optProfileType(PROFILE_TYPE_SELECTED_COMPUTERS).Checked = True
            End If
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            LockWindowUpdate(0)
        End If

        ' On later activations profileType keeps its default, so these checks act only on values
        ' loaded during the same call.
        If profileType = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeSelectedComputerList Then
            If Not IsNothing(criteriaData) Then
                criteriaData = Nothing
            End If
        End If

        If profileType = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains Then
            If Not IsNothing(domainData) Then
                domainData = Nothing
            End If
        End If
    End Sub

    Private Sub Form_Load_Renamed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim index As Short
        Dim tablePrefix As String
        tablePrefix = String.Empty

        lblBanner.Text = BANNER_TEXT
        lblComputerNote.Text = COMPUTER_NOTE_TEXT
        lblIPAddrNote.Text = IP_ADDRESS_NOTE_TEXT

        ' VB6.FontChangeUnderline returns an underlined copy of the font. Together with the blue
        ' colour, this makes the sample labels look like links that open SampleForm when clicked.
        lblIPAddrListSample.Font = VB6.FontChangeUnderline(lblIPAddrListSample.Font, True)
        lblIPAddrListSample.ForeColor = System.Drawing.Color.Blue

        lblComputerListSample.Font = VB6.FontChangeUnderline(lblComputerListSample.Font, True)
        lblComputerListSample.ForeColor = System.Drawing.Color.Blue


        'Disable 'Import' & 'Verify Imported List' button controls
        For index = 0 To cmdImportEntries.Count - 1
            ' All Import and Verify buttons start disabled. UpdateImportButtons enables them once
            ' a file name or imported entries exist.
            cmdImportEntries(index).Enabled = False
        Next

        For index = 0 To cmdVerifyImportedList.Count - 1
            cmdVerifyImportedList(index).Enabled = False
        Next

        Me.Text = "Scan Profile (Computers)"
        ' Reset so that the next Activated event runs the one-time load.
        m_Activated = False

        ' The computer-list file name can only be set through its Browse button, not typed.
        txtComputerListFileName.ReadOnly = True

        txtComputer.Text = vbNullString
        lstDomainList.Items.Clear()
        lstComputers.Items.Clear()

        For index = 0 To fraProfileCriteria.Count - 1
            ' All criteria frames start hidden. optProfileType_CheckedChanged shows the one for
            ' the checked option.
            fraProfileCriteria(index).Visible = False
        Next
        ' m_DataUtility is built from AppPath, ErrorLogFileName and m_ScanProfile, so those must
        ' be set before the form loads.
        m_DataUtility = New AuditDataUtility
        m_DataUtility.AppPath = Me.AppPath
        m_DataUtility.ErrorLogFileName = Me.ErrorLogFileName
        m_DataUtility.ProfileObject = m_ScanProfile

        ' Edit mode names the profile in the title and locks the name box. LoadProfileDetails
        ' locks it again after filling it.
        If Me.m_CreationDisposition = NTFSAuditorDomainScanner.ScanProfile.ScanProfileCreationDispositionEnum.spDispositionEditExisting Then
            Me.Text = "Scan Profile - " & m_ProfileName
            txtProfileName.ReadOnly = True
        ElseIf Me.m_CreationDisposition = NTFSAuditorDomainScanner.ScanProfile.ScanProfileCreationDispositionEnum.spDispositionCreateNew Then
            txtProfileName.ReadOnly = False
        End If

        ' The OS list is filled here, before any saved profile is applied, because LoadWMIFilters
        ' checks items by the flag values stored in them.
        LoadWindowsVersions()

        ' Called directly so that lstDomainList's enabled state matches the checkbox from the
        ' start.
        chkSelectDomains_CheckStateChanged(chkSelectDomains, New System.EventArgs())
        cmdAdd.Enabled = False

        If lstComputers.Items.Count = 0 Then
            cmdRemove.Enabled = False
        Else
            cmdRemove.Enabled = True
        End If


        ' The SQL tables carry the SCPRCOMP prefix and the MDB tables do not.
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            tablePrefix = "SCPRCOMP"
        End If


        ' DeleteRecords is called on the cached server and domain tables on every load, with an
        ' empty criteria argument. cmdAdd_Click refills them through GetDomainList and
        ' GetComputerList when GetRecordCount reports zero rows, and LoadAllDomains calls
        ' GetDomainList before reading.
        m_DataUtility.DeleteRecords("[" & tablePrefix & "tblServers]", IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, mGlob.CurrentPath("Hosts.lst", True), "NTFSSecurityAuditor-" & My.Computer.Name), "")
        m_DataUtility.DeleteRecords("[" & tablePrefix & "tblDomains]", IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, mGlob.CurrentPath("Hosts.lst", True), "NTFSSecurityAuditor-" & My.Computer.Name), "")
    End Sub

    ''' <summary>
    ''' Releases the data helper and any imported entries. A later load builds a new
    ''' AuditDataUtility.
    ''' </summary>
    Private Sub Form_Unload_Renamed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        m_DataUtility = Nothing
        m_ImportedEntries = Nothing
    End Sub

    Private Sub lblComputerListSample_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lblComputerListSample.Click
        '========================================================================================
        ' DESCRIPTION: Display computer list sample text file.
        '========================================================================================
        Dim sampleForm As SampleForm
        sampleForm = New SampleForm
        Dim profileType As NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeImportedComputerList

        sampleForm.SetInfo(profileType)
        'Keep form with some margin from left on parent form.
        sampleForm.Top = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(Me.Top) + (VB6.PixelsToTwipsY(Me.ClientRectangle.Height) - VB6.PixelsToTwipsY(fraProfileCriteria(PROFILE_TYPE_IMPORTED_COMPUTERS).Height)) + (VB6.PixelsToTwipsY(lblIPAddrListSample.Top) - VB6.PixelsToTwipsY(lblIPAddrListSample.Height)))
        sampleForm.Left = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.Left) + VB6.PixelsToTwipsX(fraProfileCriteria(PROFILE_TYPE_IMPORTED_COMPUTERS).Left) + VB6.PixelsToTwipsX(lblIPAddrListSample.Left) + 30)

        sampleForm.ShowDialog()

        sampleForm = Nothing
    End Sub

    Private Sub lblIPAddrListSample_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lblIPAddrListSample.Click
        '========================================================================================
        ' DESCRIPTION: Display IP Address list sample text file.
        '========================================================================================
        Dim sampleForm As SampleForm
        sampleForm = New SampleForm
        Dim profileType As NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeImportedIPAddressList
        sampleForm.SetInfo(profileType)
        'Keep form with some margin from left on parent form.
        sampleForm.Top = (Me.Top + Me.ClientRectangle.Height) - fraProfileCriteria(PROFILE_TYPE_IMPORTED_IP_ADDRESSES).Height + (lblIPAddrListSample.Top) - (lblIPAddrListSample.Height)
        sampleForm.Left = (Me.Left + fraProfileCriteria(PROFILE_TYPE_IMPORTED_IP_ADDRESSES).Left + lblIPAddrListSample.Left) + 2

        sampleForm.ShowDialog()

        sampleForm = Nothing
    End Sub

    Private Sub optProfileType_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optProfileType.CheckedChanged
        '========================================================================================
        'DESCRIPTION: Activate the corresponding tab based on profile type selection
        '========================================================================================

        Dim frameIndex As Short
        Dim index As Short

        ' CheckedChanged fires both for the option being cleared and for the one being set. Only
        ' the newly checked option does the work, so it runs once per selection.
        If eventSender.Checked Then
            index = optProfileType.GetIndex(eventSender)
            ' Entries imported for one type do not carry over to another type.
            m_ImportedEntries = Nothing
            ' Every frame is hidden, then only the frame whose index matches the option is shown.
            For frameIndex = 0 To fraProfileCriteria.Count - 1
                fraProfileCriteria(frameIndex).Visible = False
            Next

            ' Domains load lazily the first time the OS filter is chosen. Once the list has items,
            ' later selections keep the current checks. Browser-service mode reads the cached
            ' domain table, and any other mode goes through Active Directory.
            If index = PROFILE_TYPE_OS_FILTER Then

                If lstDomainList.Items.Count = 0 Then
                    If ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.BrowserService Then
                        Call LoadAllDomains()
                    Else
                        Call LoadAllDomainsForAD()
                    End If
                End If
            End If

            fraProfileCriteria(index).Visible = True
            ' BringToFront puts the chosen frame above its sibling controls in z-order.
            fraProfileCriteria(index).BringToFront()
            ' Runs after m_ImportedEntries is cleared, so the Verify buttons stay disabled until a
            ' new import.
            UpdateImportButtons()
        End If

    End Sub

    Private Function PrepareProfileData(ByVal profileType As NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum, ByRef criteria As Object, ByRef domains As Object) As Boolean
        '=============================================================================================================
        'PURPOSE: To verify input and return value for 'Windows Version' and/or 'Domain list' for the Scan Profile.
        '==========================================================================================================
        On Error GoTo errhandler

        Dim blnResult As Boolean = False
        Dim osFlags As Short
        Dim index As Integer
        Dim lastIndex As Integer
        Dim domainIndex As Integer

        ' The outputs are cleared first, so a value left from an earlier call cannot reach
        ' CreateProfileByType for a different type.
        If Not IsNothing(criteria) Then
            criteria = Nothing
        End If

        If Not IsNothing(domains) Then
            domains = Nothing
        End If

        If profileType = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeImportedComputerList Then
            ' For imported lists, criteria holds only the trimmed file name. The entries
            ' themselves travel separately, in m_ImportedEntries.
            criteria = Trim(txtComputerListFileName.Text)
            blnResult = True
        ElseIf profileType = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeSelectedComputerList Then

            ' An empty list leaves blnResult False. ValidateProfileInput already refuses an empty
            ' list before this is reached from cmdOk_Click.
            If lstComputers.Items.Count > 0 Then
                lastIndex = lstComputers.Items.Count - 1
                ' ReDim on the Object variable makes criteria a zero-based Object array with one
                ' slot per list item, so 3 computers give criteria(0) to criteria(2).
                ReDim criteria(lastIndex)

                For index = 0 To lastIndex
                    criteria(index) = VB6.GetItemString(lstComputers, index)
                Next
                blnResult = True
            End If

        ElseIf profileType = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains Or profileType = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeGenericOSFilterWithoutDomains Then

            ' osFlags is the sum of the ItemData values of the checked versions, so items carrying
            ' 4 and 16 give 20. A sum equals a bitwise OR only when the values share no bits, and
            ' LoadWMIFilters decodes with And. osFlags is a Short, so a sum above 32767 raises an
            ' overflow that errhandler turns into False.
            lastIndex = lstOSVersions.Items.Count - 1
            osFlags = 0
            For index = 0 To lastIndex
                If lstOSVersions.GetItemChecked(index) Then
                    osFlags = osFlags + VB6.GetItemData(lstOSVersions, index)
                End If
            Next

            criteria = osFlags

            If profileType = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains Then
                ' The array is sized from CheckedIndices and filled in list order. domainIndex
                ' advances only on checked items, so 2 checked out of 5 fill domains(0) and
                ' domains(1). With the box unchecked, domains stays Nothing.
                If chkSelectDomains.CheckState = System.Windows.Forms.CheckState.Checked Then
                    'Copy Domain list
                    ReDim domains(lstDomainList.CheckedIndices.Count - 1)
                    domainIndex = 0
                    For index = 0 To lstDomainList.Items.Count - 1
                        If lstDomainList.GetItemChecked(index) Then
                            domains(domainIndex) = VB6.GetItemString(lstDomainList, index)
                            domainIndex = domainIndex + 1
                        End If
                    Next
                End If
            End If

            blnResult = True
        ElseIf profileType = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeImportedIPAddressList Then
            'Copy the file name
            criteria = Trim(txtIPAddressListFileName.Text)
            blnResult = True
        End If

' Reached by fall-through and from errhandler. A type that matches none of the branches, such as
' spTypeUnknown, returns False.
ExitHandler:
        PrepareProfileData = blnResult
        Exit Function

errhandler:
        blnResult = False
        If Not ISEmpty(m_ErrorLogFileName) Then
            WriteToLogFile(m_ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "PrepareProfileData", Nothing)
        End If
        Resume ExitHandler
    End Function

    Private Sub LoadWindowsVersions()
        '==================================================================================
        'DESCRIPTION: To load Windows versions into the dropdown list.
        '==================================================================================
        lstOSVersions.Items.Clear()

        ' Each entry's ItemData holds its OS_TYPE constant. The index passed to SetItemData must
        ' match the order of the Add calls, since Clear restarts numbering at 0.
        ' PrepareProfileData and LoadWMIFilters read these values back, so changing a constant
        ' changes how saved flag values map to checked items.
        lstOSVersions.Items.Add("Windows Server 2008")
        VB6.SetItemData(lstOSVersions, 0, OS_TYPE_WINDOWS_2008_SERVER)

        lstOSVersions.Items.Add("Windows Vista")
        VB6.SetItemData(lstOSVersions, 1, OS_TYPE_WINDOWS_VISTA)

        lstOSVersions.Items.Add("Windows 2003 Server")
        VB6.SetItemData(lstOSVersions, 2, OS_TYPE_WINDOWS_2003_SERVER)

        lstOSVersions.Items.Add("Windows XP Professional")
        VB6.SetItemData(lstOSVersions, 3, OS_TYPE_WINDOWS_XP_PROFESSIONAL)

        lstOSVersions.Items.Add("Windows 2000 Professional")
        VB6.SetItemData(lstOSVersions, 4, OS_TYPE_WINDOWS_2000_PROFESSIONAL)

        lstOSVersions.Items.Add("Windows 2000 Server")
        VB6.SetItemData(lstOSVersions, 5, OS_TYPE_WINDOWS_2000_SERVER)

        lstOSVersions.Items.Add("Windows NT Workstation")
        VB6.SetItemData(lstOSVersions, 6, OS_TYPE_WINDOWS_NT_WORKSTATION)

        lstOSVersions.Items.Add("Windows NT Server")
        VB6.SetItemData(lstOSVersions, 7, OS_TYPE_WINDOWS_NT_SERVER)

        lstOSVersions.Items.Add("Windows 7 Enterprise")
        VB6.SetItemData(lstOSVersions, 8, OS_TYPE_WINDOWS_7_ENTERPRISE)

        lstOSVersions.Items.Add("Windows Server 2008 R2 Enterprise")
        VB6.SetItemData(lstOSVersions, 9, OS_TYPE_WINDOWS_2008_R2)

    End Sub

    Private Function ValidateProfileInput(ByVal profileName As String, ByVal profileType As NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum) As Boolean
        '===============================================================================================================
        'PURPOSE: To Check the input values before saving the profile.
        '===============================================================================================================
        Dim blnValid As Boolean = False
        Dim index As Short

        Dim blnItemChecked As Boolean = False

        Dim totalCount, errorCount As Integer

        ' blnValid starts False, so any path that does not set it refuses the save. Each failing
        ' check shows a message and moves focus to the control to correct.
        If profileType = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeUnknown Then
            MsgBox("Select a profile type.", vbExclamation, "Scan Profile (Computers)")
            optProfileType(PROFILE_TYPE_SELECTED_COMPUTERS).Focus()
            ' Exit Function returns the default value, False.
            Exit Function
        ElseIf profileType = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeImportedComputerList Then

            If ISEmpty(Trim(txtComputerListFileName.Text)) Then
                MsgBox("Specify file name to import computer list.", vbExclamation, "Scan Profile (Computers)")
                cmdBrowseFile(IMPORT_COMPUTER_LIST).Focus()
            Else
                ' A file name alone is not enough. The Import button must have filled
                ' m_ImportedEntries first.
                If m_ImportedEntries Is Nothing Then
                    MsgBox("Click 'Import' to import computer list from the selected file.", vbExclamation, "Scan Profile (Computers)")
                    If cmdImportEntries(IMPORT_COMPUTER_LIST).Enabled Then
                        cmdImportEntries(IMPORT_COMPUTER_LIST).Focus()
                    End If

                End If
            End If

            If m_ImportedEntries Is Nothing = False Then
                totalCount = m_ImportedEntries.TotalItemsCount
                errorCount = m_ImportedEntries.ErrorItemsCount

                ' At least one entry must be valid. 10 total with 3 errors leaves 7 and passes,
                ' while 10 with 10 errors leaves 0 and the save is refused.
                If totalCount > 0 And totalCount - errorCount > 0 Then
                    blnValid = True
                Else
                    MsgBox("No valid computer name entries found. The profile cannot be saved.", vbExclamation, "Scan Profile (Computers)")
                End If
            End If

        ElseIf profileType = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeSelectedComputerList Then

            If lstComputers.Items.Count = 0 Then
                MsgBox("Select a computer.", vbExclamation, "Scan Profile (Computers)")
                txtComputer.Focus()
            Else
                blnValid = True
            End If

        ElseIf profileType = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains Or profileType = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeGenericOSFilterWithoutDomains Then

            ' Any checked version is enough. The loop does not stop early, but the result is the
            ' same.
            For index = 0 To lstOSVersions.Items.Count - 1
                If lstOSVersions.GetItemChecked(index) Then
                    blnItemChecked = True
                    blnValid = True
                End If
            Next

            If Not blnItemChecked Then
                MsgBox("Select a Windows version.", vbExclamation, "Scan Profile (Computers)")
                lstOSVersions.Focus()
            End If

            ' The domain check runs only when a version is checked, and it resets blnValid first,
            ' so the with-domains type needs both a version and a domain.
            If profileType = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains Then
                If blnItemChecked Then
                    blnItemChecked = False
                    blnValid = False
                    For index = 0 To lstDomainList.Items.Count - 1
                        If lstDomainList.GetItemChecked(index) Then
                            blnItemChecked = True
                            blnValid = True
                        End If
                    Next
                    If Not blnItemChecked Then
                        MsgBox("Select a domain.", vbExclamation, "Scan Profile (Computers)")
                        lstDomainList.Focus()
                    End If
                End If
            End If
        ElseIf profileType = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeImportedIPAddressList Then
            If ISEmpty(Trim(txtIPAddressListFileName.Text)) Then
                MsgBox("Specify file name to import IP addresses.", vbExclamation, "Scan Profile (Computers)")
                cmdBrowseFile(IMPORT_IP_ADDRESS_LIST).Focus()
            Else
                If m_ImportedEntries Is Nothing Then
                    MsgBox("Click 'Import' to import list of IP addresses from the selected file.", vbExclamation, "Scan Profile (Computers)")
                    If cmdImportEntries(IMPORT_IP_ADDRESS_LIST).Enabled Then
                        cmdImportEntries(IMPORT_IP_ADDRESS_LIST).Focus()
                    End If
                End If

            End If

            If m_ImportedEntries Is Nothing = False Then
                totalCount = m_ImportedEntries.TotalItemsCount
                errorCount = m_ImportedEntries.ErrorItemsCount

                If totalCount > 0 And totalCount - errorCount > 0 Then
                    blnValid = True
                Else
                    MsgBox("No valid IP address entries found. The profile cannot be saved.", vbExclamation, "Scan Profile (Computers)")
                End If
            End If
        End If
        ValidateProfileInput = blnValid
    End Function

    Private Function IsValidFile(ByVal fileName As String) As Boolean
        '==============================================================================================================================
        'DESCRIPTION: To validate the file.
        '==============================================================================================================================
        Dim fileNumber As Short
        On Error GoTo errhandler

        Dim blnIsValidFile As Boolean = False

        If IsNothing(Trim(fileName)) Then
        Else
            fileNumber = FreeFile()

            ' Opens the file for sequential input. A file that opens but is already at EOF,
            ' meaning zero length, counts as invalid.
            FileOpen(fileNumber, fileName, OpenMode.Input)

            If Not EOF(fileNumber) Then
                blnIsValidFile = True
            End If
        End If

ExitHandler:
        IsValidFile = blnIsValidFile
        ' FileClose is attempted whenever FreeFile has assigned a number, on the normal path and
        ' after an error alike.
        If Not fileNumber = 0 Then
            FileClose(fileNumber)
        End If
        Exit Function

errhandler:
        If Not ISEmpty(m_ErrorLogFileName) Then
            WriteToLogFile(m_ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "IsValidFile", Nothing)
        End If
        blnIsValidFile = False
        Resume ExitHandler
    End Function

    Private Sub cmdAdd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAdd.Click
        '========================================================================================
        'DESCRIPTION: To verify and add the specified computer name to the computer list.
        'PARAMETERS: None.
        'NOTES: None
        '========================================================================================
        Dim existingIndex, pingStatus As Integer
        On Error GoTo errhandler

        Dim hostAvailable, isMember As Boolean
        Dim recordCount As Integer
        Dim computerName, domainFilter, domainName, domainTable, hostName As String
        Dim messageText As String = ""
        Dim serverTable As String
        Dim pingError As Object = Nothing
        domainTable = String.Empty
        serverTable = String.Empty
        ' The whole text is selected first, so after a rejection the user's next keystroke
        ' replaces it.
        txtComputer.SelectionStart = 0
        txtComputer.SelectionLength = Len(txtComputer.Text)
        ' Names are stored upper-case, matching what txtComputer_KeyPress already forces while
        ' typing.
        computerName = UCase(Trim(txtComputer.Text))
        ' A name that IsValidHostName rejects stops here, before any ping or database lookup.
        If Not IsValidHostName(computerName) Then
            messageText = "Enter a valid computer name in Domain\Computer format."
            MsgBox(messageText, vbExclamation, "Scan Profile (Computers)")
            If txtComputer.Enabled Then txtComputer.Focus()
            Exit Sub
        End If

        ' The duplicate test goes through FindListItem and ignores case, so CORP\PC01 and
        ' corp\pc01 count as the same entry.
        If FindListItem(lstComputers, computerName, existingIndex) Then
            messageText = Quotes(computerName) & " already added to the computer list"
            MsgBox(messageText, vbExclamation, "Scan Profile (Computers)")
            If txtComputer.Enabled Then txtComputer.Focus()
            Exit Sub
        End If

        ' Splits at the first backslash. For CORP\PC01, InStr gives 5, so domainName = Mid(1, 4) =
        ' CORP and hostName = Mid(6) = PC01.
        domainName = Mid(computerName, 1, InStr(computerName, "\") - 1)
        hostName = Mid(computerName, InStr(computerName, "\") + 1)

        'The first bit of the flags is set -- Ping the host and check the domain
        If (m_Flags And &H1) = 1 Then
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            ' IsHostAvailable returns True when the WMI ping query ran and produced a status of 0
            ' or more, and pingStatus then holds that status.
            hostAvailable = IsHostAvailable(hostName, pingStatus, pingError)
            If Not hostAvailable Then
                ' If the ping could not run, any WMI error is logged, and the name still goes
                ' through the domain checks below rather than being rejected.
                If Not IsNothing(pingError) Then
                    If Not ISEmpty(m_ErrorLogFileName) Then
                        WriteToLogFile(m_ErrorLogFileName, CInt(pingError(0)), CStr(pingError(1)), MODULE_NAME, "cmdAdd_Click", "Ping: " & hostName)
                    End If
                End If
            Else
                ' A positive status means the host is not found and the add stops. This includes
                ' the 11003 that IsHostAvailable substitutes for a null status.
                If pingStatus > 0 Then
                    messageText = "The specified host was not found."
                    If Not ISEmpty(m_ErrorLogFileName) Then
                        WriteToLogFile(m_ErrorLogFileName, -1, messageText, MODULE_NAME, "cmdAdd_Click", Nothing)
                    End If

                    MsgBox(messageText, vbExclamation, "Scan Profile (Computers)")
                    If txtComputer.Enabled Then txtComputer.Focus()
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                    Exit Sub
                End If
            End If

            ' The filter matches the Domain Name column that LoadAllDomains also reads.
            domainFilter = "[Domain Name]=" & Quotes(domainName)
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                domainTable = "[tbldomains]"
                serverTable = "[tblServers]"
            Else
                domainTable = "[SCPRCOMPtbldomains]"
                serverTable = "[SCPRCOMPtblServers]"
            End If

            'Check whether the domain list is updated
            recordCount = m_DataUtility.GetRecordCount(domainTable, IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, mGlob.CurrentPath("Hosts.lst", True), "NTFSSecurityAuditor-" & My.Computer.Name), "")
            ' An empty domain table is rebuilt through GetDomainList before the lookup below. This
            ' is the state Form_Load leaves after its DeleteRecords calls.
            If recordCount = 0 Then
                isMember = m_DataUtility.GetDomainList(IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, mGlob.CurrentPath("Hosts.lst", True), "NTFSSecurityAuditor-" & My.Computer.Name))
            End If

            'Check domain exists in the domains list
            recordCount = m_DataUtility.GetRecordCount(domainTable, IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, mGlob.CurrentPath("Hosts.lst", True), "NTFSSecurityAuditor-" & My.Computer.Name), domainFilter)
            ' The domain must be present in the refreshed table. Otherwise the add stops with a
            ' message.
            If recordCount = 0 Then
                MsgBox("The domain " & Quotes(domainName) & " was not found.", vbExclamation, "Scan Profile (Computers)")
                If txtComputer.Enabled Then txtComputer.Focus()
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                Exit Sub
            End If

            'Update the computer list for this domain
            recordCount = m_DataUtility.GetRecordCount(serverTable, IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, mGlob.CurrentPath("Hosts.lst", True), "NTFSSecurityAuditor-" & My.Computer.Name), domainFilter)
            ' The servers of a domain are fetched only when the cached table has no rows for it.
            ' Later adds from the same domain reuse those rows.
            If recordCount = 0 Then
                isMember = m_DataUtility.GetComputerList(IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, mGlob.CurrentPath("Hosts.lst", True), "NTFSSecurityAuditor-" & My.Computer.Name), domainName)
            End If

            ' The result of IsDomainMember alone decides whether the name is added.
            isMember = m_DataUtility.IsDomainMember(IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, mGlob.CurrentPath("Hosts.lst", True), "NTFSSecurityAuditor-" & My.Computer.Name), domainName, hostName)
        Else
            ' With bit &H1 clear there is no ping and no directory lookup, so any well-formed name
            ' that is not a duplicate is accepted.
            isMember = True
        End If

        If isMember Then
            lstComputers.Items.Add(computerName)
            ' Clearing the text fires txtComputer_TextChanged, which disables Add until more is
            ' typed.
            txtComputer.Text = ""
        Else
            MsgBox("The specified host was not found in the " & Quotes(domainName) & " domain.", vbExclamation, "Scan Profile (Computers)")
        End If

        If txtComputer.Enabled Then txtComputer.Focus()
        ' Selects the last item, which is the new one after a successful add. On an empty list
        ' this sets -1, which clears the selection.
        lstComputers.SelectedIndex = lstComputers.Items.Count - 1
        If lstComputers.Items.Count > 0 Then
            cmdRemove.Enabled = True
        Else
            cmdRemove.Enabled = False
        End If

' Reached by fall-through and from errhandler, so the wait cursor is reset either way.
ExitHandler:
        If Not IsNothing(pingError) Then
            pingError = Nothing
        End If

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Sub

errhandler:
        If Not ISEmpty(m_ErrorLogFileName) Then
            WriteToLogFile(m_ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "cmdAdd_Click", Nothing)
        End If
        Resume ExitHandler
    End Sub

    Private Sub cmdAddFrom_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAddFrom.Click
        '========================================================================================
        'DESCRIPTION: Launch 'Browse Computer' dialog.
        'PARAMETERS: None.
        'NOTES: None
        '========================================================================================
        Dim browseForm As BrowseComputersForm
        browseForm = New BrowseComputersForm

        browseForm.AppPath = Me.AppPath
        browseForm.ProfileName = m_ProfileName
        ' The browse dialog is given the list box itself, not a copy of its items. The Remove
        ' button is recomputed afterwards from whatever the list then holds.
        browseForm.SourceComputerListBox = lstComputers

        browseForm.ErrorLogFileName = m_ErrorLogFileName
        browseForm.ProfileObject = m_ScanProfile
        browseForm.ShowDialog()

        browseForm = Nothing
        txtComputer.Focus()

        cmdRemove.Enabled = lstComputers.Items.Count > 0
    End Sub

    Private Sub cmdRemove_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRemove.Click
        '========================================================================================
        'DESCRIPTION: To remove the specified entry from the computer list.
        'PARAMETERS: None.
        'NOTES: None
        '========================================================================================
        Dim selectedIndex As Short

        ' Nothing is removed when no item is selected.
        If lstComputers.SelectedIndex <> -1 Then
            selectedIndex = lstComputers.SelectedIndex
            lstComputers.Items.RemoveAt(selectedIndex)

            If lstComputers.Items.Count = 0 Then
                cmdRemove.Enabled = False
            Else
                ' Keeps the selection at the same position, or moves it to the new last item when
                ' the last one was removed. Removing index 2 of 3 leaves 2 items, so the selection
                ' moves to index 1.
                If selectedIndex > lstComputers.Items.Count - 1 Then
                    selectedIndex = lstComputers.Items.Count - 1
                End If

                lstComputers.SelectedIndex = selectedIndex
                lstComputers.SetSelected(selectedIndex, True)
            End If
        End If
    End Sub

    Private Sub txtComputer_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtComputer.TextChanged
        '========================================================================================
        'DESCRIPTION: To enable 'Add' button once a computer name is entered.
        'PARAMETERS: None.
        'NOTES: None
        '========================================================================================
        If Len(Trim(txtComputer.Text)) > 0 Then
            cmdAdd.Enabled = True
        Else
            cmdAdd.Enabled = False
        End If
    End Sub

    Private Sub txtComputer_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtComputer.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)

        ' Each typed character is upper-cased before the text box receives it, so 'a' becomes 'A'.
        ' KeyAscii is 0 only for a NUL character, which is then swallowed.
        KeyAscii = Asc(UCase(Chr(KeyAscii)))
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    Private Function FindListItem(ByRef listBox As ListBox, ByVal itemText As String, ByRef itemIndex As Integer) As Boolean
        '========================================================================================================================
        'DESCRIPTION: Check for duplicate entries in the list.
        '========================================================================================================================
        Dim index As Short
        ' itemIndex stays -1 unless a match is found. The scan stops at the first match ignoring
        ' case, so among duplicates the lowest index is returned.
        itemIndex = -1
        Dim blnFound As Boolean = False
        For index = 0 To listBox.Items.Count - 1
            If UCase(VB6.GetItemString(listBox, index)) = UCase(itemText) Then
                itemIndex = index
                blnFound = True
                Exit For
            End If
        Next
        FindListItem = blnFound
    End Function

    Private Sub ResetToZero(ByRef value As Short)
        If value <> 0 Then
            value = 0
        End If
    End Sub

    Private Sub txtProfileName_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtProfileName.KeyPress
        '========================================================================================================================
        'PURPOSE: Allow only letters, digits and a few symbols in the profile name.
        '========================================================================================================================
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)

        ' Space, parentheses, square brackets, underscore, hyphen and backspace pass unchanged.
        ' Backspace must be listed, because its code 8 lies below the digit and letter ranges and
        ' would otherwise be blocked.
        If KeyAscii <> ASCII_BACKSPACE And KeyAscii <> ASCII_SPACE And KeyAscii <> ASCII_OPEN_PAREN And KeyAscii <> ASCII_CLOSE_PAREN And KeyAscii <> ASCII_OPEN_BRACKET And KeyAscii <> ASCII_CLOSE_BRACKET And KeyAscii <> ASCII_UNDERSCORE And KeyAscii <> ASCII_HYPHEN Then
            ' Within 48–122, codes 58–64 and 91–96 are rejected, leaving digits 48–57, A–Z 65–90
            ' and a–z 97–122. For example, '@' (64), '\' (92) and '.' (46) are blocked while 'a'
            ' (97) passes. The brackets 91 and 93 inside the rejected band were already let
            ' through above.
            If KeyAscii >= 48 And KeyAscii <= 122 Then
                If KeyAscii > 57 And KeyAscii < 65 Then
                    KeyAscii = 0
                End If
                If KeyAscii > 90 And KeyAscii < 97 Then
                    KeyAscii = 0
                End If
            Else
                KeyAscii = 0
            End If
        End If

        ' Setting KeyChar to Chr(0) and Handled to True discards the key.
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    Private Function IsHostAvailable(ByVal hostName As String, ByRef statusCode As Integer, ByRef errorInfo As Object) As Boolean
        '========================================================================================================================
        'DESCRIPTION: Check whether the specified host is available in the network by pinging it.
        '========================================================================================================================
        Dim blnHostIsAlive As Boolean
        On Error GoTo errhandler

        Dim oResources As Object
        Dim errNumber As Integer
        Dim objWMIService As Object = Nothing
        oResources = Nothing
        Dim oResource As Object = Nothing
        ' statusCode starts at -1, so a failed WMI connection or a query that returns no rows
        ' reports the host as unavailable.
        statusCode = -1
        Dim strErrMsg As String

        ' errorInfo is passed through to WMIOpenObjectEx. The ping itself is a WQL query on the
        ' Win32_PingStatus class for the given address.
        If WMIOpenObjectEx(Nothing, "root\cimv2", Nothing, Nothing, objWMIService, errorInfo) Then
            oResources = objWMIService.ExecQuery("SELECT * FROM Win32_PingStatus WHERE Address = " & Quotes(hostName))

            ' If several rows come back, the last row's status is the one kept.
            For Each oResource In oResources
                If Not IsDBNull(oResource.StatusCode) Then
                    statusCode = oResource.StatusCode
                Else
                    ' A null status is replaced by 11003, a positive value, so cmdAdd_Click treats
                    ' that host as not found rather than unavailable.
                    statusCode = 11003
                End If
            Next

            ' Any non-negative status yields True, including failures above 0. Callers must
            ' inspect statusCode to tell a reply (0) from a failure.
            If Not statusCode < 0 Then blnHostIsAlive = True
        End If

ExitHandler:
        IsHostAvailable = blnHostIsAlive
        objWMIService = Nothing
        oResources = Nothing
        Exit Function

errhandler:
        errNumber = Err.Number
        strErrMsg = Err.Description
        If Not ISEmpty(m_ErrorLogFileName) Then
            WriteToLogFile(m_ErrorLogFileName, errNumber, strErrMsg, MODULE_NAME, "IsHostAvailable", Nothing)
        End If
        ' errorInfo becomes a two-element array, number first and then description, which
        ' cmdAdd_Click reads as pingError(0) and pingError(1).
        errorInfo = New Object(1) {}
        errorInfo(0) = errNumber
        errorInfo(1) = strErrMsg
        blnHostIsAlive = False
        Resume ExitHandler
    End Function

    Private Function LoadProfileDetails(ByVal profileName As Object, ByVal profileType As NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum, ByRef criteria As Object, ByRef domains As Object) As Boolean
        '===================================================================================================================================================================
        'DESCRIPTION: To load scan profile information for a user-defined Scan Profile.
        '===================================================================================================================================================================
        On Error GoTo errhandler
        Dim blnResult As Boolean = False
        ' profileName arrives as Object and is converted with CStr for the text box.
        txtProfileName.Text = CStr(profileName)

        If profileType = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeImportedComputerList Then

            ' When the option was not already checked, checking it runs
            ' optProfileType_CheckedChanged first, which shows the frame and clears
            ' m_ImportedEntries. The file name is filled in afterwards, so UpdateImportButtons can
            ' enable Import.
            optProfileType(PROFILE_TYPE_IMPORTED_COMPUTERS).Checked = True
            LoadImportedFileName(criteria, profileType)

            'Enable 'Verify Imported List' button
            UpdateImportButtons()
            blnResult = True

        ElseIf profileType = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeSelectedComputerList Then
            optProfileType(PROFILE_TYPE_SELECTED_COMPUTERS).Checked = True
            ' criteria is the array of Domain\Computer names in the form PrepareProfileData builds
            ' when saving.
            ComputerListLoad(criteria)
            blnResult = True

        ElseIf profileType = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains Or profileType = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeGenericOSFilterWithoutDomains Then

            ' When this changes the option's state, optProfileType_CheckedChanged loads
            ' lstDomainList if it is empty. That load must happen before LoadDomainList can find
            ' and check the saved domains.
            optProfileType(PROFILE_TYPE_OS_FILTER).Checked = True
            ' The domain checkbox is locked, so an edit cannot switch between the with-domains and
            ' without-domains types.
            chkSelectDomains.Enabled = False

            'Load Windows versions
            LoadWMIFilters(criteria)

            If profileType = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains Then
                'Load Domain list
                LoadDomainList(domains)
                ' Checking the box after the domains are ticked fires
                ' chkSelectDomains_CheckStateChanged, which enables the list.
                chkSelectDomains.CheckState = System.Windows.Forms.CheckState.Checked
            End If

            blnResult = True
        ElseIf profileType = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeImportedIPAddressList Then
            'Load imported list
            optProfileType(PROFILE_TYPE_IMPORTED_IP_ADDRESSES).Checked = True
            LoadImportedFileName(criteria, profileType)

            'Enable 'Verify Imported List' button
            UpdateImportButtons()
            blnResult = True
        End If

        ' Add starts disabled because txtComputer is empty, and Remove depends on whether
        ' ComputerListLoad put any names in the list.
        cmdAdd.Enabled = False
        If lstComputers.Items.Count = 0 Then
            cmdRemove.Enabled = False
        Else
            lstComputers.SelectedIndex = 0
            cmdRemove.Enabled = True
        End If

        txtProfileName.ReadOnly = True

        Dim optionIndex As Short
        ' Only the checked option stays enabled, so the profile type cannot be changed during an
        ' edit.
        For optionIndex = 0 To optProfileType.UBound()
            optProfileType(optionIndex).Enabled = optProfileType(optionIndex).Checked
        Next

ExitHandler:
        LoadProfileDetails = blnResult
        Exit Function
errhandler:
        If Not ISEmpty(m_ErrorLogFileName) Then
            WriteToLogFile(m_ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "LoadProfileDetails", Nothing)
        End If
        blnResult = False
        Resume ExitHandler
    End Function

    Private Sub LoadDomainList(ByRef domains As Object)
        'Sets the flag for each domain to be scanned.
        Dim foundIndex As Integer
        On Error GoTo errhandler
        Dim index As Integer
        ' Saved domain names are matched against the currently listed domains ignoring case, and a
        ' saved domain that is no longer listed is skipped. Errors are logged and the sub returns
        ' without raising them.
        If Not IsNothing(domains) Then
            For index = 0 To UBound(domains)
                If FindListItem(lstDomainList, CStr(domains(index)), foundIndex) Then
                    lstDomainList.SetItemChecked(foundIndex, True)
                End If
            Next
        End If
        Exit Sub
errhandler:
        If Not ISEmpty(m_ErrorLogFileName) Then
            WriteToLogFile(m_ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "LoadDomainList", Nothing)
        End If
    End Sub

    Private Sub LoadImportedFileName(ByVal fileName As Object, ByVal profileType As NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum)

        If profileType = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeImportedComputerList Then
            ' The box is emptied first, so a Nothing file name leaves it blank rather than showing
            ' an older value.
            txtComputerListFileName.Text = vbNullString

            If Not IsNothing(fileName) Then
                txtComputerListFileName.Text = fileName
            End If

        ElseIf profileType = NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeImportedIPAddressList Then
            txtIPAddressListFileName.Text = vbNullString

            If Not IsNothing(fileName) Then
                txtIPAddressListFileName.Text = fileName
            End If
        End If
    End Sub

    Private Sub LoadWMIFilters(ByVal osFlags As Object)

        Dim index As Short

        ' A Nothing value leaves every check as it was. Otherwise all checks are cleared and then
        ' set again from the flags.
        If Not IsNothing(osFlags) Then
            For index = 0 To lstOSVersions.Items.Count - 1
                lstOSVersions.SetItemChecked(index, False)
            Next

            For index = 0 To lstOSVersions.Items.Count - 1
                ' An item is checked when all of its bits are present. With osFlags 20, an item
                ' holding 4 gives 20 And 4 = 4 and is checked, while one holding 8 gives 0 and
                ' stays clear.
                If (osFlags And VB6.GetItemData(lstOSVersions, index)) = VB6.GetItemData(lstOSVersions, index) Then
                    lstOSVersions.SetItemChecked(index, True)
                End If
            Next
        End If
    End Sub

    Private Sub ComputerListLoad(ByVal computerList As Object)
        '====================================================================================
        'DESCRIPTION: To populate the computer list with the specified list of computers.
        '===================================================================================
        Dim index As Integer

        ' Nothing keeps the current list. Otherwise the list is cleared and refilled in array
        ' order, and for an empty array UBound is -1, so nothing is inserted.
        If Not IsNothing(computerList) Then
            lstComputers.Items.Clear()
            For index = 0 To UBound(computerList)
                lstComputers.Items.Insert(index, computerList(index))
            Next
        End If
    End Sub

    Private Function LoadAllDomainsForAD() As Boolean
        '===============================================================================================
        'PURPOSE: Load all the domains.
        'PARAMETERS: None.
        'NOTES: None
        '===============================================================================================

        On Error GoTo errhandler

        Dim domainNames As New System.Collections.Generic.List(Of String)
        Dim blnSucceeded As Boolean = False

        lstDomainList.Items.Clear()
        Dim domainName As String
        Dim blnEnumerated As Boolean = False
        ' ADConnectionManager fills domainNames, and the list box was cleared just before so it
        ' shows only this result.
        ADConnectionManager.GetDomainsADForScanProfile(domainNames, blnEnumerated)

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        For Each domainName In domainNames
            lstDomainList.Items.Add(domainName)
        Next

' Reached by fall-through and from errhandler. An empty list gets the same no-domains message as
' LoadAllDomains.
ExitHandler:
        If lstDomainList.Items.Count > 0 Then
            lstDomainList.SelectedIndex = 0
        Else
            MsgBox("No domains were found.", vbExclamation, "Scan Profile (Computers)")
        End If

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Return blnSucceeded

errhandler:
        If Not ISEmpty(m_ErrorLogFileName) Then
            WriteToLogFile(m_ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "LoadAllDomainsForAD", Nothing)
        End If
        Resume ExitHandler
    End Function

    ''' <summary>
    ''' Re-enumerates and reloads only in the Active Directory enumeration mode, and only when the
    ''' enumeration succeeds.
    ''' </summary>
    Private Sub BrowseDomainsInADForest(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        '=========================================================================
        'DESCRIPTION: This function browses the active domains available in
        'the forest.
        'PARAMETERS: None.
        'Side effects: None.
        'NOTES: None
        '==========================================================================
        If ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.ActiveDirectory Then
            ' LoadAllDomainsForAD clears lstDomainList before refilling it, so a reload replaces
            ' the entries rather than appending and drops any domain checks.
            If ADConnectionManager.EnumerateDomainsInForest() Then
                LoadAllDomainsForAD()
            End If
        End If
    End Sub
End Class
End Namespace
