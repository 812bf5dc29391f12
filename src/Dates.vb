Public Module Dates
    ''' <summary>
    ''' Вычисляет интервал дней в Человеческом виде
    ''' </summary>
    Public Function GetHumanDateInterval(ByVal days As Integer) As String
        Dim ret As String = ""

        'лет
        Dim y As Integer = days \ 365
        If y > 0 Then
            Dim yt As String = ""
            ' The word form is picked from the last digit of y, except that 11 to 14 (as in 111 to
            ' 114) take "лет".
            Select Case If((y Mod 100) \ 10 = 1, "", Mid(CStr(y), Len(CStr(y))))
                Case "1"
                    yt = " год"
                Case "2", "3", "4"
                    yt = " года"
                Case Else
                    yt = " лет"
            End Select
            ret &= y & yt
            days -= y * 365
        End If

        'месяцы
        Dim m As Integer = days \ 30
        If m > 0 Then
            ret &= If(ret = "", "", " ") & m & " мес. "
            days -= m * 30
        End If
        'дни
        If y = 0 Then
            If days > 0 Then
                ret &= If(ret = "", "", " ") & days & " дн. "
            End If
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Стоистое возвращение для интервала дней
    ''' </summary>
    Public Function GetHumanDateIntervalFuture(ByVal days As Integer) As String
        ' Only 0 and ±1, ±2 get words. Larger past intervals use the absolute value plus " назад".
        Select Case days
            Case -1 : Return "вчера"
            Case -2 : Return "позавчера"
            Case 1 : Return "завтра"
            Case 2 : Return "послезавтра"
            Case 0 : Return "cегодня"
            Case Is > 2 : Return GetHumanDateInterval(days)
            Case Is < -2 : Return GetHumanDateInterval(-days) & " назад"
            Case Else : Return "???"
        End Select
    End Function

    ''' <summary>
    ''' Вычисляет интервал дат в Человеческом виде
    ''' </summary>
    Public Function GetHumanDateInterval(ByVal lpfrom As Date, ByVal lpto As Date) As String
        ' DateDiff counts calendar day boundaries. If lpto is earlier than lpfrom the count is
        ' negative, and the result is "".
        Return GetHumanDateInterval(DateDiff(DateInterval.Day, lpfrom, lpto))
    End Function

    Public Function GetMonthBegin(ByVal d As Date) As Date
        ' The date is built as "dd.MM.yyyy" text and converted with the current culture. This
        ' works only where that culture reads day first with '.' separators.
        Return String.Format("01.{0}.{1} 0:00:00", d.Month, d.Year)
    End Function
    Public Function GetMonthEnd(ByVal d As Date) As Date
        ' The last second of the month is 23:59:59, so later fractions of that second fall outside
        ' the range.
        Return String.Format("{2}.{0}.{1} 23:59:59", d.Month, d.Year, Date.DaysInMonth(d.Year, d.Month))
    End Function
End Module
