''' <summary>
''' Text checks for numeric input. IsInteger accepts only non-blank strings made entirely of digits,
''' with no sign, separator or spaces. IsNumber additionally allows at most one "+" or "-" and at
''' most one "." or "," at any position, but needs at least one digit. For example, "-3,5" passes,
''' while "." and "1.2.3" fail. Trim is used only for the blank test, so inner spaces fail.
''' </summary>
Public Module Numbers
    Public Function IsInteger(ByVal txt As String) As Boolean
        If txt.Trim = "" Then Return False
        Dim ar = txt.ToCharArray
        For Each itm In ar
            If Not Char.IsDigit(itm) Then
                Return False
            End If
        Next
        Return True
    End Function

    Public Function IsNumber(ByVal txt As String) As Boolean
        If txt.Trim = "" Then Return False
        Dim hasPoint As Boolean = False
        Dim hasSign As Boolean = False
        Dim hasNumber As Boolean = False
        Dim ar = txt.ToCharArray
        For Each itm In ar
            If itm = "+" Or itm = "-" Then
                If hasSign Then Return False
                hasSign = True
            ElseIf itm = "." Or itm = "," Then
                If hasPoint Then Return False
                hasPoint = True
            Else
                If Char.IsDigit(itm) Then
                    hasNumber = True
                Else
                    Return False
                End If
            End If
        Next
        If hasNumber Then Return True Else Return False
    End Function
End Module
