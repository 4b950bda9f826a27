' Lets the user keep a grid of forest connections (domain controller, user name, status) and
' connect to the selected one. OptionsStrip_ItemClicked adds, edits and deletes entries through
' ADConnectionManager. The OK and Connect buttons start a "Connect" process on the status updater,
' whose ProcessStart handler runs ConnectWithStatusUpdater. That method resolves credentials from
' a saved profile, the forest temp profile table or a password prompt. It then binds, and colours
' the row's status cell. The chosen credentials are left in the shared
' ADConnectionManager.ForestEnumUserName and ForestEnumPassword fields for later forest
' enumeration.
Imports System.DirectoryServices
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Pelvera.Office.Application.UI
Imports Pelvera.Office.Application.WinSecurity

Public Class frmForestManager

#Region " Variables Needed"
#Region "Error Handling"
    ''' <summary>
    ''' Module tag passed to WriteToLog by every handler below, so log entries can be traced to this
    ''' form.
    ''' </summary>
    Public Const MODULE_NAME As String = "NTFSAUDITOR-Main--frmForestManager"
#End Region

    Private m_strDomainToProcess As String = String.Empty
    Private m_strEventId As String = String.Empty

    ''' <summary>
    ''' Declared WithEvents so statusupdater_ProcessStart receives its ProcessStart event; the
    ''' connect work runs from that handler, not directly from the button clicks.
    ''' </summary>
    Private WithEvents statusupdater As New ProcessStatusUpdater(False)

#End Region

#Region "Properties"
    Public Property EventId() As String
        Get
            Return m_strEventId
        End Get
        Set(ByVal value As String)
            m_strEventId = value
        End Set
    End Property

    Public Property DomainToProcess() As String
        Get
            Return m_strDomainToProcess
        End Get
        Set(ByVal value As String)
            m_strDomainToProcess = value
        End Set
    End Property

#End Region

#Region " Private Functions "

#Region "Designer functions"
    ''' <summary>
    ''' Dispatches on the clicked item's Tag string. Edit and delete act only when the grid has rows
    ''' and a selection, and use the selected row's forestDCName cell as the key.
    ''' </summary>
    Private Sub OptionsStrip_ItemClicked(ByVal sender As Object, _
                                         ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) _
    Handles OptionsStrip.ItemClicked
        Dim strDCName As String
        Dim strUserName As String

        If e.ClickedItem.Tag = "newforest" Then
            Call ADConnectionManager.MakeNewForestConnection(dgConnectEntries)
        ElseIf e.ClickedItem.Tag = "editforest" Then
            If dgConnectEntries.Rows.Count > 0 Then
                If dgConnectEntries.SelectedRows.Count > 0 Then
                    strDCName = dgConnectEntries.SelectedRows(0).Cells("forestDCName").Value.ToString
                    Call ADConnectionManager.EditExistingForestConnection(strDCName, dgConnectEntries)
                End If
            End If
        ElseIf e.ClickedItem.Tag = "deleteforest" Then
            If dgConnectEntries.Rows.Count > 0 Then
                If dgConnectEntries.SelectedRows.Count > 0 Then
                    ' Despite its name, strUserName holds the DC name cell, which is the key
                    ' DeleteForestConnectionEntry receives.
                    strUserName = dgConnectEntries.SelectedRows(0).Cells("forestDCName").Value.ToString
                    ' The grid row is removed before DeleteForestConnectionEntry is called, so
                    ' that call sees the grid without the deleted entry.
                    dgConnectEntries.Rows.RemoveAt(dgConnectEntries.SelectedRows(0).Index)
                    Call ADConnectionManager.DeleteForestConnectionEntry(strUserName, dgConnectEntries)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Does not connect directly: StartProcess raises ProcessStart with the name "Connect", which
    ''' leads to ConnectWithStatusUpdater. Exceptions are logged, not shown.
    ''' </summary>
    Private Sub CmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CmdOK.Click
        Try
            statusupdater.StartProcess(Me, "Connect", Nothing)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CmdOK_Click")
        End Try
    End Sub
