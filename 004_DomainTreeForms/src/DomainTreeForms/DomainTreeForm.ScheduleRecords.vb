' Saves the report schedule choices from two tree views into the tblSchedules table of the
' TempScheduleInfo database, and tests whether the enterprise tree has a checked server node. Both
' save routines open one connection for the active back end, either an MDB file or SQL Server with
' a table-name prefix. For each report tab they clear the tab's old rows, record its host input
' option, and add one row per usable source node through an empty recordset. The connection and
' last recordset are closed in a Finally block. HasCheckedServers walks the top-level nodes and
' hands each to the recursive FindCheckedServers, and the two share a ByRef flag that ends the
' search early.
Imports NTFSAuditorManager
Imports NTFSAuditorCommon
Namespace DomainTreeForms
Partial Public Class DomainTreeForm
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Source names come from the node Text, or from the domain part of the node Name. The
    ''' Domains-Trust tab is written only when the selection on tvwApplyToReports passes
    ''' ValidateDomainSelection; every other tab is always written.
    ''' </summary>
    Private Sub SaveScheduleRecords(ByRef reportTree As Object, ByRef sourceTree As Object, ByRef isHostLevel As Boolean, ByRef hostInputOption As mVariables.ReportHostInputOptionEnum, Optional ByVal profileName As String = "", Optional ByVal profileType As mVariables.ScanProfileTypeEnum = 0)
        Dim isDomainSelectionValid As Boolean, canSaveReport, isConnected As Boolean
        Dim reportIndex As Short
        Dim sourceIndex As Short
        Dim connection As Object = Nothing
        Dim recordset As Object = Nothing
        Dim isRecordsetOpen As Boolean
        Dim sourceName As String, tabName As String
        Dim tablePrefix As String
        isConnected = False
        isRecordsetOpen = False
        tablePrefix = String.Empty


        ' Evaluated once before the loop, and it reads tvwApplyToReports and gobjReportInfo rather
        ' than the reportTree argument.
        isDomainSelectionValid = ValidateDomainSelection(tvwApplyToReports, gobjReportInfo.IsDomainReport)


        'This routine adds all the selected Sources with tblSchedules table


        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            ' MDB back end: tables are named without a prefix, so tablePrefix stays empty.
            connection = CreateObject("ADODB.Connection")
            isConnected = mGlob.OpenConnection(connection, _dataHandler.DbName("TempScheduleInfo"))

        ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then

            ' SQL back end: GetTableResName supplies the prefix placed before every table name in
            ' the SQL below.
            isConnected = mGlob.OpenDBConnectionEx(connection, _dataHandler.SingleSQLDbName("TempScheduleInfo"))
            tablePrefix = _dataHandler.GetTableResName("TempScheduleInfo")

        End If
        ' If neither back end matches or the open fails, nothing is saved and no error is raised
        ' here.
        If isConnected Then
            Try

            For reportIndex = 0 To reportTree.Nodes.Count - 1
                tabName = reportTree.Nodes(reportIndex).Name
                canSaveReport = True
                ' A failed domain validation skips only this tab's delete and row inserts. The
                ' host input option below is still saved and the empty recordset is still opened.
                If tabName = "Domains-Trust" Then canSaveReport = isDomainSelectionValid
                If canSaveReport Then
                    ' Deleting first stops a repeated save from adding a second set of rows for the tab.
                    connection.Execute("Delete from [" & tablePrefix & "tblSchedules] where [STab] = " _
                    & DomainScanFunctions.Quotes(tabName), , adExecuteNoRecords)
                End If
                ' Called for every tab, whether or not canSaveReport is set.
                SaveReportHostInputOption(tabName, Nothing, True, hostInputOption, profileName, profileType)
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    recordset = CreateObject("ADODB.Recordset")
                    ' The where 1=2 filter returns no rows. This gives an empty recordset with the
                    ' table's columns, to which AddNew can append. A new one is opened for each
                    ' tab.
                    isRecordsetOpen = mGlob.OpenRecordSet(recordset, "Select * from tblSchedules where 1=2", connection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic, mGlob.CursorLocationEnum.adUseClient)
                ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                    isRecordsetOpen = mGlob.OpenRecordsetEx(connection, recordset, "Select * from [" & tablePrefix & "tblSchedules] where 1=2")
                End If
                If isRecordsetOpen Then
                    For sourceIndex = 0 To sourceTree.Nodes.Count - 1

                        ' If the node Name has no backslash, the visible Text is the source.
                        ' Otherwise the part between the first character and the first backslash
                        ' is used: Name "xCORP\srv1" gives InStr 6 and Mid(Name, 2, 4) = "CORP".
                        If InStr(CType(sourceTree.Nodes(sourceIndex).Name, String), "\") = 0 Then
                            sourceName = CType(sourceTree.Nodes(sourceIndex).Text, String)
                        Else
                            sourceName = Mid(CType(sourceTree.Nodes(sourceIndex).Name, String), 2, InStr(CType(sourceTree.Nodes(sourceIndex).Name, String), "\") - 2)
                        End If

                        If canSaveReport Then
                            ' Empty names and the placeholder node text, compared without regard
                            ' to case, produce no row.
                            If Not DomainScanFunctions.ISEmpty(sourceName) And sourceName.ToLower <> ("No Servers/Workstations found").ToLower Then
                                recordset.AddNew()

                                ' Host-level rows take RLevel from the tab name up to its first
                                ' hyphen ("Domains-Trust" gives "Domains") and store the host
                                ' input option. Other rows use RLevel "Reports" with Option
                                ' "Selected".
                                If isHostLevel = True Then
                                    recordset("Src Name") = sourceName
                                    recordset("RLevel") = Mid(tabName, 1, InStr(tabName, "-") - 1)
                                    recordset("STab") = tabName
                                    recordset("Host Input Option") = hostInputOption
                                Else
                                    recordset("Src Name") = sourceName
                                    recordset("RLevel") = "Reports"
                                    recordset("STab") = tabName
                                    recordset("Option") = "Selected"
                                End If

                                recordset.Update()
                            End If
                        End If
                    Next sourceIndex
                    ' The recordset is closed for each tab because a fresh one is opened for the
                    ' next tab. The MDB and SQL paths use different close helpers.
                    If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                        mGlob.CloseRecordset(recordset, True)
                    Else
                        mGlob.CloseRecordsetEx(recordset)
                    End If
                End If
            Next reportIndex
            Finally
            ' Runs even when a delete or insert throws, so the connection and recordset are
            ' released on every exit path.
            mGlob.CloseRecordsetAndConnection(recordset, connection)
            End Try

        End If

    End Sub
    ''' <summary>
    ''' Follows the same flow as SaveScheduleRecords, but with no domain validation. Every tab is
    ''' cleared and written, and each row stores the source node's full Name rather than its Text or
    ''' a derived domain.
    ''' </summary>
    Private Sub SaveScheduleRecordsEx(ByRef reportTree As Object, ByRef sourceTree As Object, ByRef isHostLevel As Boolean, ByRef hostInputOption As mVariables.ReportHostInputOptionEnum, Optional ByVal profileName As String = "", Optional ByVal profileType As mVariables.ScanProfileTypeEnum = 0)
        Dim isConnected As Boolean, reportIndex, sourceIndex As Short
        Dim connection As Object = Nothing
        Dim recordset As Object = Nothing
        Dim isRecordsetOpen As Boolean
        Dim sourceName As String, tabName As String
        Dim tablePrefix As String
        Dim serverName As String
        isConnected = False
        isRecordsetOpen = False
        tablePrefix = String.Empty

        'This routine adds all the selected Sources with tblSchedules table
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            connection = CreateObject("ADODB.Connection")
            isConnected = mGlob.OpenConnection(connection, _dataHandler.DbName("TempScheduleInfo"))
        ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            isConnected = mGlob.OpenDBConnectionEx(connection, _dataHandler.SingleSQLDbName("TempScheduleInfo"))
            tablePrefix = _dataHandler.GetTableResName("TempScheduleInfo")
        End If
        If isConnected Then
            Try

            For reportIndex = 0 To reportTree.Nodes.Count - 1

                tabName = reportTree.Nodes(reportIndex).Name
                ' Unlike SaveScheduleRecords, this delete runs for every tab without any
                ' condition.
                connection.Execute("Delete from [" & tablePrefix & "tblSchedules] where [STab] = " _
                & DomainScanFunctions.Quotes(tabName), , adExecuteNoRecords)
                SaveReportHostInputOption(tabName, Nothing, True, hostInputOption, profileName, profileType)

                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    recordset = CreateObject("ADODB.Recordset")
                    isRecordsetOpen = mGlob.OpenRecordSet(recordset, "Select * from tblSchedules where 1=2", connection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic, mGlob.CursorLocationEnum.adUseClient)
                ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                    isRecordsetOpen = mGlob.OpenRecordsetEx(connection, recordset, "Select * from [" & tablePrefix & "tblSchedules] where 1=2")
                End If

                If isRecordsetOpen Then
                    For sourceIndex = 0 To sourceTree.Nodes.Count - 1
                        serverName = Nothing
                        ' The full node Name, including any backslash part, becomes Src Name.
                        sourceName = CType(sourceTree.Nodes(sourceIndex).Name, String)
                        serverName = Mid(sourceName, InStr(sourceName, "\") + 1)

                        ' No row is added for an empty Name or for one equal to the placeholder
                        ' text, compared without regard to case.
                        If Not DomainScanFunctions.ISEmpty(sourceName) And sourceName.ToLower <> ("No Servers/Workstations found").ToLower Then
                            recordset.AddNew()

                            If isHostLevel = True Then
                                recordset("Src Name") = sourceName
                                recordset("RLevel") = Mid(tabName, 1, InStr(tabName, "-") - 1)
                                recordset("STab") = tabName
                                recordset("Host Input Option") = hostInputOption
                            Else
                                recordset("Src Name") = sourceName
                                recordset("RLevel") = "Reports"
                                recordset("STab") = tabName
                                recordset("Option") = "Selected"
                            End If

                            ' Each new row is committed before the next AddNew.
                            recordset.Update()
                        End If
                    Next sourceIndex
                    If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                        mGlob.CloseRecordset(recordset, True)
                    Else
                        mGlob.CloseRecordsetEx(recordset)
                    End If
                End If
            Next reportIndex

            Finally
            mGlob.CloseRecordsetAndConnection(recordset, connection)
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Returns True when at least one checked server-type node exists. If the profile has changed,
    ''' the tree is searched. Otherwise the stored _checkedNodeCount decides, and only a count of
    ''' exactly 1 gives True, so 0 or 2 give False. The result starts as False and also serves as
    ''' the ByRef flag that FindCheckedServers sets.
    ''' </summary>
    Private Function HasCheckedServers() As Boolean


        If _isProfileChanged Then


            Dim node As TreeNode
            Dim nodeTag As String

            For Each node In tvwEnterprise.Nodes
                nodeTag = CType(node.Tag, String)
                ' A node qualifies when its ImageKey is checked1 and its Tag is server, scanserver
                ' or rootscan, or begins with the fixed marker prefix.
                If node.ImageKey = "checked1" Then
                    If node.Tag = "server" Or node.Tag = "scanserver" Or node.Tag = "rootscan" Or nodeTag.StartsWith("*$^&@") Then
                        HasCheckedServers = True
                        Exit For
                    End If
                End If
                ' Searches this node's subtree. The function's own return value is passed ByRef,
                ' so a match found there also ends this outer loop.
                FindCheckedServers(node, HasCheckedServers)
                If HasCheckedServers Then Exit For
            Next node

        Else
            If _checkedNodeCount = 1 Then HasCheckedServers = True
            Exit Function
        End If

    End Function

    ''' <summary>
    ''' Depth-first search that sets isFound to True at the first qualifying node and returns
    ''' without visiting that node's children. It never resets isFound to False, so a True passed in
    ''' stays True.
    ''' </summary>
    Private Sub FindCheckedServers(ByVal parentNode As TreeNode, ByRef isFound As Boolean)

        Dim childNode As TreeNode
        Dim nodeTag As String = CType(parentNode.Tag, String)
        If parentNode.ImageKey = "checked1" Then
            If parentNode.Tag = "server" Or parentNode.Tag = "scanserver" Or parentNode.Tag = "rootscan" Or nodeTag.StartsWith("*$^&@") Then
                isFound = True
                Exit Sub
            End If
        End If

        ' Children are searched in order, and the check after each call stops the walk over the
        ' remaining siblings once a match is found.
        For Each childNode In parentNode.Nodes
            FindCheckedServers(childNode, isFound)
            If isFound Then Exit For
        Next

    End Sub


End Class
End Namespace
