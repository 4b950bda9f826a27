Namespace NTFSAUDITOR


Public Class FindData

#Region "Internal Member Variables"

    'Name of the callback procedure invoked by the progress dialog

    Private Const gstrDataGridTag As String = "SearchGrid"

    'Used to store the number of occurrence of the string to be searched in the report

    Private mintFindCounter As Integer

    'Used to store the row number of the first occurrence of the search string

    Private mintFirstOccurenceRowNumber As Integer

    'Used to store the reference to the data grid object

    Private mobjDataGrid As System.Windows.Forms.DataGridView

    'Stores the string to be searched in the report

    Private mstrSearchedStringAllLCase As String

    'Stores the original string that has to be searched in the report

    Private mstrOrigSearchString As String

    'Used as a flag to exit the find operation

    Private mblnIsProcessFine As Boolean

    Private WithEvents objProgressDlg As FindProcessingDialog

#End Region
#Region "Public Function Declaration"
    ''' <summary>
    ''' Win32 call that returns nonzero when mouse or keyboard input is waiting in the queue.
    ''' </summary>
    Declare Function GetInputState Lib "user32" () As Integer
#End Region
#Region "RETRIEVE DATA"

    Public Sub FindDataInReport(ByRef objDataGrid As System.Windows.Forms.DataGridView, ByRef strFindWhat As String)

        'Name    - FindDataInReport
        'Inputs  - Parameter1 - DataGridView to be searched
        '          Parameter2 - String to be searched in the supplied data grid
        'Outputs - Displays the number of times the search string is found in the report
        'Pseudocode
        '1. Check if a valid data grid object is passed to the function,if not
        '   1.1 Return to the calling function
        '2. Check if the search string length is zero,if so
        '   2.1 Return to the calling function
        '3. Check if the data grid row count is zero,if so
        '   3.1 Return to the calling function
        '4. Store the search string in a module level variable
        '5. Instantiate a new progress dialog object 
        '   5.1 Set the various properties of the progress dialog
        '   5.2 Invoke the showdialog method of the progress dialog 
        '6. Display information about the total number of times the search string is found in the 
        '   report

        Dim objProgDlg As NTFSAUDITOR.frmFindProgressDialog
        Dim strOrigSearchWhat As String

        If objDataGrid Is Nothing Then
            Exit Sub
        End If

        ' A search string of only spaces ends the search silently, with no message.
        If Len(Trim(strFindWhat)) = 0 Then
            Exit Sub
        End If


        If objDataGrid.RowCount = 0 Then
            Exit Sub
        End If

        'save the original search string
        mstrOrigSearchString = strFindWhat

        'initialize the search string
        strOrigSearchWhat = strFindWhat


        ' A pattern without "*" is wrapped so it matches anywhere in a cell, for example "Admin"
        ' becomes "*admin*". A pattern that contains "*" is used as typed, so "adm*" must start
        ' the cell.
        If InStr(strFindWhat, "*") = 0 Then
            strOrigSearchWhat = "*" & strOrigSearchWhat & "*"
        End If
        ' Lowercased here, and each cell is lowercased in SearchGrid, which makes the search
        ' case-insensitive.
        mstrSearchedStringAllLCase = LCase(strOrigSearchWhat)

        'store reference to the data grid object
        mobjDataGrid = objDataGrid

        'instantiate the progress dialog object
        objProgressDlg = New FindProcessingDialog

        'Set the various properties of the forms
        objProgDlg = New NTFSAUDITOR.frmFindProgressDialog
        objProgressDlg.ProgressDialog = objProgDlg
        ' The value equals the name of SearchGrid, which the progress dialog calls back on
        ' DataCollectorObject. Keep the constant and the method name in step.
        objProgressDlg.CallBackProcedureName = gstrDataGridTag
        objProgressDlg.DialogWidth = 228
        objProgressDlg.DialogHeight = 118
        objProgressDlg.CancelButtonEnabled = True
        objProgressDlg.DataCollectorObject = Me

        ' Blocks until SearchGrid calls CloseDialog.
        objProgressDlg.ShowDialog()

        ' Drops the dialog's reference back to this object once the search is over.
        objProgressDlg.DataCollectorObject = Nothing
        objProgressDlg = Nothing

        'modify the msg based on the number of occurences of search string
        Dim strMsg As String = CType(mintFindCounter, String) & " occurrence(s) of " & _
                    Chr(34) & mstrOrigSearchString & Chr(34) & " found."

        ' The count is of matched cells, not rows. After a cancel it covers only the cells scanned
        ' so far.
        If mintFindCounter > 1 Then
            strMsg = strMsg & Space(1) & "Scroll down to view other occurrence(s), if any."
        End If
        MsgBox(strMsg, MsgBoxStyle.Information, "Find")
        Exit Sub

    End Sub

#End Region
    Private Function SearchStringMatched(ByVal strSearchInto As String, ByVal strSearchWhat As String) As Boolean

        '*****************************************************************************************************
        'Routine        :   SearchStringMatched
        'Purpose        :   This function accepts two string and checks if they matches, It also embodies 
        '                   implementation of wildcards
        '*****************************************************************************************************
        'Parameters Passed
        '   Parameters      Data Type       Pass By     Purpose
        '   strSearchInto   String          Value       Holds the searched string
        '   strSearchWhat   String          Value       Holds the searching string
        '*****************************************************************************************************
        'Return Type    :   Boolean
        '   Return String       Purpose
        '   True                If the searched string matches the searching string
        '   False               If the searched string does not match the searching string
        '*****************************************************************************************************

        Dim blnFlag As Boolean
        ' Object, so that one array can hold both "*" markers and integer positions.
        Dim arrString, arrOccurences As Object
        ' Short limits a pattern to 32767 pieces.
        Dim intTempCtr, intTempCtr2 As Short

        ' Splits the pattern around each "*" using "+" as the separator. For example "adm*"
        ' becomes "adm+*+", then "adm+*" after trimming, giving the pieces "adm" and "*". A
        ' literal "+" in the pattern also acts as a separator.
        strSearchWhat = Replace(strSearchWhat, "*", "+*+")
        ' '' trim leading and trailing +'s
        If Left(strSearchWhat, 1) = "+" Then strSearchWhat = Mid(strSearchWhat, 2)
        If Right(strSearchWhat, 1) = "+" Then strSearchWhat = Left(strSearchWhat, Len(strSearchWhat) - 1)

        '   -- split up search string
        arrString = Split(strSearchWhat, "+")

        '   -- array containing occurences of each string
        ReDim arrOccurences(UBound(arrString))
        'initialize the array
        For intTempCtr = 0 To UBound(arrString)
            ' "*" marks wildcard slots, so the checks below skip them.
            arrOccurences(intTempCtr) = "*"
        Next
        '   -- store positions of strings
        For intTempCtr = 0 To UBound(arrString)
            If (arrString(intTempCtr) <> "*") And Not (IsNothing(arrString(intTempCtr))) Then
                arrOccurences(intTempCtr) = InStr(strSearchInto, arrString(intTempCtr))
                If intTempCtr > 0 And intTempCtr = UBound(arrString) Then
                    arrOccurences(intTempCtr) = InStrRev(strSearchInto, CStr(arrString(intTempCtr)))
                End If
                If intTempCtr = 0 Then
                    ' The first piece must be a prefix of the text. -1 marks a failed anchor,
                    ' which the final check rejects just as it rejects 0 for "not found".
                    If Left(strSearchInto, Len(arrString(intTempCtr))) <> arrString(intTempCtr) Then
                        arrOccurences(intTempCtr) = -1
                    End If
                End If
                If arrOccurences(intTempCtr) <> 0 Then
                    If intTempCtr = UBound(arrString) Then
                        If arrOccurences(UBound(arrOccurences)).ToString <> "*" Then
                            ' The last literal piece must end the text. Middle pieces only need to
                            ' occur somewhere, and their order is not checked.
                            If Right(strSearchInto, Len(arrString(intTempCtr))) <> arrString(intTempCtr) Then
                                arrOccurences(intTempCtr) = -1
                            End If
                        End If
                    End If

                End If
            End If
        Next
        ' The match fails when two literal pieces report the same position.
        blnFlag = True
        For intTempCtr = 0 To UBound(arrOccurences)
            For intTempCtr2 = 0 To UBound(arrOccurences)
                If CStr(arrOccurences(intTempCtr2)) <> "*" Then
                    If intTempCtr2 <> intTempCtr Then
                        If CStr(arrOccurences(intTempCtr)) = CStr(arrOccurences(intTempCtr2)) Then
                            blnFlag = False
                            Exit For
                        End If
                    End If
                End If
            Next
        Next
        If blnFlag Then
            ' Every literal piece must have a positive position.
            For intTempCtr = 0 To UBound(arrOccurences)
                If CStr(arrOccurences(intTempCtr)) <> "*" Then
                    If arrOccurences(intTempCtr) <= 0 Then
                        blnFlag = False
                        Exit For
                    End If
                End If
            Next
        End If

        SearchStringMatched = blnFlag


    End Function
#Region "GetDataMethods"

    Public Sub SearchGrid()

        'Name           - SearchGrid
        'Arguments      - None
        'Returns        - None
        'Purpose        - Searches the supplied DataGridView object for the existence of the supplied search string
        'Pseudocode
        '1. Update the Description property of the progress dialog object
        '2. Initialize the module level variable mblnIsProcessFine to True
        '3. Initialize the local variables intloopctr,
        '   mintFirstOccurenceRowNumber and mintFindCounter
        '4. Loop while intloopctr is less than the row count of the data grid and
        '   mblnIsProcessFine is True
        '   4.1 Call the Application.DoEvents to repaint the window
        '   4.2 Set the intnextrow local variable to zero
        '5. Loop while intnextrow is less than the column count of the data grid
        '   and mblnIsProcessFine is True
        '   5.1 Store the data grid cell text in lowercase in a local variable strDGItem
        '   5.2 Call the Application.DoEvents to repaint the data in the window
        '   5.3 Check if the value of strDGItem matches mstrSearchedStringAllLCase ,if so
        '       5.3.1 Change the backcolor for the matched cell to yellow
        '       5.3.2 Increment the value of mintFindCounter by 1
        '       5.3.3 If this is the first match, store intloopctr in mintFirstOccurenceRowNumber
        '6. Call the closedialog method of the progress dialog object
        '7. Scroll the data grid to the row of the first match, if any

        On Error Resume Next
        ' With On Error Resume Next, an error in any statement continues with the next one, so the
        ' scan always reaches CloseDialog.
        Dim intnextrow As Integer
        Dim intloopctr As Integer
        Dim strDGItem As String

        objProgressDlg.SetReportDescription("Searching the report...")
        mblnIsProcessFine = True
        intloopctr = 0
        mintFindCounter = 0
        mintFirstOccurenceRowNumber = -1


        Do While intloopctr < mobjDataGrid.RowCount And mblnIsProcessFine
            ' Events are pumped only when input is pending. This keeps a click on Cancel
            ' responsive without calling DoEvents for every cell.
            If GetInputState() <> 0 Then
                System.Windows.Forms.Application.DoEvents()
            End If

            intnextrow = 0
            ' Both loops test mblnIsProcessFine, so a cancel stops the scan after the current
            ' cell.
            Do While intnextrow < mobjDataGrid.ColumnCount And mblnIsProcessFine

                'convert it to lowercase
                strDGItem = Microsoft.VisualBasic.LCase(Convert.ToString(mobjDataGrid.Rows(intloopctr).Cells(intnextrow).Value))

                If GetInputState() <> 0 Then
                    System.Windows.Forms.Application.DoEvents()
                End If
                If (SearchStringMatched(strDGItem, mstrSearchedStringAllLCase)) Then
                    ' Each cell counts at most once, however many times the pattern occurs in it.
                    mobjDataGrid.Rows(intloopctr).Cells(intnextrow).Style.BackColor = Color.Yellow
                    mintFindCounter = mintFindCounter + 1
                    ' -1 means no match yet. Only the first matching row is recorded.
                    If mintFirstOccurenceRowNumber = -1 Then
                        mintFirstOccurenceRowNumber = intloopctr
                    End If
                End If
                intnextrow = intnextrow + 1
            Loop
            intloopctr = intloopctr + 1
        Loop
        objProgressDlg.CloseDialog()

        If mintFirstOccurenceRowNumber <> -1 Then
            ' Scrolls the grid so the first matching row is shown at the top.
            mobjDataGrid.FirstDisplayedCell = mobjDataGrid.Rows(mintFirstOccurenceRowNumber).Cells(0)
        End If
    End Sub

#End Region

#Region "ObjectHandlersForGetData"

    Private Sub objProgressDlg_onReportCollectionCanceled() Handles objProgressDlg.onReportCollectionCanceled
        ' Raised by the progress dialog's Cancel button. The loops in SearchGrid stop when they
        ' next test this flag.
        mblnIsProcessFine = False
    End Sub

#End Region

#Region "Constructor/Destructor"

#End Region

End Class
End Namespace
