' Shows, in a two-column list view, the hosts or IP addresses held by a host info manager object,
' each with its resolved domain or its resolution error. A caller hands over paths, profile name
' and type, data source and the two late-bound collaborators through SetInfo before the form
' loads, because Form_Load builds the columns from the stored profile type. The first Activated
' event then may run the scan profile's database import, and it fills the rows while painting is
' locked. Errors in either step are written to the error log file and the step is abandoned.
Option Strict Off
Option Explicit On
Imports NTFSAuditorDomainScanner
Namespace DomainTreeForms
Friend Class EntryImportForm
    '********************************************************************************************************************************************
    'Description:   The EntryImportForm window is used to view the list of entries imported.
    '********************************************************************************************************************************************
    Const mstrModuleName As String = "frmViewImportedItems"
    '*** Window banner message
    Const mconstrBANNER_MSG As String = "This window shows the list of entries imported."
    '*** Window members
    Private m_blnActivate As Boolean 'is this event being processed first time?
    ''' <summary>
    ''' Decides whether activation runs the scan profile's import; only the database source triggers
    ''' it.
    ''' </summary>
    Private mImportDataSource As ScanConstants.ImportDataSourceEnum
    Private mobjScanProfile As ScanProfile
    ''' <summary>
    ''' Declared as Object, so its enumeration methods are bound at run time; a missing member
    ''' raises a run-time error that the error handlers catch.
    ''' </summary>
    Private mobjHostInfoMgr As Object
    Private mstrScanProfileName As String
    ''' <summary>
    ''' Picks both the column layout and the row format LoadImportedEntries writes; any type other
    ''' than the imported IP address list or computer list gets no columns and no rows.
    ''' </summary>
    Private mProfileType As ScanProfile.ScanProfileTypeEnum
    Private mDataSourcePathName As String
    Private m_strAppPath As String
    Private m_strErrorLogFileName As String

    '******************************************************************************************************************************************
    'Description :   This subroutine is called to set the class level informations
    '
    'Parameters  :   strAppPath -- the application path
    '                strErrorLogFileName -- the error log file name
    '                strScanProfileName -- the scan profile name
    '
    '******************************************************************************************************************************************
    Public Sub SetInfo(ByVal strAppPath As String, ByVal strErrorLogFileName As String, ByVal strScanProfileName As String, ByVal profileType As ScanProfile.ScanProfileTypeEnum, ByVal importDataSource As ScanConstants.ImportDataSourceEnum, ByVal strDataSourcePathName As String, ByRef objScanProfile As Object, ByRef objHostInfoMgr As Object)

        ' Only stores values; nothing is loaded here. It must run before the form loads, since
        ' Form_Load reads mProfileType, and before the first activation, which uses every stored
        ' field.
        m_strAppPath = strAppPath
        m_strErrorLogFileName = strErrorLogFileName
        mstrScanProfileName = strScanProfileName
        mProfileType = profileType
        Me.mImportDataSource = importDataSource
        mDataSourcePathName = strDataSourcePathName

        mobjScanProfile = objScanProfile
        mobjHostInfoMgr = objHostInfoMgr

    End Sub

    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Call Me.Close()
    End Sub


    Private Sub EntryImportForm_Activate(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        On Error GoTo EventErrHandler
        ' The flag is set before any work, so later activations, such as focus returning to the
        ' window, neither re-import nor add duplicate rows, even when the first load failed.
        If Not Me.m_blnActivate Then

            'Process event once
            Me.m_blnActivate = True

            'Refresh the form
            Call Me.Refresh()

            ' Suspends painting of this window while rows are added; EventExit releases the lock
            ' by passing 0, on both the normal and the error path.
            Call LockWindowUpdate(Me.Handle.ToInt32)

            ' For other sources no import runs here, and the list shows whatever the host info
            ' manager already holds.
            If (Me.mImportDataSource = ScanConstants.ImportDataSourceEnum.ImportDataFromDatabase) Then
                'Load the imported entries
                Me.mobjScanProfile.ImportData(Me.mstrScanProfileName, Me.mProfileType, Me.mobjHostInfoMgr, Me.mImportDataSource, Me.mDataSourcePathName)
            End If

            ' Runs after the import, so the rows reflect the freshly imported data.
            Call LoadImportedEntries(Me.mobjHostInfoMgr, Me.mProfileType)


        End If

EventExit:

        Call LockWindowUpdate(0)

        Exit Sub

' Logs only when an error log file name was supplied, then resumes at EventExit so the window
' update lock is still released.
EventErrHandler:

        If (Not ISEmpty(m_strErrorLogFileName)) Then
            WriteToLogFile(m_strErrorLogFileName, Err.Number, Err.Description, mstrModuleName, "Form_Activate", Nothing)
        End If

        Resume EventExit
    End Sub

    Private Sub Form_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim strTitleText As String
        Dim strBannerText As String

        'Perform other UI initializations
        strTitleText = "Entries Imported"

        'Set this window's banner text
        strBannerText = mconstrBANNER_MSG

        Text = strTitleText
        lblBanner.Text = strBannerText
        'prepare the list view to show the entries
        Me.PrepareImportedEntriesListView(lvwImportedItems, mProfileType)
        'Initialize the form activate flag
        m_blnActivate = False


    End Sub

    Private Sub PrepareImportedEntriesListView(ByRef lvwtoPrepare As System.Windows.Forms.ListView, ByRef tProfileType As ScanProfile.ScanProfileTypeEnum)
        If Not lvwtoPrepare Is Nothing Then
            'clear existing items to avoid duplicates
            lvwtoPrepare.Items.Clear()

            'Set the ListView control's view to report
            lvwtoPrepare.View = System.Windows.Forms.View.Details

            'Allow the user to highlight the entire row only, not just a cell
            lvwtoPrepare.FullRowSelect = True

            'Disable labelediting for sub item control
            lvwtoPrepare.LabelEdit = False

            'Show selected items always highlighted
            lvwtoPrepare.HideSelection = False

            ' Columns are added only for the two imported list types. Widths are fractions of the
            ' control's width: at 400 pixels the first column gets 92 and the second 280.
            If tProfileType = ScanProfile.ScanProfileTypeEnum.spTypeImportedIPAddressList Then

                'Add column header
                lvwtoPrepare.Columns.Add("IP Address")
                lvwtoPrepare.Columns.Add("Host Name")
                'define column widths
                lvwtoPrepare.Columns(0).Width = lvwtoPrepare.Width * 0.23 'ip
                lvwtoPrepare.Columns(1).Width = lvwtoPrepare.Width * 0.7 'host

            ElseIf tProfileType = ScanProfile.ScanProfileTypeEnum.spTypeImportedComputerList Then


                'Add column header
                lvwtoPrepare.Columns.Add("Host Name")
                lvwtoPrepare.Columns.Add("Domain Name")
                'define column widths
                lvwtoPrepare.Columns(0).Width = lvwtoPrepare.Width * 0.23 'NetBIOS Host Name
                lvwtoPrepare.Columns(1).Width = lvwtoPrepare.Width * 0.7 'domain

            End If
        End If
    End Sub


    ''' <summary>
    ''' Walks the host info manager's enumeration with i as its cursor and adds one row per item;
    ''' the loop ends when GetNextHostInfoItem leaves i at -1, and that final call adds no row.
    ''' </summary>
    Private Sub LoadImportedEntries(ByRef olefse As Object, ByVal tProfileType As ScanProfile.ScanProfileTypeEnum)
        Dim i As Short

        On Error GoTo EventErrHandler

        ' A Nothing manager leaves the list empty; the wait cursor is set only in this branch,
        ' while EventExit resets the cursor on every path.
        If Not olefse Is Nothing Then
            'Show the hour glass mouse cursor
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            Dim iD As HostInfoItem
            Dim errorMsg As String
            Dim iErr As Integer
            Dim itemIPAddress As String
            Dim hostName As String
            Dim newResultItem As System.Windows.Forms.ListViewItem

            Dim domainName As String
            ' If the enumeration cannot be opened, no rows are added.
            If olefse.OpenHostInfoEnum(i) Then
                Do
                    iD = olefse.GetNextHostInfoItem(i)
                    If i <> -1 Then
                        itemIPAddress = iD.IPAddress
                        domainName = iD.DomainName
                        hostName = iD.HostName
                        iErr = iD.ErrorNumber
                        errorMsg = iD.ErrorMessage

                        ' Computer list rows use the host name as their text; column 1 holds the
                        ' domain when ErrorNumber is 0, otherwise the prefixed error message.
                        If (tProfileType = ScanProfile.ScanProfileTypeEnum.spTypeImportedComputerList) Then

                            newResultItem = Me.lvwImportedItems.Items.Add(hostName)
                            If (iErr = 0) Then
                                ' A freshly added item holds only its own text as subitem 0, so
                                ' the insert branch is the one that fills column 1.
                                If (newResultItem.SubItems.Count > 1) Then
                                    newResultItem.SubItems.Item(1).Text = domainName
                                Else
                                    newResultItem.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, domainName))
                                End If
                            Else
                                If (newResultItem.SubItems.Count > 1) Then
                                    newResultItem.SubItems.Item(1).Text = "Domain Resolution Error: " + errorMsg
                                Else
                                    newResultItem.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, "Domain Resolution Error: " + errorMsg))

                                End If
                            End If

                        ElseIf (tProfileType = ScanProfile.ScanProfileTypeEnum.spTypeImportedIPAddressList) Then
                            ' IP rows use the address as their text; on success column 1 joins
                            ' domain and host with a backslash, so domain CORP and host PC1 give
                            ' CORP\PC1.
                            newResultItem = Me.lvwImportedItems.Items.Add(itemIPAddress)
                            If (iErr = 0) Then
                                If (newResultItem.SubItems.Count > 1) Then
                                    newResultItem.SubItems.Item(1).Text = domainName + "\" + hostName
                                Else
                                    newResultItem.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, domainName + "\" + hostName))
                                End If
                            Else
                                If (newResultItem.SubItems.Count > 1) Then
                                    newResultItem.SubItems.Item(1).Text = "IP Resolution Error: " + errorMsg
                                Else
                                    newResultItem.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, "IP Resolution Error: " + errorMsg))

                                End If
                            End If

                        End If

                    End If
                Loop Until i = -1
            End If
        End If

EventExit:

        'Show the default mouse cursor
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        Exit Sub

' An error midway through the loop keeps the rows already added; the handler logs under the
' LoadImportedEntries name and the cursor is reset at EventExit.
EventErrHandler:

        If (Not ISEmpty(m_strErrorLogFileName)) Then
            WriteToLogFile(m_strErrorLogFileName, Err.Number, Err.Description, mstrModuleName, "LoadImportedEntries", Nothing)
        End If


        Resume EventExit
    End Sub

End Class
End Namespace
