Namespace SQL
<DebuggerNonUserCode()> Public Class classSQLCollection
    ''' <summary>
    ''' Keyed Visual Basic Collection: insertion order fixes the column order of every generated SQL
    ''' fragment, and each item's Name is its key, so a second item with the same Name cannot be
    ''' added.
    ''' </summary>
    Private ReadOnly c_Coll As New Collection

    Public ReadOnly Property Count() As Integer
        Get
            Return c_Coll.Count
        End Get
    End Property

    ''' <summary>
    ''' Index goes straight to the Collection, so it may be a 1-based position or an item's Name
    ''' key.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Index) As classSQLCollectionItem
        Get
            Return c_Coll.Item(Index)
        End Get

    End Property

    Sub Clear()
        c_Coll.Clear()
    End Sub

    ''' <summary>
    ''' With IsFunction the value is wrapped in classSQLFunction, so GetSQLLikeValue writes its text
    ''' unquoted instead of as a string literal. If Collection.Add throws, for example on a repeated
    ''' Name, the error is shown in a message box and the existing item stays unchanged.
    ''' </summary>
    Sub Add(ByVal Name As String, ByVal Value As Object, Optional ByVal IsFunction As Boolean = False)
        Dim ci As classSQLCollectionItem
        If IsFunction Then
            ci = New classSQLCollectionItem(Name, New classSQLFunction(Name, Value))
        Else
            ci = New classSQLCollectionItem(Name, Value)
        End If
        Try
            c_Coll.Add(ci, Name)
        Catch ex As Exception
            MsgBox("Не возможно добавить элемент в коллекцию." & vbNewLine & ErrorToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Sub [Set](ByVal Name As String, ByVal Value As Object, Optional ByVal IsFunction As Boolean = False)
        ' Set only replaces the value of an item already added. An unknown Name makes
        ' Collection.Item throw, and nothing here catches it.
        Dim ci As classSQLCollectionItem = c_Coll.Item(Name)
        If IsFunction Then
            ci.Value = New classSQLFunction(Name, Value)
        Else
            ci.Value = Value
        End If
    End Sub

    <DebuggerNonUserCode()> Public Function UpdateData() As String
        Return GetUpdateData
    End Function

    <DebuggerNonUserCode()> Public Function InsertData() As String
        Return GetInsertData()
    End Function

    <DebuggerNonUserCode()> Public Function InsertData(ByVal IsSecondLine As Boolean) As String
        Return GetInsertData(IsSecondLine)
    End Function

#Region "Private Members"
    ''' <summary>
    ''' Walks all items in insertion order. Items a=1 and b="x" give "SET a=1, b='x'", and an empty
    ''' collection gives an empty string.
    ''' </summary>
    Private ReadOnly Property GetUpdateData() As String
        Get
            Dim TotalString As String = ""
            Dim Item As classSQLCollectionItem
            For i As Integer = 1 To c_Coll.Count
                Item = c_Coll.Item(i)
                If i = 1 Then
                    TotalString = "SET " & Item.Name & "=" & GetSQLLikeValue(Item.Value)
                Else
                    TotalString += ", " & Item.Name & "=" & GetSQLLikeValue(Item.Value)
                End If
            Next
            Return TotalString
        End Get
    End Property

    ''' <summary>
    ''' Items a=1 and b="x" give "(a, b) VALUES(1, 'x')". With IsSecondLine the column list is
    ''' skipped and only "(1, 'x')" is returned.
    ''' </summary>
    Private Function GetInsertData(Optional ByVal IsSecondLine As Boolean = False) As String
        Dim TotalString As String = ""
        Dim Item As classSQLCollectionItem
        If Not IsSecondLine Then
            For i As Integer = 1 To c_Coll.Count
                Item = c_Coll.Item(i)
                If i = 1 Then
                    TotalString = "(" & Item.Name
                Else
                    TotalString += ", " & Item.Name
                End If
            Next
            TotalString += ") VALUES("
        Else
            TotalString = "("
        End If
        For i As Integer = 1 To c_Coll.Count
            Item = c_Coll.Item(i)
            If i = 1 Then
                TotalString += GetSQLLikeValue(Item.Value)
            Else
                TotalString += ", " & GetSQLLikeValue(Item.Value)
            End If
        Next
        TotalString += ")"
        Return TotalString
    End Function

#End Region

    <DebuggerNonUserCode()> Public Function GetSPParameters() As String
        Dim TotalString As String = ""
        Dim Item As classSQLCollectionItem
        For i As Integer = 1 To c_Coll.Count
            Item = c_Coll.Item(i)
            ' A separator is added only once TotalString already holds text, so the same items
            ' give "@a=1, @b='x'".
            TotalString &= IIf(TotalString = "", "", ", ") & "@" & Item.Name & "=" & GetSQLLikeValue(Item.Value)
        Next
        Return TotalString
    End Function

    ''' <summary>
    ''' Turns a .NET value into SQL literal text by switching on the name of its runtime type.
    ''' </summary>
    <DebuggerNonUserCode()> Public Shared Function GetSQLLikeValue(ByVal data As Object) As String
        If data Is Nothing Then
            Return "NULL"
        End If
        ' Only a bare function call such as dbo.fn() goes in as it is; other text is quoted below.
        If Text.RegularExpressions.Regex.IsMatch(data.ToString, "^dbo\.\w+\(\)$") Then
            Return data
        End If
        Select Case data.GetType.Name
            Case "Guid"
                ' An empty Guid is written as NULL, the same as Nothing.
                If data = Nothing OrElse data.ToString = "00000000-0000-0000-0000-000000000000" Then
                    Return "NULL"
                Else
                    Return "'" & data.ToString & "'"
                End If
            Case "String", "Char"
                ' Embedded quotes are doubled, so O'Brien becomes 'O''Brien'.
                Return "'" & data.ToString.Replace("'", "''") & "'"
            Case "Integer", "Single", "Double", "Int32", "Int64", "Byte", "Decimal"
                ' A comma is swapped for a dot, so a culture that formats 1.5 as "1,5" still
                ' yields 1.5.
                Return data.ToString.Replace(",", ".")
            Case "DateTime"
                If data = Nothing Then
                    Return "NULL"
                Else
                    ' A DateTime equal to Nothing (its default value) becomes NULL. Any other
                    ' value is quoted in yyyyMMdd HH:mm:ss form.
                    Return "'" & CDate(data).ToString("yyyyMMdd HH:mm:ss") & "'"
                End If
            Case "Boolean"
                ' Booleans become 1 or 0 rather than True/False.
                Return IIf(CBool(data), 1, 0)
            Case "TimeSpan"
                Return "'" & data.ToString & "'"
            Case "classSQLFunction"
                Return data.Value
            ' For an unsupported type a message box is shown and Nothing is returned, which adds
            ' nothing to the string the caller is building.
            Case Else
                MsgBox("Не поддерживаемый тип данных: " & data.GetType.Name)
                Return Nothing
        End Select
    End Function
End Class

''' <summary>
''' A name/value pair held by classSQLCollection. Value is either a plain value or a
''' classSQLFunction.
''' </summary>
<DebuggerNonUserCode()> Public Class classSQLCollectionItem
    Private c_Name As String
    Private c_Value As Object

    Sub New()
    End Sub

    Sub New(ByVal Name As String, ByVal Value As Object)
        c_Name = Name
        c_Value = Value
    End Sub

    Property Name() As String
        Get
            Return c_Name
        End Get
        Set(ByVal value As String)
            c_Name = value
        End Set
    End Property

    Property Value() As Object
        Get
            Return c_Value
        End Get
        Set(ByVal value As Object)
            c_Value = value
        End Set
    End Property

    Public ReadOnly Property SQLValue() As String
        Get
            ' Returns the raw value converted to String, not the quoted form that GetSQLLikeValue
            ' produces.
            Return c_Value
        End Get
    End Property

End Class

End Namespace
