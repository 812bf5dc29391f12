Imports System.Text
Public Module Keyboard
    ''' <summary>
    ''' Both strings are matched by position: the character at index n in one is the same key as
    ''' index n in the other. They must keep the same length and order.
    ''' </summary>
    Private ReadOnly c_russian As String = "ё1234567890-=Ё!""№;%:?*()_+йцукенгшщзхъ\фывапролджэячсмитьбю."
    Private ReadOnly c_english As String = "`1234567890-=~!@#$%^&*()_+qwertyuiop[]\asdfghjkl;'zxcvbnm,./"

    ''' <summary>
    ''' Конвертирует латинскую раскладку в русскую
    ''' </summary>
    Public Function ConvertToRUS(ByVal src As String) As String
        Dim arr() As Byte
        ' This works on single-byte Encoding.Default bytes, so Cyrillic must be one byte in the
        ' system code page.
        arr = Encoding.Default.GetBytes(src)

        Dim i As Integer = 0
        For Each bt As Byte In arr
            ' The search ignores case and checks Latin first, so keys at the same place in both
            ' strings stay unchanged. Upper case (a letter with a lower-case form) is kept by taking
            ' the upper-cased target. This converts in both directions.
            Dim ns As Integer = InStr(c_english, Chr(bt), CompareMethod.Text)
            If ns > 0 Then
                If Chr(bt) <> LCase(Chr(bt)) Then
                    arr(i) = Asc(Mid(UCase(c_russian), ns, 1))
                Else
                    arr(i) = Asc(Mid(c_russian, ns, 1))
                End If
            Else
                ns = InStr(c_russian, Chr(bt), CompareMethod.Text)
                If ns > 0 Then
                    If Chr(bt) = UCase(Chr(bt)) Then
                        arr(i) = Asc(Mid(UCase(c_english), ns, 1))
                    Else
                        arr(i) = Asc(Mid(c_english, ns, 1))
                    End If
                Else
                    'ничего не сделано
                End If
            End If
            i += 1
        Next

        Return System.Text.Encoding.Default.GetString(arr)
    End Function

End Module
