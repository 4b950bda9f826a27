' Loads a saved search profile back into the wizard form and supports its other pages by reading
' the database tables used by the search resource. For each step, a branch on the configured back
' end picks an ADO connection to the MDB file or a SQL connection with a table-name prefix. The
' step then queries by task name, copies the rows into list views, output parameters or a grid,
' and closes the recordset before the connection. Shared folder rows are kept in two places: a
' list view and a Collection keyed by the lower-cased path. UpdateFolderItemDisplay keeps both in
' step whenever a path is already present. The file also checks that a report name is not already
' taken, runs user and group collection for a domain, and records a cancel request from the status
' updater.
Imports Pelvera.Office.Application
Imports NTFSAuditorCommon
Imports NTFSAuditorManager
Imports ReportScheduling

Namespace NTFSAUDITOR
Partial Public Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' To Load the folder list collection items to the listview
    ''' </summary>
    ''' <param name="a_objlstvwreport"></param>
    ''' <param name="a_taskname"></param>
    ''' <param name="x_foldercollection"></param>
    ''' <remarks></remarks>

    Private Sub LoadSharedFolderList(ByRef a_objlstvwreport As System.Windows.Forms.ListView, ByRef a_taskname As String, ByRef x_foldercollection As Collection)
        ' Errors do not stop this method; execution continues at the next line. The loop relies on
        ' this together with Err.Clear and Err.Number to test whether a path is already a key in
        ' the collection.
        On Error Resume Next
        Dim lobjdhrs As Object
        Dim lobjcon As Object
        Dim mypath As String
        Dim myisSubFld As Boolean
        Dim myLevel As Short
        Dim myFldobj As SharedFolderInfo
        Dim bret As Boolean
        Dim selQuery As String
        Dim cont As Boolean
        Dim lobjitm As System.Windows.Forms.ListViewItem
        Dim lstrTableResName As String = String.Empty
        Dim retAllFoldersList As Boolean = False
        System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

        Dim l_hwnd As IntPtr = a_objlstvwreport.Handle
        ' Stops the list view from repainting while rows are added. The release at the end of the
        ' method is reached even after an error, because of Resume Next.
        DatabaseHelper.LockWindowUpdate(l_hwnd.ToInt32)
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            lobjcon = CreateObject("ADODB.Connection")
            bret = NTFSAuditorCommon.mGlob.OpenConnection(lobjcon, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
        ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            ' On SQL the table name gets a resource prefix. On MDB the prefix stays empty, so the
            ' query targets plain [tblSharedFoldersList]. With a prefix such as "X_" it would
            ' target [X_tblSharedFoldersList].
            bret = DatabaseHelper.OpenDBConnectionEx(lobjcon, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
            lstrTableResName = StartupHelpers.GObj_DataHandler.GetTableResName("Power Search")
        End If
        selQuery = "Select * from [" & lstrTableResName & "tblSharedFoldersList] where [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(a_taskname)
        If bret = True Then
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                lobjdhrs = CreateObject("ADODB.Recordset")
                retAllFoldersList = NTFSAuditorCommon.mGlob.OpenRecordSet(lobjdhrs, selQuery, lobjcon, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                retAllFoldersList = OpenRecordsetEx(lobjcon, lobjdhrs, selQuery)
            End If
            ' The recordset is closed only when it opened. The connection is closed whenever it
            ' opened.
            If retAllFoldersList = True Then
                cont = lobjdhrs.EOF()
                While Not lobjdhrs.EOF()
                    mypath = lobjdhrs("Folder Path").Value
                    Call Err.Clear()
                    ' Collection.Item raises an error for a missing key, and Resume Next swallows
                    ' it. So Err.Number = 0 here means the path already exists in the collection
                    ' and in the list view.
                    myFldobj = x_foldercollection.Item(LCase(mypath))
                    If Err.Number = 0 Then
                        myFldobj.IncludeSubFolders = lobjdhrs("Include subFolders").Value
                        myFldobj.SubFolderLevel = lobjdhrs("Folder Level").Value
                        ' For a known path, the row and folder object are refreshed in place
                        ' instead of adding a duplicate. The list view item is looked up by the
                        ' same lower-cased key used when rows are added.
                        Call UpdateFolderItemDisplay(a_objlstvwreport.Items(LCase(mypath)), mypath, lobjdhrs("Include subfolders").Value, lobjdhrs("Folder Level").Value, x_foldercollection)
                    Else
                        myFldobj = New SharedFolderInfo
                        ' The item key is the lower-cased path, while the visible text keeps the
                        ' original casing. Later lookups therefore always use LCase(mypath).
                        lobjitm = a_objlstvwreport.Items.Add(LCase(mypath), mypath, "")
                        myisSubFld = lobjdhrs("Include subFolders").Value
                        myFldobj.IncludeSubFolders = myisSubFld
                        myLevel = lobjdhrs("Folder Level").Value
                        myFldobj.SharedFolderName = lobjdhrs("Folder Path").Value
                        ' Column 1 shows the include-subfolders flag as "True" or "False". The
                        ' column is inserted if the new item does not have it yet.
                        If lobjitm.SubItems.Count > 1 Then
                            lobjitm.SubItems(1).Text = CStr(myisSubFld)
                        Else
                            lobjitm.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, CStr(myisSubFld)))
                        End If

                        ' Column 2 shows a positive level as its number, level 0 as "All", and
                        ' "Not Applicable" when subfolders are excluded. A negative level with
                        ' subfolders included matches neither branch, so column 2 is not set and
                        ' SubFolderLevel keeps its default.
                        If myisSubFld = True Then
                            If myLevel > 0 Then
                                If lobjitm.SubItems.Count > 2 Then
                                    lobjitm.SubItems(2).Text = CStr(CInt(myLevel))
                                Else
                                    lobjitm.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, CStr(CInt(myLevel))))
                                End If
                                myFldobj.SubFolderLevel = myLevel
                            ElseIf myLevel = 0 Then
                                If lobjitm.SubItems.Count > 2 Then
                                    lobjitm.SubItems(2).Text = "All"
                                Else
                                    lobjitm.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, "All"))
                                End If
                                myFldobj.SubFolderLevel = 0
                            End If
                        Else
                            If lobjitm.SubItems.Count > 2 Then
                                lobjitm.SubItems(2).Text = "Not Applicable"
                            Else
                                lobjitm.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, "Not Applicable"))
                            End If
                        End If
                        ' The key is the path in its original casing. Collection keys are
                        ' case-insensitive, so the LCase lookup above still finds it on later
                        ' rows.
                        Call x_foldercollection.Add(myFldobj, myFldobj.SharedFolderName)
                    End If
                    ' Clears any error left from the branch above, so every row read from the
                    ' table ends up checked in the list view.
                    Call Err.Clear()
                    a_objlstvwreport.Items(LCase(mypath)).Checked = True
                    lobjdhrs.MoveNext()
                End While
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    Call NTFSAuditorCommon.mGlob.CloseRecordset(lobjdhrs, True)
                Else
                    Call DatabaseHelper.CloseRecordsetEx(lobjdhrs)
                End If

            End If
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                Call NTFSAuditorCommon.mGlob.CloseConnection(lobjcon)
            Else
                Call DatabaseHelper.CloseDBConnectionEx(lobjcon)
            End If
        End If
        ' Passing 0 releases the repaint lock taken at the start.
        DatabaseHelper.LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' To load the selected profile in object enum page
    ''' </summary>
    ''' <param name="a_hostoption"></param>
    ''' <param name="a_taskname"></param>
    ''' <param name="enumobjtype"></param>
    ''' <param name="a_profname"></param>
    ''' <remarks></remarks>

    Private Sub LoadSelectedProfileForObjectEnum(ByRef a_hostoption As Integer, ByVal a_taskname As String, ByVal enumobjtype As String, ByRef a_profname As String)
        Dim lobjdhconn As Object
        Dim lobjdhrs As Object
        Dim selQuery As String
        Dim bret As Boolean
        Dim cont As Boolean
        Dim lstrTableResName As String = String.Empty
        Dim retHostsListEnum As Boolean = False
        Try
            System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                lobjdhconn = CreateObject("ADODB.Connection")
                bret = NTFSAuditorCommon.mGlob.OpenConnection(lobjdhconn, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
            ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                bret = DatabaseHelper.OpenDBConnectionEx(lobjdhconn, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
                lstrTableResName = StartupHelpers.GObj_DataHandler.GetTableResName("Power Search")
            End If
            ' Reads the host rows for one task and one enumeration object type. The SQL prefix
            ' works the same way as in LoadSharedFolderList.
            selQuery = "Select distinct * from [" & lstrTableResName & "tblHostsListForObjectEnum] where [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(a_taskname) & " And [Enum Object Type] = " & NTFSAuditorCommon.mGlob.Quotes(enumobjtype)
            If bret = True Then
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    lobjdhrs = CreateObject("ADODB.Recordset")
                    retHostsListEnum = NTFSAuditorCommon.mGlob.OpenRecordSet(lobjdhrs, selQuery, lobjdhconn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)
                ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                    retHostsListEnum = mGlob.OpenRecordsetEx(lobjdhconn, lobjdhrs, selQuery)
                End If
                If retHostsListEnum = True Then
                    cont = lobjdhrs.EOF()
                    ' Each row overwrites both ByRef outputs, so the last row read decides the
                    ' result. If no rows match, the caller's values are left unchanged.
                    While Not lobjdhrs.EOF()
                        If Not IsDBNull(lobjdhrs("HostOption").Value) Then
                            a_hostoption = lobjdhrs("HostOption").Value
                        Else
                            a_hostoption = 0
                        End If
                        ' A positive HostOption means the output name is taken from ProfileName.
                        ' Zero, or a null HostOption treated as 0, takes it from Host Name
                        ' instead. A null name becomes "".
                        If a_hostoption > 0 Then
                            If Not IsDBNull(lobjdhrs("ProfileName").Value) Then
                                a_profname = lobjdhrs("ProfileName").Value
                            Else
                                a_profname = ""
                            End If
                        Else
                            If Not IsDBNull(lobjdhrs("Host Name").Value) Then
                                a_profname = lobjdhrs("Host Name").Value
                            Else
                                a_profname = ""
                            End If
                        End If
                        lobjdhrs.MoveNext()
                    End While
                    If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                        Call NTFSAuditorCommon.mGlob.CloseRecordset(lobjdhrs, True)
                    Else
                        Call DatabaseHelper.CloseRecordsetEx(lobjdhrs)
                    End If

                End If
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    Call NTFSAuditorCommon.mGlob.CloseConnection(lobjdhconn)
                Else
                    Call DatabaseHelper.CloseDBConnectionEx(lobjdhconn)
                End If
            End If
            DatabaseHelper.LockWindowUpdate(0)
            System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
        Catch ex As Exception
            ' After logging, closes whatever was opened. The recordset is closed only if it was
            ' created, and the connection only if the open call succeeded.
            Call WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "LoadSelectedProfileForObjectEnum")
            If bret = True Then
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    If Not lobjdhrs Is Nothing Then Call NTFSAuditorCommon.mGlob.CloseRecordset(lobjdhrs, True)
                    Call NTFSAuditorCommon.mGlob.CloseConnection(lobjdhconn)
                Else
                    If Not lobjdhrs Is Nothing Then Call DatabaseHelper.CloseRecordsetEx(lobjdhrs)
                    Call DatabaseHelper.CloseDBConnectionEx(lobjdhconn)
                End If
            End If
            System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Load the shared folderitem while loading the selected profile in All folder page
    ''' </summary>
    ''' <param name="a_item"></param>
    ''' <param name="a_strFldpath"></param>
    ''' <param name="a_isIncludeSubFldChkd"></param>
    ''' <param name="a_folderlevel"></param>
    ''' <param name="a_collSharedFolders"></param>
    ''' <remarks></remarks>

    Private Sub UpdateFolderItemDisplay(ByRef a_item As System.Windows.Forms.ListViewItem, ByRef a_strFldpath As String, ByRef a_isIncludeSubFldChkd As Boolean, ByRef a_folderlevel As Short, ByRef a_collSharedFolders As Collection)
        If Not a_item Is Nothing Then
            ' The default indexer raises an error if the path is not a key. Callers reach this
            ' method only after the same lookup has succeeded.
            Dim tmpSharedFolderObj As SharedFolderInfo = a_collSharedFolders(LCase(a_strFldpath))
            If a_item.SubItems.Count > 1 Then
                a_item.SubItems(1).Text = CStr(a_isIncludeSubFldChkd)
            Else
                a_item.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, CStr(a_isIncludeSubFldChkd)))
            End If
            ' Uses the same column rules as new rows in LoadSharedFolderList. For example,
            ' included with level 2 shows "2", included with level 0 shows "All", and excluded
            ' shows "Not Applicable".
            If a_isIncludeSubFldChkd = True Then
                If a_folderlevel > 0 Then
                    If a_item.SubItems.Count > 2 Then
                        a_item.SubItems(2).Text = CStr(CInt(a_folderlevel))
                    Else
                        a_item.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, CStr(CInt(a_folderlevel))))
                    End If
                    tmpSharedFolderObj.SubFolderLevel = a_folderlevel
                ElseIf a_folderlevel = 0 Then
                    If a_item.SubItems.Count > 2 Then
                        a_item.SubItems(2).Text = "All"
                    Else
                        a_item.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, "All"))
                    End If
                    tmpSharedFolderObj.SubFolderLevel = 0
                End If
            ElseIf a_isIncludeSubFldChkd = False Then
                If a_item.SubItems.Count > 2 Then
                    a_item.SubItems(2).Text = "Not Applicable"
                Else
                    a_item.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, "Not Applicable"))
                End If
            End If
            ' Runs for every non-null item, even when a negative level left column 2 and
            ' SubFolderLevel untouched.
            tmpSharedFolderObj.IncludeSubFolders = a_isIncludeSubFldChkd
        End If
    End Sub

    ''' <summary>
    ''' To initialize the report information in overview page
    ''' </summary>
    ''' <param name="ReportName"></param>
    ''' <param name="ReportDescription"></param>
    ''' <remarks></remarks>

    Public Sub IntializeReportInfo(ByVal ReportName As String, ByVal ReportDescription As String)
        Try
            Me.txtReportName.Text = ReportName
            ' The name is locked so it cannot be edited, while the description stays editable.
            Me.txtReportName.ReadOnly = True
            Me.txtReportDecription.Text = ReportDescription
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "IntializeReportInfo")
        End Try
    End Sub

    ''' <summary>
    ''' Checking whether search report name already exist or not
    ''' </summary>
    ''' <param name="SearchRepName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>

    Private Function IsValidSearchReport(ByVal SearchRepName As String) As Boolean

        Dim robjrs As Object
        Dim robjCon As Object
        Dim retValue As Boolean
        Dim dummyCon As Boolean
        Dim bRet As Boolean
        Dim lstrTableResName As String = String.Empty
        Try
            'Set dummy connection
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                robjCon = CreateObject("ADODB.Connection")
                dummyCon = NTFSAuditorCommon.mGlob.OpenConnection(robjCon, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
            Else
                dummyCon = DatabaseHelper.OpenDBConnectionEx(robjCon, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
                lstrTableResName = StartupHelpers.GObj_DataHandler.GetTableResName("Power Search")
            End If

            If dummyCon = True Then
                robjrs = CreateObject("ADODB.Recordset")
                ' Execute returns the count recordset, which replaces the object created on the
                ' line above. The column alias FldCount is what the checks below read.
                robjrs = robjCon.Execute("Select count(*) as FldCount from [" & lstrTableResName & "tblSearchReports] where [TaskName]=" & NTFSAuditorCommon.mGlob.Quotes(SearchRepName))
                ' A nonzero ADO State means the recordset is open. If it is not open, retValue
                ' stays False.
                If robjrs.state Then
                    If robjrs("FldCount").Value = 0 Then
                        retValue = True
                    ElseIf robjrs("FldCount").Value > 0 Then
                        retValue = False
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    Call NTFSAuditorCommon.mGlob.CloseRecordset(robjrs, True)
                Else
                    Call DatabaseHelper.CloseRecordsetEx(robjrs)
                End If

                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    Call NTFSAuditorCommon.mGlob.CloseConnection(robjCon)
                Else
                    Call DatabaseHelper.CloseDBConnectionEx(robjCon)
                End If

            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "IsValidSearchReport")
            ' Only the connection is closed on this path. The recordset is not closed here.
            If dummyCon = True Then
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    Call NTFSAuditorCommon.mGlob.CloseConnection(robjCon)
                Else
                    Call DatabaseHelper.CloseDBConnectionEx(robjCon)
                End If
            End If
        End Try
        Return retValue
    End Function

    ''' <summary>
    ''' To collect user and group accounts 
    ''' </summary>
    ''' <remarks></remarks>

    Private Sub CollectAllUserAndGroupAccounts(ByVal taskName As String, ByVal strdomain As String)
        Dim objEnumerator As NTFSAuditorManager.Enumerator

        Try
            ' Sets the resource and tab on the shared data handler before creating the enumerator.
            ' The enumerator is then given that same handler object.
            StartupHelpers.GObj_DataHandler.GStr_Resource = "Reports"
            StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups" 'User Groups tab name

            objEnumerator = New NTFSAuditorManager.Enumerator
            objEnumerator.GObj_DataHandler = StartupHelpers.GObj_DataHandler
            objEnumerator.ConnectionMGRObject = NTFSAuditorCommon.mVariables.gobjConnectionMGR
            ' Passes this form's window handle to the enumerator as an integer.
            objEnumerator.PermissionsReportFolderNameWindowHandle = Me.Handle.ToInt32()

            ' Before collection starts, the enumerator's storage is checked through the data
            ' handler: the MDB file on one back end and the SQL tables on the other.
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If

            Dim strUserName As String = String.Empty
            Dim strPassword As String = String.Empty

            ' Looks up the stored account name and password for the domain and fills the two empty
            ' strings. These values are passed straight to the collection call.
            ADConnectionManager.GetUserNamePasswordForDomain(strdomain, strUserName, strPassword)
            objEnumerator.CollectUsersAndGroups(taskName, strdomain, strUserName, strPassword, False)

            objEnumerator = Nothing
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "CollectAllUserAndGroupAccounts")
        End Try
    End Sub

    ''' <summary>
    ''' To load all the domain controller accounts to the grid view
    ''' </summary>
    ''' <param name="objgrdview"></param>
    ''' <remarks></remarks>

    Public Sub LoadDCAllAccountsListToListView(ByRef objgrdview As System.Windows.Forms.DataGridView, ByRef strServerName As String, ByRef strDBName As String)
        ' Errors are skipped. A failed open or fill leaves the grid unbound, because DataSource is
        ' cleared below before any loading.
        On Error Resume Next
        Dim oConnection As OleDb.OleDbConnection
        Dim objSQLConnection As SqlClient.SqlConnection
        Dim DbDataAdap As OleDb.OleDbDataAdapter
        Dim SQLDBDataAdap As SqlClient.SqlDataAdapter
        Dim DstData As DataSet

        Dim lstrSelQuery As String = String.Empty
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            ' Server names are stored with a leading "\\", so "DC1" is matched as "\\DC1". On MDB
            ' the table is [tblDCAllAccounts] in the database opened via strDBName. On SQL,
            ' strDBName becomes part of a three-part name such as
            ' [name].dbo.[EnumerationtblDCAllAccounts].
            lstrSelQuery = "Select [Account Name],[Account Type],[ServerName] from [tblDCAllAccounts] where [ServerName] = " & NTFSAuditorCommon.mGlob.Quotes("\\" & strServerName)
        ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            lstrSelQuery = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblDCAllAccounts] where [ServerName] = " & NTFSAuditorCommon.mGlob.Quotes("\\" & strServerName)
        End If

        oConnection = Nothing
        DbDataAdap = Nothing
        objSQLConnection = Nothing

        ' Clears the old binding first, so a failed load shows an empty grid instead of stale rows
        ' from another server.
        objgrdview.DataSource = Nothing

        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            If DomainTreeForms.DomainScanFunctions.OpenOLEDBConnection(oConnection, strDBName) = True Then
                DbDataAdap = New OleDb.OleDbDataAdapter(lstrSelQuery, oConnection)
                DstData = New DataSet
                ' Fills a new DataSet table named "ResultTable" and binds the grid to that table.
                ' The grid columns come from the three selected fields.
                DbDataAdap.Fill(DstData, "ResultTable")
                objgrdview.DataSource = DstData.Tables("ResultTable")
            End If
            ' Called whether or not the open succeeded.
            Call DomainTreeForms.DomainScanFunctions.CloseOLEDBConnection(oConnection)

        ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            ' The SQL connection is opened with an empty database argument. The database is
            ' therefore chosen by the three-part table name in the query.
            If DatabaseHelper.OpenSQLConnection(objSQLConnection, "") = True Then
                SQLDBDataAdap = New SqlClient.SqlDataAdapter(lstrSelQuery, objSQLConnection)
                DstData = New DataSet
                SQLDBDataAdap.Fill(DstData, "ResultTable")
                objgrdview.DataSource = DstData.Tables("ResultTable")
                SQLDBDataAdap = Nothing
            End If
            Call DatabaseHelper.CloseSQLConnection(objSQLConnection, False)
        End If

    End Sub

    ''' <summary>
    ''' Process cancel
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>

    Private Sub OnProcessCancel(ByVal sender As System.Object, ByVal e As Pelvera.Office.Application.UI.ProcessCancelEventArgs) Handles objStatusUpdater.ProcessCancel
        ' Only records the request in _cancelRequested. This handler stops nothing itself.
        _cancelRequested = True
    End Sub

End Class
End Namespace
