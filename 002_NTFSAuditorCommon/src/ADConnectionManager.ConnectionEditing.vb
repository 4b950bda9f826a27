' Builds and edits the Active Directory connection data shared by the auditor's screens. It does
' this by persisting a domain's computer list, loading a stored connection into the edit dialog,
' syncing grid selection and status, and answering lookups against the database and in-memory
' tables. Each database step branches on BackEndDatabase: an MDB back end uses local files
' resolved by mGlob.CurrentPath, and the SQL back end uses a connection named
' "NTFSSecurityAuditor-" plus the machine name. ConnectionTable holds the per-domain connection
' rows, and TempProfileTable holds credentials kept for the session. The grid and dialog methods
' read and update both tables.
Imports System.Data.OleDb
Imports NTFSAuditorCommon.frmCommon
Imports System.Windows.Forms
Imports NTFSAuditorCommon.NTFSPrivileges
Imports NTFSAuditorCommon.ProfileManagment
Imports System.DirectoryServices

Partial Public Class ADConnectionManager

#Region "PUBLIC CONSTANTS"

    'Constants

#End Region

#Region "SAVE A COLLECTION OF COMPUTER NAMES"

    ''' <summary>
    ''' Refreshes the stored host list for one domain. It takes host names from tblADServers if any
    ''' rows exist, otherwise from a live directory enumeration. It then deletes the domain's old
    ''' rows and writes each host into both an info store and a domain store. Errors are logged and
    ''' routed to CleanUp, which closes whatever was opened.
    ''' </summary>
    Public Shared Sub SaveComputerListForADEntireDomainScan(ByVal strDomainName As String, ByVal strDatabaseName As String, ByVal strResName As String)
        On Error GoTo ErrHandler
        Dim blnIsReadOnly As Boolean
        Dim ConnObject As Object = Nothing
        Dim Connection As Object = Nothing
        Dim DomainRecordSet As Object = Nothing
        Dim blnDomainConnected As Boolean = False
        Dim blnConnected As Boolean = False
        Dim blnDomainRecordSetOpened As Boolean = False
        Dim strDomainSumuryComputerList As String = String.Empty
        Dim strSQL As String = String.Empty
        ' Under the SQL back end this prefix is glued to table names, so "tblADServers" becomes
        ' "[MainDBtblADServers]". Under MDB it stays empty and the bare table name is used.
        Dim strMainDB As Object = String.Empty
        Dim strDomainController As String
        Dim strComputerName As String
        ' Only the keys, which are host names, are read below. The values are never used in this
        ' method.
        Dim penumComputerList As Dictionary(Of String, String)

        Dim strTableName As String
        Dim strWhere As String


        strDomainSumuryComputerList = String.Empty
        strSQL = String.Empty

        strComputerName = String.Empty


        If BackEndDatabase = mGlob.DatabaseOption.SQL Then
            strMainDB = "MainDB"
        End If

        ' Single quotes in the domain name are doubled so the literal stays inside the SQL string.
        ' For example, O'Hare becomes 'O''Hare'.
        strSQL = "Select * from [" & strMainDB & "tblADServers]" & " where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'"

        '-----------------------
        If Not mGlob.HasData(strSQL, _
               IIf(BackEndDatabase = mGlob.DatabaseOption.MDB, mGlob.CurrentPath("ARKMain.lst", True), _
                "NTFSSecurityAuditor-" & My.Computer.Name)) Then
            '-----------------------

            penumComputerList = EnumerateComputersTreeNode(strDomainName, ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, blnIsReadOnly)

        Else
            ' Stored rows are reused, so the directory is enumerated only when tblADServers has
            ' nothing for the domain. Both branches must fill penumComputerList before the delete
            ' just below clears those same rows.
            Call ADConnectionManager.StoredADComputersForDomain(strDomainName, penumComputerList)
        End If

        ' This delete must come after the list has been read. Running it earlier would leave
        ' StoredADComputersForDomain with nothing to return.
        If BackEndDatabase = mGlob.DatabaseOption.MDB Then
            Call mGlob.Zap("tblADServers", strDatabaseName, "[Domain Name]=" & mGlob.Quotes(strDomainName))
        ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
            Call mGlob.ZapSQLTable("[" & strMainDB & "tblADServers]", strDatabaseName, "[Domain Name]=" & mGlob.Quotes(strDomainName))
        End If

        '----------------------------------------
        'Remove entries previous entries for domain from the tblDomainSummaryHostsList
        '----------------------------------------
        If BackEndDatabase = mGlob.DatabaseOption.MDB Then
            strTableName = "tblDomainSummaryHostsList"
            ' Both sides are lowercased so the match ignores case. A name passed as "Corp.Local"
            ' still removes rows stored as "CORP.LOCAL".
            strWhere = "lcase([Domain Name]) = " & LCase(mGlob.Quotes(strDomainName))
            Call mGlob.Zap(strTableName, mGlob.CurrentPath("ArkMain.lst", True), strWhere)
            ' The second delete keeps rows whose TaskName is set. Only host rows not tied to a
            ' task are cleared from the info store.
            strWhere &= " And TaskName is null"
            Call mGlob.Zap(strTableName, mGlob.CurrentPath("ARKInfo.src", True), strWhere)
        ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
            ' The main SQL table name carries the strResName prefix, while the info table name is
            ' fixed.
            strTableName = "[" & strResName & "tblDomainSummaryHostsList" & "]"
            strWhere = "LOWER([Domain Name]) = " & LCase(mGlob.Quotes(strDomainName))
            Call mGlob.ZapSQLTable(strTableName, "NTFSSecurityAuditor-" & My.Computer.Name, strWhere)

            strWhere &= " And TaskName is null"
            Call mGlob.ZapSQLTable("[" & "InfotblDomainSummaryHostsList" & "]", "NTFSSecurityAuditor-" & My.Computer.Name, strWhere)
        End If

        'Store computer names
        If BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ' ConnObject points at the info store, which receives hosts through the recordset
            ' below.
            ConnObject = CreateObject("ADODB.Connection")
            blnConnected = mGlob.OpenConnection(ConnObject, mGlob.CurrentPath("ARKInfo.src", True))
        ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
            blnConnected = mGlob.OpenDBConnectionEx(ConnObject, "NTFSSecurityAuditor-" & My.Computer.Name)
        End If


        If blnConnected Then
            If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' Connection points at the domain store, which receives the same hosts through a
                ' plain INSERT.
                Connection = CreateObject("ADODB.Connection")
                blnDomainConnected = mGlob.OpenConnection(Connection, mGlob.CurrentPath("ArkDom.ark", True))
            ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnDomainConnected = mGlob.OpenDBConnectionEx(Connection, "NTFSSecurityAuditor-" & My.Computer.Name)
            End If

            If blnDomainConnected Then


                If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    DomainRecordSet = CreateObject("ADODB.Recordset")
                    ' WHERE 1=2 matches no rows, so the recordset carries only the column layout
                    ' for AddNew and loads no existing data. In MDB mode strTableName still holds
                    ' "tblDomainSummaryHostsList" from the delete step.
                    blnDomainRecordSetOpened = mGlob.OpenRecordSet(DomainRecordSet, _
                                        "SELECT * FROM " & strTableName & " WHERE 1=2", _
                                        ConnObject, mGlob.CursorTypeEnum.adOpenDynamic, _
                                        mGlob.LockTypeEnum.adLockPessimistic, mGlob.CursorLocationEnum.adUseClient)

                ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    blnDomainRecordSetOpened = mGlob.OpenRecordsetEx(ConnObject, DomainRecordSet, "SELECT * FROM [InfotblDomainSummaryHostsList] WHERE 1=2")
                End If


                If blnDomainRecordSetOpened Then

                    ' Each host is written twice, once through the recordset into the info store
                    ' and once by INSERT into the domain store. If the list was never filled, this
                    ' loop raises an error and control passes to ErrHandler.
                    For Each strDomainController In penumComputerList.Keys
                        DomainRecordSet.AddNew()
                        DomainRecordSet("Domain Name").Value = strDomainName
                        strComputerName = strDomainController

                        DomainRecordSet("Host Name").Value = strComputerName
                        DomainRecordSet.Update()

                        Dim DBname As String = String.Empty
                        If BackEndDatabase = mGlob.DatabaseOption.SQL Then
                            ' The table name becomes [DomtblDomainSummaryHostsList] under SQL, and
                            ' [tblDomainSummaryHostsList] inside ArkDom.ark under MDB.
                            DBname = "Dom"
                        Else
                            DBname = String.Empty
                        End If
                        ' A nonzero state means the connection is open. No recordset is built for
                        ' the insert (adExecuteNoRecords).
                        If Connection.state Then
                            Connection.Execute("Insert into [" & DBname & "tblDomainSummaryHostsList] (" _
                                                  & "[Domain Name]," _
                                                  & "[Host Name]" _
                                                  & ") " _
                                                  & "values (" _
                                                  & mGlob.Quotes(strDomainName) _
                                                  & "," _
                                                  & mGlob.Quotes(strComputerName) _
                                                  & ")", , mGlob.adExecuteNoRecords)
                        End If

                    Next
                    '-----------------------
                    If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(DomainRecordSet, True)
                    ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        CloseRecordsetEx(DomainRecordSet)
                    End If
                    '-----------------------

                End If

                If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(Connection)
                ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    CloseDBConnectionEx(Connection)
                End If

            End If

            If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(ConnObject)
            ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
                CloseDBConnectionEx(ConnObject)
            End If

        End If