#End Region

#Region "Connection Functions"

    ''' <summary>
    ''' Connects the selected grid entry. A saved profile for the row's user name is tried first;
    ''' failing that, credentials come from the forest temp profile table or a password prompt. The
    ''' connection is then made in ConnectToServer. Nothing happens when the grid is empty or has no
    ''' selection.
    ''' </summary>
    Public Sub ConnectWithStatusUpdater(ByVal parent As IWin32Window)
        Dim IsLocal As Boolean = False
        Dim strDCName As String

        Dim strUserName As String
        Dim strDCPassword As String
        Try
            ' The shared credentials are cleared first, so a failed or cancelled attempt never
            ' leaves the previous connection's user and password behind. The empty-password test
            ' below also depends on this reset.
            ADConnectionManager.ForestEnumUserName = String.Empty
            ADConnectionManager.ForestEnumPassword = String.Empty

            If dgConnectEntries.Rows.Count > 0 Then
                If dgConnectEntries.SelectedRows.Count > 0 Then
                    strDCName = dgConnectEntries.SelectedRows(0).Cells("forestDCName").Value.ToString
                    strUserName = dgConnectEntries.SelectedRows(0).Cells("forestUserName").Value.ToString

                    strDCPassword = String.Empty
                    ' Profile path: the stored password is used with IsLocal False, and the
                    ' password dialog is never shown. Unlike ConnectToServer, this path does not
                    ' call SaveInForestTempTable.
                    If ProfileManagment.IsProfileExists(strUserName) = True Then
                        strDCPassword = ProfileManagment.GetPasswordForProfile(strUserName)
                        If ADConnectionManager.MakeForestBinding(strDCName, strUserName, strDCPassword, False, statusupdater.UpdaterUI) = True Then
                            dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Value = "Connected"
                            dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Style.ForeColor = Drawing.Color.Green

                            ' The shared credentials are set only after a successful bind; on
                            ' failure they stay empty.
                            ADConnectionManager.ForestEnumUserName = strUserName
                            ADConnectionManager.ForestEnumPassword = strDCPassword

                            Call ADConnectionManager.UpdateForestConnectionTable(strDCName, "Connected")
                        Else
                            dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Value = "Not Connected"
                            dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Style.ForeColor = Drawing.Color.Red
                        End If
                    Else
                        Dim frmPassword As frmPasswordConnect
                        Dim drTemp As DataRow

                        ' IsLocal is handed to this lookup. A matching temp table row below can
                        ' still force it to True.
                        Call ADConnectionManager.FindLogonContextFromForestConnectionTable(strDCName, IsLocal)
                        ADConnectionManager.ForestEnumUserName = strUserName
                        If Not ADConnectionManager.ForestTempProfileTable Is Nothing Then
                            If ADConnectionManager.ForestTempProfileTable.Rows.Count > 0 Then
                                ' Rows.Find looks the row up by the table's primary key, here the
                                ' DC name. Columns 1 to 3 hold the user name, the password and a
                                ' local flag. The flag counts as set when it reads "TRUE" in any
                                ' letter case, e.g. "true".
                                drTemp = ADConnectionManager.ForestTempProfileTable.Rows.Find(strDCName)
                                If Not drTemp Is Nothing Then
                                    ADConnectionManager.ForestEnumUserName = drTemp(1).ToString
                                    ADConnectionManager.ForestEnumPassword = drTemp(2).ToString
                                    If String.Equals(drTemp(3).ToString, "TRUE", StringComparison.InvariantCultureIgnoreCase) = True Then
                                        IsLocal = True
                                    End If
                                End If
                            End If
                        End If

                        ' Non-local connections prompt only when no password came from the temp
                        ' table. If the dialog is cancelled the password stays empty, and the
                        ' check at the next If skips the connect attempt entirely. The status cell
                        ' then stays as it was.
                        If IsLocal = False Then
                            If String.IsNullOrEmpty(ADConnectionManager.ForestEnumPassword) = True Then
                                frmPassword = New frmPasswordConnect(strDCName, strUserName)
                                frmPassword.IsForestEnum = True
                                If frmPassword.ShowDialog(statusupdater.UpdaterUI) = System.Windows.Forms.DialogResult.OK Then
                                    ADConnectionManager.ForestEnumUserName = strUserName
                                    ' The typed password is taken as entered, so leading and
                                    ' trailing spaces are kept.
                                    ADConnectionManager.ForestEnumPassword = frmPassword.txtPassword.Text
                                End If
                                ' The dialog is disposed explicitly because ShowDialog does not
                                ' dispose a form when it closes.
                                frmPassword.Dispose()
                            End If
                        End If

                        ' Local connections go ahead with whatever credentials are set, even empty
                        ' ones. Non-local ones need both a user name and a password.
                        If IsLocal = False Then
                            If String.IsNullOrEmpty(ADConnectionManager.ForestEnumUserName) = False AndAlso String.IsNullOrEmpty(ADConnectionManager.ForestEnumPassword) = False Then
                                ConnectToServer(strDCName, IsLocal, parent)
                            End If
                        Else
                            ConnectToServer(strDCName, IsLocal, parent)
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            ' Err.Number and Err.Description reflect the caught exception here, so the log gets
            ' its code and message.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectWithStatusUpdater")
        End Try

    End Sub

    ''' <summary>
    ''' IsProcessedConnection may set DialogResult to Retry before the form closes. A caller showing
    ''' this form modally can therefore tell "already connected" apart from a plain cancel.
    ''' </summary>
    Private Sub CmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        Call IsProcessedConnection()
        Me.Close()
    End Sub
