' Custom cell painting for a Windows Forms DataGridView that makes runs of equal values in one
' column look like a single merged cell, plus a reader for action-pane settings stored in the
' database. The painting routines are meant to be called from a CellPainting handler with the
' column to merge. For each cell they fill the background, draw a bottom border only where a group
' ends, always draw the right border, and draw the text only on the first row of a group. Columns
' to the left of the merged column also end groups, so a run never crosses a change in a parent
' column. GetActionPaneSetting picks the connection and recordset helpers from the configured
' back-end database type and copies matching property rows into its ByRef arguments.
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Windows.Forms
Imports EM = NTFSAuditorCommon.EnumModule
Imports System.Drawing.Drawing2D
Imports NTFSAuditorCommon
Imports System.Timers

Namespace ReportScheduling
Partial Friend Module DatabaseHelper

    ''' <summary>
    ''' Merges by comparing against the next row (for borders) and the previous row (for text),
    ''' trimming values first. Only the immediate left column and column 0 are checked as parent
    ''' groups. Any exception inside each pass is swallowed, so a failed lookup just skips that
    ''' piece of drawing. result is True only when the first check found a value change or the last
    ''' row.
    ''' </summary>
    Public Sub MergeSelectedRow_orginal(ByVal DataGridView As DataGridView, ByVal ColumnIndex As Integer, ByVal e As DataGridViewCellPaintingEventArgs, Optional ByRef result As Boolean = False)
        result = False
        Try
            ' RowIndex -1 is the header row, which keeps the grid's default painting.
            If e.ColumnIndex = ColumnIndex AndAlso e.RowIndex <> -1 Then
                Dim backColor As Color = e.CellStyle.BackColor
                Using gridBrush As Brush = New SolidBrush(DataGridView.GridColor)
                    Using backColorBrush As Brush = New SolidBrush(backColor)
                        Using gridLinePen As Pen = New Pen(gridBrush)
                            ' The background is filled before any borders so the lines drawn next
                            ' stay visible.
                            e.Graphics.FillRectangle(backColorBrush, e.CellBounds)
                            Dim currentValue As String = ""
                            Dim nextValue As String = ""
                            Dim otherRowPrevColValue As String = ""
                            Dim currentRowPrevColValue As String = ""
                            Try
                                ' A Nothing or DBNull value stays "", so an empty cell merges with
                                ' a following empty cell.
                                If e.Value IsNot Nothing AndAlso Not IsDBNull(e.Value) Then
                                    currentValue = Trim(e.Value.ToString())
                                End If
                                ' DBNull in the next row is not excluded here, but DBNull.ToString
                                ' gives "", which compares equal to an empty current value.
                                If e.RowIndex < DataGridView.Rows.Count - 1 AndAlso DataGridView.Rows(e.RowIndex + 1).Cells(ColumnIndex).Value IsNot Nothing Then
                                    nextValue = Trim(DataGridView.Rows(e.RowIndex + 1).Cells(ColumnIndex).Value.ToString())
                                End If
                                ' The last row, or a change of value, closes the group. Example:
                                ' values "A","A","B" give a border under row 1 and under row 2
                                ' (the last row), but none under row 0.
                                If e.RowIndex >= DataGridView.Rows.Count - 1 OrElse nextValue <> currentValue Then
                                    If Not IsDBNull(nextValue) OrElse Not IsDBNull(currentValue) Then
                                        e.Graphics.DrawLine(gridLinePen, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)
                                        result = True
                                    End If
                                ElseIf e.ColumnIndex - 1 >= 0 AndAlso e.RowIndex + 1 <= DataGridView.Rows.Count - 1 Then
                                    ' Reached only when this row and the next hold the same value;
                                    ' a change in the left-hand column between them still ends the
                                    ' group here.
                                    If DataGridView.Rows(e.RowIndex + 1) IsNot Nothing AndAlso DataGridView.Rows(e.RowIndex + 1).Cells(ColumnIndex - 1) IsNot Nothing AndAlso Not IsDBNull(DataGridView.Rows(e.RowIndex + 1).Cells(ColumnIndex - 1).Value) Then
                                        otherRowPrevColValue = Trim(DataGridView.Rows(e.RowIndex + 1).Cells(ColumnIndex - 1).Value.ToString())
                                    End If
                                    If DataGridView.Rows(e.RowIndex).Cells(ColumnIndex - 1) IsNot Nothing AndAlso Not IsDBNull(DataGridView.Rows(e.RowIndex).Cells(ColumnIndex - 1).Value) Then
                                        currentRowPrevColValue = Trim(DataGridView.Rows(e.RowIndex).Cells(ColumnIndex - 1).Value.ToString())
                                    End If
                                    If otherRowPrevColValue <> currentRowPrevColValue Then
                                        If Not (IsDBNull(otherRowPrevColValue) And IsDBNull(currentRowPrevColValue)) Then
                                            e.Graphics.DrawLine(gridLinePen, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)
                                        End If
                                    ElseIf Not (IsDBNull(DataGridView.Rows(e.RowIndex + 1).Cells(0).Value) And IsDBNull(DataGridView.Rows(e.RowIndex).Cells(0).Value)) AndAlso DataGridView.Rows(e.RowIndex + 1).Cells(0).Value.ToString() <> DataGridView.Rows(e.RowIndex).Cells(0).Value.ToString() Then
                                        ' With the left column equal too, column 0 is compared as
                                        ' a final parent-group check.
                                        e.Graphics.DrawLine(gridLinePen, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)
                                    End If
                                End If
                            Catch ex As Exception
                            End Try
                            ' Cleared so the text pass compares against the previous row instead
                            ' of the next one.
                            otherRowPrevColValue = ""
                            currentRowPrevColValue = ""
                            ' The right border is drawn for every cell, so the column separator
                            ' stays continuous through a merged run.
                            e.Graphics.DrawLine(gridLinePen, e.CellBounds.Right - 1, e.CellBounds.Top, e.CellBounds.Right - 1, e.CellBounds.Bottom)
                            Try
                                If Not IsDBNull(e.Value) Then
                                    Dim previousValue As String = ""
                                    Dim cellValue As String = ""
                                    ' For row 0 previousValue stays "", so any non-empty value
                                    ' differs from it and its text is drawn.
                                    If e.RowIndex - 1 >= 0 AndAlso e.RowIndex - 1 < DataGridView.Rows.Count - 1 AndAlso DataGridView.Rows(e.RowIndex - 1) IsNot Nothing AndAlso DataGridView.Rows(e.RowIndex - 1).Cells(ColumnIndex) IsNot Nothing AndAlso Not IsDBNull(DataGridView.Rows(e.RowIndex - 1).Cells(ColumnIndex).Value) Then
                                        previousValue = Trim(DataGridView.Rows(e.RowIndex - 1).Cells(ColumnIndex).Value.ToString())
                                    End If
                                    cellValue = Trim(e.Value.ToString())
                                    ' Same value as the row above means this cell continues a
                                    ' group; its text is drawn only if the left column or column 0
                                    ' shows that a new parent group starts here.
                                    If e.RowIndex >= 0 AndAlso previousValue = cellValue Then
                                        If e.ColumnIndex - 1 >= 0 Then
                                            otherRowPrevColValue = ""
                                            currentRowPrevColValue = ""
                                            If e.RowIndex <= DataGridView.Rows.Count - 1 AndAlso DataGridView.Rows(e.RowIndex - 1) IsNot Nothing AndAlso DataGridView.Rows(e.RowIndex - 1).Cells(ColumnIndex - 1) IsNot Nothing AndAlso Not IsDBNull(DataGridView.Rows(e.RowIndex - 1).Cells(ColumnIndex - 1).Value) Then
                                                otherRowPrevColValue = Trim(DataGridView.Rows(e.RowIndex - 1).Cells(ColumnIndex - 1).Value.ToString())
                                            End If
                                            If DataGridView.Rows(e.RowIndex).Cells(ColumnIndex - 1) IsNot Nothing AndAlso Not IsDBNull(DataGridView.Rows(e.RowIndex).Cells(ColumnIndex - 1).Value) Then
                                                currentRowPrevColValue = Trim(DataGridView.Rows(e.RowIndex).Cells(ColumnIndex - 1).Value.ToString())
                                            End If
                                            If Not IsDBNull(otherRowPrevColValue) OrElse Not IsDBNull(currentRowPrevColValue) Then
                                                If otherRowPrevColValue <> currentRowPrevColValue Then
                                                    e.Graphics.DrawString(CStr(e.Value), e.CellStyle.Font, Brushes.Black, e.CellBounds.X + 2, e.CellBounds.Y + 5, StringFormat.GenericDefault)
                                                    ' StopMerge is set only in the left-column branch;
                                                    ' the column-0 branch below draws text without
                                                    ' changing it.
                                                    StopMerge = True
                                                ElseIf Not (IsDBNull(DataGridView.Rows(e.RowIndex - 1).Cells(0).Value) And IsDBNull(DataGridView.Rows(e.RowIndex).Cells(0).Value)) AndAlso DataGridView.Rows(e.RowIndex - 1).Cells(0).Value.ToString() <> DataGridView.Rows(e.RowIndex).Cells(0).Value.ToString() Then
                                                    e.Graphics.DrawString(CStr(e.Value), e.CellStyle.Font, Brushes.Black, e.CellBounds.X + 2, e.CellBounds.Y + 5, StringFormat.GenericDefault)
                                                End If
                                            End If
                                        End If
                                    ElseIf Not IsDBNull(previousValue) OrElse Not IsDBNull(cellValue) Then
                                        ' The first row of a run always gets its text. It is drawn
                                        ' in black at a fixed offset of 2,5 pixels, whatever the
                                        ' cell's ForeColor and alignment.
                                        e.Graphics.DrawString(CStr(e.Value), e.CellStyle.Font, Brushes.Black, e.CellBounds.X + 2, e.CellBounds.Y + 5, StringFormat.GenericDefault)
                                    End If
                                End If
                            Catch ex As Exception
                            End Try
                            ' Marking the event handled stops the grid from painting its normal
                            ' text and borders over the custom drawing.
                            e.Handled = True
                        End Using
                    End Using
                End Using
            End If
            ' This check runs for every painted cell, not only the merged column, and rewrites the
            ' current cell's value so the selected cell shows text even when it is a hidden
            ' continuation. A Nothing CurrentCell ends up in the outer Catch.
            If DataGridView.CurrentCell.ColumnIndex = e.ColumnIndex AndAlso DataGridView.CurrentCell.RowIndex = e.RowIndex AndAlso Not IsDBNull(DataGridView.CurrentCell.Value) Then
                e.Graphics.DrawString(CStr(DataGridView.CurrentCell.Value), e.CellStyle.Font, Brushes.Black, e.CellBounds.X + 2, e.CellBounds.Y + 5, StringFormat.GenericDefault)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Same merge logic as MergeSelectedRow, but cells holding DBNull keep default painting, the
    ''' current cell gets a light blue background, and the current cell's text is drawn again after
    ''' the custom painting.
    ''' </summary>
    Public Sub MergeSelectedRowtest(ByVal DGridView As DataGridView, ByVal ColumnIndex As Integer, ByVal e As DataGridViewCellPaintingEventArgs)
        ' Any failing statement, such as ToString on a neighbouring cell that holds Nothing, is
        ' skipped and painting carries on with the next statement.
        On Error Resume Next
        If e.ColumnIndex = ColumnIndex AndAlso e.RowIndex <> -1 Then
            ' Handled stays False for DBNull, so the grid paints these cells itself.
            If Not IsDBNull(e.Value) Then
                Dim backColor As Color = e.CellStyle.BackColor
                If DGridView.CurrentCell IsNot Nothing AndAlso DGridView.CurrentCell.ColumnIndex = e.ColumnIndex AndAlso DGridView.CurrentCell.RowIndex = e.RowIndex Then
                    backColor = Color.LightBlue
                End If
                Dim prevColumn As Integer
                Dim textColumn As Integer
                Using gridBrush As Brush = New SolidBrush(DGridView.GridColor)
                    Using backColorBrush As Brush = New SolidBrush(backColor)
                        Using gridLinePen As Pen = New Pen(gridBrush)
                            e.Graphics.FillRectangle(backColorBrush, e.CellBounds)
                            ' No bottom border is drawn under the last row, because RowIndex <
                            ' Count - 1 is False there.
                            If e.RowIndex < DGridView.Rows.Count - 1 AndAlso DGridView.Rows(e.RowIndex + 1).Cells(ColumnIndex).Value.ToString() <> e.Value.ToString() Then
                                e.Graphics.DrawLine(gridLinePen, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)
                            End If
                            If e.ColumnIndex > 0 Then
                                ' Walks leftwards from the adjacent column to column 0 and stops
                                ' at the first column whose next-row value differs. Example: with
                                ' ColumnIndex 2, a change in column 0 alone still draws the border
                                ' after column 1 matches.
                                For prevColumn = ColumnIndex - 1 To 0 Step -1
                                    If e.RowIndex < DGridView.Rows.Count - 1 AndAlso e.ColumnIndex > 0 AndAlso DGridView.Rows(e.RowIndex + 1).Cells(prevColumn).Value.ToString() <> DGridView.Rows(e.RowIndex).Cells(prevColumn).Value.ToString() Then
                                        e.Graphics.DrawLine(gridLinePen, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)
                                        Exit For
                                    End If
                                Next
                            End If
                            e.Graphics.DrawLine(gridLinePen, e.CellBounds.Right - 1, e.CellBounds.Top, e.CellBounds.Right - 1, e.CellBounds.Bottom)
                            If e.Value IsNot Nothing Then
                                ' The empty Then branch means text is drawn only on row 0 or when
                                ' the value differs from the row above.
                                If e.RowIndex > 0 AndAlso DGridView.Rows(e.RowIndex - 1).Cells(ColumnIndex).Value.ToString() = e.Value.ToString() Then
                                Else
                                    e.Graphics.DrawString(CStr(e.Value), e.CellStyle.Font, Brushes.Black, e.CellBounds.X + 2, e.CellBounds.Y + 5, StringFormat.GenericDefault)
                                End If
                                If e.ColumnIndex > 0 AndAlso e.RowIndex <= DGridView.Rows.Count - 1 Then
                                    ' Text is also drawn when any left column differs from the row
                                    ' above, so a repeated value that starts a new parent group is
                                    ' still labelled. On row 0 the first iteration draws, because
                                    ' e.RowIndex > 0 is False.
                                    For textColumn = ColumnIndex - 1 To 0 Step -1
                                        If e.RowIndex > 0 AndAlso DGridView.Rows(e.RowIndex - 1).Cells(textColumn).Value.ToString() = DGridView.Rows(e.RowIndex).Cells(textColumn).Value.ToString() Then
                                            Continue For
                                        End If
                                        e.Graphics.DrawString(CStr(e.Value), e.CellStyle.Font, Brushes.Black, e.CellBounds.X + 2, e.CellBounds.Y + 5, StringFormat.GenericDefault)
                                        Exit For
                                    Next
                                End If
                            End If
                            ' Set inside the Using blocks, after all custom drawing, so the
                            ' default painting does not replace it.
                            e.Handled = True
                        End Using
                    End Using
                End Using
                ' Redraws the current cell's text on top of the light blue fill, even when it is a
                ' continuation row whose text was not drawn.
                If DGridView.CurrentCell.ColumnIndex = e.ColumnIndex AndAlso DGridView.CurrentCell.RowIndex = e.RowIndex Then
                    If Not IsDBNull(DGridView.CurrentCell.Value) Then
                        e.Graphics.DrawString(CStr(DGridView.CurrentCell.Value), e.CellStyle.Font, Brushes.Black, e.CellBounds.X + 2, e.CellBounds.Y + 5, StringFormat.GenericDefault)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Used for the merged view: the cell's own BackColor is kept and DBNull is not filtered.
    ''' Example with column 1 values "A","A","B" and column 0 all "X": row 0 shows "A" and has no
    ''' bottom border; row 1 has a bottom border and no text, since "A" and "X" match the row above;
    ''' row 2 shows "B" and has no bottom border because it is the last row.
    ''' </summary>
    Public Sub MergeSelectedRow(ByVal DGridView As DataGridView, ByVal ColumnIndex As Integer, ByVal e As DataGridViewCellPaintingEventArgs)
        On Error Resume Next
        If e.ColumnIndex = ColumnIndex AndAlso e.RowIndex <> -1 Then
            Using gridBrush As Brush = New SolidBrush(DGridView.GridColor)
                Using backColorBrush As Brush = New SolidBrush(e.CellStyle.BackColor)
                    Using gridLinePen As Pen = New Pen(gridBrush)
                        e.Graphics.FillRectangle(backColorBrush, e.CellBounds)
                        Dim prevColumn As Integer
                        Dim textColumn As Integer
                        ' A border is needed only where the merged value changes before the next
                        ' row; the next loop adds borders for changes in parent columns.
                        If e.RowIndex < DGridView.Rows.Count - 1 AndAlso DGridView.Rows(e.RowIndex + 1).Cells(ColumnIndex).Value.ToString() <> e.Value.ToString() Then
                            e.Graphics.DrawLine(gridLinePen, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)
                        End If
                        If e.ColumnIndex > 0 Then
                            ' Stops at the first left column that changes between this row and the
                            ' next, so one border is drawn at most.
                            For prevColumn = ColumnIndex - 1 To 0 Step -1
                                If e.RowIndex < DGridView.Rows.Count - 1 AndAlso e.ColumnIndex > 0 AndAlso DGridView.Rows(e.RowIndex + 1).Cells(prevColumn).Value.ToString() <> DGridView.Rows(e.RowIndex).Cells(prevColumn).Value.ToString() Then
                                    e.Graphics.DrawLine(gridLinePen, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)
                                    Exit For
                                End If
                            Next
                        End If
                        e.Graphics.DrawLine(gridLinePen, e.CellBounds.Right - 1, e.CellBounds.Top, e.CellBounds.Right - 1, e.CellBounds.Bottom)
                        If e.Value IsNot Nothing Then
                            ' Text is drawn only when the value differs from the row above, or on
                            ' row 0.
                            If e.RowIndex > 0 AndAlso DGridView.Rows(e.RowIndex - 1).Cells(ColumnIndex).Value.ToString() = e.Value.ToString() Then
                            Else
                                e.Graphics.DrawString(CStr(e.Value), e.CellStyle.Font, Brushes.Black, e.CellBounds.X + 2, e.CellBounds.Y + 5, StringFormat.GenericDefault)
                            End If
                            If e.ColumnIndex > 0 AndAlso e.RowIndex <= DGridView.Rows.Count - 1 Then
                                ' A left column that differs from the row above marks a new parent
                                ' group, so the repeated value is shown again there.
                                For textColumn = ColumnIndex - 1 To 0 Step -1
                                    If e.RowIndex > 0 AndAlso DGridView.Rows(e.RowIndex - 1).Cells(textColumn).Value.ToString() = DGridView.Rows(e.RowIndex).Cells(textColumn).Value.ToString() Then
                                        Continue For
                                    End If
                                    e.Graphics.DrawString(CStr(e.Value), e.CellStyle.Font, Brushes.Black, e.CellBounds.X + 2, e.CellBounds.Y + 5, StringFormat.GenericDefault)
                                    Exit For
                                Next
                            End If
                        End If
                        ' Prevents the grid's default painting from overwriting the merged look.
                        e.Handled = True
                    End Using
                End Using
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Returns True when at least one settings row was read, and False when the table is empty, the
    ''' connection fails, or an exception occurs. Each ByRef argument is filled from the row whose
    ''' property name matches. Arguments with no matching row keep the value the caller passed in.
    ''' </summary>
    Public Function GetActionPaneSetting(Optional ByRef strShowActionPane As String = "", Optional ByRef strAutoHideMode As String = "", Optional ByRef strActionPaneALertMSG As String = "", Optional ByRef strEnumMode As String = "") As Boolean
        Dim cnn As Object = Nothing
        Dim rs As Object = Nothing
        Dim boolServer As Boolean = False
        Dim BoolReadReord As Boolean
        Try
            ' The MDB back end uses late-bound ADODB objects created by CreateObject; the other
            ' back end lets OpenDBConnectionEx create the connection itself.
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                cnn = CreateObject("ADODB.Connection")
                rs = CreateObject("ADODB.Recordset")
                boolServer = OpenConnection(cnn, StartupHelpers.GObj_DataHandler.DbName("Filter"))
            Else
                boolServer = OpenDBConnectionEx(cnn, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Filter"))
            End If

            If boolServer Then
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    ' The two back ends read from different table names.
                    BoolReadReord = OpenRecordSet(rs, "Select * from tblCustomPropertySettings", cnn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenDynamic, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockPessimistic)
                Else
                    BoolReadReord = mGlob.OpenRecordsetEx(cnn, rs, "Select * from [InfotblCustomPropertySettings]")
                End If

                If BoolReadReord Then
                    While Not rs.EOF
                        ' Rows with other property names are ignored; a repeated name overwrites
                        ' the earlier value, so the last row read wins.
                        Select Case rs("Property Name").Value
                            Case "ShowActionPane"
                                strShowActionPane = Convert.ToString(rs("Property Value").Value)
                            Case "AutoHideMode"
                                strAutoHideMode = Convert.ToString(rs("Property Value").Value)
                            Case "ActionPaneAlertMSG"
                                strActionPaneALertMSG = Convert.ToString(rs("Property Value").Value)
                            Case "EnumMode"
                                strEnumMode = Convert.ToString(rs("Property Value").Value)
                        End Select
                        rs.MoveNext()
                        ' Set inside the loop, so the function reports True only once a row has
                        ' actually been seen.
                        GetActionPaneSetting = True
                    End While

                    If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                        ' The recordset is closed before its connection, matching the order in the
                        ' Finally block.
                        CloseRecordset(rs, True)
                    Else
                        CloseRecordsetEx(rs)
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    CloseConnection(cnn)
                Else
                    CloseDBConnectionEx(cnn)
                End If
            End If
        Catch ex As Exception
            ' Arguments assigned before the failure keep their values even though False is
            ' returned.
            GetActionPaneSetting = False
        Finally
            ' Finally runs on every exit, including after an exception, and releases whichever
            ' back end's objects were used.
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                CloseRecordset(rs, True)
            Else
                CloseRecordsetEx(rs)
            End If

            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                CloseConnection(cnn)
            Else
                CloseDBConnectionEx(cnn)
            End If
        End Try

    End Function


End Module
End Namespace
