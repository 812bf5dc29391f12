' Scores how closely phrases match, word by word, and picks the best matches from a list. Compare
' and FindMaxCapability first pass both sides through the Dictionary's Prepare, then give the
' results to fl.PhraseCompare. PhraseCompare splits them into words and scores each source word
' with SimpleCompare's substring windows. Option Compare Text makes the Replace and InStr calls
' that are given no compare method case-insensitive. The Dictionary starts empty, so no
' normalisation happens until pairs are added, for example by FillPuctuations.
Option Compare Text
Imports System.Collections.Specialized
Namespace FuzzyLogic
Public Class Logica

    ''' <summary>
    ''' Never reassigned; callers change its pairs through AssignedDictionary.
    ''' </summary>
    Private ReadOnly c_Dictionary As Logica.Dictionary

    Public ReadOnly Property AssignedDictionary() As Dictionary
        Get
            Return c_Dictionary
        End Get
    End Property


    Public Sub New()
        c_Dictionary = New Dictionary()
    End Sub

    ''' <summary>
    ''' The score is relative to the word count of src, so it is not symmetric: Compare("a b", "a")
    ''' gives 0.5 while Compare("a", "a b") gives 1.
    ''' </summary>
    Public Function Compare(ByVal src As String, ByVal dest As String, ByVal mode As CompareDestination) As Single
        Dim s As String = c_Dictionary.Prepare(src)
        Dim d As String = c_Dictionary.Prepare(dest)

        Return fl.PhraseCompare(s, d, mode)
    End Function

    ''' <summary>
    ''' Returns every list item tied for the top score if that score reaches MinCapability, and
    ''' Nothing otherwise. Example with MinCapability 0.5 and scores 0.3, 0.8, 0.8: the 0.3 is
    ''' dropped when 0.8 beats it, and items 2 and 3 come back.
    ''' </summary>
    Public Function FindMaxCapability(ByVal src As String, ByVal list As StringCollection, ByVal mode As CompareDestination, Optional ByVal MinCapability As Single = 0) As FindResult()
        ' Starting at 0 makes items that score 0 count as ties until something scores higher.
        Dim MaxCapability As Single = 0
        Dim Capability As Single = 0
        Dim src_v = c_Dictionary.Prepare(src)

        Dim s As Integer = 0
        Dim strs As Collection = New Microsoft.VisualBasic.Collection()


        For Each item As String In list
            s = s + 1
            Capability = fl.PhraseCompare(src_v, c_Dictionary.Prepare(item), mode)

            If Capability > MaxCapability Then
                MaxCapability = Capability
                ' A higher score discards the earlier ties. If that score is under MinCapability
                ' nothing is kept, and its later ties are not kept either.
                strs = New Microsoft.VisualBasic.Collection()
                If Capability >= MinCapability Then
                    ' Src and Dest hold the caller's original strings, not the prepared ones.
                    strs.Add(New FindResult(src, item, s, Capability))
                End If
            ElseIf Capability = MaxCapability Then
                If Capability >= MinCapability Then
                    strs.Add(New FindResult(src, item, s, Capability))
                End If
            End If
        Next

        If strs Is Nothing Then
            Return Nothing
        Else
            If strs.Count = 0 Then
                Return Nothing
            End If
            Dim tdict(strs.Count - 1) As FindResult
            s = 0
            For Each result As FindResult In strs
                tdict(s) = result
                s = s + 1
            Next
            Return tdict
        End If
    End Function


    Public Class DictionaryPair

        Private ReadOnly c_Src As String
        Private ReadOnly c_Dest As String
        Public ReadOnly Property Source() As String
            Get
                Return c_Src
            End Get
        End Property
        Public ReadOnly Property Dest() As String
            Get
                Return c_Dest
            End Get
        End Property


        Public Sub New(ByVal s As String, ByVal d As String)
            c_Src = s
            c_Dest = d
        End Sub
    End Class
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Class Dictionary
        Private ReadOnly c_items As Microsoft.VisualBasic.Collection

        Public Sub New()
            c_items = New Microsoft.VisualBasic.Collection()
        End Sub

        Public Sub AddWord(ByVal w As DictionaryPair)
            c_items.Add(w)
        End Sub

        Public Sub Clear()
            c_items.Clear()
        End Sub

        ''' <summary>
        ''' The index is 1-based, like the underlying Collection.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As DictionaryPair
            Get
                Return c_items.Item(index)
            End Get

        End Property

        ''' <summary>
        ''' The double-space pairs come last so they act on the spaces made by the earlier pairs.
        ''' Each pass halves a run of n spaces, rounding up, so three passes bring a run of up to 8
        ''' spaces down to one (8, 4, 2, 1). Calling this twice appends the whole set again.
        ''' </summary>
        Public Sub FillPuctuations()
            AddWord(New DictionaryPair("+", " "))
            AddWord(New DictionaryPair("-", " "))
            AddWord(New DictionaryPair("(", " "))
            AddWord(New DictionaryPair(")", " "))
            AddWord(New DictionaryPair("[", " "))
            AddWord(New DictionaryPair("]", " "))
            AddWord(New DictionaryPair("{", " "))
            AddWord(New DictionaryPair("}", " "))
            AddWord(New DictionaryPair(".", " "))
            AddWord(New DictionaryPair(",", " "))
            AddWord(New DictionaryPair("\", " "))
            AddWord(New DictionaryPair("|", " "))
            AddWord(New DictionaryPair("/", " "))
            AddWord(New DictionaryPair("*", " "))
            AddWord(New DictionaryPair("&", " "))
            AddWord(New DictionaryPair("^", " "))
            AddWord(New DictionaryPair("%", " "))
            AddWord(New DictionaryPair("$", " "))
            AddWord(New DictionaryPair("#", " "))
            AddWord(New DictionaryPair("@", " "))
            AddWord(New DictionaryPair("!", " "))
            AddWord(New DictionaryPair("<", " "))
            AddWord(New DictionaryPair(">", " "))
            AddWord(New DictionaryPair("?", " "))
            AddWord(New DictionaryPair(":", " "))
            AddWord(New DictionaryPair(";", " "))
            AddWord(New DictionaryPair("""", " "))
            AddWord(New DictionaryPair("'", " "))
            AddWord(New DictionaryPair("_", " "))
            AddWord(New DictionaryPair("№", " "))
            AddWord(New DictionaryPair("ё", "е"))
            AddWord(New DictionaryPair("х", " "))
            AddWord(New DictionaryPair("x", " "))
            AddWord(New DictionaryPair("л", " "))
            AddWord(New DictionaryPair("~", " "))
            AddWord(New DictionaryPair("`", " "))
            AddWord(New DictionaryPair("  ", " "))
            AddWord(New DictionaryPair("  ", " "))
            AddWord(New DictionaryPair("  ", " "))
        End Sub

        Public Sub FillSoundRus()

        End Sub

        ''' <summary>
        ''' Pairs are applied in the order they were added, each to the output of the one before.
        ''' Replace uses text comparison here, so letter case is ignored. With no pairs the input
        ''' comes back unchanged.
        ''' </summary>
        Public Function Prepare(ByVal src As String) As String
            Dim res As String = src

            For Each p As DictionaryPair In c_items
                res = Replace(res, p.Source, p.Dest)
            Next


            Return res
        End Function

    End Class

    Public Enum CompareDestination
        cmpString
        cmpArticul
    End Enum


    Public Class FindResult
        Private ReadOnly c_src As String
        Private ReadOnly c_dest As String
        Private ReadOnly c_index As Integer
        Private ReadOnly c_result As Double
        Public Sub New(ByVal src As String, ByVal dest As String, ByVal ind As Integer, ByVal res As Single)
            c_src = src
            c_dest = dest
            c_index = ind
            c_result = res
        End Sub
        Public ReadOnly Property Src() As String
            Get
                Return c_src
            End Get
        End Property

        Public ReadOnly Property Dest() As String
            Get
                Return c_dest
            End Get
        End Property

        Public ReadOnly Property Index() As Integer
            Get
                Return c_index
            End Get
        End Property

        Public ReadOnly Property Relevant() As Single
            Get
                Return c_result
            End Get
        End Property
    End Class