#End Region

#Region "Form Load and Resize"
    ''' <summary>
    ''' Runs on each activation, so the Edit/Delete items follow the row count after another dialog
    ''' has added or removed entries.
    ''' </summary>
    Private Sub frmConnectionManager_Activated(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Activated

        Try

            Call InvalidateEditItems()

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "frmConnectionManager_Activated")
        End Try

    End Sub

    Private Sub frmConnectionManager_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim intConnectionId As Long = 0
        Dim blnResult As Boolean = False

        Try

            ' The grid is filled before InvalidateEditItems, since that method enables Edit/Delete
            ' from the row count.
            Call ADConnectionManager.LoadExistingForestConnection(dgConnectEntries)

            Call InvalidateEditItems()

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "frmConnectionManager_Load")
        End Try

    End Sub

#End Region

#End Region

#Region "Process Status Updater "
    ''' <summary>
    ''' Turns on marquee progress and posts a "Connecting" message, then runs the work matching the
    ''' process name. Only "Connect" is handled; any other name just leaves the marquee showing. The
    ''' updater's UI window becomes the owner of prompts and of the bind.
    ''' </summary>
    Private Sub statusupdater_ProcessStart(ByVal sender As Object, ByVal e As Pelvera.Office.Application.UI.ProcessStartEventArgs) Handles statusupdater.ProcessStart
        statusupdater.MarqueeStyle = True
        statusupdater.OnProcessStatusUpdate("Connecting.....")
        Dim proccessing As String = e.ProcessName
        Select Case proccessing
            Case "Connect"
                ConnectWithStatusUpdater(statusupdater.UpdaterUI)
        End Select
    End Sub
#End Region

#Region " Constructor "
    ''' <summary>
    ''' InitializeComponent must run first, because every handler here uses designer controls such
    ''' as dgConnectEntries.
    ''' </summary>
    Public Sub New()
        Call InitializeComponent()
    End Sub
#End Region

#Region "Options Manager Functions"

#Region "Domain Status"
    'Contains Functions to control On/Off state of the Connect Functionality in the Main Screen
    Public Function DisableConnect() As Boolean
        ' Returns True only when DomainToProcess matches the DomainName cell, ignoring case. For
        ' example, "Sales" matches "SALES". The cell checked is the selected row's; if that cell
        ' is Nothing and the grid has exactly one row, row 0 is checked instead. An empty
        ' DomainToProcess, an empty grid, no selection or an exception all give False.
        Dim strDomainName As String = String.Empty
        Dim isDisabled As Boolean = False
        Try
            If String.IsNullOrEmpty(DomainToProcess) = False Then
                If dgConnectEntries.Rows.Count > 0 Then
                    If dgConnectEntries.SelectedRows.Count > 0 Then
                        If dgConnectEntries.SelectedRows(0).Cells("DomainName").Value Is Nothing = False Then
                            strDomainName = dgConnectEntries.SelectedRows(0).Cells("DomainName").Value.ToString
                            If String.IsNullOrEmpty(strDomainName) = False Then
                                If String.Equals(DomainToProcess, strDomainName, StringComparison.InvariantCultureIgnoreCase) = True Then
                                    isDisabled = True
                                End If
                            End If
                        ElseIf dgConnectEntries.Rows.Count = 1 Then
                            If dgConnectEntries.Rows(0).Cells("DomainName").Value Is Nothing = False Then
                                strDomainName = dgConnectEntries.Rows(0).Cells("DomainName").Value.ToString
                                If String.IsNullOrEmpty(strDomainName) = False Then
                                    If String.Equals(DomainToProcess, strDomainName, StringComparison.InvariantCultureIgnoreCase) = True Then
                                        isDisabled = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "DisableConnect")
        End Try

        ' Assigning the function name sets the return value. It runs after the Try block, so a
        ' logged exception still returns whatever isDisabled held by then.
        DisableConnect = isDisabled
    End Function
#End Region

#Region "Connection Functions"
    ''' <summary>
    ''' Binds with the shared credentials and then marks the selected row green/Connected or red/Not
    ''' Connected. A selected row must exist, because the status cell is written through
    ''' SelectedRows(0).
    ''' </summary>
    Public Sub ConnectToServer(ByVal strDCName As String, ByVal IsLocal As Boolean, ByVal parent As IWin32Window)

        Try

            If ADConnectionManager.MakeForestBinding(strDCName, ADConnectionManager.ForestEnumUserName, ADConnectionManager.ForestEnumPassword, IsLocal, parent) = True Then
                dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Value = "Connected"
                dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Style.ForeColor = Drawing.Color.Green

                ' Records the DC, credentials and local flag, the same four values
                ' ConnectWithStatusUpdater reads back from ForestTempProfileTable. A later connect
                ' to this DC can then skip the password prompt.
                Call ADConnectionManager.SaveInForestTempTable(strDCName, ADConnectionManager.ForestEnumUserName, ADConnectionManager.ForestEnumPassword, IsLocal)

                Call ADConnectionManager.UpdateForestConnectionTable(strDCName, "Connected")
            Else
                dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Value = "Not Connected"
                dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Style.ForeColor = Drawing.Color.Red
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectToServer")
        End Try

    End Sub

