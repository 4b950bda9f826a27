' Reads, replaces and clears the per-report host input settings (option, profile name, profile
' type) and the host list rows, against either an Access file opened through ADO or a SQL back end
' whose table names carry a prefix from GetTableResName. Whether the report is a search report
' picks the store ("Reports" or POWER_SEARCH) and the key column (Report Name or TaskName). Saving
' clears the key's row first and then inserts a new one only for the scan-profile option, so
' reading back returns 0 for any other option. The rest manages XML files in the application
' folder that record selected reference items, and fills a ListView with export timestamps read
' from an XML settings file. Database methods with handlers log errors through mGlob.WriteToLog;
' the XML methods swallow them.
Imports System.Data.OleDb
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Drawing.Printing
Imports System.Security.Principal
Imports System.Data
Imports NTFSAuditorCommon

Namespace ReportScheduling
Partial Module DatabaseHelper
    ''' <summary>
    ''' Store name passed to DbName, SingleSQLDbName and GetTableResName in place of "Reports"
    ''' whenever a search report is handled.
    ''' </summary>
    Public Const POWER_SEARCH As String = "Power Search"
    ''' <summary>
    ''' The two reset methods compare the report name with this value to choose the POWER_SEARCH
    ''' store instead of "Reports".
    ''' </summary>
    Public REPORT_ID As String
    ''' <summary>
    ''' Backing field for SelectedCategory; nothing else in this file reads or writes it.
    ''' </summary>
    Private _selectedCategory As String

    ''' <summary>
    ''' Looks up the row for one shared folder and report ID in tblSharedFoldersList of the Access
    ''' file at strDBFullPath and returns its include-subfolders flag and folder level through the
    ''' ByRef arguments. Both outputs are reset to False and 0 first, so a missing row or any error
    ''' leaves those defaults. The function value is an empty string on every path, so callers get
    ''' results only through the ByRef arguments.
    ''' </summary>
    Public Function GetFolderOptionsForSharedFolder_org(ByRef varSharedFolder As Object, ByVal strDBFullPath As String, ByVal strReportID As String, ByRef blnIncludeSubFolderOption As Boolean, ByRef iSubFolderLevelOption As Short) As Object
        ' Any error jumps to PROC_ERR, which is also where the normal path ends, so the cleanup
        ' there runs in both cases.
        On Error GoTo PROC_ERR

        Dim adoCon As Object
        Dim adoRec As Object
        Dim strSQL As String

        adoCon = Nothing
        adoRec = Nothing

        blnIncludeSubFolderOption = False
        iSubFolderLevelOption = 0

        adoCon = CreateObject("ADODB.Connection")
        adoCon.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDBFullPath)

        ' ADO State is 0 when closed, so any nonzero state counts as an open connection.
        If adoCon.State Then
            adoRec = CreateObject("ADODB.Recordset")
            strSQL = "SELECT * FROM " & "[tblSharedFoldersList]" & " WHERE [Folder Path] = " & Quotes(varSharedFolder) & " AND [ReportID] = " & Quotes(strReportID)

            ' A forward-only, read-only cursor is enough because only the first matching row is
            ' read.
            adoRec.Open(strSQL, adoCon, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)

            If adoRec.State Then
                If Not adoRec.EOF Then
                    blnIncludeSubFolderOption = adoRec("Include subFolders").Value
                    iSubFolderLevelOption = adoRec("Folder Level").Value
                End If
                adoRec.Close()
            End If

            adoCon.Close()
        End If
