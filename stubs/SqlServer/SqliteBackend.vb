' Stand-in for Microsoft SQL Server (see Program.vb): runs the T-SQL that the library sends on
' SQLite, one file a database, and turns the results into TDS tokens.
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Friend Class SqliteBackend
    Implements IDisposable
    Private ReadOnly c_server As TdsServer
    Private ReadOnly c_db As SqliteConnection
    Private c_nocount As Boolean = False
    Friend Connection As TdsConnection

    Public Sub New(ByVal server As TdsServer, ByVal database As String)
        c_server = server
        c_db = New SqliteConnection("Data Source=" & server.DatabaseFile(database) & ";Version=3;Default Timeout=10")
        c_db.Open()
        Run("ATTACH DATABASE ':memory:' AS sys; CREATE TABLE sys.databases (name TEXT, database_id INTEGER)")
    End Sub

    Public Sub Run(ByVal sql As String)
        Using cmd As New SqliteCommand(sql, c_db)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private ReadOnly Property Cancelled As Boolean
        Get
            Return Connection IsNot Nothing AndAlso Connection.Cancelled
        End Get
    End Property

    Private Shared Function Rx(ByVal pattern As String) As Regex
        Return New Regex(pattern, RegexOptions.IgnoreCase Or RegexOptions.Singleline)
    End Function

    ''' <summary>Runs a batch; an error ends it with an ERROR token, as SQL Server does.</summary>
    Public Function Batch(ByVal sql As String, ByVal params As Dictionary(Of String, Object)) As Byte()
        Dim tokens As New MemoryStream
        sql = Rx("\bset\s+nocount\s+(on|off)\s*;?").Replace(sql, Function(m)
                                                                        c_nocount = m.Groups(1).Value.ToLower = "on"
                                                                        Return ""
                                                                    End Function)
        sql = Rx("\bset\s+xact_abort\s+on\s*;?").Replace(sql, "")
        Try
            Dim tc = Rx("^\s*begin\s+try\s+(.*?)\s*end\s+try\s+begin\s+catch\s+(.*?)\s*end\s+catch\s*;?\s*$").Match(sql)
            If tc.Success Then
                ' All or nothing: any error rolls the body back and is raised as the catch throws it.
                Dim body = Rx("\b(begin|commit)\s+tran(saction)?\s*;?").Replace(tc.Groups(1).Value, "")
                Run("BEGIN TRANSACTION")
                Try
                    Statements(body, params, tokens)
                    Run("COMMIT")
                Catch ex As SqliteException
                    Run("ROLLBACK")
                    ' Only the number of a THROW in the catch block is used, with SQLite's
                    ' message, and no other catch statement runs. A catch block without THROW
                    ' still reports error 50000 here, where SQL Server would send no error.
                    Dim th = Rx("throw\s+(\d+)").Match(tc.Groups(2).Value)
                    Throw New TdsException(If(th.Success, CInt(th.Groups(1).Value), 50000), Left(Message(ex), 500))
                End Try
            Else
                Statements(sql, params, tokens)
            End If
            Return Tds.Concat(tokens.ToArray, Tds.Done(0, 0, 0))
        Catch ex As TdsException
            Return Tds.Concat(tokens.ToArray, Tds.Error(ex.Number, 16, ex.Message), Tds.Done(2, 0, 0))
        Catch ex As SqliteException
            Dim m = Message(ex)
            Dim number = If(m.Contains("no such table"), 208, If(m.Contains("no such column"), 207, If(m.Contains("syntax error"), 102,
                         If(m.Contains("UNIQUE"), 2627, If(m.Contains("NOT NULL"), 515, 50000)))))
            Return Tds.Concat(tokens.ToArray, Tds.Error(number, 16, m), Tds.Done(2, 0, 0))
        End Try
    End Function

    Private Shared Function Message(ByVal ex As SqliteException) As String
        Dim lines = ex.Message.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Return lines(lines.Length - 1).Trim
    End Function

    Private Sub Statements(ByVal sql As String, ByVal params As Dictionary(Of String, Object), ByVal tokens As MemoryStream)
        ' waitfor delay 'hh:mm:ss' waits, and an attention ends the wait.
        sql = Rx("\bwaitfor\s+delay\s+'([^']*)'\s*;?").Replace(sql, Function(m)
                                                                            ' The wait runs while the replacement string is
                                                                            ' built, so it happens before any statement of the
                                                                            ' batch, wherever WAITFOR stands. SQL Server waits
                                                                            ' at that point in the batch instead.
                                                                            Dim until = Now + TimeSpan.Parse(m.Groups(1).Value)
                                                                            While Now < until AndAlso Not Cancelled
                                                                                Threading.Thread.Sleep(20)
                                                                            End While
                                                                            Return ""
                                                                        End Function)
        sql = Rx("\bbegin\s+tran(saction)?\b").Replace(sql, "BEGIN TRANSACTION")
        sql = Rx("\b(commit|rollback)\s+tran(saction)?\b").Replace(sql, "$1")
        sql = Rx("(?<![\w'])N'").Replace(sql, "'")
        ' T-SQL needs no semicolons between statements; SQLite does.
        sql = Rx("(\r?\n\s*)(?=(insert|update|delete|select|create|drop|alter|begin|commit|rollback)\b)").Replace(sql, ";$1")
        If sql.Trim.Trim(";"c) = "" OrElse Cancelled Then Exit Sub
        If sql.IndexOf("sys.databases", StringComparison.OrdinalIgnoreCase) >= 0 Then
            Run("DELETE FROM sys.databases")
            Dim i = 0
            For Each name In c_server.Databases
                i += 1
                Run("INSERT INTO sys.databases VALUES ('" & name.Replace("'", "''") & "', " & i & ")")
            Next
        End If
        Using cmd As New SqliteCommand(sql, c_db)
            If params IsNot Nothing Then
                For Each p In params
                    cmd.Parameters.AddWithValue(p.Key, If(TypeOf p.Value Is Date, CDate(p.Value).ToString("yyyy-MM-dd HH:mm:ss.fff"), p.Value))
                Next
            End If
            Using r = cmd.ExecuteReader()
                Do
                    If r.FieldCount > 0 Then ResultSet(r, tokens)
                Loop While r.NextResult()
                If r.RecordsAffected >= 0 AndAlso Not c_nocount Then
                    Dim done = Tds.Done(&H11, &HC3, r.RecordsAffected)
                    tokens.Write(done, 0, done.Length)
                End If
            End Using
        End Using
    End Sub

    Private Sub ResultSet(ByVal r As SqliteDataReader, ByVal tokens As MemoryStream)
        Dim rows As New List(Of Object())
        While r.Read()
            Dim v(r.FieldCount - 1) As Object
            r.GetValues(v)
            rows.Add(v)
        End While
        Dim names As New List(Of String)
        Dim types As New List(Of Tds.ColumnType)
        For i = 0 To r.FieldCount - 1
            names.Add(r.GetName(i))
            Dim values = rows.Select(Function(x) x(i)).Where(Function(x) x IsNot Nothing AndAlso Not TypeOf x Is DBNull).ToList
            Dim declared = r.GetDataTypeName(i).ToUpper
            ' The TDS type comes from the values returned, not from a declared column type, so the
            ' same query can change type with its data. Integers 5 and 7 give Int4, while adding
            ' 3000000000 gives Int8, unlike SQL Server's fixed column types.
            If values.Any(Function(x) TypeOf x Is String) Then
                types.Add(Tds.ColumnType.Text)
            ElseIf values.Any(Function(x) TypeOf x Is Byte()) Then
                types.Add(Tds.ColumnType.Binary)
            ElseIf values.Any(Function(x) TypeOf x Is Date) Then
                types.Add(Tds.ColumnType.DateTime)
            ElseIf values.Any(Function(x) TypeOf x Is Double OrElse TypeOf x Is Single OrElse TypeOf x Is Decimal) Then
                types.Add(Tds.ColumnType.Float)
            ElseIf values.Count > 0 Then
                types.Add(If(values.All(Function(x) Convert.ToInt64(x) >= Integer.MinValue AndAlso Convert.ToInt64(x) <= Integer.MaxValue), Tds.ColumnType.Int4, Tds.ColumnType.Int8))
            ElseIf declared.Contains("INT") Then
                types.Add(Tds.ColumnType.Int4)
            ElseIf declared.Contains("REAL") OrElse declared.Contains("FLOA") OrElse declared.Contains("DOUB") Then
                types.Add(Tds.ColumnType.Float)
            ElseIf declared.Contains("DATE") Then
                types.Add(Tds.ColumnType.DateTime)
            ElseIf declared.Contains("BLOB") OrElse declared.Contains("BINARY") OrElse declared.Contains("IMAGE") Then
                types.Add(Tds.ColumnType.Binary)
            Else
                types.Add(Tds.ColumnType.Text)
            End If
        Next
        Dim meta = Tds.ColMetadata(names, types)
        tokens.Write(meta, 0, meta.Length)
        For Each v In rows
            Dim row = Tds.Row(v, types)
            tokens.Write(row, 0, row.Length)
        Next
        Dim done = Tds.Done(If(c_nocount, &H1US, &H11US), &HC1, rows.Count)
        tokens.Write(done, 0, done.Length)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        c_db.Dispose()
    End Sub
End Class

Friend Class TdsException
    Inherits Exception
    Public ReadOnly Number As Integer
    Public Sub New(ByVal number As Integer, ByVal message As String)
        MyBase.New(message)
        Me.Number = number
    End Sub
End Class