#End Region

#Region "Validate Button Images"

    ''' <summary>
    ''' Called from the grid's Paint handler, so OK is enabled again on every repaint regardless of
    ''' the selection.
    ''' </summary>
    Public Sub InValidateConnectionButton()
        Try

            Me.CmdOK.Enabled = True

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "InValidateConnectionButton")
        End Try

    End Sub

#End Region

#Region "Validate Edit Ite,"
    ''' <summary>
    ''' Edit and Delete are enabled exactly when the grid has at least one row; no selection is
    ''' required.
    ''' </summary>
    Public Sub InvalidateEditItems()
        Try

            If dgConnectEntries.Rows.Count > 0 Then

                Me.EditForest.Enabled = True
                Me.DeleteForest.Enabled = True

            Else

                Me.EditForest.Enabled = False
                Me.DeleteForest.Enabled = False

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "InvalidateEditItems")
        End Try
    End Sub
#End Region

#Region "Select the Domain in the Status Grid"
    ''' <summary>
    ''' Paint fires often, so the button states track row changes without each add, edit or delete
    ''' having to refresh them.
    ''' </summary>
    Private Sub dgConnectEntries_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles dgConnectEntries.Paint
        Call InValidateConnectionButton()
        Call InvalidateEditItems()
    End Sub