End Class

Module fl
    ''' <summary>
    ''' Each src word adds 0 to 1 to val, and the sum is divided by the number of src words.
    ''' Splitting an empty string still gives one empty word, so that count is never zero. Example
    ''' in cmpString with src "red apple" and item "apple green": "red" scores 0 and "apple" scores
    ''' 1, so the result is 0.5.
    ''' </summary>
    Public Function PhraseCompare(src As String, item As String, mode As Logica.CompareDestination) As Single
        Dim l_src() As String = Split(src, " ", -1, CompareMethod.Binary)
        Dim l_item() As String = Split(item, " ", -1, CompareMethod.Binary)
        Dim val As Single = 0
        Dim bst As Single
        For Each src_p As String In l_src
            bst = 0
            Select Case mode
                Case Logica.CompareDestination.cmpString
                    ' Numbers are not fuzzy-matched: a numeric word scores 1 only when it appears
                    ' in item as a whole word bounded by spaces.
                    If IsNumeric(src_p) Then
                        If InStr(" " + item + " ", " " + src_p + " ") Then val = val + 1
                    Else
                        For Each item_p As String In l_item
                            bst = Math.Max(bst, SimpleCompare(src_p, item_p))
                            ' No score is higher than 1, so the remaining words are skipped.
                            If bst>=1
                                Exit For
                            End If
                        Next
                        val = val + bst
                    End If
                Case Logica.CompareDestination.cmpArticul
                    ' Padding with spaces makes this a whole-word search, so "12" does not match
                    ' inside "123".
                    If InStr(" " + item + " ", " " + src_p + " ") > 0 Then
                        val = val + 1
                    End If
            End Select
        Next
        PhraseCompare = val / l_src.Length
    End Function

    ''' <summary>
    ''' Scores the share of the fixed-length windows of s1 that are found anywhere in s2, ignoring
    ''' case. Example with s1 "apple" and s2 "apply": the windows are "app", "ppl" and "ple", two of
    ''' them are found, and the score is 2/3.
    ''' </summary>
    Private Function SimpleCompare(s1 As String, s2 As String) As Single
        Dim p, c, q As Integer, s As Single
        Dim smp As String = ""
        ' Assigning to Byte rounds the Double, so a 12-letter word gets max(2.4, 3) = 3 and a
        ' 20-letter word gets 4. Words under 3 letters are then capped to their own length.
        Dim seq As Byte : seq = Math.Max(Len(s1) / 5, 3)
        If seq > Len(s1) Then seq = Len(s1)
        If IsNumeric(s1) Then
            If InStr(" " + s2 + " ", " " + s1 + " ") Then
                Return 1
            Else
                Return 0
            End If
        Else
            For p = 1 To Len(s1) - seq + 1
                smp = Mid(s1, p, seq)
                ' An empty word has an empty window, which is found nowhere.
                If smp <> "" AndAlso InStr(s2, smp) > 0 Then c = c + 1
            Next p
            If c = 0 Then
                SimpleCompare = 0
            Else
                SimpleCompare = c / (Len(s1) - seq + 1)
            End If
        End If
    End Function


    ''' <summary>
    ''' Uses binary comparison, and its four double-space passes collapse runs of up to 16 spaces
    ''' into one.
    ''' </summary>
    Private Function ClearPuncts(ByVal txt As String) As String
        Dim res As String = Replace(txt, "-", " ", 1, -1, CompareMethod.Binary)
        res = Replace(res, "(", " ", 1, -1, CompareMethod.Binary)
        res = Replace(res, ")", " ", 1, -1, CompareMethod.Binary)
        res = Replace(res, ".", " ", 1, -1, CompareMethod.Binary)
        res = Replace(res, ",", " ", 1, -1, CompareMethod.Binary)
        res = Replace(res, "[", " ", 1, -1, CompareMethod.Binary)
        res = Replace(res, "]", " ", 1, -1, CompareMethod.Binary)
        res = Replace(res, "*", " ", 1, -1, CompareMethod.Binary)
        res = Replace(res, "/", " ", 1, -1, CompareMethod.Binary)
        res = Replace(res, "\", " ", 1, -1, CompareMethod.Binary)
        res = Replace(res, "+", " ", 1, -1, CompareMethod.Binary)
        res = Replace(res, "-", " ", 1, -1, CompareMethod.Binary)
        res = Replace(res, """", " ", 1, -1, CompareMethod.Binary)
        res = Replace(res, "  ", " ", 1, -1, CompareMethod.Binary)
        res = Replace(res, "  ", " ", 1, -1, CompareMethod.Binary)
        res = Replace(res, "  ", " ", 1, -1, CompareMethod.Binary)
        res = Replace(res, "  ", " ", 1, -1, CompareMethod.Binary)
        Return res
    End Function
End Module
End Namespace
