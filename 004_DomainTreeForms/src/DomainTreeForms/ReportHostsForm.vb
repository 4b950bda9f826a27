' Shows the selected items of a profile in the flxHosts grid, with the profile name in
' txtReporName. There are three layouts: shares in one column, computers as domain and server, or
' user accounts with a type. Each Load method calls CreateFlexColumns to set the column count and
' header captions, then sizes the grid to the input count and fills it from row zero.
Namespace DomainTreeForms
Friend Class ReportHostsForm
    Private Const THIS_FORM As String = "frmReportHosts"
    Private Const COLUMNS As Short = 2
    Private Const PAGE_LENGTH As Short = 250
    Private Const DOMAIN_NAME As String = "Domain Name" & vbTab & "Server Name"
    Public gstrReportTitle As String
    Public gstrReportID As String
    Public gstrTaskName As String
    Public gblnIsForSchdule As Boolean 'this flag is for scheduler
    Dim mblnHasHeaderRow As Boolean
    Dim mblnHasFooterRow As Boolean
    Dim mintCurrentPageNo As Integer
    Const PAGEHEADER As Short = 1750
    Dim gintFooterTop As Short
    Private Sub frmReportHosts_Load(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Load
    End Sub

    ''' <summary>
    ''' The row counter moves on only for non-empty names, so blank entries are skipped. The row
    ''' count still equals the input count, so three names with one empty leave the last row blank.
    ''' </summary>
    Public Sub LoadSelectedShares(ByVal SelectedShareAccounts As List(Of String), ByVal strprofilename As String)
        CreateFlexColumns(True, "Share Name", 1)
        flxHosts.RowCount = SelectedShareAccounts.Count
        Dim intRowNo As Long = 0
        txtReporName.Text = strprofilename
            For Each strShareName As String In SelectedShareAccounts
            If Not String.IsNullOrEmpty(strShareName) Then
                    flxHosts.Rows(intRowNo).Cells.Item(0).Value = strShareName
                    intRowNo += 1
                End If
            Next
    End Sub

    ''' <summary>
    ''' Fills the two-column grid with "domain" & vbTab & "server" entries and shows the profile name.
    ''' </summary>
    Public Sub LoadSelectedComputers(ByVal SelectedComputers As List(Of String), ByVal strprofilename As String)
        ' The default arguments give two columns headed Domain Name and Server Name.
        CreateFlexColumns(True)
        flxHosts.RowCount = SelectedComputers.Count
        txtReporName.Text = strprofilename
        For intRowNo As Integer = 0 To SelectedComputers.Count - 1
            ' Each entry must contain a tab, because index 1 is read without a check. For "CORP" &
            ' vbTab & "SRV01" the cells get CORP and SRV01, and any text after a second tab is
            ' dropped.
            Dim astrCells() As String = SelectedComputers(intRowNo).Split(vbTab)
            flxHosts.Rows(intRowNo).Cells.Item(0).Value = astrCells(0)
            flxHosts.Rows(intRowNo).Cells.Item(1).Value = astrCells(1)
        Next
    End Sub

    Public Sub LoadSelectedUserAccounts(ByVal SelectedUserAccounts As Dictionary(Of String, List(Of String)), ByVal strprofilename As String)
        CreateFlexColumns(True, "Account Name" & vbTab & "Account Type", 2)
        flxHosts.RowCount = SelectedUserAccounts.Count
        Dim intRowNo As Long = 0
        txtReporName.Text = strprofilename
        ' Rows follow the dictionary's key order. As in LoadSelectedShares, an empty key is
        ' skipped and leaves a blank row at the end.
        For Each strUserGroup As String In SelectedUserAccounts.Keys
            Dim lstAccountTypes As New List(Of String)
            SelectedUserAccounts.TryGetValue(strUserGroup, lstAccountTypes)
            If Not String.IsNullOrEmpty(strUserGroup) Then
                flxHosts.Rows(intRowNo).Cells.Item(0).Value = strUserGroup
                If Not lstAccountTypes Is Nothing Then
                    If lstAccountTypes.Count > 0 Then
                        ' Only the first account type is shown. A missing or empty list leaves the
                        ' type cell blank.
                        flxHosts.Rows(intRowNo).Cells.Item(1).Value = lstAccountTypes(0).ToString
                    End If
                End If
                intRowNo += 1
            End If
            lstAccountTypes = Nothing
        Next
    End Sub
    ''' <summary>
    ''' Each tab-separated piece of the header becomes the caption of the column with the same
    ''' index, so the header must not have more pieces than inColumns. Cell wrapping is turned on
    ''' only when a header row is requested.
    ''' </summary>
    Private Sub CreateFlexColumns(ByRef inHasHeaderRow As Boolean, Optional ByRef instrHeader As String = DOMAIN_NAME, Optional ByRef inColumns As Short = COLUMNS)
        'Inputs: inHasHeaderRow - TRUE if print header of the report
        'inHeader - Header caption
        'inColumns - No of columns of the report
        Dim astrColHeader() As String = Nothing
        Dim lngColNo As Short
        With flxHosts
            .ColumnCount = inColumns
            If inHasHeaderRow Then
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
                'Insert column header
                Dim astrColCaption As String = instrHeader
                astrColHeader = astrColCaption.Split(vbTab)
                For lngColNo = 0 To astrColHeader.GetLength(0) - 1
                    .Columns(lngColNo).HeaderText = astrColHeader(lngColNo)
                Next
                astrColHeader = Nothing
            End If
        End With
    End Sub

    Private Sub cmdClose_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub
End Class
End Namespace