#End Region

#Region "Get Select Domain Status"
    ''' <summary>
    ''' The parameters shadow the form's own grid and DomainToProcess, so the caller chooses which
    ''' grid and name to use. The first cell in any row equal to the name marks that row as
    ''' selected. For example, a match in row 2 selects row 2. When nothing matches, or the name is
    ''' empty, intConnectionId stays 0 and row 0 is selected.
    ''' </summary>
    Public Sub GetSelectDomainStatus(ByVal dgConnectEntries As DataGridView, ByVal DomainToProcess As String)
        Dim intConnectionId As Long = 0
        Dim blnResult As Boolean = False

        Try

            If dgConnectEntries.Rows.Count > 0 Then

                If String.IsNullOrEmpty(DomainToProcess) = False Then

                    For i As Integer = 0 To dgConnectEntries.Rows.Count - 1
                        For Each cell As DataGridViewCell In dgConnectEntries.Rows(i).Cells
                            If cell.Value = DomainToProcess Then
                                intConnectionId = i
                                blnResult = True
                                Exit For
                            End If
                        Next
                        ' Exit For above leaves only the inner cell loop, so this flag also stops
                        ' the outer row loop at the first match.
                        If blnResult = True Then Exit For
                    Next

                End If

                dgConnectEntries.Rows(intConnectionId).Selected = True

            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetSelectDomainStatus")
        End Try
    End Sub
#End Region

