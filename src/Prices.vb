''' <summary>
''' Rounds prices to "nice" values, and a candidate is accepted only if it lies within 1% of the
''' source. RoundPrice tries the next multiple of ten first, then GetPintRounded's value ending in 0
''' or 5, then a last-digit rule.
''' </summary>
Public Module Prices

    ''' <summary>
    ''' Динамическое округление цен
    ''' </summary>
    Public Function RoundPrice(ByVal source As Double) As Double
        Dim dec As Double = 0
        Dim pint As Double = 0

        ' 995 gives 1000, off by 5 (about 0.5%), so 1000 is returned.
        dec = GetDecRounded(source)
        Dim dt1 As Double = Math.Abs(dec - source)
        If dt1 / source > 0.01 Then

            pint = GetPintRounded(source)
            Dim dt2 As Double = Math.Abs(pint - source)
            If dt2 / source > 0.01 Then

                If source < 30 Then Return Math.Ceiling(source)

                ' For 123 both candidates fail (130 and 135), so the last digit 3 becomes 5 and
                ' 125 is returned. For 48.3 the ceiling is 49, whose 9 bumps it to 59, which ends
                ' as 50.
                Dim pr As String = Math.Ceiling(source)
                Dim tail As String = Mid(pr, Len(pr))
                Select Case tail
                    Case "1", "2" : tail = "0"
                    Case "3", "4", "6", "7" : tail = "5"
                    Case "8", "9" : pr = Math.Ceiling(source) + 10 : tail = "0"
                End Select
                Return Val(Mid(pr, 1, Len(pr) - 1) & tail)
            Else
                Return pint
            End If
        Else
            Return dec
        End If
    End Function

    Private Function GetDecRounded(ByVal lpPrice As Double) As Double
        Return Math.Ceiling(lpPrice / 10) * 10
    End Function

    Private Function GetPintRounded(ByVal lpPrice As Double) As Double
        Dim r As Double = Math.Round(lpPrice, 0)

        Dim tail As Byte = Mid(r, r.ToString.Length)
        Dim ret As Double = Math.Ceiling(lpPrice / 10) * 10
        Select Case tail
            Case 5, 0 : Return Math.Round(lpPrice, 0)
            Case Is < 3 : Return ret
            Case 3 To 7 : Return ret + 5
            Case Else : Return ret + 10
        End Select
    End Function

End Module
