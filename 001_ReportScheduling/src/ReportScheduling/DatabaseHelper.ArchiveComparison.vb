' Sorts report names into a root category and a sub-category, builds grouped tree views of
' archived report names, appends styled text to rich text boxes, reads a report's key columns from
' a lookup table and formats an archive file's export date and time. GetCategoryForReports first
' tries exact built-in names and then falls back to substring checks, handing the sub-category to
' GetRootCategoryForStandardReports. Both tree loaders use that same split to pick each item's
' group node. Most methods swallow exceptions and leave their outputs as they were, or empty; some
' also log the error.
#Region " Imports "
Imports NTFSAuditorCommon
Imports NTFSAuditorManager
Imports Pelvera.Office.Application.WindowsManagement
#End Region

Namespace ReportScheduling
Partial Module DatabaseHelper

    ''' <summary>
    ''' Module-wide public field; the methods below all take a parameter of the same name, which
    ''' hides it, so none of them reads or writes this field.
    ''' </summary>
    Public ReportName As String
#Region " GetCategoryForReports "

    ''' <summary>
    ''' Fills the two ByRef outputs from the report name. The fallback only runs when an output is
    ''' still empty, so callers should pass empty strings; a name that matches nothing leaves both
    ''' outputs exactly as they came in.
    ''' </summary>
    Public Sub GetCategoryForReports(ByVal ReportName As String, ByRef RootCategory As String, ByRef SubRootcategory As String)

        Try
            ' Exact whole-name matches come first; each built-in name gets a fixed sub-category,
            ' and the substring fallback below is never reached for it.
            Select Case ReportName
                Case "List of permissions for specific users and groups on folders", _
                     "List of permissions for folders", _
                     "List of permissions for specific users and groups on files", _
                     "List of all permissions for folders (Inherited & Explicit)", _
                     "List of effective permissions for users and groups on folders", _
                     "List of effective permissions for specific users and groups on folders", _
                     "List of effective permissions for users and groups on files", _
                     "List of effective permissions for specific users and groups on files"
                    RootCategory = "Builtin-reports"
                    SubRootcategory = "Permission"

                Case "List of trusted and trusting domains", _
                    "List of machines with their OS and service pack", _
                    "List of Windows Servers", _
                    "List of Domain Controllers", _
                    "List of Application Servers (IIS, Exchange Server, SQL Server etc.)", _
                    "List of machines that run TCPIP services (FTP, telnet etc.)", _
                    "List of machines that have auditing enabled (or disabled)"

                    RootCategory = "Builtin-reports"
                    SubRootcategory = "Domains"

                Case "List of Shares", _
                    "List of Shares with permissions", _
                    "List of printers", _
                    "List of machines with their logical drives and their size", _
                    "List of scheduled tasks", _
                    "List of applications installed in a machine"
                    RootCategory = "Builtin-reports"
                    SubRootcategory = "Shares and Resources"

                Case "List of Users and Groups", _
                     "List of User accounts", _
                     "List of Local and Global groups", _
                     "List of disabled user accounts", _
                     "List of locked-out user accounts", _
                     "Password settings of all user accounts (Password never expires etc.)", _
                     "Members of Local Administrators group", _
                     "Log on rights assigned for all accounts (Log on locally etc.)", _
                     "List of currently logged on users", _
                     "Privileges assigned for all accounts"
                    RootCategory = "Builtin-reports"
                    SubRootcategory = "User and Groups"
            End Select

            ' Or is not short-circuit, so both checks always run; IsNullOrEmpty accepts Nothing. A
            ' Nothing name matches no Case, then throws on Contains, and the empty Catch leaves
            ' the outputs unchanged.
            If (String.IsNullOrEmpty(RootCategory) Or String.IsNullOrEmpty(SubRootcategory)) Then

                ' Substring tests, so a name with text before or after a listed marker still
                ' matches. This list is tested before the server list, so a name containing
                ' markers from both lists becomes "Domain reports".
                If ReportName.Contains("Domains-Trust") Or ReportName.Contains("Current Status-Summary") Or ReportName.Contains("Display Configuration-Monitor Info") Or ReportName.Contains("Display Configuration-Video Adapter Info") Or ReportName.Contains("Domains-Applications") Or ReportName.Contains("Domains-Shares") Or ReportName.Contains("Domains-Summary") Or ReportName.Contains("Environment Info-Summary") Or ReportName.Contains("Hardware Info-BIOS Info") Or ReportName.Contains("Hardware Info-Disk Drives") Or ReportName.Contains("Hardware Info-Physical Memory") Or ReportName.Contains("Hardware Info-Processors") Or ReportName.Contains("Hardware Info-Summary") Or ReportName.Contains("Internet Explorer Configuration-Summary") Or ReportName.Contains("Network Configuration-IP Configuration") Or ReportName.Contains("Network Configuration-Login Profiles") Or ReportName.Contains("Network Configuration-Network Adapters") Or ReportName.Contains("Network Configuration-Network Protocols") Or ReportName.Contains("Operating System & Hot Fixes-Hot Fixes") Or ReportName.Contains("Operating System & Hot Fixes-Operating System Configuration") Or ReportName.Contains("Printer Info-Printers") Then
                    RootCategory = "Domain reports"
                    ' The sub-category is the text after the first hyphen, e.g. "Hardware
                    ' Info-Disk Drives" gives "Disk Drives".
                    GetRootCategoryForStandardReports(ReportName, SubRootcategory)
                ElseIf ReportName.Contains("Events-Application") Or ReportName.Contains("Events-Security") Or ReportName.Contains("Events-System") Or ReportName.Contains("Policies-Account Lockout") Or ReportName.Contains("Policies-Audit") Or ReportName.Contains("Policies-IP Security") Or ReportName.Contains("Policies-Password") Or ReportName.Contains("Policies-Security Options") Or ReportName.Contains("Policies-User Rights Assignment") Or ReportName.Contains("Services-Control") Or ReportName.Contains("Services-Dependency") Or ReportName.Contains("Services-General") Or ReportName.Contains("Shares and Resources-Current Sessions") Or ReportName.Contains("Shares and Resources-Data Sources") Or ReportName.Contains("Shares and Resources-Disks") Or ReportName.Contains("Shares and Resources-Open Files") Or ReportName.Contains("Shares and Resources-Others") Or ReportName.Contains("Shares and Resources-Printers") Or ReportName.Contains("Shares and Resources-Replication") Or ReportName.Contains("Shares and Resources-Scheduled Tasks") Or ReportName.Contains("Shares and Resources-Shares") Or ReportName.Contains("Users and Groups-General") Or ReportName.Contains("Users and Groups-Group-Members") Or ReportName.Contains("Users and Groups-Logon") Or ReportName.Contains("Users and Groups-Privileges") Or ReportName.Contains("Users and Groups-Status") Or ReportName.Contains("Users and Groups-User-Groups") Then
                    RootCategory = "Server reports"
                    ' Same split as above, e.g. "Users and Groups-Group-Members" gives
                    ' "Group-Members", because only the first hyphen splits.
                    GetRootCategoryForStandardReports(ReportName, SubRootcategory)
                End If

            End If

        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region " GetRootCategoryForStandardReports "
    ''' <summary>
    ''' Returns the part after the first hyphen, or the whole name when there is no hyphen; an empty
    ''' name gives an empty result. Both tree loaders below use this result as their group label.
    ''' </summary>
    Public Sub GetRootCategoryForStandardReports(ByVal ReportName As String, ByRef Rootname As String)
        Try
            ' And evaluates both sides; Nothing compares equal to "" here, but Contains then
            ' throws on Nothing, and the Catch logs the error and leaves Rootname unchanged.
            If ReportName <> "" And ReportName.Contains("-") Then
                ' A limit of 2 keeps any later hyphens in the second part: "A-B-C" splits to "A"
                ' and "B-C".
                Dim arrreporttype() As String = Split(ReportName, "-", 2)
                Rootname = arrreporttype(1)
            Else
                Rootname = ReportName
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "GetRootCategoryForStandardReports")
        End Try
    End Sub
#End Region

#Region " Apply Style "

    ''' <summary>
    ''' Appends text in bold at the end of the box. An empty selection at the end takes the font and
    ''' colour, assigning SelectedText inserts the text with that style, and the caret then moves
    ''' past it so the next call appends after it. The font and colour must be set before
    ''' SelectedText, or the text keeps the previous style.
    ''' </summary>
    Sub MakeBold(ByVal inputtext As String, ByVal item As System.Windows.Forms.RichTextBox)

        With item
            .SelectionStart = Len(.Text)
            .SelectionFont = New Font("Tahoma", 10, FontStyle.Bold)
            .SelectionColor = Color.Black
            .SelectedText = inputtext
            .SelectionStart = Len(.Text)
        End With

    End Sub

    ''' <summary>
    ''' Same append sequence as MakeBold with a regular font, so it can follow bold text on the same
    ''' line.
    ''' </summary>
    Sub MakeNormal(ByVal inputtext As String, ByVal item As System.Windows.Forms.RichTextBox)
        With item
            .SelectionStart = Len(.Text)
            .SelectionFont = New Font("Tahoma", 10, FontStyle.Regular)
            .SelectionColor = Color.Black
            .SelectedText = inputtext
            .SelectionStart = Len(.Text)
        End With
    End Sub

    Sub MakeUnderline(ByVal inputtext As String, ByVal item As System.Windows.Forms.RichTextBox)
        With item
            .SelectionStart = Len(.Text)
            ' The flags are combined with Or, so the text is both underlined and bold.
            .SelectionFont = New Font("Tahoma", 10, FontStyle.Underline Or FontStyle.Bold)
            .SelectionColor = Color.Black
            .SelectedText = inputtext
            .SelectionStart = Len(.Text)
        End With
    End Sub

#End Region

#Region " Get Primary Key list "
    ''' <summary>
    ''' Replaces the contents of the caller's list with the non-empty Key1–Key7 values of the
    ''' tblPrimaryKeyList row for this report. The list is cleared first, so an unknown report or a
    ''' connection that fails to open leaves it empty.
    ''' </summary>
    Private Sub GetPrimaryKeyList(ByVal ReportName As String, ByRef listprimarykey As List(Of String))
        Dim keyListConnection As Object = New Object()
        Dim keyListRecordset As Object = New Object()
        Dim sqlstring As String = String.Empty
        listprimarykey.Clear()
        Try
            If OpenConnection(keyListConnection, NTFSAuditorCommon.mGlob.CurrentPath("ARKInfo.src", True)) Then
                sqlstring = "Select * from [tblPrimaryKeyList] where [Report Name]=" & Quotes(ReportName)
                If (OpenRecordSet(keyListRecordset, sqlstring, keyListConnection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)) Then
                    ' Only the first matching record is read; any further rows for the same report
                    ' name are ignored.
                    If Not (keyListRecordset.Eof) Then
                        ' Columns Key1 to Key7 are read in order and empty ones are skipped, so
                        ' the gaps close up: Key1="Path", Key2="", Key3="User" gives ["Path",
                        ' "User"].
                        For i As Integer = 1 To 7
                            If Not (keyListRecordset("Key" & i).value = "") Then
                                listprimarykey.Add(keyListRecordset("Key" & i).value)
                            End If
                        Next
                    End If
                    keyListRecordset.Close()
                End If
                keyListConnection.Close()
            End If
        Catch ex As Exception
            ' Clearing on error means callers never get a partly filled key list.
            listprimarykey.Clear()
        End Try
    End Sub


