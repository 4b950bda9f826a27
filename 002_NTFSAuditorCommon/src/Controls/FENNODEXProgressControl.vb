' Turns a one-row DataGridView into a 25-segment progress bar in which each cell stands for 4
' percent. Initialize builds the cells and Maximum must be set to a nonzero count before
' Increment, which advances one step and paints the segments.
Namespace NTFSAUDITOR
Public Class FennodexProgressControl
  Private _Maximum As Integer
  Private ReadOnly fennodexProgBar As DataGridView

  ' The grid it draws on: the calling program's form's fennodexProgBar.
  Public Sub New(ByVal progressBar As DataGridView)
    fennodexProgBar = progressBar
  End Sub

  Public Property Maximum() As Integer
    Get
      Return _Maximum
    End Get
    Set(ByVal Value As Integer)
      _Maximum = Value

    End Set
  End Property

  Public Sub Initialize()
    fennodexProgBar.ColumnCount = 0
    fennodexProgBar.RowCount = 1
    ' Setting the count to zero first drops any earlier cells before the 25 segments are
    ' recreated.
    fennodexProgBar.ColumnCount = 25
    fennodexProgBar.Rows(0).Height = fennodexProgBar.Height
    fennodexProgBar.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
    fennodexProgBar.DefaultCellStyle.BackColor = fennodexProgBar.BackgroundColor
    fennodexProgBar.AllowUserToResizeColumns = False
    fennodexProgBar.AllowUserToResizeRows = False
    fennodexProgBar.CellBorderStyle = DataGridViewCellBorderStyle.None
    fennodexProgBar.Columns(12).Width = 30

  End Sub
  Dim iLvl1 As Integer
  Dim iPerct As Integer
  Dim samevalueUpdate As Integer

  Public ReadOnly Property Value() As Integer
    Get
      Return iPerct * 4
    End Get
  End Property

  Public Sub Increment()
    iLvl1 += 1
    ' The division is done in Double and rounded to Integer. With Maximum 200 and 10 calls,
    ' 10/200*100/4 = 1.25, so one segment is lit and cell 12 shows 4.
    iPerct = (iLvl1 / _Maximum) * 100 / 4
    If iPerct > 0 Then
      For i As Integer = 0 To iPerct - 1
        fennodexProgBar.Rows(0).Cells(i).Style.BackColor = Drawing.Color.DarkBlue
      Next

      fennodexProgBar.Rows(0).Cells(12).Value = CStr(iPerct * 4)

      ' Repaints only when the shown percentage changes.
      If Not (samevalueUpdate = iPerct * 4) Then
        samevalueUpdate = iPerct * 4
        fennodexProgBar.Refresh()
      End If

      ' From 13 segments on, cell 12 is itself dark blue, so its text turns white.
      If iPerct >= 13 Then
        fennodexProgBar.Rows(0).Cells(12).Style.ForeColor = Drawing.Color.White
      Else
        fennodexProgBar.Rows(0).Cells(12).Style.ForeColor = Drawing.SystemColors.WindowText
      End If

      If iPerct = 24 Then
        fennodexProgBar.Rows(0).Cells(12).Value = String.Empty
      End If
    End If
  End Sub

End Class
End Namespace
