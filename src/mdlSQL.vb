' Builds SQL WHERE fragments from user search text. GetSearchCondition turns the text into LIKE
' conditions on one field, adding for each word a variant retyped in the other keyboard layout by
' ConvertMistake. ClearSpecials escapes quotes and LIKE wildcards to suit ESCAPE '\'.
' GetSearchConditionByMultyField ORs those conditions across fields, and GetFilter joins finished
' conditions into a WHERE clause.
Imports System.Text
Imports System.Text.Encoding
Imports System.IO.Compression

Public Module mdlSQL


    ''' <summary>
    ''' Each lookup string maps to its _fix string by character position.
    ''' </summary>
    Private ReadOnly c_russian As String = "ё1234567890-=Ё!""№;%:?*()_+йцукенгшщзхъ\фывапролджэячсмитьбю."
    Private ReadOnly c_russian_fix As String = "`1234567890-=~!@#$%^&*()_+qwertyuiop[]\asdfghjkl;эzxcvbnm,./"

    Private ReadOnly c_english As String = "`1234567890-=~!@#$%^&*()_+qwertyuiop[]\asdfghjkl;'zxcvbnm,./"
    Private ReadOnly c_english_fix As String = "ё1234567890-=Ё!""№;%:?*()_+йцукенгшщзхъ\фывапролджэячсмитьбю."


    ''' <summary>
    ''' Создает условие для поиска по нескольким полям
    ''' </summary>
    Public Function GetSearchConditionByMultyField(ByVal txt As String, ByVal fields As String)
        If txt.Trim = "" Then Return ""
        Dim ret As String = ""
        For Each fld As String In Split(fields, ",")
            Dim s As String = GetSearchCondition(txt, fld)
            If s.Trim <> "" Then
                ' Conditions for the listed fields are joined by OR inside one pair of
                ' parentheses; a field whose condition is empty adds nothing.
                ret &= If(ret = "", "(", " OR ") & s
            End If
        Next
        If ret <> "" Then
            ret &= ")"
        End If
        Return ret
    End Function

    ''' <summary>
    ''' переделывает ошибки раскладки
    '''  не юзать к виду IF src.[pic photo] like '%<текст?мыа>%' THEN
    '''                 (  CHARINDEX('<тект?мыа>',src.[pic photo])>0 ) THEN
    ''' </summary>
    Private Function ConvertMistake(ByVal src As String) As String

        Dim arr() As Byte
        arr = Encoding.Default.GetBytes(src)

        Dim i As Integer = 0
        ' The lookup ignores case and tries the English string first, so a character found in both
        ' strings is converted through the English pair.
        For Each bt As Byte In arr
            Dim ns As Integer = InStr(c_english, Chr(bt), CompareMethod.Text)
            If ns > 0 Then
                ' Upper case only for a letter with a lower-case form, as in Keyboard.ConvertToRUS.
                If Chr(bt) <> LCase(Chr(bt)) Then
                    arr(i) = Asc(Mid(UCase(c_english_fix), ns, 1))
                Else
                    arr(i) = Asc(Mid(c_english_fix, ns, 1))
                End If
            Else
                ns = InStr(c_russian, Chr(bt), CompareMethod.Text)
                If ns > 0 Then
                    If Chr(bt) = UCase(Chr(bt)) Then
                        arr(i) = Asc(Mid(UCase(c_russian_fix), ns, 1))
                    Else
                        arr(i) = Asc(Mid(c_russian_fix, ns, 1))
                    End If
                Else
                    'ничего не сделано
                End If
            End If
            i += 1
        Next

        Return ClearSpecials(Encoding.Default.GetString(arr))
    End Function

    ''' <summary>
    ''' Очищает строку от трабл символов
    ''' </summary>
    Private Function ClearSpecials(ByVal src) As String
        Dim str As String = Replace(src, "'", "''")
        ' Backslashes are doubled before the other escapes so that the backslashes those escapes
        ' add are not doubled again. * becomes % last, so it stays an unescaped wildcard.
        str = Replace(str, "\", "\\")
        str = Replace(str, "[", "\[")
        str = Replace(str, "]", "\]")
        str = Replace(str, "%", "\%")
        str = Replace(str, "_", "\_")
        str = Replace(str, "*", "%")
        Return str
    End Function

    ''' <summary>
    ''' Создает условие для поиска
    ''' </summary>
    Public Function GetSearchCondition(ByVal lpText As String, ByVal lpField As String) As String
        Dim ret As String = ""
        ' Comma-separated groups are joined by OR, and the words inside a group by AND.
        For Each item As String In Split(lpText, ",")
            Dim s As String = ""
            For Each word As String In Split(item.Trim, " ")
                Dim ci As String = ""
                Dim op As String = " OR "
                ' A leading "-" turns the word into "not like" and joins its two layout variants
                ' by AND, so neither form may match.
                If word.StartsWith("-") Then
                    ci = " not"
                    word = Mid(word, 2)
                    op = " AND "
                End If

                If word <> "" Then
                    Dim str As String = ConvertMistake(word)
                    word = ClearSpecials(word)
                    word = Replace(word, "*", "%")
                    ' When layout conversion changes nothing, only one LIKE is emitted. A word
                    ' with a wildcard is used as typed; any other is wrapped in %...%. With a
                    ' Cyrillic default code page, "a*" on Name gives (Name like 'a%' ESCAPE '\'
                    ' OR Name like 'ф%' ESCAPE '\').
                    If str = word Then
                        If InStr(word, "%") > 0 Then
                            s &= If(s = "", "", " AND ") & lpField & ci & " like '" & word & "' ESCAPE '\'"
                        Else
                            s &= If(s = "", "", " AND ") & lpField & ci & " like '%" & word & "%' ESCAPE '\'"
                        End If

                    Else
                        If InStr(word, "%") > 0 Then
                            s &= If(s = "", "", " AND ") & "(" & lpField & ci & " like '" & word & "' ESCAPE '\' " & op & lpField & ci & " like '" & str & "' ESCAPE '\')"
                        Else
                            s &= If(s = "", "", " AND ") & "(" & lpField & ci & " like '%" & word & "%' ESCAPE '\' " & op & lpField & ci & " like '%" & str & "%' ESCAPE '\')"
                        End If
                    End If
                End If
            Next
            If s <> "" Then ret &= If(ret <> "", " OR ", "") & s
        Next
        Return ret
    End Function


    Private Function RemoveQuotes(s As String) As String
        Return s.Replace("'", "''")
    End Function


    <DebuggerNonUserCode()>
    Public Function GetFilter(arr() As String) As String
        If arr Is Nothing Then Return ""
        Dim i As Integer
        Dim sSQL As String = ""

        For i = 0 To arr.Length - 1
            ' Nothing and empty strings are skipped, since an empty String equals Nothing; {"",
            ' "x=1", "y=2"} gives " WHERE x=1 AND y=2".
            If Not arr(i) = Nothing AndAlso arr(i).Length Then
                If sSQL = "" Then
                    sSQL += " WHERE " + arr(i)
                Else
                    sSQL += " AND " + arr(i)
                End If
            End If
        Next
        Return sSQL
    End Function


End Module
