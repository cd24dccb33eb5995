Public Class WebDateFun

    ''' <summary>
    ''' The work year in the ROC calendar (calendar year - 1911) of DateStr, or of today when
    ''' DateStr is not a date.
    ''' </summary>
    Public Shared Function GetWorkCYear(Optional ByVal DateStr As String = Nothing, Optional ByVal Flag As Integer = 0) As Integer
        Dim DStr As String = StrToDate(DateStr, 1)
        If DStr = Nothing Then Return Date.Today.Year - 1911
        Return CInt(DStr.Substring(0, 4)) - 1911
    End Function

    ''' <summary>
    ''' Reads "y/M/d" or "y/M" (also with - or .) as "yyyy/MM/dd"; a year below 1911 is an ROC year.
    ''' A text with no day takes DefaultDay, cut to the month's length, so 31 gives the last day.
    ''' Empty or unreadable text gives Nothing.
    ''' </summary>
    Public Shared Function StrToDate(ByVal Text As String, ByVal DefaultDay As Integer) As String
        Dim Parts() As String = (Text & "").Trim().Split("/"c, "-"c, "."c)
        Dim Y, M, D As Integer
        If Parts.Length < 2 OrElse Parts.Length > 3 OrElse Not Integer.TryParse(Parts(0), Y) OrElse
            Not Integer.TryParse(Parts(1), M) OrElse Y < 1 OrElse M < 1 OrElse M > 12 Then Return Nothing
        If Y < 1911 Then Y += 1911
        If Y > 9999 Then Return Nothing
        If Parts.Length = 2 Then
            D = Math.Min(DefaultDay, Date.DaysInMonth(Y, M))
        ElseIf Not Integer.TryParse(Parts(2), D) OrElse D > Date.DaysInMonth(Y, M) Then
            Return Nothing
        End If
        If D < 1 Then Return Nothing
        Return New Date(Y, M, D).ToString("yyyy/MM/dd", CultureInfo.InvariantCulture)
    End Function

End Class
