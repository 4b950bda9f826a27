Namespace ReportScheduling
''' <summary>
''' Configuration dialog helpers (stored back-end options, enumeration panel), saved report
''' criteria, and the report-category trees of the export wizards.
''' </summary>
Partial Module DatabaseHelper
    ''' <summary>
    ''' Reads the stored SQL Server options (Settings\SQLServerDetails.xml: server, user, Windows
    ''' or SQL authentication) into ADConnectionManager, where the configuration dialog reads
    ''' them. The back-end choice itself is left as it is. Nothing changes when no file is saved.
    ''' </summary>
    Public Sub GetConfigOptions()
        Try
            Dim blnIsWindows As Boolean = True
            Dim strServer As String = String.Empty
            Dim strUser As String = String.Empty
            Dim strDb As String = StartupHelpers.FindDatabase(System.IO.Path.Combine(NTFSAuditorCommon.mGlob.CurrentPath("Settings", True), SQL_SERVER_SETTINGS), blnIsWindows, strServer, strUser)
            If String.IsNullOrEmpty(strDb) Then Exit Sub
            If Not String.IsNullOrEmpty(strServer) Then ADConnectionManager.SQLServerName = strServer
            If Not String.IsNullOrEmpty(strUser) Then ADConnectionManager.SQLServerUserName = strUser
            ADConnectionManager.CurrentAuthMode = If(blnIsWindows, NTFSAuditorCommon.mGlob.AuthenticationMode.WindowsAuthentication, NTFSAuditorCommon.mGlob.AuthenticationMode.SQLAuthentication)
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-DatabaseHelper", "GetConfigOptions")
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the storage chosen in the configuration dialog ("MDB" = Access, "SQL" = SQL Server)
    ''' as the active back end (ADConnectionManager.BackEndDatabase).
    ''' </summary>
    Public Sub SetConfigOptions(ByVal strViewName As String)
        If String.Equals(strViewName, MDB_DATABASE, StringComparison.OrdinalIgnoreCase) Then
            ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB
        ElseIf String.Equals(strViewName, SQL_DATABASE, StringComparison.OrdinalIgnoreCase) Then
            ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL
        End If
    End Sub

    ''' <summary>
    ''' Brings the configuration dialog's panel for a settings node (e.g. "enumeration") to the
    ''' front with its header, when the dialog is open.
    ''' </summary>
    Public Sub ShowEnumerationSettings(ByVal strNodeTag As String)
        Try
            For Each f As Form In Application.OpenForms
                If TypeOf f Is NTFSAUDITOR.frmConfigurationSettings Then
                    CType(f, NTFSAUDITOR.frmConfigurationSettings).SetPanelDescription(strNodeTag)
                End If
            Next
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-DatabaseHelper", "ShowEnumerationSettings")
        End Try
    End Sub

    ''' <summary>The database name of the resource's store (e.g. "TempScheduleInfo") on the back end in use, as it is handed on: the local file's, or its SQL Server database's.</summary>
    Friend Function BackEndDbName(ByVal resource As String) As String
        Return If(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName(resource), StartupHelpers.GObj_DataHandler.SingleSQLDbName(resource))
    End Function

    ''' <summary>The prefix of the resource's table names on the back end in use: none in the local file, the resource's table name prefix on SQL Server.</summary>
    Friend Function BackEndTablePrefix(ByVal resource As String) As String
        Return If(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, "", StartupHelpers.GObj_DataHandler.GetTableResName(resource))
    End Function

    ''' <summary>Opens the database a BackEndDbName names, on the back end in use.</summary>
    Friend Function OpenBackEndDb(ByRef connection As Object, ByVal dbName As String) As Boolean
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then Return NTFSAuditorCommon.mGlob.OpenConnection(connection, dbName)
        Return OpenDBConnectionEx(connection, dbName)
    End Function

    ''' <summary>Opens the store of the resource on the back end in use, where its tables carry BackEndTablePrefix.</summary>
    Friend Function OpenBackEndStore(ByRef connection As Object, ByVal resource As String) As Boolean
        Return OpenBackEndDb(connection, BackEndDbName(resource))
    End Function

    ''' <summary>
    ''' The saved criteria of a report in the schedule being edited (tblCriteria1 / tblCriteria2
    ''' of TempScheduleInfo, by ReportID), as arrays of strings. strWhich "" reads both, "2" only
    ''' Criteria1, "1" only Criteria2. An argument stays as it was when its table has no rows.
    ''' </summary>
    Public Sub GetCriteriaSettings(ByVal strReportID As String, ByRef Criteria1 As Object, ByRef Criteria2 As Object, ByVal strWhich As String)
        Dim strDb As String = BackEndDbName("TempScheduleInfo")
        Dim strTable As String = BackEndTablePrefix("TempScheduleInfo")
        If strWhich <> "1" Then
            Dim lst As List(Of String) = ReadReportColumn(strDb, "Select [Criteria1] from [" & strTable & "tblCriteria1] where [ReportID] = ?", "Criteria1", strReportID)
            If lst.Count > 0 Then Criteria1 = lst.ToArray()
        End If
        If strWhich <> "2" Then
            Dim lst As List(Of String) = ReadReportColumn(strDb, "Select [Criteria2] from [" & strTable & "tblCriteria2] where [ReportID] = ?", "Criteria2", strReportID)
            If lst.Count > 0 Then Criteria2 = lst.ToArray()
        End If
    End Sub


    ''' <summary>
    ''' Adds the standard reports under a node of an export wizard's report tree, as the main
    ''' window's Standard Reports tree holds them: domain reports = category "Domains" with 005's
    ''' Domain.Categories, server reports = "Shares and Resources" with Resource.Categories; each
    ''' report keyed "category-tab" (e.g. "Domains-Shares"), as EnterpriseForm's SaveHostSchedules
    ''' and 006's ExportReports read it; text = tab; image "unchecked".
    ''' </summary>
    Public Sub LoadCategoriesEx(ByVal objTree As TreeView, ByVal objParent As TreeNode, ByVal blnDomainReports As Boolean)
        Try
            Dim strCategory As String = IIf(blnDomainReports, "Domains", "Shares and Resources")
            Dim tabs() As String = IIf(blnDomainReports, New NTFSAuditorManager.Domain().Categories, New NTFSAuditorManager.Resource().Categories)
            Dim catNode As TreeNode = objParent.Nodes.Add(strCategory, strCategory, "unchecked", "unchecked")
            For Each strTab As String In tabs
                catNode.Nodes.Add(strCategory & "-" & strTab, strTab, "unchecked", "unchecked")
            Next
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-DatabaseHelper", "LoadCategoriesEx")
        End Try
    End Sub
End Module
End Namespace
