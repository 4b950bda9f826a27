' Searches the cells of a DataGridView for a case-insensitive wildcard pattern, highlights
' matching cells yellow, scrolls to the first matching row and reports the count in a message box.
' FindDataInReport checks the input, normalises the pattern into the module fields and opens a
' modal progress dialog through FindProcessingDialog, handing it this object and the callback name
' SearchGrid. SearchGrid does the scan using those fields and the still-open dialog, and calls
' Comparestring for each cell. A cancel event from the dialog clears mblnSearching, which stops
' the scan early.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms

Namespace NTFSAuditorDomainScanner
Public Class FindData

#Region "Win API to yield control to windows"

    ''' <summary>
    ''' GetInputState returns nonzero when mouse or keyboard input is waiting, so comparing against
    ''' this zero lets the scan pump messages only when there is input to handle, such as a click on
    ''' Cancel.
    ''' </summary>
    Private Const INPUT_WAIT As Integer = 0

#End Region

    ''' <summary>
    ''' Handed to the dialog as CallBackProcedureName and matches the public SearchGrid method, so
    ''' the two must be renamed together.
    ''' </summary>
    Private Const mstrSearchProcedureName As String = "SearchGrid"
    ''' <summary>
    ''' Number of matching cells from the latest SearchGrid run; reset to zero when it starts and
    ''' read by FindDataInReport for the closing message.
    ''' </summary>
    Private mintOccuranceCount As Integer
    ''' <summary>
    ''' Row index of the first match, -1 while none is found; read after the scan to scroll the
    ''' grid.
    ''' </summary>
    Private mlngFoundRowIndex As Integer
    Private mobjGrid As DataGridView
    ''' <summary>
    ''' Lowercased pattern with wildcards added; mstrFindWhat keeps the text as the user typed it,
    ''' for the message.
    ''' </summary>
    Private mstrFindValue As String
    Private mstrFindWhat As String
    ''' <summary>
    ''' Loop guard for SearchGrid: set True when it starts and cleared by the cancel handler.
    ''' </summary>
    Private mblnSearching As Boolean

    ''' <summary>
    ''' Set only for the span of FindDataInReport's dialog and set to Nothing once ShowDialog
    ''' returns; SearchGrid goes through it to update and close the dialog.
    ''' </summary>
    Private WithEvents objProgressDlg As FindProcessingDialog


    Public Sub FindDataInReport(ByRef objDataGrid As DataGridView, ByRef strFindWhat As String)
        Dim objProgressDlgBox As frmFindProgressDialog

        If (objDataGrid Is Nothing) Then
            'No data to search
            Exit Sub
        End If

        ' Blank or whitespace-only search text ends the call with no search and no message.
        If (Len(Trim(strFindWhat)) = 0) Then
            Exit Sub
        End If

        If (objDataGrid.RowCount = 0) Then
            'Nothing to find
            Exit Sub
        End If

        'Original find value
        mstrFindWhat = strFindWhat


        'Add wild character in the begining and end if not entered
        Dim strFindValue As String = strFindWhat

        ' Text with no asterisk becomes a contains-search, e.g. abc becomes *abc*; text that
        ' already has one is used as given, so ab* matches only values that start with ab.
        If (InStr(strFindWhat, "*") = 0) Then
            strFindValue = "*" & strFindValue & "*"
        End If
        ' Lowercasing here and lowercasing each cell value in SearchGrid make the match
        ' case-insensitive.
        mstrFindValue = LCase(strFindValue)

        mobjGrid = objDataGrid


        'Create the progress dialog box
        objProgressDlg = New FindProcessingDialog
        objProgressDlgBox = New frmFindProgressDialog


        'Assing to the FindProcessingDialog obj ref receiver variable
        objProgressDlg.ProgressDialog = objProgressDlgBox
        'Declaration of the Search Procedure
        objProgressDlg.CallBackProcedureName = mstrSearchProcedureName

        objProgressDlg.DialogWidth = 228
        objProgressDlg.DialogHeight = 118


        objProgressDlg.CancelButtonEnabled = True


        objProgressDlg.DataCollectorObject = Me
        ' Blocks until the progress form closes; SearchGrid ends its scan with CloseDialog, which
        ' closes the form and lets this call return.
        objProgressDlg.ShowDialog()

        objProgressDlg.DataCollectorObject = Nothing
        objProgressDlg = Nothing

        Dim strMessage As String
        ' For example, 3 matches for Abc give: 3 occurrence(s) of "Abc" found. Chr(34) supplies
        ' the quote marks.
        strMessage = CStr(mintOccuranceCount) & " occurrence(s) of " & Chr(34) & mstrFindWhat & Chr(34) & " found."
        If mintOccuranceCount > 1 Then
            strMessage = strMessage & Space(1) & "Scroll down to view other occurrence(s), if any."
        End If
        MsgBox(strMessage, MsgBoxStyle.Information, "Find")

    End Sub

    ''' <summary>
    ''' Walks rows from top to bottom and, within each row, columns from left to right, testing each
    ''' cell's lowercased text with Comparestring against mstrFindValue. It must run while
    ''' FindDataInReport's dialog is open, because it reads objProgressDlg and the fields set there.
    ''' </summary>
    Public Sub SearchGrid()

        ' Any runtime error, such as a failing cell read or objProgressDlg being Nothing,
        ' continues at the next statement instead of stopping the scan.
        On Error Resume Next

        objProgressDlg.SetReportDescription("Searching the report...")

        mblnSearching = True

        'Iterators
        Dim intColIndex As Integer
        Dim intRowCounts As Integer

        intRowCounts = 0

        mintOccuranceCount = 0
        mlngFoundRowIndex = -1
        ' Both loops test mblnSearching, so a cancel stops the scan after the current cell. The
        ' count and the highlights found so far remain, and the close and scroll steps still run.
        Do While intRowCounts < mobjGrid.RowCount And mblnSearching

            If (GetInputState() <> INPUT_WAIT) Then
                Application.DoEvents()
            End If

            intColIndex = 0
            Do While intColIndex < mobjGrid.ColumnCount And mblnSearching

                Dim strLCASE As String = ""

                'technique improves performance and yields control
                strLCASE = LCase(Convert.ToString(mobjGrid.Rows(intRowCounts).Cells(intColIndex).Value))

                ' Pumping messages per cell as well as per row lets the dialog act on a Cancel
                ' click, which raises the event that clears mblnSearching.
                If (GetInputState() <> INPUT_WAIT) Then
                    Application.DoEvents()
                End If

                ' Matching cells are marked through their own cell style.
                If Comparestring(strLCASE, mstrFindValue) Then

                    'Found
                    mobjGrid.Rows(intRowCounts).Cells(intColIndex).Style.BackColor = System.Drawing.Color.Yellow

                    mintOccuranceCount = mintOccuranceCount + 1

                    ' Only the first match's row is kept, so the grid later scrolls to the topmost
                    ' match.
                    If mlngFoundRowIndex = -1 Then
                        mlngFoundRowIndex = intRowCounts
                    End If
                Else
                    'Do nothing
                End If

                intColIndex = intColIndex + 1
            Loop

            intRowCounts = intRowCounts + 1
        Loop

        objProgressDlg.CloseDialog()

        If mlngFoundRowIndex = -1 Then
            'nothing found
        Else
            ' Scrolls so that the leftmost cell of the first matching row is the first cell shown.
            mobjGrid.FirstDisplayedCell = mobjGrid.Rows(mlngFoundRowIndex).Cells(0)
        End If
    End Sub

    ''' <summary>
    ''' Splits the pattern at asterisks into literal pieces and wildcard markers, records where each
    ''' literal occurs in strValue, and marks -1 where a leading literal is not a prefix or a
    ''' trailing literal is not a suffix. It returns True only when every recorded position is
    ''' positive and no two are equal. Both arguments arrive lowercased from SearchGrid.
    ''' </summary>
    Private Function Comparestring(ByVal strValue As String, ByVal strFindValue As String) As Boolean

        Dim varCharArray As Object
        Dim varValueCharArray As Object
        Dim intIndex As Short
        Dim intSearchIndex As Short
        Dim intStart As Integer = 1

        'Find Value
        strFindValue = Replace(strFindValue, "*", "+*+")

        'Trim if the first and last characters are +
        If (Left(strFindValue, 1) = "+") Then
            strFindValue = Mid(strFindValue, 2)
        End If

        If (Right(strFindValue, 1) = "+") Then
            strFindValue = Left(strFindValue, Len(strFindValue) - 1)
        End If

        'Split the character array
        varCharArray = Split(strFindValue, "+")

        ' For *abc*, the Replace and trims above give *+abc+*, which splits into *, abc, *. This
        ' parallel array starts with "*" in every slot, and each literal slot is then replaced by
        ' its InStr position, 0 when not found, or -1 when an anchor check fails.
        ReDim varValueCharArray(UBound(varCharArray))
        For intIndex = 0 To UBound(varCharArray)
            varValueCharArray(intIndex) = "*"
        Next

        For intIndex = 0 To UBound(varCharArray)
            If (varCharArray(intIndex) <> "*") Then

                If (Not IsNothing(varCharArray(intIndex))) Then
                    ' Searching from intStart, just past the previous literal's match, keeps
                    ' literals in order. For ab*cd against abxcd, ab is found at 1, so cd is
                    ' searched from 3 and found at 4.
                    varValueCharArray(intIndex) = InStr(intStart, strValue, varCharArray(intIndex))
                    If (varValueCharArray(intIndex) > 0) Then intStart = varValueCharArray(intIndex) + Len(varCharArray(intIndex))
                    ' When a pattern has more than one piece and its last piece is a found
                    ' literal, that slot records the last occurrence via InStrRev instead of the
                    ' first.
                    If (intIndex > 0 And intIndex = UBound(varCharArray) And varValueCharArray(intIndex) > 0) Then
                        varValueCharArray(intIndex) = InStrRev(strValue, CStr(varCharArray(intIndex)))
                    End If

                    'Change - Start
                    'Check if "Aaaa*" filter is applied and data does not start with the filter
                    ' If in this condition return false
                    If (intIndex = 0) Then
                        ' A pattern without a leading asterisk, such as ab*, requires its first
                        ' literal to be a prefix; otherwise the slot becomes -1 and the match
                        ' fails.
                        If (Left(strValue, Len(varCharArray(intIndex))) <> varCharArray(intIndex)) Then
                            varValueCharArray(intIndex) = -1
                        End If
                    End If

                    'Check if "*Aaaa" filter is applied and data does not end with the filter
                    ' If in this condition return false
                    If (varValueCharArray(intIndex) <> 0) Then
                        ' A pattern without a trailing asterisk, such as *cd, requires its last
                        ' literal to be a suffix. A slot already at 0 skips this check and stays
                        ' not found.
                        If (intIndex = UBound(varCharArray)) Then
                            If (varValueCharArray(UBound(varValueCharArray)).ToString() <> "*") Then
                                If (Right(strValue, Len(varCharArray(intIndex))) <> varCharArray(intIndex)) Then
                                    varValueCharArray(intIndex) = -1
                                End If
                            End If
                        End If
                    End If

                End If
            End If
        Next

        ' Two passes decide the result. First, equal values in two different non-wildcard slots
        ' fail the match, which also catches two pieces that are both 0 or both -1. Second, any
        ' non-wildcard slot at 0 or below fails it.
        Comparestring = True

        For intIndex = 0 To UBound(varValueCharArray)
            For intSearchIndex = 0 To UBound(varValueCharArray)
                If (CStr(varValueCharArray(intSearchIndex)) <> "*") Then

                    If (intIndex <> intSearchIndex) Then

                        If (CStr(varValueCharArray(intIndex)) = CStr(varValueCharArray(intSearchIndex))) Then

                            'Not found
                            Comparestring = False
                            ' Exit For leaves only the inner loop; the outer loop goes on, but
                            ' nothing sets the result back to True.
                            Exit For
                        End If
                    End If
                End If
            Next
        Next

        If (Comparestring = True) Then
            For intIndex = 0 To UBound(varValueCharArray)

                If (CStr(varValueCharArray(intIndex)) <> "*") Then

                    ' This is a late-bound numeric compare: 0 means InStr missed, and -1 means a
                    ' prefix or suffix check failed.
                    If (varValueCharArray(intIndex) <= 0) Then

                        'Not found
                        Comparestring = False
                        Exit For
                    End If
                End If
            Next
        End If
    End Function

    ''' <summary>
    ''' Clearing the flag ends both SearchGrid loops at their next test.
    ''' </summary>
    Private Sub objProgressDlg_onReportCollectionCanceled() Handles objProgressDlg.onReportCollectionCanceled

        mblnSearching = False

    End Sub

End Class
End Namespace
