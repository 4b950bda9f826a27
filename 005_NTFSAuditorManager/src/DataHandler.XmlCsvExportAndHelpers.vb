' Exports the rows of GFrm.grd1 to a file, either as XML-like Properties blocks or as quoted CSV,
' and writes either every data row or at most BatchSize of them. The file name is built from the
' export path, file name and format, and each run appends to that file. Helper members count runs
' of equal cells in a grid column, map the current resource and tab to a collection key, create
' three default tables, ask a COM component for a server's OS, copy shared state from another
' DataHandler and look for a table in a Jet database. The writers and CollectionKey read
' GStr_Resource, GStr_Tab, GStr_Domain and GStr_Host, so these must be set first, for example
' through Copy.
Option Strict Off
Option Explicit On
Imports App.SystemReport
Partial Public Class DataHandler
    Public GStr_Interactive As String
    Public GGrid As Object
    ''' <summary>
    ''' Caps the number of exported data rows when AByl_AllRows is False.
    ''' </summary>
    Private Const BatchSize As Short = 10

    Private Function WriteXmlReport(ByVal AByl_AllRows As Boolean) As Boolean
        ' Under Resume Next, only the FileOpen error is checked through Err.Number, and any later
        ' error is passed over on the way to the True return.
        On Error Resume Next
        Dim Lstr() As Short
        ReDim Lstr(GFrm.grd1.Cols - 1)
        Dim L2_Int_FFree, _int_GRIDRowPosition As Short
        Dim Lible_AllData As Boolean = False
        Dim L2_Int_Counter As Integer
        L2_Int_FFree = FreeFile()
        Dim LstrFileName As String
        Dim lint_TotalRecords As Integer
        Err.Clear()
        LstrFileName = Gstr_ExportPath & "\" & GStr_FileName & "." & Gstr_ExportFormat
        ' Append mode adds this report after whatever the file already holds.
        FileOpen(L2_Int_FFree, LstrFileName, OpenMode.Append)
        If Err.Number <> 0 Then
            Return Lible_AllData
        End If
        ' The wrapping element is named after the domain, or after the host when the domain is
        ' empty, and is left out for "Reports".
        If GStr_Resource <> "Reports" Then
            PrintLine(L2_Int_FFree, "<" & IIf(Len(GStr_Domain) <> 0, GStr_Domain, GStr_Host) & ">")
        End If
        ' One row means the grid has only its header row.
        If GFrm.grd1.Rows = 1 Then
            PrintLine(L2_Int_FFree, "Report collection was either canceled/no data is available.")
        Else
            ' Row 0 is the header, so a 25-row grid has 24 data rows; all rows gives 24, otherwise
            ' the smaller of 24 and 10 gives 10, and a 6-row grid gives 5 either way.
            lint_TotalRecords = IIf(AByl_AllRows, GFrm.grd1.Rows - 1, (IIf(GFrm.grd1.Rows - 1 < BatchSize, GFrm.grd1.Rows - 1, BatchSize)))
            For L2_Int_Counter = 1 To lint_TotalRecords
                PrintLine(L2_Int_FFree, "   <Properties>")
                ' Column 0 is skipped, and row 0 of each column supplies the Name attribute.
                For _int_GRIDRowPosition = 1 To GFrm.grd1.Cols - 1
                    Print(L2_Int_FFree, "       <Property Name=" & DatabaseHelpers.Quotes(GFrm.grd1.Get_TextMatrix(0, _int_GRIDRowPosition)) & ">")
                    ' The ampersand is replaced first so the ampersands that the later lt and gt
                    ' replacements add are not escaped again.
                    PrintLine(L2_Int_FFree, Replace(Replace(Replace(GFrm.grd1.Get_TextMatrix(L2_Int_Counter, _int_GRIDRowPosition), "&", "&amp;"), "<", "&lt;"), ">", "&gt;") & "</Property>")
                Next _int_GRIDRowPosition
                PrintLine(L2_Int_FFree, "   </Properties>")
            Next L2_Int_Counter
        End If
        If GStr_Resource <> "Reports" Then
            PrintLine(L2_Int_FFree, "</" & IIf(Len(GStr_Domain) <> 0, GStr_Domain, GStr_Host) & ">")
        End If
        FileClose(L2_Int_FFree)
        Lible_AllData = True
        Return Lible_AllData
    End Function

    Private Function WriteCsvReport(ByVal AByl_AllRows As Boolean) As Boolean
        On Error Resume Next
        Dim LstrData As String
        Dim Lstr_Host As String = ""
        Dim L2_Int_Rows As Integer
        Dim Lstr_FileName As String
        Dim L2_Int_GRIDRowPosition As Short
        Dim Lible_AllData As Boolean = False
        Dim L2_Int_FFree As Short

        Lstr_FileName = Gstr_ExportPath & "\" & GStr_FileName & "." & Gstr_ExportFormat
        L2_Int_FFree = FreeFile()
        Err.Clear()
        FileOpen(L2_Int_FFree, Lstr_FileName, OpenMode.Append)
        If Err.Number <> 0 Then
            Return Lible_AllData
        End If
        ' When only the header row exists, the file is opened and closed with nothing written.
        If GFrm.grd1.Rows = 1 Then
        Else
            If GStr_Resource <> "Reports" And GStr_Resource <> "Registrys" Then
                Lstr_Host = IIf(Len(GStr_Domain) <> 0, GStr_Domain, GStr_Host)
            End If
            For L2_Int_Rows = 1 To IIf(AByl_AllRows, (GFrm.grd1.Rows - 1), (IIf(GFrm.grd1.Rows - 1 < BatchSize, GFrm.grd1.Rows - 1, BatchSize)))
                ' Grid column 0 is never read; its slot carries the host or domain value for
                ' resources other than Reports and Registrys, and is left out for those two.
                For L2_Int_GRIDRowPosition = 0 To GFrm.grd1.Cols - 1
                    If L2_Int_GRIDRowPosition = 0 Then
                        If GStr_Resource <> "Reports" And GStr_Resource <> "Registrys" Then
                            LstrData = Lstr_Host
                            Print(L2_Int_FFree, DatabaseHelpers.DoubleQuotes(Replace(LstrData, ",", ";")) & ",")
                        End If
                    Else
                        ' Line breaks become spaces and commas become semicolons, so each record
                        ' stays on one line with the right field count; every field ends in a
                        ' comma, and PrintLine then ends the record.
                        LstrData = Replace(GFrm.grd1.Get_TextMatrix(L2_Int_Rows, L2_Int_GRIDRowPosition), vbCrLf, " ")
                        Print(L2_Int_FFree, DatabaseHelpers.DoubleQuotes(Replace(LstrData, ",", ";")) & ",")
                    End If
                Next L2_Int_GRIDRowPosition
                PrintLine(L2_Int_FFree, "")
            Next L2_Int_Rows
        End If
        FileClose(L2_Int_FFree)
        Lible_AllData = True
        Return Lible_AllData
    End Function

    ''' <summary>
    ''' Counts consecutive rows, starting at ARow_Int and including it, whose text in column
    ''' ACol_Int equals that row's text; for the column values A, A, B from ARow_Int it returns 2.
    ''' </summary>
    Private Function FindMatchingRow(ByVal Temp As Object, ByVal ACol_Int As Short, ByRef ARow_Int As Integer) As Integer
        Dim Ltmp_Str As String
        Dim cnt_Int As Integer
        Dim CntLen_Int As Integer
        Ltmp_Str = Temp.Get_TextMatrix(ARow_Int, ACol_Int)
        For cnt_Int = ARow_Int To Temp.Rows - 1
            If Temp.Get_TextMatrix(cnt_Int, ACol_Int) <> (Ltmp_Str) Then Exit For
            CntLen_Int = CntLen_Int + 1
        Next cnt_Int
        Return CntLen_Int
    End Function

    Private Sub InitializeDefaults()
        GStr_Interactive = "Y"
    End Sub

    Public Sub New()
        InitializeDefaults()
    End Sub

    ''' <summary>
    ''' For Applications this also sets GStr_Tab as a side effect. For other tabs without a listed
    ''' case, the key is the text after the first hyphen, so "Users-X-Y" gives "X-Y". A tab with no
    ''' hyphen gives InStr 0, so Mid starts at 1 and returns the whole tab name.
    ''' </summary>
    Public Function CollectionKey() As String
        If GStr_Resource = "Services" Then
            CollectionKey = "Services"
        ElseIf GStr_Resource = "Applications" Then
            GStr_Tab = "Applications-Installed"
            CollectionKey = "Applications"
        Else
            Select Case GStr_Tab
                Case "Users-General", "Users-Status", "Users-Logon"
                    CollectionKey = "General"
                Case "Users-User-Groups", "Users-Group-Members"
                    CollectionKey = "Groups"
                Case "Resources-Shares", "Resources-Disks", "Resources-Others"
                    CollectionKey = "Resources"
                Case "SystemInfos-Components-Audio Codecs", "SystemInfos-Components-Video Codecs"
                    CollectionKey = "Components-Codecs"
                Case Else
                    CollectionKey = Mid(GStr_Tab, InStr(GStr_Tab, "-") + 1)
            End Select
        End If
    End Function

    Public Sub MakeDefaultTables(ByRef AObj_Cn As Object)

        ' These statements return no rows (adExecuteNoRecords).
        AObj_Cn.execute("Create Table [tblError]  (Src Text(255), ReportName Text(255), ErrorNumber Long, ErrorItemName Text(255), ErrorMessage Memo)", , adExecuteNoRecords)
        AObj_Cn.execute("Create Table [tblStatus] (Src Text(255), ReportName Text(255), ReportStatus Text(2),[ReportDate] Text(100))", , adExecuteNoRecords)
        AObj_Cn.execute("Create Table [tblComparison] (Category Text(255), Property Text(255), Value1 Memo, Value2 Memo, Value3 Memo, Value4 Memo, Value5 Memo, Value6 Memo, Sno Integer)", , adExecuteNoRecords)

    End Sub

    Public Function GetOs(ByVal Astr_ServerName As String) As String
        Dim lobj_ArkInfo As Object
        ' A new COM object is created for each call, told where to log errors, and released after
        ' the single GetOs query.
        lobj_ArkInfo = CreateObject("NTFSSecurityAuditorSupport.ARKInfo")
        lobj_ArkInfo.ErrorLogFileName = GStr_Path & "NTFSSecurityAuditorErrorLog.Log"
        GetOs = lobj_ArkInfo.GetOs(Astr_ServerName)
        lobj_ArkInfo = Nothing
    End Function

    ''' <summary>
    ''' GFrm and GGrid are object fields, so this copies references and both instances then share
    ''' the same form and grid.
    ''' </summary>
    Public Sub Copy(ByRef SrcObj As DataHandler)
        GFrm = SrcObj.GFrm
        GGrid = SrcObj.GGrid
        GStr_Domain = SrcObj.GStr_Domain
        GStr_Host = SrcObj.GStr_Host
        GStr_Interactive = SrcObj.GStr_Interactive
        GStr_Resource = SrcObj.GStr_Resource
        GStr_Tab = SrcObj.GStr_Tab
        GStr_Path = SrcObj.GStr_Path
    End Sub

    ' Checks whether the given table exists in the database
    Private Function TableExists(ByVal AStr_DBPath As String, ByRef AStr_TableName As String) As Boolean
        Dim LObj_Cat As Object
        Dim LObj_Tbl As Object
        Dim LObj_Cn As Object = Nothing
        Dim Lbln_TableExist As Boolean = False
        ' An empty path returns False without opening any connection.
        If Len(AStr_DBPath) = 0 Then
        Else
            LObj_Cat = CreateObject("ADOX.Catalog")
            LObj_Tbl = CreateObject("ADOX.Table")
            LObj_Cn = CreateObject("ADODB.Connection")
            LObj_Cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & AStr_DBPath)
            LObj_Cat.ActiveConnection = LObj_Cn

            For Each LObj_Tbl In LObj_Cat.Tables
                ' Only catalog entries whose type is TABLE are compared, so other entry types
                ' never match.
                If LObj_Tbl.Type = "TABLE" Then
                    If LObj_Tbl.Name = AStr_TableName Then Lbln_TableExist = True
                End If
            Next

            LObj_Cat = Nothing
            LObj_Tbl = Nothing
            LObj_Cn.Close()
            LObj_Cn = Nothing

        End If

        Return Lbln_TableExist
    End Function

End Class
