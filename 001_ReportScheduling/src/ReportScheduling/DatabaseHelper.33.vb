Namespace ReportScheduling
Partial Module DatabaseHelper
    ''' <summary>
    ''' Month names in calendar order, as the schedule stores them (upper-cased and joined with
    ''' " | " by its callers).
    ''' </summary>
    Public Function GetMonthNames() As String()
        Return Globalization.CultureInfo.InvariantCulture.DateTimeFormat.MonthNames.Take(12).ToArray()
    End Function

    ''' <summary>
    ''' Week day names from Monday to Sunday, the order of the wizards' chkday0 .. chkday6.
    ''' </summary>
    Public Function GetWeekDayNames() As String()
        Dim names() As String = Globalization.CultureInfo.InvariantCulture.DateTimeFormat.DayNames
        Return names.Skip(1).Concat(names.Take(1)).ToArray()
    End Function
End Module
End Namespace
