' Writes grid data to a CSV, HTML, XML or Access MDB file in three phases: OpenExport creates the
' file and its header, Export hands the grid to a writer for the format, and CloseExport appends
' the footer. Each phase builds the same path from Gstr_ExportPath, GStr_FileName and
' Gstr_ExportFormat, with the format as the extension. Each phase reopens the file by a fresh
' FreeFile number rather than keeping a handle open. Columns come from row 0 of the late-bound
' grid GFrm.grd1, starting at column 1. _isCancelled carries state from Export to CloseExport,
' which picks its footer from it and then resets it.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports App.SystemReport

Partial Public Class DataHandler

    ''' <summary>
    ''' Tab label. For System Info and Network Configuration, the text after its first "-" goes into
    ''' the MDB table name; for Reports, the text before " (" does.
    ''' </summary>
    Public GStr_Tab As String
    Public GStr_FileName As String
    ''' <summary>
    ''' Late bound, which Option Strict Off allows. The code expects a grd1 grid with Cols, Rows and
    ''' get_TextMatrix, with row 0 holding the column headers.
    ''' </summary>
    Public GFrm As Object
    ''' <summary>
    ''' Matched exactly against "CSV", "HTML", "MDB" and "XML" by Select Case, and also used as the
    ''' file extension.
    ''' </summary>
    Public Gstr_ExportFormat As String
    Public Gstr_ExportPath As String
    ''' <summary>
    ''' Set True by Export when the grid has any data row; CloseExport reads it to choose the footer
    ''' and then clears it.
    ''' </summary>
    Private _isCancelled As Boolean
    ''' <summary>
    ''' Cleared by OpenExport at the start of each export.
    ''' </summary>
    Private _exportNote As String

    '********************************************************************************
    'Date Last modified : 19-Jan-2008
    '********************************************************************************
    Public Function OpenExport() As Boolean
        Dim LStr_FileName As String
        'Create File Name
        LStr_FileName = Me.Gstr_ExportPath & "\" & Me.GStr_FileName & "." & Me.Gstr_ExportFormat
        _exportNote = ""
        ' There is no Case Else, so an unknown format leaves the function at its default False and
        ' creates no file.
        Select Case Gstr_ExportFormat
            Case "CSV"
                OpenExport = WriteCsvReport()
            Case "HTML"
                OpenExport = WriteHtmlHeader()
            Case "MDB"
                OpenExport = WriteMdbTable()
            Case "XML"
                OpenExport = WriteXmlHeader()
        End Select

    End Function

    '********************************************************************************
    'Description        : Close Export
    'Parameters         : Nil
    'Return Values      : Boolean 
    'Date Created       : 19-Sep-2005
    'Date Last modified : 21-Jan-2008
    '********************************************************************************

    Public Function CloseExport() As Boolean
        ' Any file error jumps to the empty handler. The function then returns False, and
        ' _isCancelled keeps its value into the next export.
        On Error GoTo ErrorHandler
        Dim LnIn_FileHandler As Short
        Dim LStr_FileName As String

        LStr_FileName = Me.Gstr_ExportPath & "\" & Me.GStr_FileName & "." & Me.Gstr_ExportFormat
        ' MDB has no case here, so only the flag reset below runs and True is returned.
        Select Case Gstr_ExportFormat
            Case "HTML"
                LnIn_FileHandler = FreeFile
                FileOpen(LnIn_FileHandler, LStr_FileName, OpenMode.Append)
                ' True here means Export saw at least one data row, so the normal footer is
                ' written; otherwise the error note takes its place.
                If _isCancelled = True Then
                    PrintLine(LnIn_FileHandler, "   <br><br><font style='width:98%;background-color:#ffeee0;text-align:center'>End of report</font>")
                Else
                    PrintLine(LnIn_FileHandler, "   <br/><br/><Font Color='Red'>Error in collecting data for all selected items.</Font>")
                End If
                PrintLine(LnIn_FileHandler, "   </BODY>")
                PrintLine(LnIn_FileHandler, "</HTML>")
                FileClose(LnIn_FileHandler)
            ' XML and CSV add a line only when no data row was seen. XML always closes the root
            ' element that WriteXmlHeader left open.
            Case "XML"
                LnIn_FileHandler = FreeFile
                FileOpen(LnIn_FileHandler, LStr_FileName, OpenMode.Append)
                If _isCancelled = False Then
                    PrintLine(LnIn_FileHandler, "Error in collecting data for all selected items.")
                End If
                PrintLine(LnIn_FileHandler, "</SELLETO>")
                FileClose(LnIn_FileHandler)
            Case "CSV"
                LnIn_FileHandler = FreeFile
                FileOpen(LnIn_FileHandler, LStr_FileName, OpenMode.Append)
                If _isCancelled = False Then
                    PrintLine(LnIn_FileHandler, "Error in collecting data for all selected items.")
                End If
                FileClose(LnIn_FileHandler)
        End Select
        CloseExport = True
        ' Reset so that a later export on the same object starts with no rows seen.
        _isCancelled = False
        Exit Function
ErrorHandler:

    End Function

    '********************************************************************************
    'Description        : Create MDB File & Open Table in that file
    'Parameters         : Nil
    'Return Values      : Boolean 
    'Date Created       : 19-Jan-2008
    'Date Last modified : 19-Jan-2008
    '********************************************************************************
    Private Function WriteMdbTable() As Boolean
        ' Any runtime error, such as Create Table failing on an existing name, lands in
        ' DuplicateError, which sets False and then runs the shared cleanup.
        On Error GoTo DuplicateError
        Dim LStr_SQL As String
        Dim LIn_Coloumn As Short
        Dim LObj_Connection As Object
        Dim LStr_FileName As String
        Dim LBln_Status As Boolean
        Dim LStr_TableName As String
        'Create File Name
        WriteMdbTable = True
        LStr_FileName = Me.Gstr_ExportPath & "\" & Me.GStr_FileName & "." & Me.Gstr_ExportFormat
        ' An existing file with any of these attributes stops the export, so an earlier database
        ' is never overwritten.
        If Len(Dir(LStr_FileName, FileAttribute.ReadOnly + FileAttribute.Hidden + FileAttribute.System)) <> 0 Then
            WriteMdbTable = False
            Exit Function
        End If

        ' CreateMDB's result decides whether to go on. The second Dir check below confirms the
        ' file now exists before connecting.
        LBln_Status = DatabaseHelpers.CreateMDB(LStr_FileName)
        If LBln_Status = False Then
            WriteMdbTable = False
            Exit Function
        End If
        'Create CommandStatement
        If Len(Dir(LStr_FileName, FileAttribute.ReadOnly + FileAttribute.Hidden + FileAttribute.System)) <> 0 Then

            'Create TableName
            If Me.GStr_Resource = "Registrys" Then
                LStr_TableName = "Registry" & "-"
                If Len(Me.GStr_Domain) <> 0 Then
                    LStr_TableName = LStr_TableName & Me.GStr_Domain
                Else
                    LStr_TableName = LStr_TableName & Me.GStr_Host
                End If
            ElseIf Me.GStr_Resource = "SystemInfos" Then
                ' Keeps the text after the first "-". With GStr_Tab "Info-HOST1", InStr gives 5
                ' and Mid from 6 gives "HOST1", so the name is "System Info-HOST1". With no "-",
                ' InStr gives 0 and the whole tab text is kept.
                LStr_TableName = "System Info" & "-" & Mid(GStr_Tab, InStr(Me.GStr_Tab, "-") + 1)
            ElseIf Me.GStr_Resource = "NetworkConfigurations" Then
                LStr_TableName = "Network Configuration" & "-" & Mid(GStr_Tab, InStr(Me.GStr_Tab, "-") + 1)
            Else
                LStr_TableName = Me.GStr_Tab
            End If
            ' Reports overrides the name chosen above. For "Audit (3)", InStr finds "(" at 7 and
            ' Mid(1, 5) keeps "Audit", dropping the space before the bracket.
            If Me.GStr_Resource = "Reports" Then
                If InStr(Me.GStr_Tab, "(") <> 0 Then
                    LStr_TableName = Mid(Me.GStr_Tab, 1, InStr(Me.GStr_Tab, "(") - 2)
                End If
            End If
            LStr_SQL = "Create Table [tbl" & LStr_TableName & "] ("
            ' Dots are removed from the statement so far, which at this point holds only the table
            ' name part.
            LStr_SQL = Replace(LStr_SQL, ".", "")
            ' Reports and Registrys tables get no leading Domain Name or Host Name column. Others
            ' get one, named by whether GStr_Domain is set.
            If Not (Me.GStr_Resource = "Reports") And Not (Me.GStr_Resource = "Registrys") Then
                LStr_SQL = LStr_SQL + "[" & IIf(Len(Me.GStr_Domain) <> 0, "Domain Name", "Host Name") & "]"
                LStr_SQL = LStr_SQL & " TEXT(255), "
            End If
            ' Column 0 of the grid is skipped, as is any column whose header is blank after
            ' trimming; every field is TEXT(255).
            For LIn_Coloumn = 1 To GFrm.grd1.Cols - 1
                If DatabaseHelpers.ISEmpty(Trim(GFrm.grd1.get_TextMatrix(0, LIn_Coloumn))) = False Then
                    LStr_SQL = LStr_SQL & "[" & GFrm.grd1.get_TextMatrix(0, LIn_Coloumn) & "]"
                    LStr_SQL = LStr_SQL & " TEXT(255), "
                End If
            Next
            ' Each column ends with ", ", so cutting two characters drops the last separator:
            ' "...[Path] TEXT(255), " becomes "...[Path] TEXT(255))".
            LStr_SQL = Left(LStr_SQL, Len(LStr_SQL) - 2) & ")"
            'Create Connection object
            LObj_Connection = CreateObject("ADODB.Connection")
            'Open Connection
            LObj_Connection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & LStr_FileName)
            ' State is nonzero only while the connection is open.
            If LObj_Connection.State Then
                ' Create Table returns no rows, so no recordset is built.
                LObj_Connection.execute(LStr_SQL, , NTFSAuditorCommon.mGlob.adExecuteNoRecords)
            End If
        End If
' Reached both by falling through after success and by Resume from DuplicateError, so the
' connection is closed on either path.
ErrorHandler:
        If Not LObj_Connection Is Nothing Then
            If LObj_Connection.State Then LObj_Connection.Close()
        End If
        LObj_Connection = Nothing
        Exit Function
DuplicateError:
        WriteMdbTable = False
        Resume ErrorHandler

    End Function
    '********************************************************************************
    'Description        : Create CSV File & Open Table in that file
    'Parameters         : Nil
    'Return Values      : Boolean 
    'Date Created       : 19-Jan-2008
    'Date Last modified : 19-Jan-2008
    '********************************************************************************
    Private Function WriteCsvReport() As Boolean
        On Error GoTo ErrorHandler
        Dim LStr_FileName As String
        Dim LIn_Coloumn As Short
        Dim LnIn_FileHandler As Short
        WriteCsvReport = True
        LnIn_FileHandler = FreeFile
        LStr_FileName = Me.Gstr_ExportPath & "\" & Me.GStr_FileName & "." & Me.Gstr_ExportFormat

        ' Output mode truncates, so the file is only opened when Dir finds no file of that name,
        ' including read-only, hidden and system ones. An existing file stops the export with
        ' False, as for MDB.
        If Len(Dir(LStr_FileName, FileAttribute.ReadOnly + FileAttribute.Hidden + FileAttribute.System)) = 0 Then
            FileOpen(LnIn_FileHandler, LStr_FileName, OpenMode.Output)
        Else
            WriteCsvReport = False
            Exit Function
        End If
        ' First line: the quoted tab name, the title with its version, and the current time, each
        ' followed by a comma. A blank line follows.
        Print(LnIn_FileHandler, DatabaseHelpers.DoubleQuotes(DisplayTab) & ",")
        Print(LnIn_FileHandler, "NTFS Security Auditor" & Space(1) & "v2.0" & ",")
        PrintLine(LnIn_FileHandler, CStr(Now) & ",")
        PrintLine(LnIn_FileHandler, "")
        ' The header row follows the MDB column rule: an extra Domain Name or Host Name column,
        ' except for Reports and Registrys.
        If Not (Me.GStr_Resource = "Reports") And Not (Me.GStr_Resource = "Registrys") Then
            Print(LnIn_FileHandler, (IIf(Len(Me.GStr_Domain) <> 0, "Domain Name", "Host Name") & ","))
        End If

        ' Unlike the MDB table, blank headers are written too, so the CSV keeps one field for each
        ' grid column from column 1 onward.
        For LIn_Coloumn = 1 To GFrm.grd1.Cols - 1
            Print(LnIn_FileHandler, GFrm.grd1.Get_TextMatrix(0, LIn_Coloumn) & ",")
        Next
        PrintLine(LnIn_FileHandler, "")
        ' The file is closed after the header; later writes reopen it by name.
        FileClose(LnIn_FileHandler)

        Exit Function
ErrorHandler:
        WriteCsvReport = False
    End Function
    '********************************************************************************
    'Description        : This procedure is used To create a File for Storing Data
    'Parameters         : Nil
    'Return Values      : Boolean 
    'Date Created       : 19-Sep-2005
    'Date Last modified : 19-Sep-2005
    '********************************************************************************
    Private Function WriteHtmlHeader() As Boolean
        On Error GoTo ErrorHandler
        Dim LStr_FileName As String
        Dim LnIn_FileHandler As Short

        WriteHtmlHeader = True
        LnIn_FileHandler = FreeFile
        LStr_FileName = Me.Gstr_ExportPath & "\" & Me.GStr_FileName & "." & Me.Gstr_ExportFormat
        'Open File
        FileOpen(LnIn_FileHandler, LStr_FileName, OpenMode.Output)
        ' Output mode has already replaced any existing file of that name, unlike the CSV and MDB
        ' paths, which refuse one. BODY is left open for the rows and for CloseExport's footer.
        PrintLine(LnIn_FileHandler, "<HTML>")
        PrintLine(LnIn_FileHandler, "   <HEAD>")
        PrintLine(LnIn_FileHandler, "       <TITLE>NTFS Security Auditor" & Space(1) & "v2.0</TITLE>")
        PrintLine(LnIn_FileHandler, "   </HEAD>")
        PrintLine(LnIn_FileHandler, "   <BODY>")
        PrintLine(LnIn_FileHandler, "           <Table Width=100%>")
        PrintLine(LnIn_FileHandler, "               <Tr>")
        PrintLine(LnIn_FileHandler, "                   <Td>NTFS Security Auditor" & Space(1) & "v2.0</Td>")
        PrintLine(LnIn_FileHandler, "                   <Td align=right>" & CStr(Now) & "</Td>")
        PrintLine(LnIn_FileHandler, "               </Tr>")
        PrintLine(LnIn_FileHandler, "               <Tr>")
        PrintLine(LnIn_FileHandler, "                   <Td colspan=2><Hr Size=1></Td>")
        PrintLine(LnIn_FileHandler, "               </Tr>")
        PrintLine(LnIn_FileHandler, "               <Tr>")
        ' Print adds no newline, so the opening cell, the tab name and the closing cell tags stay
        ' on one line.
        Print(LnIn_FileHandler, "                   <Td colspan=2 align=center><B>")
        Print(LnIn_FileHandler, Me.DisplayTab & " </B></Td>")
        PrintLine(LnIn_FileHandler, "               </Tr>")
        PrintLine(LnIn_FileHandler, "           </Table>")
        PrintLine(LnIn_FileHandler, "           <HR size=1 width=100% color=red>")
        FileClose(LnIn_FileHandler)

        Exit Function
ErrorHandler:
        WriteHtmlHeader = False
    End Function
    '********************************************************************************
    'Description        : This procedure is used to Write the XML header into the File
    'Parameters         : Nil
    'Return Values      : Boolean
    'Date Created       : 19-Sep-2005
    'Date Last modified : 06-Apr-2006
    '********************************************************************************
    Private Function WriteXmlHeader() As Boolean
        On Error GoTo ErrorHandler
        Dim LStr_FileName As String
        Dim LnIn_FileHandler As Short
        Dim LStr_TabName As String
        WriteXmlHeader = True
        LnIn_FileHandler = FreeFile
        LStr_FileName = Me.Gstr_ExportPath & "\" & Me.GStr_FileName & "." & Me.Gstr_ExportFormat
        'Open File
        FileOpen(LnIn_FileHandler, LStr_FileName, OpenMode.Output)
        ' Spaces and backslashes become underscores before the name goes into the ReportName
        ' attribute.
        LStr_TabName = Me.DisplayTab
        LStr_TabName = Replace(LStr_TabName, " ", "_")
        LStr_TabName = Replace(LStr_TabName, "\", "_")
        ' "&" is escaped for the attribute value, e.g. "C:\Data & Logs" becomes
        ' "C:_Data_&amp;_Logs".
        LStr_TabName = Replace(LStr_TabName, "&", "&amp;")
        'Writing XML Start Tag 
        PrintLine(LnIn_FileHandler, "<?xml version='1.0'?>")
        ' The root element is left open here. CloseExport appends the closing "</SELLETO>" tag.
        PrintLine(LnIn_FileHandler, "<SELLETO" _
         & " Version=" & DatabaseHelpers.Quotes("2.0") _
         & " ReportDate=" & DatabaseHelpers.Quotes(Now) _
         & " ReportName=" & DatabaseHelpers.Quotes(LStr_TabName) _
         & ">")

        'Close File
        FileClose(LnIn_FileHandler)

        Exit Function
ErrorHandler:
        WriteXmlHeader = False
    End Function
    '********************************************************************************
    'Description        : Export the grid data in the selected format
    'Parameters         : ABlnFullVersion
    'Return Values      : Boolean
    '********************************************************************************
    Public Function Export(ByVal ABlnFullVersion As Boolean) As Boolean
        ' Only a grid with rows beyond the header row sets the flag. Nothing here sets it back to
        ' False; CloseExport does that.
        If GFrm.grd1.Rows > 1 Then _isCancelled = True
        Select Case Gstr_ExportFormat
            Case "CSV"
                Export = WriteCsvReport(ABlnFullVersion)
            Case "MDB"
                Export = ExportAsMDB(ABlnFullVersion)
            Case "XML"
                Export = WriteXmlReport(ABlnFullVersion)
            ' Any format other than CSV, MDB and XML, including an unknown one, goes to the HTML
            ' writer, whereas OpenExport writes nothing for an unknown format.
            Case Else
                Export = ExportAsHtml(ABlnFullVersion)
        End Select
    End Function
End Class