#Region "Connect  Data Sources on close"
    ''' <summary>
    ''' Follows the same credential resolution as ConnectWithStatusUpdater. A successful profile
    ''' bind here also sets DialogResult OK and closes the form. The temp table and prompt paths
    ''' connect through ConnectToServer, which leaves the form open.
    ''' </summary>
    Public Sub ConnectForClose()
        Dim IsLocal As Boolean = False
        Dim strDCName As String

        Dim strUserName As String
        Dim strDCPassword As String

        Try
            ADConnectionManager.ForestEnumUserName = String.Empty
            ADConnectionManager.ForestEnumPassword = String.Empty

            If dgConnectEntries.Rows.Count > 0 Then
                If dgConnectEntries.SelectedRows.Count > 0 Then
                    strDCName = dgConnectEntries.SelectedRows(0).Cells("forestDCName").Value.ToString
                    strUserName = dgConnectEntries.SelectedRows(0).Cells("forestUserName").Value.ToString


                    strDCPassword = String.Empty
                    If ProfileManagment.IsProfileExists(strUserName) = True Then
                        strDCPassword = ProfileManagment.GetPasswordForProfile(strUserName)
                        If ADConnectionManager.MakeForestBinding(strDCName, strUserName, strDCPassword, False, statusupdater.UpdaterUI) = True Then
                            dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Value = "Connected"
                            dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Style.ForeColor = Drawing.Color.Green

                            ADConnectionManager.ForestEnumUserName = strUserName
                            ADConnectionManager.ForestEnumPassword = strDCPassword

                            Call ADConnectionManager.UpdateForestConnectionTable(strDCName, "Connected")

                            ' Setting DialogResult before Close lets a caller of ShowDialog see OK
                            ' once the form closes.
                            DialogResult = System.Windows.Forms.DialogResult.OK
                            Me.Close()
                        Else
                            dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Value = "Not Connected"
                            dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Style.ForeColor = Drawing.Color.Red
                        End If
                    Else
                        Dim frmPassword As frmPasswordConnect
                        Dim drTemp As DataRow

                        Call ADConnectionManager.FindLogonContextFromForestConnectionTable(strDCName, IsLocal)
                        ADConnectionManager.ForestEnumUserName = strUserName
                        If Not ADConnectionManager.ForestTempProfileTable Is Nothing Then
                            If ADConnectionManager.ForestTempProfileTable.Rows.Count > 0 Then
                                drTemp = ADConnectionManager.ForestTempProfileTable.Rows.Find(strDCName)
                                If Not drTemp Is Nothing Then
                                    ADConnectionManager.ForestEnumUserName = drTemp(1).ToString
                                    ADConnectionManager.ForestEnumPassword = drTemp(2).ToString
                                    If String.Equals(drTemp(3).ToString, "TRUE", StringComparison.InvariantCultureIgnoreCase) = True Then
                                        IsLocal = True
                                    End If
                                End If
                            End If
                        End If

                        If IsLocal = False Then
                            If String.IsNullOrEmpty(ADConnectionManager.ForestEnumPassword) = True Then
                                frmPassword = New frmPasswordConnect(strDCName, strUserName)
                                frmPassword.IsForestEnum = True
                                If frmPassword.ShowDialog(statusupdater.UpdaterUI) = System.Windows.Forms.DialogResult.OK Then
                                    ADConnectionManager.ForestEnumUserName = strUserName
                                    ADConnectionManager.ForestEnumPassword = frmPassword.txtPassword.Text
                                End If
                                frmPassword.Dispose()
                            End If
                        End If

                        If IsLocal = False Then
                            If String.IsNullOrEmpty(ADConnectionManager.ForestEnumUserName) = False AndAlso String.IsNullOrEmpty(ADConnectionManager.ForestEnumPassword) = False Then
                                ' Here the owner window is Me.Parent instead of the status
                                ' updater's UI.
                                Call ConnectToServer(strDCName, IsLocal, Me.Parent)
                            End If
                        Else
                            Call ConnectToServer(strDCName, IsLocal, Me.Parent)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectForClose")
        End Try

    End Sub
#End Region

#Region "Is Processed Connection"
    ''' <summary>
    ''' Does something only when a domain to process is set and ADConnectionManager reports its
    ''' controller as connected. In that case the credentials stored for that domain are copied into
    ''' the shared enumeration fields, and DialogResult is set to Retry. Otherwise DialogResult is
    ''' left alone.
    ''' </summary>
    Public Sub IsProcessedConnection()
        Dim strUserName As String = String.Empty
        Dim strPassword As String = String.Empty
        Try
            If String.IsNullOrEmpty(m_strDomainToProcess) = False Then

                If ADConnectionManager.IsDomainControlerConnected(m_strDomainToProcess, strUserName) = True Then

                    ' The shared fields are cleared before the lookup, so they never keep another
                    ' connection's credentials if the lookup fills nothing.
                    ADConnectionManager.ForestEnumUserName = String.Empty
                    ADConnectionManager.ForestEnumPassword = String.Empty

                    ADConnectionManager.FindCredentialsofForestConnectionManager(m_strDomainToProcess, strUserName, strPassword)

                    ADConnectionManager.ForestEnumUserName = strUserName
                    ADConnectionManager.ForestEnumPassword = strPassword

                    Me.DialogResult = System.Windows.Forms.DialogResult.Retry

                End If

            End If


        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsProcessedConnection")
        End Try
    End Sub
#End Region

#End Region

#Region "Edit Options"
    ''' <summary>
    ''' Editing is carried out in OptionsStrip_ItemClicked when the clicked item's Tag is
    ''' "editforest".
    ''' </summary>
    Private Sub EditForest_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EditForest.Click
    End Sub
#End Region

#Region "Connect"
    ''' <summary>
    ''' Starts the same "Connect" process as the OK button, but without a Try block around
    ''' StartProcess.
    ''' </summary>
    Private Sub Connect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Connect.Click
        statusupdater.StartProcess(Me, "Connect", Nothing)
    End Sub
#End Region

#Region "New Forest"
    Private Sub newforest_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NewForest.Click
    End Sub
#End Region
End Class
