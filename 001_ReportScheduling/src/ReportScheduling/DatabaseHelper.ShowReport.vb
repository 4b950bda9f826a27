' Shows a report for the active MDI child: it decides whether a settings dialog is needed, runs
' the data collection and fills the report grid. For folder, file and domain tabs it first looks
' for a status row in the backend database, and opens the dialog only when no row exists. After
' the dialog it creates a late-bound collector named from the resource, copies the dialog's
' options and credentials into it, and calls Collect, or only reads the stored collection date.
' The result fills the grid, sets flag letters on the form's Tag and passes the query, database
' name and date to the report viewer. All state moves through the shared data handler and its form
' (GFrm), which the dialogs and this method read and write in turn.
Namespace ReportScheduling
    Partial Module DatabaseHelper

        ''' <summary>
        ''' ShowDialog is reassigned inside, so a caller passing False can still get a dialog when
        ''' no status row exists; ReportGenerated and ReportStatus are ByRef and come back holding
        ''' the collection date and status when they are read or collected. ABForced is also
        ''' reassigned from the dialog result before it is handed to Collect.
        ''' </summary>
        Public Sub ShowReport(ByVal ABForced As Boolean, ByVal ShowDialog As Boolean, ByRef ReportGenerated As String, ByRef ReportStatus As String)
            ' Every failing statement is skipped, including calls on the late-bound collector; the
            ' only check that one failed is the Err.Number test after collection.
            On Error Resume Next
            ' bWanted starts False and is set only after a dialog closes, so without a dialog the
            ' Resources and Domains paths read the stored collection date instead of collecting.
            Dim lngHwnd As Boolean, s As String = "", TableNameR As String = "", intProc As Integer, objMCO As Object, bWanted As Boolean, isWanted As Boolean, DM As String, HN As String, strDomainName As String, ComputerName As String = "", ScanConfiguration As Short, TableName As String, strScanProfileName As String = "", objConnectionPWD As Object
            Dim strCommand As String, strCommand2 As String, strCommand3 As String, strCommand4 As String, strCommand7 As String, strCommand8 As String, intCount As Integer, ocn As NTFSAuditorManager.DataHandler

            ' The shared data handler carries the current resource, tab, host, domain and the
            ' report form; nothing can be shown without that form.
            ocn = StartupHelpers.GObj_DataHandler
            If ocn.GFrm Is Nothing Then Exit Sub

            If MainForm.ActiveMdiChild Is Nothing Then Exit Sub
            ' The grid columns are cleared first so an earlier report is not left visible if this
            ' run collects nothing.
            ocn.GFrm.Grd1.ColumnCount = 0
            ocn.GFrm.Grd1.Refresh()
            ' The form's window handle is kept as an integer because the Policies collector
            ' receives it in Collect.
            intProc = ocn.GFrm.Handle.ToInt32


            ' The status lookup runs only when the caller asked for no dialog and the tab is one
            ' of the five tabs that keep a status row; any other tab goes straight to the dialog
            ' or collection step.
            If ShowDialog = False And (ocn.GStr_Tab = "Resources-Folders" Or ocn.GStr_Tab = "Resources-Files" Or ocn.GStr_Tab = "Domains-Summary" Or ocn.GStr_Tab = "Domains-Shares" Or ocn.GStr_Tab = "Domains-Applications") Then
                ' Nodes whose icon key marks a domain or computer error skip the lookup, so
                ' ShowDialog keeps the caller's value.
                If Not (MainForm.ActiveMdiChild.tvwEnterprise.SelectedNode.ImageKey = "domainerror" Or MainForm.ActiveMdiChild.tvwEnterprise.SelectedNode.ImageKey = "computererror") Then
                    If ocn.GStr_Tab = "Resources-Folders" Then
                        strCommand = "" : strCommand2 = ""
                        With MainForm.ActiveMdiChild
                            ' SetDomain_Host must run before the queries are built, because they
                            ' read GStr_Host and GStr_Domain from the handler.
                            Call SetDomain_Host(.tvwEnterprise, ocn.GStr_Resource)
                        End With
                        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                            ' Resource status rows are keyed by the host with a leading double
                            ' backslash, e.g. host SRV1 gives Src \\SRV1, and by the report name
                            ' Folders.
                            strCommand = "Select ReportStatus from tblStatus Where Src=" & Quotes("\\" & ocn.GStr_Host) & " And ReportName = " & Quotes("Folders")
                            strCommand2 = "Select ReportStatus,ReportDate from tblStatus Where Src=" & Quotes("\\" & ocn.GStr_Host) & " And ReportName = " & Quotes("Folders")
                        Else
                            strCommand = "Select ReportStatus from [ResourcetblStatus] Where Src=" & Quotes("\\" & ocn.GStr_Host) & " And ReportName = " & Quotes("Folders")
                            strCommand2 = "Select ReportStatus,ReportDate from [ResourcetblStatus] Where Src=" & Quotes("\\" & ocn.GStr_Host) & " And ReportName = " & Quotes("Folders")
                        End If

                        ' HasData is used as a yes/no test: when the status query finds no row,
                        ' ShowDialog becomes True and the folder dialog opens below; the database
                        ' name comes from DbName for MDB and from SingleSQLDbName for any other
                        ' backend.
                        ShowDialog = Not HasData(strCommand, IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, ocn.DbName("Resources"), ocn.SingleSQLDbName("Resources")))

                        If Not ShowDialog Then

                            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                                ' The second query also selects ReportDate, so this call can fill
                                ' ReportGenerated and ReportStatus through the ByRef arguments.
                                GetReportStatusWithTableName(strCommand2, IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, ocn.DbName("Resources"), ocn.SingleSQLDbName("Resources")), ReportGenerated, ReportStatus)
                            Else
                                GetReportStatusWithTableName(strCommand2, IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, ocn.DbName("Resources"), ocn.SingleSQLDbName("Resources")), ReportGenerated, ReportStatus)
                            End If

                            'get the report date also here check w you get empty report for the first time
                            Call MakeForcedRefresh(ReportGenerated, ShowDialog, ABForced)

                        End If
                    ElseIf ocn.GStr_Tab = "Resources-Files" Then

                        ' The Files tab repeats the Folders logic, differing only in the report
                        ' name used as the key.
                        strCommand3 = "" : strCommand4 = ""
                        With MainForm.ActiveMdiChild
                            Call SetDomain_Host(.tvwEnterprise, ocn.GStr_Resource)
                        End With
                        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                            strCommand3 = "Select ReportStatus from tblStatus Where Src=" & Quotes("\\" & ocn.GStr_Host) & " And ReportName = " & Quotes("Files")
                            strCommand4 = "Select ReportStatus,ReportDate from tblStatus Where Src=" & Quotes("\\" & ocn.GStr_Host) & " And ReportName = " & Quotes("Files")
                        Else
                            strCommand3 = "Select ReportStatus from [ResourcetblStatus] Where Src=" & Quotes("\\" & ocn.GStr_Host) & " And ReportName = " & Quotes("Files")
                            strCommand4 = "Select ReportStatus,ReportDate from [ResourcetblStatus] Where Src=" & Quotes("\\" & ocn.GStr_Host) & " And ReportName = " & Quotes("Files")
                        End If

                        ShowDialog = Not HasData(strCommand3, IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, ocn.DbName("Resources"), ocn.SingleSQLDbName("Resources")))

                        If Not ShowDialog Then
                            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                                GetReportStatusWithTableName(strCommand4, IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, ocn.DbName("Resources"), ocn.SingleSQLDbName("Resources")), ReportGenerated, ReportStatus)
                            Else
                                GetReportStatusWithTableName(strCommand4, IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, ocn.DbName("Resources"), ocn.SingleSQLDbName("Resources")), ReportGenerated, ReportStatus)
                            End If

                            'get the report date also here check w you get empty report for the first time
                            Call MakeForcedRefresh(ReportGenerated, ShowDialog, ABForced)
                        End If

                    ElseIf ocn.GStr_Tab = "Domains-Summary" Or ocn.GStr_Tab = "Domains-Shares" Or ocn.GStr_Tab = "Domains-Applications" Then
                        With MainForm.ActiveMdiChild
                            Call SetDomain_Host(.tvwEnterprise, ocn.GStr_Resource)
                        End With
                        ' The report name is the text after the first hyphen of the tab: for
                        ' Domains-Shares, InStr finds the hyphen at 8 and Mid from 9 gives Shares.
                        TableNameR = Mid(ocn.GStr_Tab, InStr(ocn.GStr_Tab, "-") + 1)
                        strCommand7 = "" : strCommand8 = ""

                        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                            ' Domain status rows are keyed by the plain domain name, with no
                            ' backslash prefix as for resources.
                            strCommand7 = "Select ReportStatus from tblStatus Where Src=" & Quotes(ocn.GStr_Domain) & " And ReportName = " & Quotes(TableNameR)
                            strCommand8 = "Select ReportStatus,ReportDate from tblStatus Where Src=" & Quotes(ocn.GStr_Domain) & " And ReportName = " & Quotes(TableNameR)
                        Else
                            ' Only BackEndDatabase SQL builds these queries. Any other
                            ' non-MDB value leaves strCommand7 empty.
                            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                                strCommand7 = "Select ReportStatus from [DomtblStatus] Where Src=" & Quotes(ocn.GStr_Domain) & " And ReportName = " & Quotes(TableNameR)
                                strCommand8 = "Select ReportStatus,ReportDate from [DomtblStatus] Where Src=" & Quotes(ocn.GStr_Domain) & " And ReportName = " & Quotes(TableNameR)
                            End If
                        End If


                        ShowDialog = Not HasData(strCommand7, IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, ocn.DbName("Domains"), ocn.SingleSQLDbName("Domains")))

                        If Not ShowDialog Then

                            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                                GetReportStatusWithTableName(strCommand8, IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, ocn.DbName("Domains"), ocn.SingleSQLDbName("Domains")), ReportGenerated, ReportStatus)
                            Else
                                GetReportStatusWithTableName(strCommand8, IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, ocn.DbName("Domains"), ocn.SingleSQLDbName("Domains")), ReportGenerated, ReportStatus)
                            End If

                            'get the report date also here check w you get empty report for the first time
                            Call MakeForcedRefresh(ReportGenerated, ShowDialog, ABForced)
                        End If
                    ElseIf ocn.GStr_Resource = "EnvironmentInfos" Then
                        With MainForm.ActiveMdiChild
                            Call SetDomain_Host(.tvwEnterprise, ocn.GStr_Resource)
                        End With
                        TableNameR = Mid(ocn.GStr_Tab, InStr(ocn.GStr_Tab, "-") + 1)
                        strCommand7 = "Select ReportStatus from [tblStatus] Where Src=" & Quotes(ocn.GStr_Domain) & " And ReportName = " & Quotes(TableNameR)

                        ShowDialog = Not HasData(strCommand7, ocn.DbName(ocn.GStr_Resource))
                    End If
                End If
            End If
            If ocn.GStr_Resource = "Events" And ShowDialog = True Then
            ElseIf ocn.GStr_Resource = "Resources" And ShowDialog = True Then
                If ocn.GStr_Tab = "Resources-Folders" Or ocn.GStr_Tab = "Resources-Files" Then
                    ' The dialog form is created and shown modally, then disposed; its object type
                    ' tells it whether folders or files are scanned.
                    With New FolderPermissionsForm
                        If ocn.GStr_Tab = "Resources-Folders" Then
                            .objectType = NTFSAuditorCommon.mVariables.ObjectTypeEnum.ObjectTypeFolders
                        ElseIf ocn.GStr_Tab = "Resources-Files" Then
                            .objectType = NTFSAuditorCommon.mVariables.ObjectTypeEnum.ObjectTypeFiles
                        End If
                        .DomainName = ocn.GstrCustomDomainName
                        ' Drawing of the report form is frozen while the dialog is open and
                        ' released right after it closes.
                        LockWindowUpdate(ocn.GFrm.Handle.ToInt32)
                        .ShowDialog(MainForm)
                        .Dispose()
                    End With
                    LockWindowUpdate(0)
                    ocn.GFrm.Refresh()
                    ' The dialog's outcome is read from the report form's IsCancelled flag;
                    ' bWanted and ABForced both follow it, so a confirmed dialog always forces a
                    ' new collection.
                    bWanted = Not ocn.GFrm.IsCancelled
                    ABForced = Not ocn.GFrm.IsCancelled
                End If
            ElseIf ocn.GStr_Resource = "Domains" And ShowDialog = True Then
                If ocn.GStr_Tab = "Domains-Summary" Or ocn.GStr_Tab = "Domains-Shares" Or ocn.GStr_Tab = "Domains-Applications" Then
                    LockWindowUpdate(MainForm.ActiveMdiChild.Handle.ToInt32)
                    ' Host selection for the domain tabs runs through the default frmSelectHosts
                    ' instance; its choices are then read back from the report form.
                    frmSelectHosts.ShowDialog()
                    frmSelectHosts = Nothing
                    LockWindowUpdate(0)
                    frmSelectHosts = Nothing
                    ' ScanOption and ScanProfileName are taken from the report form after the host
                    ' dialog and passed on to Collect; ScanConfiguration 0 triggers the Active
                    ' Directory step below.
                    ScanConfiguration = ocn.GFrm.ScanOption
                    strScanProfileName = ocn.GFrm.ScanProfileName
                    ocn.GFrm.Refresh()
                    bWanted = Not ocn.GFrm.IsCancelled
                    ABForced = Not ocn.GFrm.IsCancelled
                End If
            ElseIf ocn.GStr_Resource = "EnvironmentInfos" And ShowDialog = True Then
            End If
            ' The status text names the selected tree node and adds Server when its icon key is
            ' greencomputer, Domain for any other key.
            MainForm.MessageLabel.Text = "Collecting data for '" & MainForm.ActiveMdiChild.tvwEnterprise.SelectedNode.Text & "'" & IIf(MainForm.ActiveMdiChild.tvwEnterprise.SelectedNode.ImageKey = "greencomputer", " Server", " Domain") & "...     "
            LockWindowUpdate(ocn.GFrm.Handle.ToInt32)
            Cursor.Current = Cursors.WaitCursor
            lngHwnd = False
            ' DoEvents lets the status text and wait cursor paint before the long collection
            ' begins.
            Application.DoEvents()
            If lngHwnd Then Exit Sub

            DM = IIf(Len(ocn.GStr_Domain) = 0, ocn.GStr_Host, ocn.GStr_Domain)
            ' The last character of the resource name is dropped to get the collector's name, e.g.
            ' Resources gives Resource.
            HN = Left(ocn.GStr_Resource, Len(ocn.GStr_Resource) - 1)
            ' The C, D, V and F flags are removed before collecting so the Tag reflects only this
            ' run's result. They are added back below.
            ocn.GFrm.Tag = Replace(ocn.GFrm.Tag, "C", "")
            ' The first character is kept, so the Tag "Domains" keeps its own D.
            ocn.GFrm.Tag = Left(ocn.GFrm.Tag, 1) & Replace(Mid(ocn.GFrm.Tag, 2), "D", "")
            ocn.GFrm.Tag = Replace(ocn.GFrm.Tag, "V", "")
            ocn.GFrm.Tag = Replace(ocn.GFrm.Tag, "F", "")

            ' objMCO is late-bound, so each property and Collect call below is resolved at run
            ' time for whichever collector this returns.
            objMCO = CreateObjectForARKManager(HN)

            With MainForm.ActiveMdiChild
                ' Host and domain are set again here because the status-lookup block, which also
                ' sets them, is skipped whenever a dialog was requested up front.
                Call SetDomain_Host(.tvwEnterprise, ocn.GStr_Resource)
            End With

            ' On SQL the table timestamp is set per resource; the Resources and Domains branches
            ' later replace it with RES_DB or DOM_DB.
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                StartupHelpers.GObj_DataHandler.Gstr_TableTimeStamp = SetTimeStamp(ocn.GStr_Resource)
            End If
            ' The collector uses the same data handler, so its changes to host, domain or table
            ' prefix are seen here.
            objMCO.GObj_DataHandler = StartupHelpers.GObj_DataHandler

            If ocn.GStr_Resource = "Events" Then
            ElseIf ocn.GStr_Resource = "Registrys" Then
            ElseIf ocn.GStr_Resource = "Resources" And (ocn.GStr_Tab = "Resources-Folders" Or ocn.GStr_Tab = "Resources-Files") Then

                ' The folder dialog's choices live on the report form and are copied into the
                ' collector before Collect.
                objMCO.ListOfShares = ocn.GFrm.ListOfShares
                objMCO.ListOption = ocn.GFrm.ListOption
                objMCO.ListWhat = ocn.GFrm.ListWhat
                objMCO.Enumerate = ocn.GFrm.Enumerate
                objMCO.SubFolderLevel = ocn.GFrm.SubFolderLevel
                objMCO.HideIdenticalPermissions = ocn.GFrm.HideIdenticalPermissions
                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then StartupHelpers.GObj_DataHandler.Gstr_TableTimeStamp = RES_DB

                ' isWanted starts True so that, when only the stored date is read, the grid is
                ' still filled from the collector's query.
                isWanted = True
                If bWanted Then
                    isWanted = objMCO.Collect(s, ABForced, ReportGenerated)
                Else
                    Call GetReportCollectionDate(ocn.GStr_Tab, ReportGenerated, ReportStatus)
                End If
            ElseIf ocn.GStr_Resource = "Domains" And (ocn.GStr_Tab = "Domains-Summary" Or ocn.GStr_Tab = "Domains-Shares" Or ocn.GStr_Tab = "Domains-Applications") Then
                objMCO.ConnectionMGRObject = NTFSAuditorCommon.mVariables.gobjConnectionMGR

                strDomainName = CStr(StartupHelpers.GObj_DataHandler.GStr_Domain)

                ' Stored credentials for the domain are used when the connection manager has them;
                ' otherwise the collector gets Nothing for user and password.
                If NTFSAuditorCommon.mVariables.gobjConnectionMGR.GetConnectionObject(strDomainName, objConnectionPWD) Then
                    objMCO.ConnectAsUserName = objConnectionPWD.GetInfo(NTFSAuditorCommon.mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName)
                    objMCO.ConnectAsUserPassword = objConnectionPWD.GetInfo(NTFSAuditorCommon.mVariables.ConMGRPropertyEnum.ConMGRPropertyPassword)
                    objConnectionPWD = Nothing
                Else
                    objMCO.ConnectAsUserName = Nothing
                    objMCO.ConnectAsUserPassword = Nothing
                End If

                isWanted = True

                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then StartupHelpers.GObj_DataHandler.Gstr_TableTimeStamp = DOM_DB
                ' In ActiveDirectory enumeration mode, a first-time whole-domain scan
                ' (ScanConfiguration 0) saves the domain's computer list before collecting.
                ' It then passes ScanConfiguration 1 to Collect. This only happens after a
                ' confirmed dialog.
                If NTFSAuditorCommon.ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.ActiveDirectory Then
                    If ScanConfiguration = 0 Then
                        If ocn.GStr_Tab <> "Domains-Trust" Then
                            If Not ocn.GFrm.IsCancelled Then
                                If bWanted Then
                                    NTFSAuditorCommon.ADConnectionManager.SaveComputerListForADEntireDomainScan(strDomainName, ocn.DbName(ocn.GStr_Resource), StartupHelpers.GObj_DataHandler.SingleSQLDbName(ocn.GStr_Resource))
                                    ScanConfiguration = 1
                                End If
                            End If
                        End If
                    End If
                End If

                objMCO.EnumMode = NTFSAuditorCommon.ADConnectionManager.EnumerationMode

                isWanted = True

                ' Collection happens only after a confirmed dialog; otherwise only the stored date
                ' and status are read back.
                If bWanted Then
                    Dim obj As String = "", pwd As String = ""
                    'here try to get the user name and pass first if there
                    NTFSAuditorCommon.ADConnectionManager.GetUserNamePasswordForDomain(strDomainName, obj, pwd)
                    isWanted = objMCO.Collect(obj, pwd, s, ABForced, ScanConfiguration, strScanProfileName, ReportGenerated)
                Else
                    Call GetReportCollectionDate(ocn.GStr_Tab, ReportGenerated, ReportStatus)
                End If
                ' After a cancelled host dialog, a domain that has no entries in the Active
                ' Directory server list has its domain rows and status row deleted, so an empty
                ' scan leaves no old data behind.
                If bWanted = False AndAlso ocn.GFrm.IsCancelled Then
                    TableName = ""
                    If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                        ' The table prefix is MAIN_DB on SQL and empty on MDB, giving the table
                        ' name tblADServers there.
                        TableName = MAIN_DB
                    End If
                    If NTFSAuditorCommon.ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.ActiveDirectory Then

                        ' Single quotes in the domain name are doubled for the SQL literal, e.g.
                        ' a'b becomes a''b.
                        strCommand = "Select * from [" & TableName & "tblADServers] where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'"
                        ' The server list is read from the main list file in the program path on
                        ' MDB, or from a database named after this computer on SQL.
                        If Not HasData(strCommand, IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, NTFSAuditorCommon.mGlob.CurrentPath("ARKMain.lst", True), "NTFSSecurityAuditor-" & My.Computer.Name)) Then
                            If ocn.GStr_Tab <> "Domains-Trust" Then
                                ' GetTables returns the tables of the current tab; each one has
                                ' its rows for this domain deleted.
                                For intCount = 0 To UBound(GetTables(ocn.GStr_Tab))
                                    If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                                        Call Zap(GetTables(ocn.GStr_Tab)(intCount), ocn.DbName("."), "[Domain Name]=" & Quotes(ocn.GStr_Domain))
                                    Else
                                        Call ZapSQLTable(GetTables(ocn.GStr_Tab)(intCount), ocn.SingleSQLDbName("."), "[Domain Name]=" & Quotes(ocn.GStr_Domain))
                                    End If
                                Next
                                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                                    ' The status row is found by domain and the handler's
                                    ' CollectionKey, not by the tab name used in the lookup above.
                                    Call Zap("tblStatus", ocn.DbName("."), "Src=" & Quotes(ocn.GStr_Domain) & " And ReportName=" & Quotes(ocn.CollectionKey))
                                Else
                                    Call ZapSQLTable("[" & ocn.GetTableResName(".") & "tblStatus]", ocn.SingleSQLDbName("."), "Src=" & Quotes(ocn.GStr_Domain) & " And ReportName=" & Quotes(ocn.CollectionKey))
                                End If
                            End If
                        End If
                    End If
                End If

            ElseIf ocn.GStr_Resource = "Policies" Then
                ' Policies collection receives the report form's handle instead of a date
                ' argument.
                isWanted = objMCO.Collect(s, ABForced, intProc)
            Else
                If ocn.GStr_Resource = "Resources" And Not (ocn.GStr_Tab = "Resources-Folders" Or ocn.GStr_Tab = "Resources-Files") Then
                Else
                End If
                TableNameR = ""

                ' Every other resource is collected directly, with no dialog, using the forced
                ' flag as the caller or dialog set it.
                isWanted = objMCO.Collect(s, ABForced, ReportGenerated)
            End If
            ' A collection that raised an error (skipped by Resume Next) has not succeeded.
            If Err.Number <> 0 Then isWanted = False

            ' The window lock is released before the grid is filled so the form can repaint.
            LockWindowUpdate(0)
            ocn.GFrm.BringToFront()
            ocn.GFrm.Refresh()
            Application.DoEvents()

            ' When Collect returns False or raises an error, the grid stays empty and the
            ' report fields are not updated.
            If isWanted = False Then

            Else
                ' C (canceled) and D (done) are added only for tabs that do not keep a status row;
                ' the collector's result text decides which.
                If ocn.GStr_Tab <> "Resources-Folders" And ocn.GStr_Tab <> "Domains-Summary" And ocn.GStr_Tab <> "Resources-Files" And ocn.GStr_Resource <> "EnvironmentInfos" Then
                    If s = "Canceled" Then ocn.GFrm.Tag = ocn.GFrm.Tag & "C"
                    If s = "Done" Then ocn.GFrm.Tag = ocn.GFrm.Tag & "D"
                End If
                ' V and F record whether the collector reports a customized or filtered view, for
                ' every resource.
                If objMCO.IsCustomized Then ocn.GFrm.Tag = ocn.GFrm.Tag & "V"
                If objMCO.IsFiltered Then ocn.GFrm.Tag = ocn.GFrm.Tag & "F"

                ' The grid is filled from the collector's query against the backend database; any
                ' backend other than MDB or SQL leaves it empty.
                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    FillDGrid(ocn.GGrid, objMCO.Query, ocn.DbName("."), "DataSource", False, True)
                ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                    FillDGridSQL(ocn.GGrid, objMCO.Query, ocn.SingleSQLDbName("."), "DataSource", False, True)
                End If

                ' The report viewer gets the same query, database and date as the grid, so a
                ' printed report matches what is shown.
                ocn.GFrm.ReportViewerSQLQuery = objMCO.Query
                ocn.GFrm.ReportDBName = StartupHelpers.GObj_DataHandler.DbName(".")
                ocn.GFrm.ReportDate = CStr(ReportGenerated)
            End If

            ' The collector is released from the shared handler and from this method once its
            ' query has been read.
            objMCO.GObj_DataHandler = Nothing
            objMCO = Nothing
            ocn.GFrm.Enabled = True
            ' ReportDate is set even when collection failed, so the form still shows any date the
            ' status lookup returned.
            ocn.GFrm.ReportDate = ReportGenerated
            If ocn.GStr_Resource = "Events" Then ocn.GStr_Host = ComputerName
            Cursor.Current = Cursors.Default
            ' SetStatus runs after the cursor is restored and the form is enabled again.
            Call SetStatus()

            ocn = Nothing

            ' Window updates are released again; LockWindowUpdate with 0 unlocks whichever window
            ' is locked.
            LockWindowUpdate(0)
            ' ComputerName keeps the empty value it was declared with, so the shared host field is
            ' left empty after every run; the handler is read from StartupHelpers because ocn was
            ' cleared.
            StartupHelpers.GObj_DataHandler.GStr_Host = ComputerName
        End Sub

    End Module
End Namespace
