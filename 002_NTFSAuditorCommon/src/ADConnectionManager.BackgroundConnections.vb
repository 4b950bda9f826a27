' Connects the application to Active Directory forests and domain controllers recorded in the
' shared tables ForestConnectionTable and ConnectionTable, and keeps the grid cells and those
' tables' status column in step with each binding attempt. EstablishLDAPForestConnection works out
' credentials from a saved profile, a cached temp-profile row or a password prompt, and leaves
' them in the shared ForestEnumUserName and ForestEnumPassword fields; ConnectToForest then binds
' with them and records the outcome. The two invisible-mode routines rebind stored entries without
' user interaction once IsFirstTimeLoad is not True. GetADDomainListForConnectedEntries writes the
' forest's domains into the MDB or SQL domain table. Failures are written to the log through
' WriteToLog and are not rethrown.
Option Strict Off
Option Explicit On

Imports System
Imports Microsoft.Win32
Imports System.DirectoryServices
Imports System.Security.Principal
Imports Microsoft.VisualBasic
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Data
Imports System.Drawing
Imports System.Threading.Thread
Imports System.Data.SqlClient


Partial Public Class ADConnectionManager


    ''' <summary>
    ''' Passed as the password argument when an entry already marked connected is rebound in either
    ''' invisible-mode routine; the methods here only read it.
    ''' </summary>
    Private Shared ConnectedEntryPassword As String

    ''' <summary>
    ''' Optionally clears the domain table, opens the chosen back end, and opens an empty recordset
    ''' on the domain table to add rows to. It then gets the forest, either through strDcName or
    ''' from the current environment when that is empty, and adds one row per domain whose NetBIOS
    ''' name is not stored yet. Being a Sub that logs its exceptions, it gives the caller no sign of
    ''' failure.
    ''' </summary>
    Public Shared Sub GetADDomainListForConnectedEntries(ByVal blnCleanUp As Boolean, ByVal blnIsLocalConnection As Boolean,
                                                         ByVal strDcName As String, ByVal UserName As String, ByVal Password As String)
        Dim objADConnection As DirectoryEntry = New DirectoryEntry()
        Dim ArkADConnection As Object = Nothing
        Dim RsADBase As Object = Nothing
        Dim blnDbCreated As Boolean = False
        Dim objForest As Forest
        Dim blnRsBaseOpen As Boolean = False
        Dim strConData As String = String.Empty


        Try
            ' The cleanup happens before this method opens its own connection, so the insert loop
            ' below runs against a table that has already been emptied or filtered.
            If blnCleanUp = True Then
                ' BackEndDatabase MDB selects the local ARKMain.lst file through ADODB, and
                ' SQL selects the SQL database named after this computer. No other value
                ' opens a connection.
                If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Zap("tblADDomains", CurrentPath("ARKMain.lst", True), "")
                Else
                    ZapSQLTable("[MainDBtblADDomains]", "NTFSSecurityAuditor-" & My.Computer.Name, "")

                End If

            End If

            If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' Only the MDB path creates the late-bound ADODB objects here; in the SQL path
                ' RsADBase is still Nothing when OpenRecordsetEx receives it. Any other
                ' BackEndDatabase value leaves blnDbCreated False, and nothing is read or written.
                ArkADConnection = CreateObject("ADODB.Connection")
                RsADBase = CreateObject("ADODB.Recordset")
                blnDbCreated = OpenConnection(ArkADConnection, CurrentPath("ARKMain.lst", True))
            ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnDbCreated = OpenDBConnectionEx(ArkADConnection, "NTFSSecurityAuditor-" & My.Computer.Name)
            End If

            If blnDbCreated = True Then
                If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    ' The condition 1=2 is never true, so the recordset opens with the table's
                    ' columns but no rows, which is all AddNew needs. The client-side cursor with
                    ' optimistic locking lets Update write the new rows back.
                    blnRsBaseOpen = OpenRecordSet(RsADBase, "Select * from [tblADDomains] where 1=2", ArkADConnection, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic, CursorLocationEnum.adUseClient)
                ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    blnRsBaseOpen = OpenRecordsetEx(ArkADConnection, RsADBase, "Select * from [MainDBtblADDomains] where 1=2")
                End If

                If blnRsBaseOpen = True Then
                    Dim objADDomains As DomainCollection


                    Dim objForestDomain As Domain = Nothing
                    If Not String.IsNullOrEmpty(strDcName) Then

                        Dim intUserContex As Integer
                        ' Explicit credentials are used only for a non-local connection that has
                        ' both a user name and a password. For example, blnIsLocalConnection False
                        ' with UserName "x" and an empty Password gives 0, and the context then
                        ' binds with the current process's identity.
                        If (blnIsLocalConnection = True) OrElse String.IsNullOrEmpty(UserName) OrElse String.IsNullOrEmpty(Password) Then
                            intUserContex = 0
                        Else
                            intUserContex = 1
                        End If

                        If (intUserContex = 1) Then
                            Dim objDirectoryContext As DirectoryContext = New DirectoryContext(DirectoryContextType.DirectoryServer, strDcName, UserName, Password)
                            objForest = Forest.GetForest(objDirectoryContext)
                        Else
                            Dim objDirectoryContext As DirectoryContext = New DirectoryContext(DirectoryContextType.DirectoryServer, strDcName)
                            objForest = Forest.GetForest(objDirectoryContext)

                        End If

                    Else
                        ' With no DC name given, the forest is taken from the computer and
                        ' security context this process runs in.
                        objForest = Forest.GetCurrentForest()

                    End If

                    ' Forest.Domains holds every domain in the forest, so one pass below can add
                    ' several rows.
                    objADDomains = objForest.Domains

                    For Each objForestDomain In objADDomains
                        Dim strNetBiosName As String = String.Empty
                        Dim strTable As String = String.Empty
                        Dim strCondition As String = String.Empty
                        ' The NetBIOS name is resolved through the same DC and credentials used to
                        ' reach the forest. The domain's DNS name from Domain.Name is the lookup
                        ' key.
                        strNetBiosName = ADConnectionManager.GetNetBiosDomainName(objForestDomain.Name.ToString(), strDcName, UserName, Password, Nothing)

                        If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            strTable = "[tblADDomains]"
                            strCondition = "[Domain Name]=" & Quotes(strNetBiosName.ToUpper())
                            ' The duplicate check queries on the upper-cased NetBIOS name, so a
                            ' domain already stored under that name is not inserted again. Running
                            ' the method twice without cleanup therefore adds nothing the second
                            ' time.
                            strConData = "Select distinct [Domain Name] from [tblADDomains] where [Domain Name]=" & Quotes(strNetBiosName.ToUpper())
                        Else
                            strTable = "[MainDBtblADDomains]"
                            strConData = "Select distinct [Domain Name] from [MainDBtblADDomains] where [Domain Name]=" & Quotes(strNetBiosName.ToUpper())
                            strCondition = "[Domain Name]=" & Quotes(strNetBiosName.ToUpper())
                        End If
                        ' IIf is an ordinary function, so both the MDB path and the SQL database
                        ' name are evaluated before it picks one. HasData receives the store that
                        ' matches BackEndDatabase.
                        If HasData(strConData, IIf(BackEndDatabase = mGlob.DatabaseOption.MDB, CurrentPath("ARKMain.lst", True), "NTFSSecurityAuditor-" & My.Computer.Name)) = False Then
                            ' A domain whose NetBIOS name comes back empty produces no row,
                            ' although the existence check has already run for it.
                            If Not String.IsNullOrEmpty(strNetBiosName) Then
                                RsADBase.AddNew()
                                RsADBase("Domain Name") = strNetBiosName
                                ' Forest Name receives the domain's own DNS name from Domain.Name,
                                ' so child domains store their own DNS name rather than the forest
                                ' root's.
                                RsADBase("Forest Name") = objForestDomain.Name.ToString()
                                RsADBase.Update()
                            End If
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            ' Err is filled from the caught exception, so its number and description are what
            ' reach the log.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetADDomainListForConnectedEntries")
        Finally
            ' The recordset is closed only when the connection opened. The connection is closed
            ' whenever it was created. The COM references are then dropped.
            If blnDbCreated = True Then
                If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(RsADBase, True)
                Else
                    CloseRecordsetEx(RsADBase)
                End If
            End If
            If Not ArkADConnection Is Nothing Then
                If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(ArkADConnection)
                Else
                    CloseDBConnectionEx(ArkADConnection)
                End If
                ArkADConnection = Nothing
            End If
            If Not RsADBase Is Nothing Then
                RsADBase = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns True, and fills strUserName from the row, only when the DC's row exists and its
    ''' Connection Status equals "Connected", ignoring case. In every other case strUserName keeps
    ''' the caller's value. If an exception is logged, execution reaches End Function without a
    ''' Return, so the function yields the Boolean default, False.
    ''' </summary>
    Public Shared Function IsDomainControlerConnected(ByVal strDCName As String, ByRef strUserName As String) As Boolean
        Dim blnResult As Boolean = False
        Dim IndexOfRow As Integer
        Try
            If Not String.IsNullOrEmpty(strDCName) Then
                If ForestConnectionTable.Rows.Count > 0 Then
                    ' Rows.Find searches on the primary key and returns Nothing when no row
                    ' matches. IndexOf(Nothing) then gives -1, which the next test treats as not
                    ' found.
                    IndexOfRow = ForestConnectionTable.Rows.IndexOf(ForestConnectionTable.Rows.Find(strDCName))
                    If (IndexOfRow > -1) Then

                        If String.Equals(CStr(ForestConnectionTable.Rows(IndexOfRow).Item("Connection Status")), "Connected", StringComparison.InvariantCultureIgnoreCase) Then
                            blnResult = True
                            strUserName = CStr(ForestConnectionTable.Rows(IndexOfRow).Item("User Name"))
                        End If
                    End If
                End If

            End If
            Return blnResult
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsDomainControlerConnected")
        End Try
    End Function


    ''' <summary>
    ''' Shows the forest manager dialog modally, then reloads the connected forest entries however
    ''' the dialog was closed. It returns True unless an exception is logged.
    ''' </summary>
    Public Shared Function EnumerateDomainsInForest_temp() As Boolean
        Dim Forestfrm As frmForestManager
        Dim blnResult As Boolean = False
        Try
            Forestfrm = New frmForestManager()
            Forestfrm.ShowDialog()
            ' Runs only after ShowDialog returns, so any entries changed in the dialog are already
            ' in place when they are read.
            GetConnectedForestEntries()
            Forestfrm = Nothing
            blnResult = True
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EnumerateDomainsInForest")
        End Try
        Return blnResult
    End Function

    ''' <summary>
    ''' Returns True only when the user closes the domain dialog with OK; Cancel, closing the
    ''' window, or an exception all give False.
    ''' </summary>
    Public Shared Function EnumerateDomainsInForest() As Boolean
        Dim frmEnumOneDomain As frmAddDomainsFromForest
        Dim blnResult As Boolean = False
        Try
            frmEnumOneDomain = New frmAddDomainsFromForest()
            If frmEnumOneDomain.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                blnResult = True
            End If
            frmEnumOneDomain = Nothing

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EnumerateDomainsInForest")
        End Try
        Return blnResult
    End Function
    ''' <summary>
    ''' Binds with the shared ForestEnumUserName and ForestEnumPassword, so a caller must set them
    ''' beforehand, as EstablishLDAPForestConnection does. The grid needs a selected row: with none,
    ''' SelectedRows(0) throws and the exception is only logged. On success the steps run in order:
    ''' the grid cell turns green, the credentials go to the temp table, and the DC's status becomes
    ''' Connected.
    ''' </summary>
    Public Shared Sub ConnectToForest(ByVal strDCName As String, ByVal IsLocal As Boolean, ByVal parent As System.Windows.Forms.IWin32Window, ByVal dgConnectEntries As System.Windows.Forms.DataGridView)
        Try

            'each row represent one DC
            If ADConnectionManager.MakeForestBinding(strDCName, ForestEnumUserName, ForestEnumPassword, IsLocal, parent) = True Then
                dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Value = "Connected"
                dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Style.ForeColor = Color.Green
                SaveInForestTempTable(strDCName, ForestEnumUserName, ForestEnumPassword, IsLocal)
                UpdateForestConnectionTable(strDCName, "Connected")

            Else
                dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Value = "Not Connected"
                dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Style.ForeColor = Color.Red
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectToForest")
        End Try

    End Sub

    ''' <summary>
    ''' Clears the shared credentials first, so nothing carries over from a previous DC. A user name
    ''' with a saved profile binds directly with the profile's password. Otherwise credentials come
    ''' from the temp-profile row or a password prompt, and ConnectToForest makes the binding. Only
    ''' the profile path sets the return value, so a connection made through ConnectToForest still
    ''' returns False and shows only in the grid cell and the connection table.
    ''' </summary>
    Public Shared Function EstablishLDAPForestConnection(ByVal dgConnectEntries As System.Windows.Forms.DataGridView) As Boolean
        Dim blnResult As Boolean = False
        Dim IsLocal As Boolean = False
        Try
            processupdater.OnProcessStatusUpdate("Connecting...")
            processupdater.OnProcessStatusUpdate("Initializing connection....")
            ForestEnumUserName = String.Empty
            ForestEnumPassword = String.Empty
            If dgConnectEntries.Rows.Count > 0 Then
                If dgConnectEntries.SelectedRows.Count > 0 Then
                    Dim strDCName As String
                    Dim strUserName As String
                    Dim strPassword As String
                    Dim drConnectInfo As System.Data.DataRow

                    ' An empty DC name or user name cell makes Value Nothing, and ToString then
                    ' throws. The exception is logged and the function returns False.
                    strDCName = dgConnectEntries.SelectedRows(0).Cells("forestDCName").Value.ToString
                    strUserName = dgConnectEntries.SelectedRows(0).Cells("forestUserName").Value.ToString
                    strPassword = String.Empty

                    If ProfileManagment.IsProfileExists(strUserName) = True Then
                        strPassword = ProfileManagment.GetPasswordForProfile(strUserName)
                        ' The profile path always binds with explicit credentials, passing False
                        ' for the local flag whatever the stored entry says.
                        If MakeForestBinding(strDCName, strUserName, strPassword, False, processupdater.UpdaterUI) = True Then
                            processupdater.OnProcessStatusUpdate("Binding to domain controller:" & Space(1) & strDCName)
                            dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Value = "Connected"
                            dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Style.ForeColor = Color.Green
                            ForestEnumUserName = strUserName
                            ForestEnumPassword = strPassword
                            processupdater.OnProcessStatusUpdate("Updating connection information....")
                            UpdateForestConnectionTable(strDCName, "Connected")
                            blnResult = True
                        Else
                            dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Value = "Not Connected"
                            dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Style.ForeColor = Color.Red

                        End If
                    Else
                        ' IsLocal starts False here. It is also forced True when the cached
                        ' temp-profile row's fourth column reads TRUE in any casing.
                        FindLogonContextFromForestConnectionTable(strDCName, IsLocal)
                        ForestEnumUserName = strUserName
                        If Not ForestTempProfileTable Is Nothing Then
                            If ForestTempProfileTable.Rows.Count > 0 Then
                                ' The cached row is read by position: column 1 is the user name,
                                ' column 2 the password and column 3 the local flag text. These
                                ' values replace the grid's user name set just above.
                                drConnectInfo = ForestTempProfileTable.Rows.Find(strDCName)
                                If Not drConnectInfo Is Nothing Then
                                    ForestEnumUserName = drConnectInfo(1).ToString
                                    ForestEnumPassword = drConnectInfo(2).ToString
                                    If String.Equals(drConnectInfo(3).ToString, "TRUE", StringComparison.InvariantCultureIgnoreCase) = True Then
                                        IsLocal = True
                                    End If
                                End If

                            End If
                        Else
                            FindLogonContextFromForestConnectionTable(strDCName, IsLocal)
                        End If
                        If IsLocal <> True Then
                            ' A non-local entry without a cached password prompts the user. On
                            ' Cancel the password stays empty, so the following check skips
                            ' ConnectToForest and the grid cell keeps its previous status.
                            If String.IsNullOrEmpty(ForestEnumPassword) Then
                                Dim objfrmLogin As frmPasswordConnect = New frmPasswordConnect(strDCName, strUserName)
                                objfrmLogin.IsForestEnum = True
                                If objfrmLogin.ShowDialog(processupdater.UpdaterUI) = Windows.Forms.DialogResult.OK Then
                                    ForestEnumUserName = strUserName
                                    ForestEnumPassword = objfrmLogin.txtPassword.Text
                                End If
                                objfrmLogin.Dispose()
                            End If
                        End If
                        ' Local entries connect without any credential check, while non-local ones
                        ' need both a user name and a password.
                        If IsLocal <> True Then
                            If Not String.IsNullOrEmpty(ForestEnumUserName) AndAlso Not String.IsNullOrEmpty(ForestEnumPassword) Then
                                ConnectToForest(strDCName, IsLocal, processupdater.UpdaterUI, dgConnectEntries)
                            End If
                        Else
                            ConnectToForest(strDCName, IsLocal, processupdater.UpdaterUI, dgConnectEntries)
                        End If
                    End If
                End If
            End If


        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EstablishLDAPForestConnection")
        End Try
        Return blnResult

    End Function

    ''' <summary>
    ''' Exits without asking when the table is empty. Otherwise, after a Yes it removes every row
    ''' whose DC Name matches; removing during the loop is allowed because Select returns a separate
    ''' array. The grid is reloaded whether the answer was Yes or No.
    ''' </summary>
    Public Shared Sub DeleteForestConnectionEntry(ByVal DCName As String, ByVal dgGrid As System.Windows.Forms.DataGridView)
        Dim drArrSelectedRows() As DataRow
        Dim drSelectedRow As DataRow
        Try
            If ForestConnectionTable.Rows.Count <= 0 Then Exit Sub
            If MessageBox.Show("Do you want to delete '" & DCName & "' from the list?", "NTFS Security Auditor", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.Yes Then
                drArrSelectedRows = ForestConnectionTable.Select("[DC Name]=" & Quotes(DCName))
                For Each drSelectedRow In drArrSelectedRows
                    ForestConnectionTable.Rows.Remove(drSelectedRow)
                Next
            End If
            LoadExistingForestConnection(dgGrid)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "DeleteForestConnectionEntry")
        Finally
            drArrSelectedRows = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Fills a ForestConnectSelInfo from the first row matching the DC name and shows the edit
    ''' dialog modally; Exit For stops after that one row. Columns are read by position: 0 is the DC
    ''' name, 2 the connect flag, 3 the user name and 4 the store flag. When no row matches, no
    ''' dialog appears, but the grid is still reloaded.
    ''' </summary>
    Public Shared Sub EditExistingForestConnection(ByVal strDCName As String, ByVal dgConnectEntries As System.Windows.Forms.DataGridView)
        Dim drArrSelectedRows() As DataRow
        Dim drSelectedRow As DataRow
        Dim connectSelectionInfo As ForestConnectSelInfo = New ForestConnectSelInfo
        Dim frmEdit As New frmForestEnumeration
        Try
            If ForestConnectionTable.Rows.Count <= 0 Then Exit Sub
            processupdater.OnProcessStatusUpdate("Collecting existing connection information...")
            drArrSelectedRows = ForestConnectionTable.Select("[DC Name]=" & Quotes(strDCName))
            For Each drSelectedRow In drArrSelectedRows
                processupdater.OnProcessStatusUpdate("Loading connection information...")
                connectSelectionInfo.OperationMode = 1 'edit mode

                ' DCName is filled only when column 1 is anything other than "1"; otherwise the
                ' dialog gets the default value of ForestConnectSelInfo.DCName.
                If Not String.Equals(drSelectedRow.Item(1).ToString, "1", StringComparison.InvariantCultureIgnoreCase) Then
                    connectSelectionInfo.DCName = drSelectedRow.Item(0).ToString
                End If
                If String.Equals(drSelectedRow.Item(2).ToString, "True", StringComparison.InvariantCultureIgnoreCase) Then
                    connectSelectionInfo.Connect = True
                Else
                    connectSelectionInfo.Connect = False
                End If
                If String.Equals(drSelectedRow.Item(4), "True", StringComparison.InvariantCultureIgnoreCase) Then
                    connectSelectionInfo.StoreApplet = True
                Else
                    connectSelectionInfo.StoreApplet = False
                End If
                connectSelectionInfo.UserName = drSelectedRow.Item(3).ToString
                frmEdit.ConnectInfo = connectSelectionInfo
                frmEdit.ShowDialog()
                frmEdit = Nothing
                Exit For
            Next
            LoadExistingForestConnection(dgConnectEntries)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EditExistingForestConnection")
        Finally
            frmEdit = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Does nothing while IsFirstTimeLoad is True. Rows already flagged connected are rebound with
    ''' ConnectedEntryPassword. Unconnected rows whose credentials are stored are rebound through
    ''' their profile and marked Connected only if the binding succeeds. The Try surrounds the whole
    ''' loop, so a row whose flag text CBool cannot convert stops every row after it.
    ''' </summary>
    Public Shared Sub ConnectUsingInVisibleMode()
        Dim strDCName As String = String.Empty
        Dim strUserName As String = String.Empty
        Dim blnConnected As Boolean = False
        Dim blnStoreApplet As Boolean = False
        Dim strPassword As String = String.Empty
        Dim blnDefaultConnection As Boolean = True
        Try
            If IsFirstTimeLoad <> True Then


                If ConnectionTable.Rows.Count > 0 Then
                    For Each drConValues As System.Data.DataRow In ConnectionTable.Rows
                        strDCName = drConValues.Item(0).ToString
                        strUserName = drConValues.Item(0).ToString
                        blnConnected = CBool(drConValues.Item(3).ToString)
                        strPassword = drConValues.Item(4).ToString
                        ' Column 4 is used as the profile key and as the second argument to
                        ' MakeBindingInvisibleMode; the password found through that profile is the
                        ' third.
                        blnStoreApplet = CBool(drConValues.Item(5).ToString)
                        If blnConnected = True Then
                            MakeBindingInvisibleMode(strDCName, strPassword, ConnectedEntryPassword, True, processupdater.UpdaterUI)
                        Else
                            If blnStoreApplet = True Then
                                Dim strActualPassword As String = String.Empty
                                If ProfileManagment.IsProfileExists(strPassword) = True Then
                                    strActualPassword = ProfileManagment.GetPasswordForProfile(strPassword)
                                    If MakeBindingInvisibleMode(strDCName, strPassword, strActualPassword, False, processupdater.UpdaterUI) = True Then
                                        UpdateConnectionTable(strDCName, "Connected")
                                    End If
                                End If
                            End If
                        End If
                    Next


                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectUsingInVisible")
        End Try
    End Sub

    ''' <summary>
    ''' Sets both ByRef flags from the domain's ConnectionTable row. When the name is empty, the
    ''' table is empty or no row matches, the caller's values stay as they were. If the
    ''' saved-credential column cannot be converted, blnIsLocal has already changed and
    ''' blnIsSavedApplet has not.
    ''' </summary>
    Public Shared Sub FindLogonContextAndAppletStatus(ByVal strDomainName As String, ByRef blnIsLocal As Boolean, ByRef blnIsSavedApplet As Boolean)
        Dim IndexOfRow As Integer
        Try
            If Not String.IsNullOrEmpty(strDomainName) Then
                If ConnectionTable.Rows.Count > 0 Then
                    IndexOfRow = ConnectionTable.Rows.IndexOf(ConnectionTable.Rows.Find(strDomainName))

                    If (IndexOfRow > -1) Then
                        blnIsLocal = CBool(ConnectionTable.Rows(IndexOfRow).Item("Is LogonContext"))
                        blnIsSavedApplet = CBool(ConnectionTable.Rows(IndexOfRow).Item("Is Credential Saved"))
                    End If
                End If

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindLogonContextAndAppletStatus")
        End Try

    End Sub


    ''' <summary>
    ''' Works like ConnectUsingInVisibleMode but on ForestConnectionTable: column 0 is the DC name,
    ''' 2 the connected flag, 3 the user name (also the profile key) and 4 the stored-credential
    ''' flag. The per-row values are reset at the start of each pass.
    ''' </summary>
    Public Shared Sub ConnectUsingInVisibleModeForDomains()
        Dim blnConnected As Boolean
        Dim blnStoreApplet As Boolean
        Dim blnDefaultConnection As Boolean = True
        Try
            If IsFirstTimeLoad <> True Then
                Dim strDCName As String
                If ForestConnectionTable.Rows.Count > 0 Then
                    For Each drConValues As System.Data.DataRow In ForestConnectionTable.Rows
                        strDCName = String.Empty
                        blnConnected = False
                        blnStoreApplet = False
                        Dim strUserName As String = String.Empty

                        strDCName = drConValues.Item(0).ToString
                        blnConnected = CBool(drConValues.Item(2).ToString)
                        strUserName = drConValues.Item(3).ToString
                        blnStoreApplet = CBool(drConValues.Item(4).ToString)
                        If blnConnected = True Then
                            MakeForestBindingInvisibleMode(strDCName, strUserName, ConnectedEntryPassword, True, processupdater.UpdaterUI)
                        Else
                            If blnStoreApplet = True Then
                                Dim strActualPassword As String = String.Empty
                                If ProfileManagment.IsProfileExists(strUserName) = True Then
                                    strActualPassword = ProfileManagment.GetPasswordForProfile(strUserName)
                                    If MakeForestBindingInvisibleMode(strDCName, strUserName, strActualPassword, False, processupdater.UpdaterUI) = True Then
                                        UpdateForestConnectionTable(strDCName, "Connected")
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectUsingInVisibleModeForDomains")
        End Try
    End Sub

    Public Shared Sub MakeBackGroundConnections()
        Try

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeBackGroundConnections")
        End Try
    End Sub

    ''' <summary>
    ''' Works like FindLogonContextAndAppletStatus but looks up the DC in ForestConnectionTable. The
    ''' ByRef flags keep their incoming values when no row is found.
    ''' </summary>
    Public Shared Sub FindLogonContextAndAppletStatusForForest(ByVal strDCName As String, ByRef blnIsLocal As Boolean, ByRef blnIsSavedApplet As Boolean)
        Dim IndexOfRow As Integer
        Try
            If Not String.IsNullOrEmpty(strDCName) Then
                If ForestConnectionTable.Rows.Count > 0 Then
                    IndexOfRow = ForestConnectionTable.Rows.IndexOf(ForestConnectionTable.Rows.Find(strDCName))

                    If (IndexOfRow > -1) Then
                        blnIsLocal = CBool(ForestConnectionTable.Rows(IndexOfRow).Item("Is LogonContext"))
                        blnIsSavedApplet = CBool(ForestConnectionTable.Rows(IndexOfRow).Item("Is Credential Saved"))
                    End If
                End If

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindLogonContextAndAppletStatusForForest")
        End Try

    End Sub

    ''' <summary>
    ''' A DC name that is not in the table gives index -1, and Rows(-1) throws. The exception is
    ''' logged and the table is left unchanged. AcceptChanges commits the edit at once, so the row
    ''' keeps no pending Modified state afterwards.
    ''' </summary>
    Public Shared Sub UpdateForestConnectionTable(ByVal strDCName As String, ByVal ConnectionState As String)
        Try
            If Not String.IsNullOrEmpty(strDCName) Then
                If ForestConnectionTable.Rows.Count > 0 Then
                    Dim intRowIndex As Integer = ForestConnectionTable.Rows.IndexOf(ForestConnectionTable.Rows.Find(strDCName))
                    ForestConnectionTable.Rows(intRowIndex).Item("Connection Status") = ConnectionState
                    ForestConnectionTable.AcceptChanges()
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "UpdateForestConnectionTable")
        End Try

    End Sub
End Class
