' Lets the user pick a domain connection from a grid, work out credentials for it, bind, and then
' close with a result the caller can read. ADConnectionManager loads the entries into
' dgConnectEntries. The user name and password that are found end up in the shared
' ADConnectionManager.ServerEnumUserName and ServerEnumPassword; each connect path clears these
' first and fills them as it goes. The OK button starts the statusupdater process named "Connect",
' and its ProcessStart handler runs the connect path with the updater's window as owner.
' Credentials come from a saved profile first, then TempProfileTable, then a password prompt, and
' ConnectToServer or its non-closing variant does the final bind.
Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory
Imports Pelvera.Office.Application.UI
Public Class frmConnectionManager
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Passed as the source name to every WriteToLog call in this form, so log entries can be
    ''' traced back to it.
    ''' </summary>
    Public Const MODULE_NAME As String = "NTFSAUDITOR-Main--frmConnectionManager"

    ''' <summary>
    ''' Backs DomainToProcess and starts as String.Empty. An empty value means no particular domain
    ''' was requested, which puts the form in its general management mode in Load and Activated.
    ''' </summary>
    Private strDomainToProcess As String
    ''' <summary>
    ''' Backs EventId; this form only stores and returns it.
    ''' </summary>
    Private m_EventID As String



    ''' <summary>
    ''' Declared WithEvents, so the ProcessStart handler is attached when the constructor assigns
    ''' it. Its UpdaterUI window is the owner for the password prompts and binds started from the OK
    ''' button.
    ''' </summary>
    Private WithEvents statusupdater As Pelvera.Office.Application.UI.ProcessStatusUpdater
    Public Property EventId() As String
        Get
            Return m_EventID
        End Get
        Set(ByVal Value As String)
            m_EventID = Value
        End Set
    End Property
    ''' <summary>
    ''' The caller sets this before showing the form to request one domain. Load, Activated,
    ''' DisableConnect and IsProcessedConnection read it, directly or through the backing field.
    ''' </summary>
    Public Property DomainToProcess() As String
        Get
            Return strDomainToProcess
        End Get
        Set(ByVal value As String)
            strDomainToProcess = value
        End Set
    End Property
    ''' <summary>
    ''' Dispatches toolbar items by comparing their Tag with a fixed string; an item whose Tag
    ''' matches none of the three does nothing here.
    ''' </summary>
    Private Sub ToolStrip1_ItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles OptionsStrip.ItemClicked

        Dim strDomainName, strDescription As String

        Try
            If e.ClickedItem.Tag = "newconnection" Then
                ADConnectionManager.MakeNewConnection(dgConnectEntries)
            ElseIf e.ClickedItem.Tag = "editconnection" Then
                ' Edit and delete act only on the first selected row. They do nothing when the
                ' grid is empty or no row is selected, and Rows.Count is checked before
                ' SelectedRows is touched.
                If dgConnectEntries.Rows.Count > 0 Then
                    If dgConnectEntries.SelectedRows.Count > 0 Then
                        strDomainName = dgConnectEntries.SelectedRows(0).Cells("DomainName").Value.ToString
                        ADConnectionManager.EditExistingConnection(strDomainName, dgConnectEntries)
                    End If
                End If
            ElseIf e.ClickedItem.Tag = "deleteconnection" Then
                If dgConnectEntries.Rows.Count > 0 Then
                    If dgConnectEntries.SelectedRows.Count > 0 Then
                        ' The domain name is read before RemoveAt because, once the row is
                        ' removed, SelectedRows no longer returns it and the name could not be
                        ' recovered.
                        strDescription = dgConnectEntries.SelectedRows(0).Cells("DomainName").Value.ToString
                        ' The grid row goes first; DeleteConnectionEntry then receives the
                        ' captured name together with the already-updated grid.
                        dgConnectEntries.Rows.RemoveAt(dgConnectEntries.SelectedRows(0).Index)
                        ADConnectionManager.DeleteConnectionEntry(strDescription, dgConnectEntries)
                    End If
                End If
            End If
        Catch ex As Exception
            ' Inside the Catch, the VB Err object holds the number and description of the caught
            ' exception, so the failure is logged and not raised to the toolstrip.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ToolStrip1_ItemClicked")
        End Try
    End Sub

    ''' <summary>
    ''' Works out credentials for the selected row and binds, closing the form with OK on success.
    ''' The order is: a saved profile named by the row's UserName, then the TempProfileTable cache,
    ''' then a password prompt. When no row is selected, the only effect is clearing the shared
    ''' credentials.
    ''' </summary>
    Public Sub ConnectWithStatusUpdater(ByVal parent As System.Windows.Forms.IWin32Window)


        Dim IsLocal As Boolean = False
        Dim strMessage As String = String.Empty
        Try
            ' Clearing both shared values first stops credentials from an earlier domain leaking
            ' into this one. The later empty-password test relies on the password staying empty
            ' unless the cache supplies one.
            ADConnectionManager.ServerEnumUserName = String.Empty
            ADConnectionManager.ServerEnumPassword = String.Empty

            If dgConnectEntries.Rows.Count > 0 Then
                If dgConnectEntries.SelectedRows.Count > 0 Then
                    Dim strDomainName As String = dgConnectEntries.SelectedRows(0).Cells("DomainName").Value.ToString
                    Dim strUserName As String = dgConnectEntries.SelectedRows(0).Cells("UserName").Value.ToString
                    Dim strPassword As String = String.Empty
                    ' A matching profile takes priority. Its stored password is used, and the bind
                    ' is made non-local by passing False.
                    If ProfileManagment.IsProfileExists(strUserName) = True Then
                        strPassword = ProfileManagment.GetPasswordForProfile(strUserName)
                        If ADConnectionManager.MakeBinding(strDomainName, strUserName, strPassword, False, statusupdater.UpdaterUI, strMessage) = True Then
                            dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Value = "Connected"
                            dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Style.ForeColor = System.Drawing.Color.Green
                            ' The profile credentials are published to the shared properties only
                            ' after a successful bind, so a failed bind leaves them empty.
                            ADConnectionManager.ServerEnumUserName = strUserName
                            ADConnectionManager.ServerEnumPassword = strPassword
                            ADConnectionManager.UpdateConnectionTable(strDomainName, "Connected")
                            ' DialogResult is set to OK before Close so that the code which showed
                            ' this form as a dialog sees the success.
                            Me.DialogResult = System.Windows.Forms.DialogResult.OK
                            Me.Close()
                        Else
                            dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Value = "Not Connected"
                            dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Style.ForeColor = System.Drawing.Color.Red
                        End If
                    Else
                        ' Without a profile, the connection table is asked for the logon context,
                        ' and the row's UserName becomes the default user.
                        ADConnectionManager.FindLogonContextFromConnectionTable(strDomainName, IsLocal)
                        ADConnectionManager.ServerEnumUserName = strUserName
                        ' When TempProfileTable exists and has rows, Rows.Find looks up the domain
                        ' by the table's primary key. A table without a primary key makes Find
                        ' throw, and that exception ends up in the log below.
                        If ADConnectionManager.TempProfileTable Is Nothing = False Then
                            If ADConnectionManager.TempProfileTable.Rows.Count > 0 Then
                                Dim DRow As DataRow = ADConnectionManager.TempProfileTable.Rows.Find(strDomainName)
                                If DRow Is Nothing = False Then
                                    ' Columns are read by position: 1, 2 and 3 hold the user,
                                    ' password and local flag, in the same order ConnectToServer
                                    ' passes them to SaveInTempTable. A cached row overrides the
                                    ' row's UserName.
                                    ADConnectionManager.ServerEnumUserName = DRow.Item(1).ToString
                                    ADConnectionManager.ServerEnumPassword = DRow.Item(2).ToString
                                    ' Only the text "TRUE" in any letter case marks the context
                                    ' local: "true" matches, "1" or "Yes" do not. A match can only
                                    ' switch IsLocal on, never off.
                                    If String.Equals(DRow.Item(3).ToString, "TRUE", StringComparison.InvariantCultureIgnoreCase) Then
                                        IsLocal = True
                                    End If
                                End If
                            End If
                        End If
                        ' The prompt appears only for a non-local context that got no password
                        ' from the cache. If the prompt is cancelled, the password stays empty.
                        If IsLocal = False Then
                            If String.IsNullOrEmpty(ADConnectionManager.ServerEnumPassword) = True Then
                                Using objPasswordConnect As New frmPasswordConnect(strDomainName, strUserName)

                                If objPasswordConnect.ShowDialog(statusupdater.UpdaterUI) = Windows.Forms.DialogResult.OK Then
                                    ADConnectionManager.ServerEnumUserName = strUserName
                                    ' The typed password is taken as entered, so leading and
                                    ' trailing spaces are kept.
                                    ADConnectionManager.ServerEnumPassword = objPasswordConnect.txtPassword.Text
                                End If
                                End Using
                            End If
                        End If
                        ' A non-local bind needs both a user name and a password; if either is
                        ' empty, nothing is bound and the form stays open with the row's status
                        ' unchanged. A local context goes to ConnectToServer whatever credentials
                        ' were found.
                        If IsLocal = False Then
                            If Not String.IsNullOrEmpty(ADConnectionManager.ServerEnumUserName) AndAlso Not String.IsNullOrEmpty(ADConnectionManager.ServerEnumPassword) Then
                                ConnectToServer(strDomainName, IsLocal, parent)
                            End If
                        Else
                            ConnectToServer(strDomainName, IsLocal, parent)
                        End If

                    End If
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectWithStatusUpdater")
        End Try
    End Sub
    ''' <summary>
    ''' Before closing, checks whether the requested domain is already connected, so the caller can
    ''' receive Retry plus that domain's credentials instead of whatever result Close leaves.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        IsProcessedConnection()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs each time the form gains focus, for example after a child dialog closes. This
    ''' re-selects the requested domain and re-evaluates the edit items against the current grid.
    ''' </summary>
    Private Sub frmConnectionManager_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Try
            ADConnectionManager.SelectDomainInGrid(dgConnectEntries, DomainToProcess)
            InvalidateEditItems()
            ' With no requested domain, the form acts as a manager: toolbar Connect is enabled and
            ' OK is hidden. With a requested domain, OK is shown and toolbar Connect is disabled,
            ' so connecting goes through OK and the status updater.
            If String.IsNullOrEmpty(DomainToProcess) = True Then
                tsbConnect.Enabled = True
                CmdOK.Visible = False
            Else
                tsbConnect.Enabled = False
                CmdOK.Visible = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "frmConnectionManager_Activated")
        End Try
    End Sub

    Private Sub frmConnectionManager_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim lngCount As Long = 0
        Dim IsLocal As Boolean = False
        Try
            If String.IsNullOrEmpty(DomainToProcess) = False Then
                ' For example, DomainToProcess ALPHA gives the title "Connection credentials for
                ' 'ALPHA'".
                Me.Text = "Connection credentials for" & Space(1) & "'" & DomainToProcess & "'"
            Else
                Me.Text = "Domain Credentials"
            End If
            lblDescription.Text = "Manage alternate credentials for Domain / Directory Servers. The application by default uses the currently logged on user context to enumerate computers and shares" & _
                        " and to collect NTFS permissions data. If you want to specify alternate Domain Administrator credentials you may do so by clicking on the 'Add " & _
                        "' button below. Click 'Add domains from forest' option to enumerate domains from a different forest and then supply necessary credentials for the selected domain."

            ' The grid is filled before selecting because SelectDomainInGrid and
            ' InvalidateEditItems work on the rows it contains.
            ADConnectionManager.LoadExistingConnection(dgConnectEntries)
            ADConnectionManager.SelectDomainInGrid(dgConnectEntries, DomainToProcess)
            InvalidateEditItems()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "frmConnectionManager_Load")
        End Try
    End Sub


    ''' <summary>
    ''' Raised by statusupdater.StartProcess. It switches on a marquee with a status text, then
    ''' routes on the process name, passing the updater's window as owner so prompts and binds sit
    ''' over it. Any other name only shows the status text.
    ''' </summary>
    Private Sub statusupdater_ProcessStart(ByVal sender As Object, ByVal e As Pelvera.Office.Application.UI.ProcessStartEventArgs) Handles statusupdater.ProcessStart


        statusupdater.MarqueeStyle = True
        statusupdater.OnProcessStatusUpdate("Connecting.....")

        Select Case e.ProcessName
            Case "Connect"


                ConnectWithStatusUpdater(statusupdater.UpdaterUI)
            Case "ConnectDom"

                ConnectWithStatusUpdaterForPresentDomains(statusupdater.UpdaterUI)


        End Select
    End Sub
    ''' <summary>
    ''' The fields are set before InitializeComponent, so both strings start as String.Empty and
    ''' statusupdater, with its ProcessStart handler attached through WithEvents, exists before the
    ''' controls are created.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.strDomainToProcess = String.Empty
        Me.m_EventID = String.Empty
        Me.statusupdater = New Pelvera.Office.Application.UI.ProcessStatusUpdater(False)
        Me.InitializeComponent()

    End Sub
    ''' <summary>
    ''' Returns True only when a domain was requested and the selected row's DomainName equals it,
    ''' ignoring case; InValidateConnectionButton turns True into an enabled OK button. For example,
    ''' requested "alpha" with "ALPHA" selected gives True, while "BETA" selected, or no requested
    ''' domain, gives False.
    ''' </summary>
    Public Function DisableConnect() As Boolean
        Dim strDomainName As String = String.Empty
        DisableConnect = False
        Try
            If String.IsNullOrEmpty(DomainToProcess) = False Then
                If dgConnectEntries.Rows.Count > 0 Then
                    If dgConnectEntries.SelectedRows.Count > 0 Then
                        If dgConnectEntries.SelectedRows(0).Cells("DomainName").Value Is Nothing = False Then
                            strDomainName = dgConnectEntries.SelectedRows(0).Cells("DomainName").Value.ToString
                            If String.IsNullOrEmpty(strDomainName) = False Then
                                If String.Equals(DomainToProcess, strDomainName, StringComparison.InvariantCultureIgnoreCase) = True Then
                                    DisableConnect = True
                                End If
                            End If
                        Else
                            ' When the selected row's DomainName cell is Nothing, a grid with
                            ' exactly one row falls back to that row's DomainName cell. With two
                            ' or more rows, the result stays False.
                            If dgConnectEntries.Rows.Count = 1 Then

                                If dgConnectEntries.Rows(0).Cells("DomainName").Value Is Nothing = False Then
                                    strDomainName = dgConnectEntries.Rows(0).Cells("DomainName").Value.ToString
                                    If String.IsNullOrEmpty(strDomainName) = False Then
                                        If String.Equals(DomainToProcess, strDomainName, StringComparison.InvariantCultureIgnoreCase) = True Then
                                            DisableConnect = True

                                        End If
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
    End Function
    ''' <summary>
    ''' Does the final bind with whatever ServerEnumUserName and ServerEnumPassword hold. On success
    ''' it marks the selected row Connected in green, caches the credentials with SaveInTempTable so
    ''' a later lookup for this domain finds them, records the status, and closes with OK. On
    ''' failure it marks the row red and keeps the form open. SelectedRows(0) must exist; if it does
    ''' not, the exception is logged.
    ''' </summary>
    Public Sub ConnectToServer(ByVal strDomainName As String, ByVal IsLocal As Boolean, ByVal parent As System.Windows.Forms.IWin32Window)
        Try
            Dim strUserName As String = ADConnectionManager.ServerEnumUserName
            Dim strPassword As String = ADConnectionManager.ServerEnumPassword
            If ADConnectionManager.MakeBinding(strDomainName, strUserName, strPassword, IsLocal, parent, Nothing) = True Then
                dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Value = "Connected"
                dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Style.ForeColor = System.Drawing.Color.Green
                ADConnectionManager.SaveInTempTable(strDomainName, ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, IsLocal)
                ADConnectionManager.UpdateConnectionTable(strDomainName, "Connected")
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            Else
                dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Value = "Not Connected"
                dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Style.ForeColor = System.Drawing.Color.Red
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectToServer")
        End Try
    End Sub

    ''' <summary>
    ''' Called from the grid's Paint handler, so the enabled state of OK is recomputed on each
    ''' repaint of the grid.
    ''' </summary>
    Public Sub InValidateConnectionButton()
        Try
            If DisableConnect() = True Then
                CmdOK.Enabled = True
            Else
                CmdOK.Enabled = False
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "InValidateConnectionButton")
        End Try
    End Sub

    ''' <summary>
    ''' The edit and delete items depend only on whether the grid has rows, not on the selection;
    ''' the click handler still checks the selection itself.
    ''' </summary>
    Public Sub InvalidateEditItems()
        Try
            If dgConnectEntries.Rows.Count > 0 Then
                EditConnection.Enabled = True
                DeleteConnection.Enabled = True
            Else
                EditConnection.Enabled = False
                DeleteConnection.Enabled = False
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "InvalidateEditItems")
        End Try
    End Sub
    Private Sub dgConnectEntries_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgConnectEntries.CellClick

    End Sub


    Private Sub dgConnectEntries_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgConnectEntries.CellContentClick

    End Sub

    Private Sub dgConnectEntries_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgConnectEntries.CellEnter

    End Sub

    Private Sub dgConnectEntries_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgConnectEntries.CellValueChanged

    End Sub

    Private Sub dgConnectEntries_EditModeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgConnectEntries.EditModeChanged

    End Sub

    ''' <summary>
    ''' Paint fires whenever the grid redraws, including after reloads and selection changes, so
    ''' recomputing both button states here keeps them in step with the grid.
    ''' </summary>
    Private Sub dgConnectEntries_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles dgConnectEntries.Paint
        InValidateConnectionButton()
        InvalidateEditItems()
    End Sub
    ''' <summary>
    ''' The parameters shadow the form's own grid and DomainToProcess, so this works on whichever
    ''' grid and name are passed in. Rows are scanned top to bottom and cells left to right, and
    ''' both loops exit at the first cell whose value equals the name.
    ''' </summary>
    Public Sub GetSelectDomainStatus(ByVal dgConnectEntries As System.Windows.Forms.DataGridView, ByVal DomainToProcess As String)
        Try
            If dgConnectEntries.Rows.Count > 0 Then
                Dim lngCount As Long = 0
                Dim blnDomainFound As Boolean = False
                If String.IsNullOrEmpty(DomainToProcess) = False Then
                    For i As Integer = 0 To dgConnectEntries.Rows.Count - 1
                        For Each cell As System.Windows.Forms.DataGridViewCell In dgConnectEntries.Rows(i).Cells
                            If cell.Value = DomainToProcess Then
                                lngCount = i
                                blnDomainFound = True
                                Exit For
                            End If
                        Next
                        If blnDomainFound = True Then
                            Exit For
                        End If
                    Next
                End If
                ' lngCount stays 0 when the name is empty or not found, so the first row is
                ' selected. For example, with rows ALPHA, BETA, GAMMA, the name BETA selects row 1
                ' and DELTA selects row 0. An empty grid selects nothing.
                dgConnectEntries.Rows(lngCount).Selected = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetSelectDomainStatus")
        End Try
    End Sub
    ''' <summary>
    ''' Follows the same credential order as ConnectWithStatusUpdater (profile, cache, prompt) and
    ''' also closes with OK on success. The difference is that it hands Me.Parent to ConnectToServer
    ''' as the owner window.
    ''' </summary>
    Public Sub ConnectForClose()
        Dim IsLocal As Boolean = False
        Dim strMessage As String = Nothing

        Try
            ADConnectionManager.ServerEnumUserName = String.Empty
            ADConnectionManager.ServerEnumPassword = String.Empty

            If dgConnectEntries.Rows.Count > 0 Then
                If dgConnectEntries.SelectedRows.Count > 0 Then
                    Dim strDomainName As String = dgConnectEntries.SelectedRows(0).Cells("DomainName").Value.ToString
                    Dim strUserName As String = dgConnectEntries.SelectedRows(0).Cells("UserName").Value.ToString
                    Dim strPassword As String = String.Empty
                    If ProfileManagment.IsProfileExists(strUserName) = True Then
                        strPassword = ProfileManagment.GetPasswordForProfile(strUserName)
                        If ADConnectionManager.MakeBinding(strDomainName, strUserName, strPassword, False, statusupdater.UpdaterUI, strMessage) = True Then
                            dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Value = "Connected"
                            dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Style.ForeColor = System.Drawing.Color.Green
                            ADConnectionManager.ServerEnumUserName = strUserName
                            ADConnectionManager.ServerEnumPassword = strPassword
                            ADConnectionManager.UpdateConnectionTable(strDomainName, "Connected")
                            Me.DialogResult = System.Windows.Forms.DialogResult.OK
                            Me.Close()
                        Else
                            dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Value = "Not Connected"
                            dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Style.ForeColor = System.Drawing.Color.Red
                        End If
                    Else
                        ADConnectionManager.FindLogonContextFromConnectionTable(strDomainName, IsLocal)
                        ADConnectionManager.ServerEnumUserName = strUserName
                        If ADConnectionManager.TempProfileTable Is Nothing = False Then
                            If ADConnectionManager.TempProfileTable.Rows.Count > 0 Then
                                Dim DRow As DataRow = ADConnectionManager.TempProfileTable.Rows.Find(strDomainName)
                                If DRow Is Nothing = False Then
                                    ADConnectionManager.ServerEnumUserName = DRow.Item(1).ToString
                                    ADConnectionManager.ServerEnumPassword = DRow.Item(2).ToString
                                    If String.Equals(DRow.Item(3).ToString, "TRUE", StringComparison.InvariantCultureIgnoreCase) Then
                                        IsLocal = True
                                    End If
                                End If
                            End If
                        End If
                        If IsLocal = False Then
                            If String.IsNullOrEmpty(ADConnectionManager.ServerEnumPassword) = True Then
                                ' Disposed explicitly after ShowDialog, because a form shown
                                ' modally is not disposed when it closes.
                                Dim objPasswordConnect As New frmPasswordConnect(strDomainName, strUserName)

                                If objPasswordConnect.ShowDialog(statusupdater.UpdaterUI) = Windows.Forms.DialogResult.OK Then
                                    ADConnectionManager.ServerEnumUserName = strUserName
                                    ADConnectionManager.ServerEnumPassword = objPasswordConnect.txtPassword.Text
                                End If
                                objPasswordConnect.Dispose()
                            End If
                        End If
                        If IsLocal = False Then
                            If Not String.IsNullOrEmpty(ADConnectionManager.ServerEnumUserName) AndAlso Not String.IsNullOrEmpty(ADConnectionManager.ServerEnumPassword) Then
                                ConnectToServer(strDomainName, IsLocal, Me.Parent)
                            End If
                        Else
                            ConnectToServer(strDomainName, IsLocal, Me.Parent)
                        End If

                    End If
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectForClose")
        End Try
    End Sub

    ''' <summary>
    ''' If a domain was requested and IsDomainConnected reports it connected, loads credentials into
    ''' the shared properties and sets Retry. The second argument given to IsDomainConnected is
    ''' passed on to FindCredentailsOfConnectionManager and ends up as ServerEnumUserName, with
    ''' strServerEnumPassword as the password.
    ''' </summary>
    Public Sub IsProcessedConnection()
        Dim strDomainName As String = String.Empty
        Dim strServerEnumPassword As String = String.Empty

        Try
            If Not String.IsNullOrEmpty(strDomainToProcess) Then
                If ADConnectionManager.IsDomainConnected(strDomainToProcess, strDomainName) = True Then
                    ADConnectionManager.ServerEnumUserName = String.Empty
                    ADConnectionManager.ServerEnumPassword = String.Empty
                    ADConnectionManager.FindCredentailsOfConnectionManager(strDomainToProcess, strDomainName, strServerEnumPassword)
                    ADConnectionManager.ServerEnumUserName = strDomainName
                    ADConnectionManager.ServerEnumPassword = strServerEnumPassword
                    ' A DialogResult other than None ends a modal form's loop. Retry tells the
                    ' caller the domain was already connected, as opposed to the OK of a new bind.
                    Me.DialogResult = System.Windows.Forms.DialogResult.Retry
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsProcessedConnection")
        End Try
    End Sub

    Private Sub NewConnection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewConnection.Click

    End Sub

    Private Sub CmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdOK.Click
        ' Runs the connect through statusupdater, which raises ProcessStart with the name
        ' "Connect" and leads to ConnectWithStatusUpdater.
        statusupdater.StartProcess(Me, "Connect", Nothing)
    End Sub

    Private Sub tsbConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbConnect.Click
        ' After ShowProcessStatus, the grid is reloaded from ADConnectionManager so it shows the
        ' current entries.
        ADConnectionManager.ShowProcessStatus("LDAPCONNECTION", dgConnectEntries)
        ADConnectionManager.LoadExistingConnection(dgConnectEntries)
    End Sub


    ''' <summary>
    ''' Handles the "ConnectDom" process. It uses the same credential order but binds through
    ''' ConnectToServerForPresentDomains, which leaves the form open, and then reloads the grid. On
    ''' the profile path it binds with the IsLocal value from the connection table instead of always
    ''' False.
    ''' </summary>
    Public Sub ConnectWithStatusUpdaterForPresentDomains(ByVal parent As IWin32Window)
        Dim IsLocal As Boolean = False
        Dim strMessage As String = Nothing

        Try
            ADConnectionManager.ServerEnumUserName = String.Empty
            ADConnectionManager.ServerEnumPassword = String.Empty

            If dgConnectEntries.Rows.Count > 0 Then
                If dgConnectEntries.SelectedRows.Count > 0 Then
                    Dim strDomainName As String = dgConnectEntries.SelectedRows(0).Cells("DomainName").Value.ToString
                    Dim strUserName As String = dgConnectEntries.SelectedRows(0).Cells("UserName").Value.ToString
                    Dim strPassword As String = String.Empty
                    ' The connection table is queried before the profile check, so the profile
                    ' bind uses IsLocal as it stands after this call.
                    ADConnectionManager.FindLogonContextFromConnectionTable(strDomainName, IsLocal)
                    If ProfileManagment.IsProfileExists(strUserName) = True Then
                        strPassword = ProfileManagment.GetPasswordForProfile(strUserName)
                        If ADConnectionManager.MakeBinding(strDomainName, strUserName, strPassword, IsLocal, statusupdater.UpdaterUI, strMessage) = True Then
                            dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Value = "Connected"
                            dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Style.ForeColor = System.Drawing.Color.Green
                            ADConnectionManager.ServerEnumUserName = strUserName
                            ADConnectionManager.ServerEnumPassword = strPassword
                            ADConnectionManager.UpdateConnectionTable(strDomainName, "Connected")
                        Else
                            dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Value = "Not Connected"
                            dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Style.ForeColor = System.Drawing.Color.Red
                        End If
                    Else
                        ADConnectionManager.FindLogonContextFromConnectionTable(strDomainName, IsLocal)
                        ADConnectionManager.ServerEnumUserName = strUserName
                        If ADConnectionManager.TempProfileTable Is Nothing = False Then
                            If ADConnectionManager.TempProfileTable.Rows.Count > 0 Then
                                Dim DRow As DataRow = ADConnectionManager.TempProfileTable.Rows.Find(strDomainName)
                                If DRow Is Nothing = False Then
                                    ADConnectionManager.ServerEnumUserName = DRow.Item(1).ToString
                                    ADConnectionManager.ServerEnumPassword = DRow.Item(2).ToString
                                    If String.Equals(DRow.Item(3).ToString, "TRUE", StringComparison.InvariantCultureIgnoreCase) Then
                                        IsLocal = True
                                    End If
                                End If
                            End If
                        End If
                        If IsLocal = False Then
                            If String.IsNullOrEmpty(ADConnectionManager.ServerEnumPassword) = True Then
                                Dim objPasswordConnect As New frmPasswordConnect(strDomainName, strUserName)

                                If objPasswordConnect.ShowDialog(statusupdater.UpdaterUI) = Windows.Forms.DialogResult.OK Then
                                    ADConnectionManager.ServerEnumUserName = strUserName
                                    ADConnectionManager.ServerEnumPassword = objPasswordConnect.txtPassword.Text
                                End If
                                objPasswordConnect.Dispose()
                            End If
                        End If
                        If IsLocal = False Then
                            If Not String.IsNullOrEmpty(ADConnectionManager.ServerEnumUserName) AndAlso Not String.IsNullOrEmpty(ADConnectionManager.ServerEnumPassword) Then
                                ConnectToServerForPresentDomains(strDomainName, IsLocal, parent)
                            End If
                        Else
                            ConnectToServerForPresentDomains(strDomainName, IsLocal, parent)
                        End If

                    End If
                End If
            End If

            ' The reload runs whether or not a bind happened, including when no row was selected,
            ' so the grid is always rebuilt from ADConnectionManager's entries.
            ADConnectionManager.LoadExistingConnection(dgConnectEntries)

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectWithStatusUpdaterForPresentDomains")
        End Try
    End Sub


    ''' <summary>
    ''' Same bind, caching and status recording as ConnectToServer, but it never sets DialogResult
    ''' or closes the form, so the user can go on to another domain.
    ''' </summary>
    Public Sub ConnectToServerForPresentDomains(ByVal strDomainName As String, ByVal IsLocal As Boolean, ByVal parent As System.Windows.Forms.IWin32Window)
        Try
            Dim strUserName As String = ADConnectionManager.ServerEnumUserName
            Dim strPassword As String = ADConnectionManager.ServerEnumPassword
            If ADConnectionManager.MakeBinding(strDomainName, strUserName, strPassword, IsLocal, parent, Nothing) = True Then
                dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Value = "Connected"
                dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Style.ForeColor = System.Drawing.Color.Green
                ADConnectionManager.SaveInTempTable(strDomainName, ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, IsLocal)
                ADConnectionManager.UpdateConnectionTable(strDomainName, "Connected")
            Else
                dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Value = "Not Connected"
                dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Style.ForeColor = System.Drawing.Color.Red
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectToServerForPresentDomains")
        End Try
    End Sub

    ''' <summary>
    ''' Enumerates the forest's domains and then reloads the grid so any new entries show up. If
    ''' enumeration throws, the reload is skipped and the failure is logged.
    ''' </summary>
    Private Sub tsbAddForest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbAddForest.Click
        Try
            ADConnectionManager.EnumerateDomainsInForest()
            ADConnectionManager.LoadExistingConnection(Me.dgConnectEntries)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "tsbAddForest_Click")
        End Try
    End Sub
End Class