' Cleanup checks State before each Close, so objects already closed on the normal path are not
' closed twice.
PROC_ERR:
        If Not (adoRec Is Nothing) Then
            If adoRec.State Then adoRec.Close()
        End If

        If Not (adoCon Is Nothing) Then
            If adoCon.State Then adoCon.Close()
        End If
        adoCon = Nothing
        adoRec = Nothing

        Return ""
    End Function

    ''' <summary>
    ''' Returns the stored host input option for strReportName, and its profile name and type
    ''' through the ByRef arguments. It returns 0, Nothing and spTypeUnknown when the connection
    ''' fails, no row matches, or an error occurs before the values are read. The IsSearchReport it
    ''' reads chooses both the store and the key column.
    ''' </summary>
    Public Function GetPermissionReportHostInputOption(ByVal strReportName As String, ByRef strProfileName As String, ByRef ProfileType As _
        NTFSAuditorCommon.mVariables.ScanProfileTypeEnum) As Short
        ' Errors go to PROC_ERR1, which logs and then resumes at PROC_ERR; the normal path falls
        ' into PROC_ERR as well, so cleanup and the return value are set in one place.
        On Error GoTo PROC_ERR1

        Dim adoCon As Object
        Dim adoRec As Object
        Dim strMSAccessDBFullPath As String
        Dim blnConOpen, blnRecOpen As Boolean
        Dim strWhere As String
        Dim strCon As String

        Dim HostInputOption As Short

        adoCon = Nothing
        adoRec = Nothing
        blnConOpen = False
        blnRecOpen = False
        strProfileName = Nothing
        ProfileType = NTFSAuditorCommon.mVariables.ScanProfileTypeEnum.spTypeUnknown

        Dim strVerNo As String

        strVerNo = String.Empty
        ' For Access the path is a database file and strVerNo stays empty, which gives
        ' [tblReportHostInputSettings]. For SQL a database name comes from SingleSQLDbName and the
        ' prefix is put in front, so a prefix "X" gives [XtblReportHostInputSettings].
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            If Not IsSearchReport Then
                strMSAccessDBFullPath = StartupHelpers.GObj_DataHandler.DbName("Reports")
            Else
                strMSAccessDBFullPath = StartupHelpers.GObj_DataHandler.DbName(POWER_SEARCH)
            End If
        Else
            If Not IsSearchReport Then
                strMSAccessDBFullPath = StartupHelpers.GObj_DataHandler.SingleSQLDbName("Reports")
                strVerNo = StartupHelpers.GObj_DataHandler.GetTableResName("Reports")
            Else
                strMSAccessDBFullPath = StartupHelpers.GObj_DataHandler.SingleSQLDbName(POWER_SEARCH)
                strVerNo = StartupHelpers.GObj_DataHandler.GetTableResName(POWER_SEARCH)
            End If
        End If
        ' Both branches name the same table; only the key column differs: Report Name for ordinary
        ' reports, TaskName for search reports.
        If Not IsSearchReport Then
            strCon = "[" & strVerNo & "tblReportHostInputSettings" & "]"
            strWhere = " WHERE [Report Name] = " & Quotes(strReportName)
        Else
            strCon = "[" & strVerNo & "tblReportHostInputSettings" & "]"
            strWhere = " WHERE [TaskName] = " & Quotes(strReportName)
        End If
        ' Each back end has its own open, recordset and close helpers, and every later close in
        ' this method repeats the same back-end test so the matching helper is used.
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            adoCon = CreateObject("ADODB.Connection")
            blnConOpen = OpenConnection(adoCon, strMSAccessDBFullPath)
        Else
            blnConOpen = OpenDBConnectionEx(adoCon, strMSAccessDBFullPath)
        End If
        ' Stays 0 unless a row is found, so callers cannot tell "no row" from a stored 0 or a
        ' failure.
        HostInputOption = 0

        If blnConOpen Then

            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                adoRec = CreateObject("ADODB.Recordset")
                blnRecOpen = OpenRecordSet(adoRec, "SELECT [Host Input Option], [Profile Name], [Profile Type] FROM " & strCon & strWhere, adoCon, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)
            Else
                blnRecOpen = mGlob.OpenRecordsetEx(adoCon, adoRec, "SELECT [Host Input Option], [Profile Name], [Profile Type] FROM " & strCon & strWhere)
            End If

            If blnRecOpen Then
                ' Only the first row is read; any further rows for the same key are ignored.
                If Not adoRec.EOF Then
                    HostInputOption = adoRec("Host Input Option").Value
                    strProfileName = adoRec("Profile Name").Value
                    ' The stored number is assigned straight to the enum, with no check that it is
                    ' a defined member.
                    ProfileType = adoRec("Profile Type").Value
                End If
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    CloseRecordset(adoRec, True)
                Else
                    CloseRecordsetEx(adoRec)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                CloseConnection(adoCon)
            Else
                CloseDBConnectionEx(adoCon)
            End If
        End If
' Reached after success or after logging; it sets the return value first and then calls the close
' helpers again on objects the main path may already have closed.
PROC_ERR:
        GetPermissionReportHostInputOption = HostInputOption
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            CloseRecordset(adoRec, True)
        Else
            CloseRecordsetEx(adoRec)
        End If
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            CloseConnection(adoCon)
        Else
            CloseDBConnectionEx(adoCon)
        End If
        Exit Function
