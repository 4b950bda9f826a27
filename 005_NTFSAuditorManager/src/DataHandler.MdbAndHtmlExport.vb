' Writes the rows of the form's grid grd1 to an export file, either by appending records to a
' table in a Jet database or by appending an HTML table to a text file. Both functions build the
' file path from the same shared globals (export path, file name, format). Both read grid row 0 as
' column headers and data from row 1 onward, skipping column 0. Under On Error Resume Next, errors
' inside the loops are logged or passed over rather than stopping the export. The Boolean argument
' chooses between writing every data row or at most the first ten.
Option Strict Off
Option Explicit On

Imports App.SystemReport
Imports NTFSAuditorCommon.mGlob
Partial Public Class DataHandler

#Region "Variables"

#End Region

    ''' <summary>
    ''' Returns False only if the connection or the table cannot be opened; otherwise returns True,
    ''' even when some rows were rejected.
    ''' </summary>
    Private Function ExportAsMDB(ByVal blnAddColumn As Boolean) As Boolean
        On Error Resume Next
        Dim bError As Boolean
        Dim iColumn As Short
        Dim intLoopMDB As Integer
        Dim cnTo As Object
        Dim rsTemp As Object
        Dim FromRowId As Integer
        Dim ExportFileName As String
        Dim Str_TempLstFieldVal As String = ""
        Dim Str_TempLstField As String = ""
        Dim tbl As String = ""
        ExportAsMDB = False
        ExportFileName = Gstr_ExportPath & "\" & GStr_FileName & "." & Gstr_ExportFormat
        'open a connection to the export database
        cnTo = CreateObject("ADODB.Connection")
        rsTemp = CreateObject("ADODB.Recordset")

        Err.Clear()
        cnTo.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & ExportFileName)
        If Err.Number Then
            MsgBox(Err.Description)
            Exit Function
        End If

        ' The table name comes from the resource kind: e.g. SystemInfos with tab "Host-Server1"
        ' gives "System Info-Server1", and a tab without "-" is kept whole because InStr returns
        ' 0.
        If GStr_Resource = "Registrys" Then
            tbl = "Registry-"
            If Len(GStr_Domain) Then
                tbl = tbl & GStr_Domain
            Else
                tbl = tbl & GStr_Host
            End If
        Else
            If GStr_Resource = "SystemInfos" Then
                tbl = "System Info-" & Mid(GStr_Tab, InStr(GStr_Tab, "-") + 1)
            Else
                If GStr_Resource = "NetworkConfigurations" Then
                    tbl = "Network Configuration-" & Mid(GStr_Tab, InStr(GStr_Tab, "-") + 1)
                Else
                    tbl = GStr_Tab
                End If
            End If
        End If

        ' Report tabs lose their trailing count: "Summary (12)" has "(" at 9, so Mid(…, 1, 7)
        ' gives "Summary", also dropping the space before the parenthesis.
        If GStr_Resource = "Reports" Then
            If InStr(GStr_Tab, "(") Then
                tbl = Mid(GStr_Tab, 1, InStr(GStr_Tab, "(") - 2)
            End If
        End If

        'open the recordset
        rsTemp.Open("Select * from [tbl" & Replace(tbl, "]", "]]") & "]", cnTo, DatabaseHelpers.AdoCursorType.adOpenForwardOnly, DatabaseHelpers.AdoLockType.adLockOptimistic)
        ' The query prefixes the name with "tbl" and doubles any "]" so it stays inside the
        ' bracketed identifier; if this open fails, the connection is closed and the result stays
        ' False.
        If Err.Number Then
            MsgBox(Err.Description)
            cnTo.Close()
            Exit Function
        End If

        ' Every resource except Reports and Registrys also fills an extra field with the domain
        ' name when one is set, otherwise the host name.
        If GStr_Resource <> "Reports" And GStr_Resource <> "Registrys" Then
            Str_TempLstField = IIf(Len(GStr_Domain), "Domain Name", "Host Name")
            Str_TempLstFieldVal = IIf(Len(GStr_Domain), GStr_Domain, GStr_Host)
        End If

        ' When blnAddColumn is True, all data rows are written; otherwise at most 10. For example,
        ' 25 grid rows (24 data rows) give 10, and 6 grid rows give 5. A header-only grid gives 0,
        ' so no records are written.
        FromRowId = IIf(blnAddColumn = True, GFrm.grd1.Rows - 1, IIf(GFrm.grd1.Rows - 1 < 10, GFrm.grd1.Rows - 1, 10))
        For intLoopMDB = 1 To FromRowId
            bError = False
            rsTemp.AddNew()
            For iColumn = 1 To GFrm.grd1.Cols - 1
                If GStr_Resource <> "Reports" And GStr_Resource <> "Registrys" Then
                    rsTemp(Str_TempLstField) = Str_TempLstFieldVal
                End If

                ' The grid header text must match a field name in the table; a mismatch raises an
                ' error that marks the whole row as bad.
                rsTemp(GFrm.grd1.Get_TextMatrix(0, iColumn)) = GFrm.grd1.Get_TextMatrix(intLoopMDB, iColumn)

                If Err.Number Then
                    NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataHandler", GStr_Tab & "- ExportAsMDB")
                    bError = True
                    Err.Clear()
                End If
            Next iColumn

            ' A row with any failed field assignment is cancelled rather than saved partially, and
            ' a failed Update is logged and cancelled so the next AddNew starts clean.
            If bError = False Then
                rsTemp.Update()
                If Err.Number Then
                    NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataHandler", GStr_Tab & "- ExportAsMDB")
                    rsTemp.CancelUpdate()
                    Err.Clear()
                End If
            Else
                rsTemp.CancelUpdate()
            End If
        Next intLoopMDB
        rsTemp.Close()
        cnTo.Close()

        cnTo = Nothing
        rsTemp = Nothing

        ExportAsMDB = True

    End Function

    ''' <summary>
    ''' Opens the file in append mode, so it only adds a fragment after whatever is already in the
    ''' file; returns False only if that open fails.
    ''' </summary>
    Private Function ExportAsHtml(ByVal blnCurrSelOnly As Boolean) As Boolean
        On Error Resume Next
        Dim j As Short
        Dim intLoopHTML As Integer
        Dim iHTML As Short
        Dim arrHTML() As Short
        ReDim arrHTML(GFrm.grd1.Cols - 1)
        Dim strFileHTML As String
        Dim strTempHtmlVar As String
        ExportAsHtml = False
        iHTML = FreeFile()
        strFileHTML = Gstr_ExportPath & "\" & GStr_FileName & "." & Gstr_ExportFormat
        Err.Clear()
        FileOpen(iHTML, strFileHTML, OpenMode.Append)
        If Err.Number Then
            Exit Function
        End If

        If GStr_Resource <> "Reports" Then
            PrintLine(iHTML, "       <b>" & IIf(Len(GStr_Domain), GStr_Domain, GStr_Host) & "</b><br>")
        End If
        ' A grid holding only its header row gets a red notice instead of a table.
        If GFrm.grd1.Rows = 1 Then
            PrintLine(iHTML, "     <Font Color='Red'>Report collection was either canceled/no data is available</Font><br><br>")
        Else
            PrintLine(iHTML, "       <Table border=1 cellspacing=1 Style='Margin-Top:5;Border-Collapse:Collapse'>")
            PrintLine(iHTML, "       <Tr>")
            For j = 1 To GFrm.grd1.Cols - 1

                PrintLine(iHTML, "       <Td align=center style='background-color:#d4d0c8;border-style:outset;'>" & GFrm.grd1.Get_TextMatrix(0, j) & "</Td>")
            Next

            PrintLine(iHTML, "       </Tr>")


            Dim FromRowId As Integer
            ' Uses the same ten-row cap as the database export, here chosen by blnCurrSelOnly.
            FromRowId = IIf(blnCurrSelOnly = True, GFrm.grd1.Rows - 1, IIf(GFrm.grd1.Rows - 1 < 10, GFrm.grd1.Rows - 1, 10))
            For intLoopHTML = 1 To FromRowId

                PrintLine(iHTML, "       <Tr>")

                'insert values
                For j = 1 To GFrm.grd1.Cols - 1
                    ' The ampersand is replaced first so that entities produced by the later
                    ' replacements are not escaped twice; empty cells become a non-breaking space
                    ' so the cell still renders.
                    strTempHtmlVar = Replace(Replace(Replace(GFrm.grd1.Get_TextMatrix(intLoopHTML, j), "&", "&amp;"), "<", "&lt;"), ">", "&gt;")
                    If strTempHtmlVar = "" Then strTempHtmlVar = "&nbsp;"
                    PrintLine(iHTML, "       <Td style='background-color:White;'>" & strTempHtmlVar & "</Td>")

                Next j
                PrintLine(iHTML, "       </Tr>")
            Next intLoopHTML

            PrintLine(iHTML, "       </Table>")
            PrintLine(iHTML, "<br>")
        End If

        FileClose(iHTML)

        ExportAsHtml = True

    End Function

End Class
