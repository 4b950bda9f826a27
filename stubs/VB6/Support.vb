' Stand-in for the module Support of Microsoft.VisualBasic.Compatibility.VB6 (the VB6 compatibility
' library, not shipped with Mono). Only the members the parts call: twips/pixels, the VB6 Format,
' list item text and data, CopyArray, SetDefault, FontChangeUnderline. Written from the callers.
Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public Enum MouseButtonConstants
        LeftButton = 1
        RightButton = 2
        MiddleButton = 4
    End Enum

    Public Module Support

        ' 1440 twips an inch; the forms here are laid out at 96 dpi, so 15 twips a pixel.
        Private Const TwipsPerPixel As Double = 15

        ''' <summary>
        ''' These conversions use a fixed 15 twips a pixel whatever the display. The compatibility
        ''' library instead works from the screen's actual resolution.
        ''' </summary>
        Public Function TwipsToPixelsX(ByVal X As Double) As Double
            Return X / TwipsPerPixel
        End Function

        Public Function TwipsToPixelsY(ByVal Y As Double) As Double
            Return Y / TwipsPerPixel
        End Function

        Public Function PixelsToTwipsX(ByVal X As Double) As Double
            Return X * TwipsPerPixel
        End Function

        Public Function PixelsToTwipsY(ByVal Y As Double) As Double
            Return Y * TwipsPerPixel
        End Function

        ' VB6 Format: in a date style "m" is the month, but the minute right after an hour or
        ' before a second; "n" is the minute; "hh" is 24-hour unless AM/PM is given.
        Public Function Format(ByVal Expression As Object, Optional ByVal Style As String = "", Optional ByVal DayOfWeek As FirstDayOfWeek = FirstDayOfWeek.Sunday, Optional ByVal WeekOfYear As FirstWeekOfYear = FirstWeekOfYear.Jan1) As String
            If Style <> "" AndAlso TypeOf Expression Is String AndAlso IsDate(Expression) AndAlso Not IsNumeric(Expression) Then
                Expression = CDate(Expression)
            End If
            If Style <> "" AndAlso TypeOf Expression Is Date Then
                Return CDate(Expression).ToString(DateStyle(Style))
            End If
            If TypeOf Expression Is String AndAlso Not IsNumeric(Expression) Then Return CStr(Expression)
            Return Strings.Format(Expression, Style)
        End Function

        Private Function DateStyle(ByVal style As String) As String
            Dim twelveHour As Boolean = style.ToUpperInvariant().Contains("AM/PM")
            Dim result As New System.Text.StringBuilder()
            Dim lastWasHour As Boolean = False
            Dim i As Integer = 0
            While i < style.Length
                Dim c As Char = Char.ToLowerInvariant(style(i))
                If style.Substring(i).ToUpperInvariant().StartsWith("AM/PM") Then
                    result.Append("tt")
                    i += 5
                    Continue While
                End If
                If c = """"c Then
                    Dim closing As Integer = style.IndexOf(""""c, i + 1)
                    If closing < 0 Then closing = style.Length
                    For Each literal As Char In style.Substring(i + 1, closing - i - 1)
                        result.Append("\"c).Append(literal)
                    Next
                    i = closing + 1
                    Continue While
                End If
                Dim run As Integer = 1
                While i + run < style.Length AndAlso Char.ToLowerInvariant(style(i + run)) = c
                    run += 1
                End While
                Select Case c
                    Case "d"c, "y"c, "s"c
                        result.Append(c, run)
                    Case "h"c
                        result.Append(If(twelveHour, "h"c, "H"c), Math.Min(run, 2))
                    Case "n"c
                        result.Append("m"c, Math.Min(run, 2))
                    Case "m"c
                        Dim rest As String = style.Substring(i + run).TrimStart(":"c, " "c).ToLowerInvariant()
                        If run <= 2 AndAlso (lastWasHour OrElse rest.StartsWith("s")) Then
                            result.Append("m"c, run)
                        Else
                            result.Append("M"c, run)
                        End If
                    Case ":"c, "/"c, " "c
                        result.Append(c, run)
                    Case Else
                        For n As Integer = 1 To run
                            result.Append("\"c).Append(style(i))
                        Next
                End Select
                If c <> ":"c AndAlso c <> " "c Then lastWasHour = (c = "h"c)
                i += run
            End While
            Return result.ToString()
        End Function

        Private Function ItemsOf(ByVal ListBox As Control) As IList
            If TypeOf ListBox Is ComboBox Then Return DirectCast(ListBox, ComboBox).Items
            Return DirectCast(ListBox, ListBox).Items
        End Function

        Public Function GetItemString(ByVal ListBox As Control, ByVal Index As Integer) As String
            If Index = -1 Then Return "" ' no item selected: VB6's List(-1) gives an empty string
            Dim item As Object = ItemsOf(ListBox)(Index)
            If TypeOf item Is ListBoxItem Then Return DirectCast(item, ListBoxItem).ItemString
            Return DirectCast(ListBox, ListControl).GetItemText(item)
        End Function

        Public Sub SetItemString(ByVal ListBox As Control, ByVal Index As Integer, ByVal Value As String)
            Dim items As IList = ItemsOf(ListBox)
            If TypeOf items(Index) Is ListBoxItem Then
                Dim item As ListBoxItem = DirectCast(items(Index), ListBoxItem)
                item.ItemString = Value
                items(Index) = item
            Else
                items(Index) = Value
            End If
        End Sub

        Public Function GetItemData(ByVal ListBox As Control, ByVal Index As Integer) As Integer
            Dim item As Object = ItemsOf(ListBox)(Index)
            If TypeOf item Is ListBoxItem Then Return DirectCast(item, ListBoxItem).ItemData
            Return 0
        End Function

        ' An item added as plain text becomes a ListBoxItem of the same text that carries the data.
        Public Sub SetItemData(ByVal ListBox As Control, ByVal Index As Integer, ByVal ItemData As Integer)
            Dim items As IList = ItemsOf(ListBox)
            If TypeOf items(Index) Is ListBoxItem Then
                DirectCast(items(Index), ListBoxItem).ItemData = ItemData
            Else
                items(Index) = New ListBoxItem(GetItemString(ListBox, Index), ItemData)
            End If
        End Sub

        Public Function CopyArray(ByVal SourceArray As Array) As Array
            If SourceArray Is Nothing Then Return Nothing
            Return DirectCast(SourceArray.Clone(), Array)
        End Function

        ' VB6 Button.Default: the button that Enter presses on its form.
        Public Sub SetDefault(ByVal Button As Button, ByVal Value As Boolean)
            Dim form As Form = Button.FindForm()
            If form Is Nothing Then Return
            If Value Then
                form.AcceptButton = Button
            ElseIf form.AcceptButton Is Button Then
                form.AcceptButton = Nothing
            End If
        End Sub

        Public Function FontChangeUnderline(ByVal CurrentFont As Font, ByVal Underline As Boolean) As Font
            Dim style As FontStyle = If(Underline, CurrentFont.Style Or FontStyle.Underline, CurrentFont.Style And Not FontStyle.Underline)
            Return New Font(CurrentFont, style)
        End Function

    End Module

End Namespace
