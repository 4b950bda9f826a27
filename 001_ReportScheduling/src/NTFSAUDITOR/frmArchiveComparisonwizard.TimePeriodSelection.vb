' Lets the archive comparison wizard choose which exported time periods of each report to compare,
' for reference and compared servers or domains. Exported dates come from tblArchiveHistory in the
' archive database, looked up by a key made of the server or domain text, a hyphen and the report
' name, e.g. "SRV1-Permissions". The shared objtimeperiodselection dialog is filled with those
' dates, and its checked items flow through objtimeperiodsel_ApplyToserver or
' OnAddComparedTimeClick into the reference tree trvRefServerTimeSelByreports or the compared tree
' trvCompTimeSelection. Tree nodes are identified by a name made of a role prefix plus their own
' text. IsTimeSelectedForAllReference and IsTimeSelectedForAllCompared check that every server
' node in a tree has at least one time period child, and most errors are logged rather than
' raised.
Option Strict Off
Option Explicit On

Imports NTFSAuditorCommon
Imports ReportScheduling

Namespace NTFSAUDITOR
Partial Public Class frmArchiveComparisonwizard
    Inherits System.Windows.Forms.Form

#Region "Reference Class"


#End Region

#Region "TimePeriod Selection functions"
    ''' <summary>
    ''' Returns the distinct Exported Date values recorded in tblArchiveHistory for one report key,
    ''' in recordset order. Callers build the key as server text, "-", report name. Any failure is
    ''' logged and yields whatever was collected so far, so an empty list can mean either no history
    ''' or a failure.
    ''' </summary>
    Public Function GetExportedTimeperiods(ByVal reportname As String) As List(Of String)
        Dim adoconn As Object = Nothing
        Dim adorecset As Object = Nothing
        Dim sqlarchstring As String = String.Empty
        Dim timeperiodlist As List(Of String) = New List(Of String)
        Try
            timeperiodlist.Clear()
            adoconn = CreateObject("ADODB.Connection")
            adorecset = CreateObject("ADODB.RecordSet")

            ' CurrentPath("Archive.src", True) locates the archive database; if the connection
            ' does not open, no query runs and the empty list is returned.
            If NTFSAuditorCommon.mGlob.OpenConnection(adoconn, CurrentPath("Archive.src", True)) Then
                ' Quotes wraps the report name as the SQL literal. DISTINCT already removes
                ' repeated dates, and the Contains check below keeps the list unique regardless.
                sqlarchstring = "Select distinct [Exported Date] from [tblArchiveHistory] where [ServerReportName]=" & NTFSAuditorCommon.mGlob.Quotes(reportname)
                ' A forward-only, read-only cursor is enough because each row is read once, in
                ' order.
                If NTFSAuditorCommon.mGlob.OpenRecordSet(adorecset, sqlarchstring, adoconn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly) Then
                    Do While Not adorecset.eof
                        ' Field values come back as Object; with Option Strict Off they are
                        ' converted to String implicitly when checked and added.
                        If Not timeperiodlist.Contains(adorecset("Exported Date").Value) Then
                            timeperiodlist.Add(adorecset("Exported Date").Value)
                        End If
                        adorecset.MoveNext()
                    Loop
                End If
                NTFSAuditorCommon.mGlob.CloseRecordset(adorecset, True)
            End If

            NTFSAuditorCommon.mGlob.CloseConnection(adoconn)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetExportedTimeperiods")

        Finally
            ' Finally only drops the references; the actual closing is done by CloseRecordset and
            ' CloseConnection inside the Try.
            If Not adoconn Is Nothing Then
                adoconn = Nothing
            End If

            If Not adorecset Is Nothing Then
                adorecset = Nothing
            End If
        End Try
        Return timeperiodlist
    End Function

    ''' <summary>
    ''' Like GetExportedTimeperiods, but it also returns where each date was exported, keyed by
    ''' Exported Date with ExportPath as the value. DISTINCT applies to the pair, so one date can
    ''' come back with several paths, and only the first row seen for a date is kept. Example: rows
    ''' (P1, D1), (P2, D1), (P3, D2) give {D1: P1, D2: P3}. The caller's timeperiodlist is appended
    ''' to in place, so a Nothing list throws at Contains, which is logged and ends the read.
    ''' </summary>
    Public Function GetExportedTimeperiodsUsingDictionary(ByVal reportname As String, ByVal timeperiodlist As List(Of String)) As Dictionary(Of String, String)
        Dim adoconn As Object = Nothing
        Dim adorecset As Object = Nothing
        Dim sqlarchstring As String = String.Empty
        Dim timeperiodDict As Dictionary(Of String, String) = New Dictionary(Of String, String)
        Try
            timeperiodDict.Clear()
            adoconn = CreateObject("ADODB.Connection")
            adorecset = CreateObject("ADODB.RecordSet")

            If NTFSAuditorCommon.mGlob.OpenConnection(adoconn, CurrentPath("Archive.src", True)) Then
                sqlarchstring = "Select distinct [ExportPath], [Exported Date] from [tblArchiveHistory] where [ServerReportName]=" & NTFSAuditorCommon.mGlob.Quotes(reportname)
                If NTFSAuditorCommon.mGlob.OpenRecordSet(adorecset, sqlarchstring, adoconn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly) Then
                    Do While Not adorecset.eof
                        If Not timeperiodDict.ContainsKey(adorecset("Exported Date").Value) Then
                            timeperiodDict.Add(adorecset("Exported Date").Value, adorecset("ExportPath").Value)
                        End If
                        ' Dates already in the caller's list are not added again, so a list
                        ' prefilled by an earlier call is merged without duplicates.
                        If Not timeperiodlist.Contains(adorecset("Exported Date").Value) Then
                            timeperiodlist.Add(adorecset("Exported Date").Value)
                        End If
                        adorecset.MoveNext()
                    Loop
                End If
                NTFSAuditorCommon.mGlob.CloseRecordset(adorecset, True)
            End If

            NTFSAuditorCommon.mGlob.CloseConnection(adoconn)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetExportedTimeperiodsUsingDictionary")

        Finally
            If Not adoconn Is Nothing Then
                adoconn = Nothing
            End If

            If Not adorecset Is Nothing Then
                adorecset = Nothing
            End If
        End Try
        Return timeperiodDict
    End Function

    ''' <summary>
    ''' Runs when the selection dialog raises ApplyToserver. IsReferenceTimePeriod decides the
    ''' route: reference mode applies one time period to every reference report, while compared mode
    ''' passes all checked periods on.
    ''' </summary>
    Public Sub objtimeperiodsel_ApplyToserver() Handles objtimeperiodselection.ApplyToserver
        Try
            If objtimeperiodselection.IsReferenceTimePeriod Then
                ' Only the first checked item is used. With nothing checked, CheckedItems(0)
                ' throws, the error is logged and nothing is applied.
                ApplyTimePeriodAccrossDomains(objtimeperiodselection.TimePeriodList.CheckedItems(0).ToString())
            Else
                ' Duplicate checked texts are dropped, and check order is kept.
                Dim timeselectdlist As List(Of String) = New List(Of String)
                For Each item As String In objtimeperiodselection.TimePeriodList.CheckedItems
                    If Not timeselectdlist.Contains(item) Then
                        timeselectdlist.Add(item)
                    End If
                Next
                ApplyTimePeriodAccrossDomainsCompared(timeselectdlist)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "objtimeperiodselection.ApplyToserver")
        End Try
    End Sub

    ''' <summary>
    ''' Removes the selected node and its children from the reference tree. With no selection,
    ''' SelectedNode is Nothing and the resulting error is only logged.
    ''' </summary>
    Private Sub OnRemoveRefServerTimeClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRemoveRefServerTimeByreports.Click
        Try
            Me.trvRefServerTimeSelByreports.SelectedNode.Remove()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdRemoveRefServerTimeByreports.Click")
        End Try
    End Sub

    ''' <summary>
    ''' Applies one time period to every server under every report node in the reference tree,
    ''' except reports whose archive history lacks that period. The first pass collects the reports
    ''' lacking it, and the second pass adds the period.
    ''' </summary>
    Public Sub ApplyTimePeriodAccrossDomains(ByVal itemtoapply As String)
        Try

            Dim holdingdomain As List(Of String) = New List(Of String)
            For Each node As TreeNode In Me.trvRefServerTimeSelByreports.Nodes
                ' Report nodes are recognised by a Name equal to the prefix plus their own Text;
                ' other top-level nodes are ignored.
                If node.Name = "Reftimeperiodreport" & node.Text Then
                    Dim compaciveportlist As List(Of String) = New List(Of String)
                    Dim portname As String = String.Empty
                    ' The first server child alone decides for the whole report. Example: report
                    ' "Permissions" whose first child is "SRV1" is looked up as
                    ' "SRV1-Permissions". A report node without children throws here, which ends
                    ' the method before anything is added.
                    portname = node.Nodes(0).Text & "-" & node.Text
                    compaciveportlist = GetExportedTimeperiods(portname)
                    If (Not ISItemPresent_InList(itemtoapply, compaciveportlist)) Then
                        If Not holdingdomain.Contains(node.Text) Then
                            holdingdomain.Add(node.Text)
                        End If
                    End If
                End If
            Next
            ' Reports lacking the period are shown through DisplayNotApplicableReports and
            ' skipped; the others still receive it.
            If holdingdomain.Count > 0 Then
                DisplayNotApplicableReports(holdingdomain)
                For Each node As TreeNode In Me.trvRefServerTimeSelByreports.Nodes
                    If node.Name = "Reftimeperiodreport" & node.Text Then
                        For Each subnode As TreeNode In node.Nodes
                            ' The test uses the report's text, so its outcome is the same for
                            ' every subnode of one report.
                            If Not ISItemPresent_InList(node.Text, holdingdomain) Then
                                AddTimePeriodtoDomain_Reference(subnode, itemtoapply)
                            End If
                        Next
                    End If
                Next
            Else
                For Each node As TreeNode In Me.trvRefServerTimeSelByreports.Nodes
                    If node.Name = "Reftimeperiodreport" & node.Text Then
                        For Each subnode As TreeNode In node.Nodes
                            AddTimePeriodtoDomain_Reference(subnode, itemtoapply)
                        Next
                    End If
                Next
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ApplyTimePeriodAccrossDomains")
        End Try
    End Sub


    ''' <summary>
    ''' Rebuilds the compared tree from the server-selection grid, calling
    ''' LoadItems_ComapredServer_byreports once per grid row with that row's report name and its
    ''' compared names. CleanupReports_ForCompTimePeriodSelction runs on ReportNames before any row
    ''' is loaded. An empty grid leaves the tree untouched.
    ''' </summary>
    Public Sub LoadReportsForComparedTimePeriodSelection()
        Try

            If dgServerSelByreports.RowCount > 0 Then
                CleanupReports_ForCompTimePeriodSelction(ReportNames)
                ' "Domain reports" reads the Compdomain column, and any other choice reads
                ' CompServer; apart from that, both branches are the same.
                If Me.CboRepSelByreports.SelectedItem = "Domain reports" Then

                    For Each domainrow As DataGridViewRow In dgServerSelByreports.Rows
                        Dim comparedportlist As List(Of String) = New List(Of String)
                        Dim dataheader As String = String.Empty
                        ' A cell holding Nothing throws at ToString; the error is logged and the
                        ' remaining rows are not loaded.
                        dataheader = domainrow.Cells("Compdomain").Value.ToString()

                        ' The cell holds several names separated by CRLF. Example: "SRV1", CRLF,
                        ' "SRV2", CRLF, CRLF, "SRV1" splits into SRV1, SRV2, "", SRV1, and the
                        ' filtering below keeps SRV1 and SRV2.
                        Dim splitport() As String = Split(dataheader, vbCrLf)
                        If Not splitport Is Nothing Then
                            For Each portname As String In splitport
                                If Not portname = "" Then
                                    If Not comparedportlist.Contains(portname) Then
                                        comparedportlist.Add(portname)
                                    End If
                                End If
                            Next
                        End If
                        LoadItems_ComapredServer_byreports(domainrow.Cells("ReportName").Value.ToString(), comparedportlist)
                    Next
                    ' Setting SelectedNode raises AfterSelect, which sets the add and remove
                    ' buttons for that node. An empty tree makes Nodes(0) throw, and the error is
                    ' logged.
                    Me.trvCompTimeSelection.SelectedNode = Me.trvCompTimeSelection.Nodes(0)
                    Me.trvCompTimeSelection.ExpandAll()
                Else
                    For Each domainrow As DataGridViewRow In dgServerSelByreports.Rows
                        Dim comparedportlist As List(Of String) = New List(Of String)
                        Dim dataheader As String = String.Empty
                        dataheader = domainrow.Cells("CompServer").Value.ToString()

                        Dim splitport() As String = Split(dataheader, vbCrLf)
                        If Not splitport Is Nothing Then
                            For Each portname As String In splitport
                                If Not portname = "" Then
                                    If Not comparedportlist.Contains(portname) Then
                                        comparedportlist.Add(portname)
                                    End If
                                End If
                            Next
                        End If
                        LoadItems_ComapredServer_byreports(domainrow.Cells("ReportName").Value.ToString(), comparedportlist)
                    Next
                    Me.trvCompTimeSelection.SelectedNode = Me.trvCompTimeSelection.Nodes(0)
                    Me.trvCompTimeSelection.ExpandAll()
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadReportsForComparedTimePeriodSelection")
        End Try
    End Sub


    ''' <summary>
    ''' cmdRemove removes compared nodes and cmdAddComparedTimeByreports adds time periods (see their Click
    ''' handlers). Report nodes allow neither action, selected time period nodes allow remove only,
    ''' and server nodes allow add only.
    ''' </summary>
    Private Sub OnCompTimeSelectionAfterSelect(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles trvCompTimeSelection.AfterSelect

        Try
            ' A node matches a role only if its name was built from its current text. Nodes
            ' matching no known role leave both buttons as they were.
            If eventArgs.Node.Name = "Comptimeperiodreport" & eventArgs.Node.Text Then
                Me.cmdRemove.Enabled = False
                Me.cmdAddComparedTimeByreports.Enabled = False
            ElseIf eventArgs.Node.Name = "CompTimePeriodSelected" & eventArgs.Node.Text Then
                Me.cmdAddComparedTimeByreports.Enabled = False
                Me.cmdRemove.Enabled = True
            ElseIf eventArgs.Node.Name = "Comptimeperiodserver" & eventArgs.Node.Text Then
                Me.cmdRemove.Enabled = False
                Me.cmdAddComparedTimeByreports.Enabled = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "trvCompTimeSelection.AfterSelect")
        End Try
    End Sub

    ''' <summary>
    ''' Runs on every mouse click, including a click on the node that is already selected, where
    ''' AfterSelect does not fire, so the buttons are reset even without a change of selection.
    ''' </summary>
    Private Sub OnCompTimeSelectionNodeMouseClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles trvCompTimeSelection.NodeMouseClick
        Try
            ' A selected time period node enables remove only. Any other node except a report node
            ' enables add and disables remove.
            If eventArgs.Node.Name = "Comptimeperiodreport" & eventArgs.Node.Text Then
                Me.cmdRemove.Enabled = False
                Me.cmdAddComparedTimeByreports.Enabled = False
            ElseIf eventArgs.Node.Name = "CompTimePeriodSelected" & eventArgs.Node.Text Then
                Me.cmdAddComparedTimeByreports.Enabled = False
                Me.cmdRemove.Enabled = True
            Else
                Me.cmdRemove.Enabled = False
                Me.cmdAddComparedTimeByreports.Enabled = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "trvCompTimeSelection.NodeMouseClick")
        End Try
    End Sub

    ''' <summary>
    ''' Expects the selected node to be a server node under a report node, since that pair forms the
    ''' history key server-report. Both combo branches are identical, and any other combo choice
    ''' does nothing. With no selection, or with a root node selected, the property access throws
    ''' and the error is logged.
    ''' </summary>
    Private Sub OnAddComparedTimeClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAddComparedTimeByreports.Click
        Try
            If Me.CboRepSelByreports.SelectedItem = "Domain reports" Then
                ' The dialog is shared, so its list is cleared before each load.
                Me.objtimeperiodselection.TimePeriodList.Items.Clear()
                Dim compreportlist As List(Of String) = New List(Of String)
                compreportlist = GetExportedTimeperiods(Me.trvCompTimeSelection.SelectedNode.Text & "-" & Me.trvCompTimeSelection.SelectedNode.Parent.Text)
                For Each item As String In compreportlist
                    Me.objtimeperiodselection.TimePeriodList.Items.Add(item)
                Next
                Me.objtimeperiodselection.SelectAllButton.Visible = True
                Me.objtimeperiodselection.ClearAllButton.Visible = True
                ' False puts the dialog in compared mode; if it raises ApplyToserver,
                ' objtimeperiodsel_ApplyToserver takes the compared branch.
                Me.objtimeperiodselection.IsReferenceTimePeriod = False
                Me.objtimeperiodselection.Text = Me.trvCompTimeSelection.SelectedNode.Parent.Text
                Me.objtimeperiodselection.SelectionLabel.Text = "Select time periods for" & Space(1) & Me.trvCompTimeSelection.SelectedNode.Text
                ' ShowDialog blocks until the dialog closes. Only an OK result applies the checked
                ' periods to the selected server node.
                Me.objtimeperiodselection.ShowDialog()
                If Me.objtimeperiodselection.DialogResult = Windows.Forms.DialogResult.OK Then
                    Dim comparedtimeselect As List(Of String) = New List(Of String)
                    For Each item As String In objtimeperiodselection.TimePeriodList.CheckedItems
                        If Not comparedtimeselect.Contains(item) Then
                            comparedtimeselect.Add(item)
                        End If
                    Next
                    AddTimePeriodtoDomainCompared(Me.trvCompTimeSelection.SelectedNode, comparedtimeselect)
                End If
            ElseIf Me.CboRepSelByreports.SelectedItem = "Server reports" Then
                Me.objtimeperiodselection.TimePeriodList.Items.Clear()
                Dim compreportlist As List(Of String) = New List(Of String)
                compreportlist = GetExportedTimeperiods(Me.trvCompTimeSelection.SelectedNode.Text & "-" & Me.trvCompTimeSelection.SelectedNode.Parent.Text)
                For Each item As String In compreportlist
                    Me.objtimeperiodselection.TimePeriodList.Items.Add(item)
                Next
                Me.objtimeperiodselection.SelectAllButton.Visible = True
                Me.objtimeperiodselection.ClearAllButton.Visible = True
                Me.objtimeperiodselection.IsReferenceTimePeriod = False
                Me.objtimeperiodselection.Text = Me.trvCompTimeSelection.SelectedNode.Parent.Text
                Me.objtimeperiodselection.SelectionLabel.Text = "Select time periods for" & Space(1) & Me.trvCompTimeSelection.SelectedNode.Text
                Me.objtimeperiodselection.ShowDialog()
                If Me.objtimeperiodselection.DialogResult = Windows.Forms.DialogResult.OK Then
                    Dim comparedtimeselect As List(Of String) = New List(Of String)
                    For Each item As String In objtimeperiodselection.TimePeriodList.CheckedItems
                        If Not comparedtimeselect.Contains(item) Then
                            comparedtimeselect.Add(item)
                        End If
                    Next
                    AddTimePeriodtoDomainCompared(Me.trvCompTimeSelection.SelectedNode, comparedtimeselect)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdAddComparedTimeByreports.Click")
        End Try
    End Sub


    ''' <summary>
    ''' Returns True only when at least one server node exists and every server under every
    ''' reference report node has at least one time period child. Example: report A with server S1
    ''' (two periods) and server S2 (none) gives False. With no report nodes or no server nodes,
    ''' result stays False.
    ''' </summary>
    Public Function IsTimeSelectedForAllReference() As Boolean
        Dim result As Boolean = False
        Try
            For Each node As TreeNode In Me.trvRefServerTimeSelByreports.Nodes
                If node.Name = "Reftimeperiodreport" & node.Text Then
                    ' The Nodes(key) lookup returns the first node with that name, which is node
                    ' itself unless two reports share a text.
                    For Each serverNode As TreeNode In Me.trvRefServerTimeSelByreports.Nodes("Reftimeperiodreport" & node.Text).Nodes
                        If serverNode.Nodes.Count > 0 Then
                            result = True
                        Else
                            result = False
                            ' Exit Function returns the function's own implicit value, which is
                            ' False because it is never assigned, rather than the result variable.
                            Exit Function

                        End If
                    Next
                End If
            Next

        Catch ex As Exception
            ' If an error occurs midway, the value found up to that point is returned.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsTimeSelectedForAllReference")
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Performs the same check as IsTimeSelectedForAllReference, on the compared tree and with the
    ''' Comptimeperiodreport prefix.
    ''' </summary>
    Public Function IsTimeSelectedForAllCompared() As Boolean
        Dim result As Boolean = False
        Try
            For Each node As TreeNode In Me.trvCompTimeSelection.Nodes
                If node.Name = "Comptimeperiodreport" & node.Text Then
                    For Each serverNode As TreeNode In Me.trvCompTimeSelection.Nodes("Comptimeperiodreport" & node.Text).Nodes
                        If serverNode.Nodes.Count > 0 Then
                            result = True
                        Else
                            result = False
                            Exit Function

                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsTimeSelectedForAllCompared")
        End Try
        Return result
    End Function

    ''' <summary>
    ''' There is no error handling here, so with no selected node this throws to the caller. The
    ''' selection handlers enable this button only for a selected time period node.
    ''' </summary>
    Private Sub OnRemoveComparedNodeClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRemove.Click
        Me.trvCompTimeSelection.SelectedNode.Remove()
    End Sub
#End Region

End Class
End Namespace