PROC_ERR1:
        ' Err.Number and Err.Description are logged before Resume PROC_ERR clears the error and
        ' runs the cleanup.
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetPermissionReportHostInputOption")
        Resume PROC_ERR
    End Function

    ''' <summary>
    ''' Replaces the settings row for one key: ordinary reports are keyed by strReportName, search
    ''' reports by strSearchReportName in TaskName. The delete and the insert run on the same
    ''' connection. If the connection fails, nothing is written and no error reaches the caller.
    ''' </summary>
    Public Sub SetPermissionReportHostInputOption(ByVal strReportName As String, ByVal HostInputOption As NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum, ByVal strProfileName As String, ByVal ProfileType As _
                   NTFSAuditorCommon.mVariables.ScanProfileTypeEnum, ByVal strSearchReportName As String)
        On Error GoTo PROC_ERR1

        Dim adoCon As Object
        Dim adoRec As Object
        Dim strMSAccessDBFullPath As String
        Dim strSQL As String
        Dim blnConOpen, blnRecOpen As Boolean
        Dim strWhere As String
        Dim strCon As String

        adoCon = Nothing
        adoRec = Nothing
        blnConOpen = False
        blnRecOpen = False
        Dim strVerNo As String
        strVerNo = String.Empty
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            If Not IsSearchReport Then
                strMSAccessDBFullPath = StartupHelpers.GObj_DataHandler.DbName("Reports")
            Else
                strMSAccessDBFullPath = StartupHelpers.GObj_DataHandler.DbName(POWER_SEARCH)
            End If
        Else
            If Not IsSearchReport Then
                strMSAccessDBFullPath = StartupHelpers.GObj_DataHandler.SingleSQLDbName("Reports")
                strVerNo = StartupHelpers.GObj_DataHandler.GetTableResName("Reports")
            Else
                strMSAccessDBFullPath = StartupHelpers.GObj_DataHandler.SingleSQLDbName(POWER_SEARCH)
                strVerNo = StartupHelpers.GObj_DataHandler.GetTableResName(POWER_SEARCH)
            End If
        End If
        If Not IsSearchReport Then
            strCon = "[" & strVerNo & "tblReportHostInputSettings" & "]"
            strWhere = " WHERE [Report Name] = " & Quotes(strReportName)
            ' The delete statement is built in both branches and is run only after the connection
            ' opens.
            strSQL = "Delete from " & strCon & strWhere
        Else
            strCon = "[" & strVerNo & "tblReportHostInputSettings" & "]"
            strWhere = " WHERE [TaskName] = " & Quotes(strSearchReportName)
            strSQL = "Delete from " & strCon & strWhere
        End If
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            adoCon = CreateObject("ADODB.Connection")
            blnConOpen = OpenConnection(adoCon, strMSAccessDBFullPath)
        Else
            blnConOpen = OpenDBConnectionEx(adoCon, strMSAccessDBFullPath)
        End If
        If blnConOpen Then
            ' The delete runs before the insert so each key is left with a single row.
            adoCon.Execute(strSQL, , adExecuteNoRecords)

            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                adoRec = CreateObject("ADODB.Recordset")
                ' WHERE 1=2 matches no rows, so the recordset comes back empty but still has the
                ' table's columns, which AddNew needs. The optimistic lock on the Access branch
                ' lets Update write through it.
                blnRecOpen = OpenRecordSet(adoRec, "SELECT * FROM " & strCon & " WHERE 1=2", adoCon, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic)
            Else
                blnRecOpen = mGlob.OpenRecordsetEx(adoCon, adoRec, "SELECT * FROM " & strCon & " WHERE 1=2")
            End If
            If blnRecOpen Then
                adoRec.AddNew()
                ' TaskName is filled only for search reports, while Report Name is written for
                ' both kinds, so search rows carry both columns.
                If IsSearchReport Then
                    adoRec("TaskName") = strSearchReportName
                End If
                adoRec("Report Name") = strReportName
                adoRec("Host Input Option") = HostInputOption
                adoRec("Profile Name") = strProfileName
                adoRec("Profile Type") = ProfileType
                ' No transaction is opened here, so an error on Update jumps to PROC_ERR1 after
                ' the delete has already taken effect.
                adoRec.Update()
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    CloseRecordset(adoRec, True)
                Else
                    CloseRecordsetEx(adoRec)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                CloseConnection(adoCon)
            Else
                CloseDBConnectionEx(adoCon)
            End If
        End If
' Shared exit for success and error; the close helpers are called again for each object.
PROC_ERR:
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            CloseRecordset(adoRec, True)
        Else
            CloseRecordsetEx(adoRec)
        End If
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            CloseConnection(adoCon)
        Else
            CloseDBConnectionEx(adoCon)
        End If
        Exit Sub
PROC_ERR1:
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "SetPermissionReportHostInputOption")
        Resume PROC_ERR
    End Sub
    ''' <summary>
    ''' Clears the existing settings row through Zap or ZapSQLTable, then writes a new row only when
    ''' the option is HostInputOptionFromScanProfile; any other option leaves no row. The
    ''' IsSearchReport parameter here controls only the clearing step.
    ''' SetPermissionReportHostInputOption picks its store and key from the IsSearchReport it reads
    ''' itself, not from this parameter.
    ''' </summary>
    Public Sub SavePermissionReportHostInputOption(ByRef strReportName As String, ByRef ReportHostInputOption As NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum, _
ByRef strProfileName As String, ByRef ScanProfileType As NTFSAuditorCommon.mVariables.ScanProfileTypeEnum, _
ByVal Stepno As Integer, Optional ByVal IsSearchReport As Boolean = False, Optional ByVal strSearchReportName As String = Nothing)
        Dim strDBFullPath As String
        Dim strTableCon As String
        Dim strTableWhere As String
        Dim VerNo As String
        VerNo = String.Empty
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            If Not IsSearchReport Then
                strDBFullPath = StartupHelpers.GObj_DataHandler.DbName("Reports")
            Else
                strDBFullPath = StartupHelpers.GObj_DataHandler.DbName(POWER_SEARCH)
            End If
        Else
            If Not IsSearchReport Then
                strDBFullPath = StartupHelpers.GObj_DataHandler.SingleSQLDbName("Reports")
                VerNo = StartupHelpers.GObj_DataHandler.GetTableResName("Reports")
            Else
                strDBFullPath = StartupHelpers.GObj_DataHandler.SingleSQLDbName(POWER_SEARCH)
                VerNo = StartupHelpers.GObj_DataHandler.GetTableResName(POWER_SEARCH)
            End If
        End If
        ' The condition is built without the WHERE keyword and passed to Zap or ZapSQLTable on its
        ' own.
        strTableCon = "[" & VerNo & "tblReportHostInputSettings" & "]"
        If Not IsSearchReport Then
            strTableWhere = "[Report Name] = " & Quotes(strReportName)
        Else
            strTableWhere = "[TaskName] = " & Quotes(strSearchReportName)
        End If
        strTableWhere = strTableWhere
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            Zap(strTableCon, strDBFullPath, strTableWhere)
        Else
            ZapSQLTable(strTableCon, strDBFullPath, strTableWhere)
        End If
        ' Only the scan-profile option is stored, which is why reading back a key with any other
        ' option yields 0.
        If ReportHostInputOption = NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then
            SetPermissionReportHostInputOption(strReportName, ReportHostInputOption, strProfileName, ScanProfileType, strSearchReportName)
        End If
    End Sub

    ''' <summary>
    ''' Deletes the host input settings rows whose Report Name equals strReportName. The store is
    ''' chosen by comparing the name with REPORT_ID, but the key column is always Report Name, even
    ''' in the POWER_SEARCH store. On SQL the database argument is a fixed prefix joined to
    ''' My.Computer.Name rather than strDBFullPath, and both branches pass that same value.
    ''' </summary>
    Public Sub ResetPermissionreportScanprofileSettings(ByVal strReportName As String)
        Dim strCon As String
        Dim strWhere As String
        Dim strDBFullPath As String

        Dim strName As String

        strCon = String.Empty
        strDBFullPath = String.Empty
        strWhere = String.Empty
        strName = String.Empty

        Try
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                If strReportName = REPORT_ID Then
                    strDBFullPath = StartupHelpers.GObj_DataHandler.DbName(POWER_SEARCH)
                Else
                    strDBFullPath = StartupHelpers.GObj_DataHandler.DbName("Reports")
                End If
            Else
                If strReportName = REPORT_ID Then
                    strDBFullPath = StartupHelpers.GObj_DataHandler.SingleSQLDbName(POWER_SEARCH)
                    strName = StartupHelpers.GObj_DataHandler.GetTableResName(POWER_SEARCH)
                Else
                    strDBFullPath = StartupHelpers.GObj_DataHandler.SingleSQLDbName("Reports")
                    strName = StartupHelpers.GObj_DataHandler.GetTableResName("Reports")
                End If
            End If

            strCon = "[" & strName & "tblReportHostInputSettings" & "]"
            strWhere = "[Report Name] = " & Quotes(strReportName)

            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                Zap(strCon, strDBFullPath, strWhere)
            Else
                ' Only the MDB and SQL back-end values are handled; any other value deletes
                ' nothing.
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                    If strReportName = REPORT_ID Then
                        ZapSQLTable(strCon, "NTFSSecurityAuditor-" & My.Computer.Name, strWhere)
                    Else
                        ZapSQLTable(strCon, "NTFSSecurityAuditor-" & My.Computer.Name, strWhere)
                    End If
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "ResetPermissionreportScanprofileSettings")
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as ResetPermissionreportScanprofileSettings, but it clears
    ''' tblHostsListForObjectEnum rows for the report, with the same REPORT_ID store choice and the
    ''' same machine-name database on SQL.
    ''' </summary>
    Public Sub ResetPermissionreportServerSettings(ByVal strreportname As String)
        Dim strCon As String
        Dim strWhere As String
        Dim strDBFullPath As String

        Dim strName As String

        strCon = String.Empty
        strDBFullPath = String.Empty
        strWhere = String.Empty
        strName = String.Empty

        Try
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                If strreportname = REPORT_ID Then
                    strDBFullPath = StartupHelpers.GObj_DataHandler.DbName(POWER_SEARCH)
                Else
                    strDBFullPath = StartupHelpers.GObj_DataHandler.DbName("Reports")
                End If
            Else
                If strreportname = REPORT_ID Then
                    strDBFullPath = StartupHelpers.GObj_DataHandler.SingleSQLDbName(POWER_SEARCH)
                    strName = StartupHelpers.GObj_DataHandler.GetTableResName(POWER_SEARCH)
                Else
                    strDBFullPath = StartupHelpers.GObj_DataHandler.SingleSQLDbName("Reports")
                    strName = StartupHelpers.GObj_DataHandler.GetTableResName("Reports")
                End If
            End If

            strCon = "[" & strName & "tblHostsListForObjectEnum]"
            strWhere = "[Report Name] = " & Quotes(strreportname)

            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                Zap(strCon, strDBFullPath, strWhere)
            Else
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                    If strreportname = REPORT_ID Then
                        ZapSQLTable(strCon, "NTFSSecurityAuditor-" & My.Computer.Name, strWhere)
                    Else
                        ZapSQLTable(strCon, "NTFSSecurityAuditor-" & My.Computer.Name, strWhere)
                    End If
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "ResetPermissionreportServerSettings")
        End Try
    End Sub

    ''' <summary>
    ''' Plain read/write wrapper over _selectedCategory with no validation.
    ''' </summary>
    Public Property SelectedCategory() As String
        Get
            Return _selectedCategory
        End Get
        Set(ByVal Value As String)
            _selectedCategory = Value
        End Set
    End Property
    ''' <summary>
    ''' Removes the settings file for comparison
    ''' </summary>
    Public Sub CleanupSettingsFile()
        ' Deletes both comparison selection files from the application folder if present. Errors
        ' are swallowed, so a locked file simply stays and the caller is not told.
        Try
            If File.Exists(Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml")) = True Then
                File.Delete(Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))
            End If
            If File.Exists(Path.Combine(My.Application.Info.DirectoryPath, "ComparedSelecteddetails.xml")) = True Then
                File.Delete(Path.Combine(My.Application.Info.DirectoryPath, "ComparedSelecteddetails.xml"))
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Load the Refrence details to the listview listvie
    ''' </summary>
    Public Sub LoadArchiveTimeDetails(ByVal archivename As String, ByVal Displayarea As ListView)
        ' Clears Displayarea, reads the export settings XML from a fixed path, and selects the
        ' rows of its first table whose ArchiveName equals archivename. For each row it parses the
        ' file name in column 3 into date and time and adds one item per distinct date/time text.
        ' Any exception ends the whole method silently, so items added before the failure remain.
        Dim XmlRefdata As New DataSet("Test")
        Dim selectcriteria As String
        selectcriteria = String.Empty
        Try
            Displayarea.Items.Clear()
            ' Single quotes are doubled so a name containing an apostrophe stays a valid
            ' DataTable.Select filter.
            selectcriteria = "[ArchiveName]=" & "'" & Replace(archivename, "'", "''") & "'"
            XmlRefdata.ReadXml("C:\Documents and Settings\All Users\Application Data\ARKWE 7.x\ARKWEEXPORTSETTINGS.XML")
            ' Only the first table of the XML is searched, whatever its name.
            Dim getrows() As DataRow = XmlRefdata.Tables(0).Select(selectcriteria)
            Dim datestring As String
            Dim timestring As String
            Dim itm1 As ListViewItem
            For Each row As DataRow In getrows
                datestring = String.Empty
                timestring = String.Empty
                GetExportDateandTime(Path.GetFileName(row(3).ToString()), datestring, timestring)
                Dim strPath As String = String.Empty
                ' CType throws if the first ten characters are not a date, and the outer Catch
                ' then stops the loop, so later rows are not shown.
                strPath = FormatDateTime(CType(datestring, DateTime), DateFormat.LongDate)
                strPath = strPath + Space(1) + timestring
                ' The formatted text is both the item key and its text, so the ContainsKey test
                ' below shows two exports with the same date and time only once. Tag keeps the
                ' full path from column 3.
                itm1 = New ListViewItem(strPath, strPath)
                itm1.Tag = row(3).ToString()
                If Displayarea.Items.ContainsKey(strPath) = False Then
                    itm1.Name = strPath
                    Displayarea.Items.Add(itm1)
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>  
    '''  Parse the date and time from the path name  
    ''' </summary>  
    Public Sub GetExportDateandTime(ByVal inputstring As String, ByRef outputstring As String, ByRef times As String)
        ' Errors are swallowed, so outputs already assigned stay set. A 10-character input sets
        ' the date text, then Substring(11) throws and the time is left as passed in; an
        ' 11-character input yields an empty time.
        Try
            ' An empty input leaves both ByRef outputs exactly as the caller passed them.
            If inputstring <> "" Then
                outputstring = inputstring.Substring(0, 10)
                times = inputstring.Substring(11)
            End If
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Checking the element is already added to the reference
    ''' </summary>
    Public Function IsAlreadySelected(ByVal mainitem As String) As Boolean
        ' Returns True when ReferenceSelecteddetails.xml has a Selecteddetails row whose mainitem
        ' equals the argument. A missing file, a missing table or an unreadable file raises inside
        ' the Try and yields False.
        Dim SelectionsFromXml As New DataSet("ReferenceSelection")
        Dim selectcriteria As String
        selectcriteria = String.Empty
        Dim isSelected As Boolean = False
        Try
            SelectionsFromXml.ReadXml(Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))
            ' Apostrophes are doubled so the value cannot break the Select filter syntax.
            selectcriteria = "[mainitem]=" & "'" & Replace(mainitem, "'", "''") & "'"
            If SelectionsFromXml.Tables.Count > 0 Then
                Dim getrows() As DataRow = SelectionsFromXml.Tables("Selecteddetails").Select(selectcriteria)
                ' Setting the flag inside the loop makes the result True when at least one row
                ' matched.
                For Each row As DataRow In getrows
                    isSelected = True
                Next
                If isSelected = False Then
                    isSelected = False
                End If
            End If
        Catch ex As Exception

        End Try
        Return isSelected
    End Function

    ''' <summary>
    ''' Checking the readorts are already selected or not added to refrence
    ''' </summary>
    Public Function IsAlreadySelectedReport(ByVal mainitem As String) As Boolean
        Dim SelectionsFromXml As New DataSet("ReferenceSelection")
        Dim selectcriteria As String
        selectcriteria = String.Empty
        Dim isSelected As Boolean = False
        Try
            SelectionsFromXml.ReadXml(Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))
            selectcriteria = "[mainitem]=" & "'" & Replace(mainitem, "'", "''") & "'"
            If SelectionsFromXml.Tables.Count > 0 Then
                If SelectionsFromXml.Tables.Contains("SelectedReportdetails") Then
                    Dim getrows() As DataRow = SelectionsFromXml.Tables("SelectedReportdetails").Select(selectcriteria)
                    For Each row As DataRow In getrows
                        isSelected = True
                    Next
                    If isSelected = False Then
                        isSelected = False
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
        Return isSelected
    End Function
    ''' <summary>
    ''' Creates ReferenceSelecteddetails.xml if it is absent so later ReadXml calls find a file. The
    ''' DataSet written has no tables, so the new file holds only the ReferenceSelection root and
    ''' both selection lookups return False until rows are added. An existing file is never
    ''' overwritten.
    ''' </summary>
    Public Sub CheckCreateTempFileForReference()
        Dim XmlRefdata As New DataSet("ReferenceSelection")
        Try
            If File.Exists(Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml")) = False Then
                XmlRefdata.WriteXml(Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))
            End If
        Catch ex As Exception

        End Try
    End Sub

End Module
End Namespace