#End Region

#Region " Get archive format details "
    ''' <summary>
    ''' Builds "&lt;long date&gt;  &lt;time&gt;" from the archive's file name; the directory part is
    ''' dropped before parsing. GetExportDateandTime fills the date and time strings, the date
    ''' string is converted with CType (which depends on the current culture) and formatted as a
    ''' long date, and two spaces separate it from the time string.
    ''' </summary>
    Public Function GetArchiveFormatDetails(ByVal inputpath As String) As String
        Dim tempstr, strexportedstringDate, strexportedstringTime, formateddate As String
        formateddate = String.Empty
        strexportedstringTime = String.Empty
        strexportedstringDate = String.Empty
        tempstr = String.Empty
        Try
            GetExportDateandTime(System.IO.Path.GetFileName(inputpath), strexportedstringDate, strexportedstringTime)
            formateddate = FormatDateTime(CType(strexportedstringDate, Date), Microsoft.VisualBasic.DateFormat.LongDate)
            ' tempstr is only set after every step succeeds, so a name that can't be parsed or
            ' converted returns an empty string rather than a partial value.
            tempstr = formateddate & Space(2) & strexportedstringTime
        Catch ex As Exception
        End Try
        GetArchiveFormatDetails = tempstr
    End Function
#End Region

#Region " Load TreeView items for compare all and compare "
    ''' <summary>
    ''' Rebuilds the tree with three levels: a blue root labelled displaytext, one group node per
    ''' distinct split result, and one leaf per distinct item. Items "A-X" and "B-X" both go under
    ''' group "X"; an item with no hyphen becomes its own group. A Nothing list leaves the tree
    ''' empty. Errors here are discarded without logging.
    ''' </summary>
    Public Sub LoadTreeviewItemsResultWindowCompareresults(ByVal Itemstoload As List(Of String), ByVal displaytext As String, ByVal trvview As System.Windows.Forms.TreeView)
        Try
            trvview.Nodes.Clear()
            If Itemstoload Is Nothing Then

            Else
                ' Nodes are added and looked up by string key. The root key is fixed, so later
                ' lookups by that key always find the node added here.
                trvview.Nodes.Add("ArchiveNamesRootNode", displaytext)
                trvview.Nodes("ArchiveNamesRootNode").ForeColor = Color.Blue
                trvview.Nodes("ArchiveNamesRootNode").ImageKey = "root"
                trvview.Nodes("ArchiveNamesRootNode").SelectedImageKey = "root"
                Dim roottext As String
                For Each stritem As String In Itemstoload
                    roottext = String.Empty
                    DatabaseHelper.GetRootCategoryForStandardReports(stritem, roottext)
                    ' The "ArchiveNamesSubNodes" prefix on group keys and the
                    ' "ArchiveNamesSubNodes1" prefix on leaf keys keep the two levels' keys apart.
                    ' The ContainsKey checks merge duplicate items into one leaf.
                    If Not trvview.Nodes("ArchiveNamesRootNode").Nodes.ContainsKey("ArchiveNamesSubNodes" & roottext) Then
                        trvview.Nodes("ArchiveNamesRootNode").Nodes.Add("ArchiveNamesSubNodes" & roottext, roottext)
                        trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & roottext).ImageKey = "root1"
                        trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & roottext).SelectedImageKey = "root1"
                        If Not trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & roottext).Nodes.ContainsKey("ArchiveNamesSubNodes1" & stritem) Then
                            trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & roottext).Nodes.Add("ArchiveNamesSubNodes1" & stritem, stritem)
                        End If
                        ' Leaf images are set whether the leaf was just added or already existed;
                        ' the strings are keys into the tree's ImageList.
                        trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & roottext).Nodes("ArchiveNamesSubNodes1" & stritem).ImageKey = "root2"
                        trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & roottext).Nodes("ArchiveNamesSubNodes1" & stritem).SelectedImageKey = "root2"
                    Else
                        If Not trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & roottext).Nodes.ContainsKey("ArchiveNamesSubNodes1" & stritem) Then
                            trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & roottext).Nodes.Add("ArchiveNamesSubNodes1" & stritem, stritem)
                        End If
                        trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & roottext).Nodes("ArchiveNamesSubNodes1" & stritem).ImageKey = "root2"
                        trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & roottext).Nodes("ArchiveNamesSubNodes1" & stritem).SelectedImageKey = "root2"
                    End If
                Next
            End If

            ' Expanding everything shows every leaf at once; for a Nothing list the tree is empty,
            ' so this does nothing.
            trvview.ExpandAll()
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Builds the same three-level tree, with the same keys and images, as
    ''' LoadTreeviewItemsResultWindowCompareresults. The difference is that a failure here is logged
    ''' through WriteToLog instead of discarded.
    ''' </summary>
    Public Sub LoadTreeviewItemsResultWindow(ByVal Itemstoload As List(Of String), ByVal displaytext As String, ByVal trvview As System.Windows.Forms.TreeView, ByVal IsCompareall As Boolean)
        Try
            trvview.Nodes.Clear()
            If Itemstoload Is Nothing Then

            Else
                trvview.Nodes.Add("ArchiveNamesRootNode", displaytext)
                trvview.Nodes("ArchiveNamesRootNode").ForeColor = Color.Blue
                trvview.Nodes("ArchiveNamesRootNode").ImageKey = "root"
                trvview.Nodes("ArchiveNamesRootNode").SelectedImageKey = "root"
                Dim roottext As String
                For Each stritem As String In Itemstoload
                    roottext = String.Empty
                    ' roottext is reset for each item before the split; if the split throws, that
                    ' method logs the error and leaves the reset value, so the item lands under an
                    ' empty-labelled group.
                    DatabaseHelper.GetRootCategoryForStandardReports(stritem, roottext)
                    If Not trvview.Nodes("ArchiveNamesRootNode").Nodes.ContainsKey("ArchiveNamesSubNodes" & roottext) Then
                        trvview.Nodes("ArchiveNamesRootNode").Nodes.Add("ArchiveNamesSubNodes" & roottext, roottext)
                        trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & roottext).ImageKey = "root1"
                        trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & roottext).SelectedImageKey = "root1"
                        If Not trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & roottext).Nodes.ContainsKey("ArchiveNamesSubNodes1" & stritem) Then
                            trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & roottext).Nodes.Add("ArchiveNamesSubNodes1" & stritem, stritem)
                        End If
                        trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & roottext).Nodes("ArchiveNamesSubNodes1" & stritem).ImageKey = "root2"
                        trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & roottext).Nodes("ArchiveNamesSubNodes1" & stritem).SelectedImageKey = "root2"
                    Else
                        ' The existing group is reused; duplicate item names do not add a second
                        ' leaf, because the leaf key already exists.
                        If Not trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & roottext).Nodes.ContainsKey("ArchiveNamesSubNodes1" & stritem) Then
                            trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & roottext).Nodes.Add("ArchiveNamesSubNodes1" & stritem, stritem)
                        End If
                        trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & roottext).Nodes("ArchiveNamesSubNodes1" & stritem).ImageKey = "root2"
                        trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & roottext).Nodes("ArchiveNamesSubNodes1" & stritem).SelectedImageKey = "root2"
                    End If
                Next
            End If

            ' ExpandAll runs after the loop so the nodes added in every pass through it are shown
            ' expanded.
            trvview.ExpandAll()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "LoadTreeViewItemsResultWindow")
        End Try
    End Sub

#End Region
End Module
End Namespace