' The normal path also falls through to this label, so the close helpers run a second time for
' objects already closed above.
CleanUp:
        If BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseRecordset(DomainRecordSet, True)
        ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
            CloseRecordsetEx(DomainRecordSet)
        End If

        If BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseConnection(Connection)
        ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
            CloseDBConnectionEx(Connection)
        End If

        If BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseConnection(ConnObject)
        ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
            CloseDBConnectionEx(ConnObject)
        End If

        Exit Sub
ErrHandler:
        WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SaveComputerListForADEntireDomainScan")
        ' After logging, execution resumes at CleanUp so the connections and recordset are closed
        ' on the error path too.
        Resume CleanUp

    End Sub


    ''' <summary>
    ''' Asks the COM reporting component, created by its ProgID, for a domain controller of the
    ''' domain. The component is set up with the error log and reports paths before the call.
    ''' </summary>
    Public Shared Function GetDomainController(ByRef strDomainName As String) As String
        Dim strComputerName As String = String.Empty

        Dim Conn As Object = CreateObject("NTFSSecurityAuditorRPT.ARKStandardReports")

        Conn.WndHandle = 0
        Conn.ErrorLogFileName = mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True)
        Conn.DBFileName = mGlob.CurrentPath("Reports", True)
        Conn.IsMDB = True
        ' The controller name comes back through the third argument. If the component leaves it
        ' unset, an empty string is returned.
        Conn.GetDCName(strDomainName, Nothing, strComputerName)
        Conn = Nothing

        Return strComputerName
    End Function

