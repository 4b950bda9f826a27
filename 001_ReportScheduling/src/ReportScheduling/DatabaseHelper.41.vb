Namespace ReportScheduling
''' <summary>
''' Share profiles (004's ShareProfile store), the shares and accounts saved with a search task,
''' and the SQL Server half of saving a report's account list.
''' </summary>
Partial Module DatabaseHelper
    ''' <summary>One column of every row a query returns from a Power Search / report database.</summary>
    Friend Function ReadReportColumn(ByVal strDB As String, ByVal strSQL As String, ByVal strField As String, ByVal ParamArray values() As String) As List(Of String)
        Dim result As New List(Of String)
        Dim cn As Object = Nothing
        Dim rs As Object = Nothing
        Try
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                cn = CreateObject("ADODB.Connection")
                If Not NTFSAuditorCommon.mGlob.OpenConnection(cn, strDB) Then Return result
            Else
                If Not NTFSAuditorCommon.mGlob.OpenDBConnectionEx(cn, strDB) Then Return result
            End If
            Dim cmd As Object = CreateObject("ADODB.Command")
            cmd.ActiveConnection = cn
            cmd.CommandText = strSQL
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.Append(cmd.CreateParameter("p" & i, 200, 1, 4000, values(i)))
            Next
            rs = cmd.Execute()
            While rs IsNot Nothing AndAlso Not rs.EOF
                result.Add(CStr(rs(strField).Value & ""))
                rs.MoveNext()
            End While
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-DatabaseHelper", "ReadReportColumn")
        Finally
            If cn IsNot Nothing Then
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    NTFSAuditorCommon.mGlob.CloseConnection(cn)
                Else
                    NTFSAuditorCommon.mGlob.CloseDBConnectionEx(cn)
                End If
            End If
        End Try
        Return result
    End Function

    ''' <summary>Power Search database of the active back end.</summary>
    Private Function PowerSearchDb() As String
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then Return GObj_DataHandler.DbName("Power Search")
        Return GObj_DataHandler.SingleSQLDbName("Power Search")
    End Function

    ''' <summary>Shares, folders and files saved with a search task (tblSharedFoldersList [Folder Path]).</summary>
    Public Sub GetSavedSearchShareFolderList(ByVal strTaskName As String, ByRef lstFolders As List(Of String))
        If lstFolders Is Nothing Then lstFolders = New List(Of String)
        lstFolders.Clear()
        Dim strPrefix As String = If(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, "", GObj_DataHandler.GetTableResName("Power Search"))
        lstFolders.AddRange(ReadReportColumn(PowerSearchDb(), "Select [Folder Path] from [" & strPrefix & "tblSharedFoldersList] where [TaskName] = ?", "Folder Path", strTaskName))
    End Sub

    ''' <summary>
    ''' Accounts saved with a search task: tblAccountsList on Access, PowerSearchtblAccountsList on
    ''' SQL Server (the tables the search wizard writes), by TaskName.
    ''' </summary>
    Public Function GetSelectedAccountsForSearch(ByVal strTaskName As String) As List(Of String)
        Dim strTable As String = If(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, "[tblAccountsList]", "[PowerSearchtblAccountsList]")
        Return ReadReportColumn(PowerSearchDb(), "Select [Account Name] from " & strTable & " where [TaskName] = ?", "Account Name", strTaskName)
    End Function

    ''' <summary>004's share-profile store, set up with the program's data folder and error log.</summary>
    Private Function NewShareProfileStore() As NTFSAuditorDomainScanner.ShareProfile
        Dim objShareProfile As New NTFSAuditorDomainScanner.ShareProfile
        objShareProfile.AppPath = NTFSAuditorCommon.mGlob.CurrentPath("", False)
        objShareProfile.ErrorLogFileName = NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True)
        Return objShareProfile
    End Function

    ''' <summary>The shares of a saved share profile (empty when it cannot be read).</summary>
    Public Function GetSavedShareFolders(ByVal strProfileName As String, ByRef lstShares As List(Of NTFSAuditorCommon.ShareDomainWrapper)) As Boolean
        Try
            If lstShares Is Nothing Then lstShares = New List(Of NTFSAuditorCommon.ShareDomainWrapper)
            Return NewShareProfileStore().GetProfileDetails(strProfileName, lstShares)
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-DatabaseHelper", "GetSavedShareFolders")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fills a combo with the saved share profiles behind a "--Select a Profile--" placeholder
    ''' (EMPTY_PROFILE alone when there are none) and selects the first item, as
    ''' LoadSavedAccountProfiles does for account profiles.
    ''' </summary>
    Public Sub LoadSavedShareProfiles(ByRef objComboBox As ComboBox)
        Dim lstProfiles As New List(Of String)
        Cursor.Current = Cursors.WaitCursor
        Try
            objComboBox.Items.Clear()
            NewShareProfileStore().GetSavedShareProfile(lstProfiles)
            If lstProfiles.Count > 0 Then
                objComboBox.Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem("--Select a Profile--", -1))
                For Each Profile As String In lstProfiles
                    objComboBox.Items.Add(Profile)
                Next
            Else
                objComboBox.Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem(EMPTY_PROFILE, -1))
            End If
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-DatabaseHelper", "LoadSavedShareProfiles")
        Finally
            If objComboBox.Items.Count > 0 Then objComboBox.SelectedIndex = 0
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' SQL Server half of SaveAccountsListForScanProfile: replaces the report's rows of the
    ''' built-in reports' account list ([BRtblAccountsList]).
    ''' </summary>
    Public Sub SaveAccountsListForScanProfileSQL(ByRef objListView As System.Windows.Forms.ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String)
        SaveAccountsListForScanProfilePowerExport(objListView, strTaskName, strReportID, strDBName, GObj_DataHandler.GetTableResName("Reports"))
    End Sub
End Module
End Namespace
