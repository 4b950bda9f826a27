Option Strict Off
Option Explicit On
Imports NTFSAuditorDomainScanner
Namespace DomainTreeForms
''' <summary>
''' Lists the domains queued for scanning and the domains whose queuing failed, one row per
''' dictionary key. The rows are filled once, on the first activation.
''' </summary>
Friend Class DomainImportForm
    '********************************************************************************************************************************************
    'Description:   The DomainImportForm window is used to view the list of domains imported.
    '********************************************************************************************************************************************
    Const mstrModuleName As String = "frmViewImportedDomainItems"
    '*** Window banner message
    Const mconstrBANNER_MSG As String = "This window shows the list of domains imported."
    '*** Window members
    Private m_blnActivate As Boolean 'is this event being processed first time?
    Private mProfileType As ScanConstants.ImportDataSourceEnum
    Private m_strAppPath As String
    Private m_strErrorLogFileName As String
    Private mstrScanProfileName As String
    Private mstrScanProfileNameDisplay As String

    Private mqueuedDomainList As New Dictionary(Of String, String)
    Private mcontainersWithErrors As New Dictionary(Of String, String)

    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Call Me.Close()
    End Sub


    Private Sub DomainImportForm_Activate(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        On Error GoTo EventErrHandler
        If Not Me.m_blnActivate Then

            'Process event once
            Me.m_blnActivate = True

            'Refresh the form
            Call Me.Refresh()

            ' Stops the window from repainting while rows are added. Every path leaves through
            ' EventExit, which releases the lock by passing 0.
            Call LockWindowUpdate(Me.Handle.ToInt32)

            If (Me.mProfileType = ScanConstants.ImportDataSourceEnum.ImportDataFromDatabase) Then
            End If

            ' Queued domains are listed first, then the failed ones. A domain present in both
            ' dictionaries gets two rows.
            Call PrepareImportedEntriesListView(Me.lvwImportedItems, Nothing)
            Call LoadImportedEntries(mqueuedDomainList, mcontainersWithErrors)

        End If

' Reached after normal completion and after Resume from the handler, so the lock is released even
' when loading fails. Later activations skip loading but still pass 0 here.
EventExit:

        Call LockWindowUpdate(0)

        Exit Sub

EventErrHandler:

        ' With no log file name the error is dropped without any message.
        If (Not ISEmpty(m_strErrorLogFileName)) Then
            WriteToLogFile(m_strErrorLogFileName, Err.Number, Err.Description, mstrModuleName, "Form_Activate", Nothing)
        End If

        Resume EventExit
    End Sub

    ''' <summary>
    ''' Resetting the flag here lets the first Activated event load the rows.
    ''' </summary>
    Private Sub Form_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim strTitleText As String
        Dim strBannerText As String

        'Perform other UI initializations
        strTitleText = "Domains Imported"

        'Set this window's banner text
        strBannerText = mconstrBANNER_MSG

        Text = strTitleText
        lblBanner.Text = strBannerText

        'Initialize the form activate flag
        m_blnActivate = False

    End Sub

    ''' <summary>
    ''' Clears rows so a repeat call cannot duplicate them, and ignores a Nothing list view. It also
    ''' adds the domain and status columns.
    ''' </summary>
    Private Sub PrepareImportedEntriesListView(ByRef lvwtoPrepare As System.Windows.Forms.ListView, ByRef tProfileType As ScanProfile.ScanProfileTypeEnum)

        If Not lvwtoPrepare Is Nothing Then

            'clear existing items to avoid duplicates
            lvwtoPrepare.Items.Clear()

            'Set the ListView control's view to report
            lvwtoPrepare.View = System.Windows.Forms.View.Details

            'Add the domain and status columns, sized to their headers
            lvwtoPrepare.Columns.Clear()
            lvwtoPrepare.Columns.Add("Domain", -2, System.Windows.Forms.HorizontalAlignment.Left)
            lvwtoPrepare.Columns.Add("Status", -2, System.Windows.Forms.HorizontalAlignment.Left)

            'Allow the user to highlight the entire row only, not just a cell
            lvwtoPrepare.FullRowSelect = True

            'Disable labelediting for sub item control
            lvwtoPrepare.LabelEdit = False

            'Show selected items always highlighted
            lvwtoPrepare.HideSelection = False

        End If
    End Sub


    Private Sub LoadImportedEntries(ByRef queuedDomainList As Dictionary(Of String, String), ByRef containersWithErrors As Dictionary(Of String, String))
        Dim newResultItem As System.Windows.Forms.ListViewItem
        Dim errMsg As String
        Dim domainName As String

        ' Any error stops the loops. Rows added so far stay, and the cursor is restored at
        ' EventExit.
        On Error GoTo EventErrHandler

        'Show the hour glass mouse cursor
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ' *** Process the list of domains that are queued to be scanned
        For Each domainName In queuedDomainList.Keys
            newResultItem = Me.lvwImportedItems.Items.Add(domainName)
            If (newResultItem.SubItems.Count > 1) Then
                newResultItem.SubItems.Item(1).Text = domainName
            Else
                ' A row just created by Items.Add holds only its label sub-item, so this branch
                ' runs and the status becomes the second sub-item, e.g. "Success".
                newResultItem.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, "Success"))
            End If

        Next
        '*** Process the list of domains that are queued to be scanned

        ' *** Process the containers with errors during queuing
        For Each domainName In containersWithErrors.Keys
            newResultItem = Me.lvwImportedItems.Items.Add(domainName)

            ' The key comes from Keys, so the lookup always finds it. A stored Nothing message
            ' concatenates as an empty string, giving "Error: ".
            errMsg = String.Empty
            containersWithErrors.TryGetValue(domainName, errMsg)

            If (newResultItem.SubItems.Count > 1) Then
                newResultItem.SubItems.Item(1).Text = domainName
            Else
                newResultItem.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, "Error: " + errMsg))
            End If

        Next
        '*** Process the containers with errors during queuing

EventExit:

        'Show the default mouse cursor
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        Exit Sub

EventErrHandler:

        If (Not ISEmpty(m_strErrorLogFileName)) Then
            WriteToLogFile(m_strErrorLogFileName, Err.Number, Err.Description, mstrModuleName, "LoadImportedEntries", Nothing)
        End If


        Resume EventExit
    End Sub

End Class
End Namespace