#End Region

#Region "EDIT DOMAIN CONNECTION INFORMATION"

    ''' <summary>
    ''' Opens the connection dialog pre-filled from the first ConnectionTable row for the domain,
    ''' then reloads the grid. If ConnectionTable is empty, it returns at once without touching the
    ''' grid.
    ''' </summary>
    Public Shared Sub EditExistingConnection(ByVal strDomainName As String, ByVal dgConnectEntries As System.Windows.Forms.DataGridView)
        Dim rowCurrent() As Data.DataRow
        Dim cnToEdit As New ConnectionSelInfo
        Dim frmConnect As New frmEnumeration
        Try
            If ConnectionTable.Rows.Count <= 0 Then
                Exit Sub
            End If
            Call processupdater.OnProcessStatusUpdate("Collecting existing connection information...")
            ' Select returns every row whose Domain Name matches, but the loop below uses only the
            ' first. If none match, no dialog is shown and the grid is still reloaded.
            rowCurrent = ConnectionTable.Select("[Domain Name]=" & mGlob.Quotes(strDomainName))

            Dim dataRow As Data.DataRow
            Dim index As Integer
            For Each dataRow In rowCurrent

                Call processupdater.OnProcessStatusUpdate("Loading connection information...")
                ' Row columns are read by position: 0 is the domain name, 2 drives the domain mode
                ' and Connect flags, 3 is the user name, and 4 is the StoreApplet flag.
                cnToEdit.OperationMode = 1

                ' When column 2 is "1", the dialog opens in select-domain mode. Any other value
                ' opens it in enter-domain-name mode.
                If String.Equals(dataRow.Item(2).ToString, "1", StringComparison.InvariantCultureIgnoreCase) Then
                    cnToEdit.SelectDomain = True
                    index = -1
                    cnToEdit.DomainName = dataRow.Item(0).ToString
                Else
                    cnToEdit.EnterDomainName = True
                    cnToEdit.DomainName = dataRow.Item(0).ToString
                End If

                If String.Equals(dataRow.Item(2).ToString, "True", StringComparison.InvariantCultureIgnoreCase) Then
                    cnToEdit.Connect = True
                Else
                    cnToEdit.Connect = False
                End If

                ' String values are compared without regard to case, so "TRUE", "true" and "True"
                ' all set the flag.
                If String.Equals(dataRow.Item(4), "True", StringComparison.InvariantCultureIgnoreCase) Then
                    cnToEdit.StoreApplet = True
                Else
                    cnToEdit.StoreApplet = False
                End If
                cnToEdit.UserName = dataRow.Item(3).ToString
                frmConnect.ConnectInfo = cnToEdit
                frmConnect.Text = "Edit domain"
                ' ShowDialog blocks until the user closes the form. The form is disposed before
                ' the grid reload that follows the loop.
                frmConnect.ShowDialog()
                frmConnect.Dispose()
                frmConnect = Nothing
                ' Leaves after the first matching row. LoadExistingConnection then rebuilds the
                ' grid so edits made in the dialog show up.
                Exit For
            Next
            '----------------------------
            LoadExistingConnection(dgConnectEntries)
            Exit Sub
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EditExistingConnection")
            Exit Sub
        Finally
            frmConnect = Nothing
        End Try
    End Sub

#End Region

#Region "SELECT DOMAIN IN GRID"

    ''' <summary>
    ''' Selects the first grid row that has any cell equal to DomainToProcess. Row 0 is selected
    ''' when there is no match or when DomainToProcess is empty.
    ''' </summary>
    Public Shared Sub SelectDomainInGrid(ByVal dgConnectEntries As System.Windows.Forms.DataGridView, ByVal DomainToProcess As String)
        Try
            Dim cell As System.Windows.Forms.DataGridViewCell

            Dim CheckedFound As Long = 0
            Dim ItemFound As Boolean = False
            If dgConnectEntries.Rows.Count > 0 Then

                Dim i As Integer
                If Not String.IsNullOrEmpty(DomainToProcess) Then
                    For i = 0 To dgConnectEntries.Rows.Count - 1
                        For Each cell In dgConnectEntries.Rows(i).Cells

                            ' Every cell in the row is checked, not only the domain column. For
                            ' example, a user name equal to the domain text would also count as a
                            ' match.
                            If cell.Value = DomainToProcess Then
                                CheckedFound = i
                                ItemFound = True
                                Exit For
                            End If
                        Next
                        If ItemFound Then Exit For
                    Next
                End If
                ' CheckedFound starts at 0, so a miss selects the first row. For example, a match
                ' in row 3 selects row 3.
                dgConnectEntries.Rows(CheckedFound).Selected = True
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SelectDomainInGrid")
            Exit Sub
        End Try
    End Sub

#End Region

#Region "SET PASSWORD CHARACTER"

    ''' <summary>
    ''' Sets Password to one asterisk per character of the stored password, so the real text is
    ''' never shown. For example, a five-character password yields "*****".
    ''' </summary>
    Public Shared Sub SetPassWordChar(ByVal strProfileName As String, ByRef Password As String, ByVal StrDomainName As String)
        Dim charLetter As Char
        Dim strPassActual As String = String.Empty
        Dim strAllCharPassWord As String = String.Empty
        Dim strProfileingPassword As String = String.Empty
        Dim drProfile As Data.DataRow = Nothing
        Try
            strPassActual = strProfileName
            If Not String.IsNullOrEmpty(strPassActual) Then
                ' A saved profile takes precedence. Only when no profile by that name exists is
                ' the session table searched, by domain name.
                If IsProfileExists(strPassActual) Then
                    strProfileingPassword = GetPasswordForProfile(strPassActual)
                    For Each charLetter In strProfileingPassword
                        strAllCharPassWord &= "*"
                    Next
                Else
                    If TempProfileTable.Rows.Count > 0 Then
                        ' Rows.Contains and Rows.Find need a primary key on TempProfileTable.
                        ' RemoveEntryFromTempTable sets that key to Domain Name.
                        If TempProfileTable.Rows.Contains(StrDomainName) Then
                            drProfile = TempProfileTable.Rows.Find(StrDomainName)
                            If drProfile IsNot Nothing Then
                                strProfileingPassword = drProfile(2).ToString
                                For Each charLetter In strProfileingPassword
                                    strAllCharPassWord &= "*"
                                Next
                            End If
                        End If
                    End If
                End If
            End If
            ' Password is assigned only here. An error raised earlier leaves the caller's value
            ' unchanged, and an empty profile name or a missing entry gives an empty string.
            Password = strAllCharPassWord
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SetPassWordChar")
            Exit Sub
        End Try
    End Sub

#End Region

#Region "IS DOMAIN CONNECTED"

    ''' <summary>
    ''' Returns True only when the domain's ConnectionTable row has status "Connected", matched
    ''' without regard to case. In that case it also passes back the row's user name.
    ''' </summary>
    Public Shared Function IsDomainConnected(ByVal strDomainName As String, ByRef strUserName As String) As Boolean
        Dim ItemCount As Integer = 0
        Dim blnReturnValue As Boolean = False
        Try
            If Not String.IsNullOrEmpty(strDomainName) Then
                If ConnectionTable.Rows.Count > 0 Then
                    ' Find looks up by primary key and returns Nothing on a miss. IndexOf then
                    ' gives -1, so the status check is skipped.
                    ItemCount = ConnectionTable.Rows.IndexOf(ConnectionTable.Rows.Find(strDomainName))
                    If ItemCount > -1 Then
                        If String.Equals(CStr(ConnectionTable.Rows(ItemCount).Item("Connection Status")), "Connected", StringComparison.InvariantCultureIgnoreCase) Then
                            blnReturnValue = True
                            strUserName = ConnectionTable.Rows(ItemCount).Item("User Name")
                        End If
                    End If
                End If
            End If
            Return blnReturnValue
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsDomainConnected")
            ' An error returns the default value, False, and leaves strUserName unchanged.
            Exit Function
        End Try
    End Function

#End Region

#Region "CONNECTION AND DISCONNECTION"

    ''' <summary>
    ''' Binds to the domain with the stored enumeration credentials and shows the result in the
    ''' grid's selected row. A connection succeeds only when MakeBinding returns True.
    ''' </summary>
    Public Shared Sub ConnectToServer(ByVal strDomainName As String, ByVal IsLocal As Boolean, ByVal parent As System.Windows.Forms.IWin32Window, ByVal dgConnectEntries As System.Windows.Forms.DataGridView)
        Try
            If MakeBinding(strDomainName, ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, IsLocal, parent, vbNullString) Then
                ' Both branches write to SelectedRows(0), so a row must already be selected. With
                ' none selected, this raises an error that is logged.
                dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Value = "Connected"
                dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Style.ForeColor = Drawing.Color.Green
                ' The credentials are cached in TempProfileTable and the row's status is updated
                ' only after a successful bind. A failed bind changes only the grid cell.
                Call SaveInTempTable(strDomainName, ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, IsLocal)
                Call UpdateConnectionTable(strDomainName, "Connected")
            Else
                dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Value = "Not Connected"
                dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Style.ForeColor = Drawing.Color.Red
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectToServer")
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Removes every session credential row for the domain from TempProfileTable. If the table is
    ''' missing or empty, nothing happens.
    ''' </summary>
    Public Shared Sub RemoveEntryFromTempTable(ByVal DomainName As String)
        Dim blnReturnValue As Boolean = True
        Dim rowCurrent() As Data.DataRow
        Dim rowDelete As Data.DataRow
        Try
            If TempProfileTable IsNot Nothing Then
                If TempProfileTable.Rows.Count > 0 Then
                    ' The primary key is set on each call so that Rows.Contains below can search
                    ' by domain name.
                    TempProfileTable.PrimaryKey = New DataColumn() {TempProfileTable.Columns("Domain Name")}
                    If TempProfileTable.Rows.Contains(DomainName) Then
                        rowCurrent = Nothing
                        rowCurrent = TempProfileTable.Select("[Domain Name]=" & mGlob.Quotes(DomainName))

                        ' Select returns an array that is separate from the Rows collection.
                        ' Removing rows from the table while looping over it therefore does not
                        ' disturb the loop.
                        For Each rowDelete In rowCurrent
                            TempProfileTable.Rows.Remove(rowDelete)
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RemoveEntryFromTempTable")
            Exit Sub
        End Try
    End Sub

#End Region

#Region "IS VALI DOMAIN NAME"

    ''' <summary>
    ''' Returns True when tblADDomains has a row for the domain. The lookup uses ARKMain.lst under
    ''' MDB or the named SQL connection otherwise, and an error yields False.
    ''' </summary>
    Public Shared Function IsValidDomainName(ByVal DomainName As String) As Boolean
        Dim blnReturnValue As Boolean = False

        Dim blnRecordSetOpened As Boolean
        Dim strSQL As String
        Dim strMainDB As Object = String.Empty

        If BackEndDatabase = mGlob.DatabaseOption.SQL Then
            strMainDB = "MainDB"
        End If
        Try
            strSQL = "Select [Domain Name] from [" & strMainDB & "tblADDomains] where [Domain Name]=" & mGlob.Quotes(DomainName)

            '-----------------------
            blnRecordSetOpened = (mGlob.HasData(strSQL, _
                IIf(BackEndDatabase = mGlob.DatabaseOption.MDB, mGlob.CurrentPath("ARKMain.lst", True), _
                "NTFSSecurityAuditor-" & My.Computer.Name)))
            '-----------------------

            If blnRecordSetOpened Then
                blnReturnValue = True
            End If

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsValidDomainName")
            Exit Function
        End Try

        Return blnReturnValue
    End Function

#End Region

    ''' <summary>
    ''' Runs the same tblADDomains lookup as IsValidDomainName and returns its result the same way,
    ''' giving False on an error.
    ''' </summary>
    Public Shared Function CheckIsValidDomainName(ByVal DomainName As String, ByVal strHostName As String, ByVal UserName As String, ByVal strPassword As String) As Boolean
        Dim blnReturnValue As Boolean = False

        Dim blnRecordSetOpened As Boolean
        Dim strSQL As String
        Dim strMainDB As Object = String.Empty

        If BackEndDatabase = mGlob.DatabaseOption.SQL Then
            strMainDB = "MainDB"
        End If
        Try
            strSQL = "Select [Domain Name] from [" & strMainDB & "tblADDomains] where [Domain Name]=" & mGlob.Quotes(DomainName)

            '-----------------------
            blnRecordSetOpened = (mGlob.HasData(strSQL, _
                IIf(BackEndDatabase = mGlob.DatabaseOption.MDB, mGlob.CurrentPath("ARKMain.lst", True), _
                "NTFSSecurityAuditor-" & My.Computer.Name)))
            '-----------------------

            If blnRecordSetOpened Then
                blnReturnValue = True
            End If

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckIsValidDomainName")
            Exit Function
        End Try

        Return blnReturnValue
    End Function
End Class
