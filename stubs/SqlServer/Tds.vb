' Stand-in for Microsoft SQL Server (see Program.vb): TDS packets, tokens and values.
Friend Module Tds
    Public Function ReadExactly(ByVal s As Stream, ByVal count As Integer) As Byte()
        Dim b(count - 1) As Byte
        Dim got = 0
        While got < count
            Dim n = s.Read(b, got, count - got)
            If n = 0 Then Throw New EndOfStreamException
            got += n
        End While
        Return b
    End Function

    ''' <summary>A whole message: its packets joined until the end-of-message bit.</summary>
    Public Function ReadMessage(ByVal s As Stream) As KeyValuePair(Of Byte, Byte())
        Dim ms As New MemoryStream
        Dim type As Byte
        Do
            Dim h = ReadExactly(s, 8)
            type = h(0)
            Dim body = ReadExactly(s, (CInt(h(2)) << 8 Or h(3)) - 8)
            ms.Write(body, 0, body.Length)
            If (h(1) And 1) = 1 Then Exit Do
        Loop
        Return New KeyValuePair(Of Byte, Byte())(type, ms.ToArray)
    End Function

    ''' <summary>
    ''' Bytes 4 and 5 of each packet header stay zero here, whereas SQL Server puts its session id
    ''' there in every reply packet.
    ''' </summary>
    Public Sub WriteMessage(ByVal s As Stream, ByVal type As Byte, ByVal data As Byte(), ByVal packetSize As Integer)
        Dim pos = 0
        Dim id As Byte = 1
        Do
            Dim n = Math.Min(packetSize - 8, data.Length - pos)
            Dim p(n + 7) As Byte
            p(0) = type : p(1) = If(pos + n >= data.Length, CByte(1), CByte(0))
            p(2) = CByte((n + 8) >> 8) : p(3) = CByte((n + 8) And &HFF) : p(6) = id
            Array.Copy(data, pos, p, 8, n)
            s.Write(p, 0, p.Length)
            pos += n : id = CByte((id + 1) Mod 256)
        Loop While pos < data.Length
        s.Flush()
    End Sub

    Public Function Concat(ByVal ParamArray parts As Byte()()) As Byte()
        Return parts.SelectMany(Function(p) p).ToArray
    End Function

    Private Function Token(ByVal write As Action(Of BinaryWriter)) As Byte()
        Dim ms As New MemoryStream
        Using w As New BinaryWriter(ms)
            write(w)
        End Using
        Return ms.ToArray
    End Function

    Private Sub BVarchar(ByVal w As BinaryWriter, ByVal s As String)
        w.Write(CByte(s.Length))
        w.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    ''' <summary>A token with a two-byte length before its body.</summary>
    Private Function Sized(ByVal type As Byte, ByVal body As Byte()) As Byte()
        Return Concat(New Byte() {type}, BitConverter.GetBytes(CUShort(body.Length)), body)
    End Function

    Public Function Done(ByVal status As UShort, ByVal curCmd As UShort, ByVal count As Long) As Byte()
        Return Token(Sub(w)
                         w.Write(CByte(&HFD)) : w.Write(status) : w.Write(curCmd) : w.Write(count)
                     End Sub)
    End Function

    ''' <summary>
    ''' The server name is always STANDIN and the line number always 1. SQL Server reports its own
    ''' server name and the line of the statement that failed.
    ''' </summary>
    Public Function [Error](ByVal number As Integer, ByVal cls As Byte, ByVal message As String) As Byte()
        Return Sized(&HAA, Token(Sub(w)
                                     w.Write(number) : w.Write(CByte(1)) : w.Write(cls)
                                     w.Write(CUShort(message.Length)) : w.Write(Encoding.Unicode.GetBytes(message))
                                     BVarchar(w, "STANDIN") : BVarchar(w, "") : w.Write(1)
                                 End Sub))
    End Function

    Public Function EnvChange(ByVal type As Byte, ByVal newValue As String, ByVal oldValue As String) As Byte()
        Return Sized(&HE3, Token(Sub(w)
                                     w.Write(type) : BVarchar(w, newValue) : BVarchar(w, oldValue)
                                 End Sub))
    End Function

    ''' <summary>SQL_Latin1_General_CP1_CI_AS.</summary>
    Public ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Public Function CollationChange() As Byte()
        Return Sized(&HE3, Concat(New Byte() {7, 5}, Collation, New Byte() {0}))
    End Function

    Public Function LoginAck() As Byte()
        Return Sized(&HAD, Token(Sub(w)
                                     w.Write(CByte(1)) : w.Write(New Byte() {&H74, 0, 0, 4})
                                     BVarchar(w, "Microsoft SQL Server") : w.Write(New Byte() {15, 0, 7, &HD0})
                                 End Sub))
    End Function

    Public Enum ColumnType
        Int4
        Int8
        Float
        DateTime
        Text
        Binary
    End Enum

    ''' <summary>
    ''' Every Text column is announced as nvarchar(max) with the one fixed collation, and every
    ''' Binary column as varbinary(max), and each column gets the same nullable flag. SQL Server
    ''' announces each column's declared type, length and collation, and sets nullability per
    ''' column.
    ''' </summary>
    Public Function ColMetadata(ByVal names As List(Of String), ByVal types As List(Of ColumnType)) As Byte()
        Return Token(Sub(w)
                         w.Write(CByte(&H81)) : w.Write(CUShort(names.Count))
                         For i = 0 To names.Count - 1
                             w.Write(0) : w.Write(CUShort(1))
                             Select Case types(i)
                                 Case ColumnType.Int4 : w.Write(New Byte() {&H26, 4})
                                 Case ColumnType.Int8 : w.Write(New Byte() {&H26, 8})
                                 Case ColumnType.Float : w.Write(New Byte() {&H6D, 8})
                                 Case ColumnType.DateTime : w.Write(New Byte() {&H6F, 8})
                                 Case ColumnType.Text : w.Write(New Byte() {&HE7, &HFF, &HFF}) : w.Write(Collation)
                                 Case ColumnType.Binary : w.Write(New Byte() {&HA5, &HFF, &HFF})
                             End Select
                             BVarchar(w, names(i))
                         Next
                     End Sub)
    End Function

    Public Function Row(ByVal values As Object(), ByVal types As List(Of ColumnType)) As Byte()
        Return Token(Sub(w)
                         w.Write(CByte(&HD1))
                         For i = 0 To values.Length - 1
                             Dim v = values(i)
                             Dim isNull = v Is Nothing OrElse TypeOf v Is DBNull
                             Select Case types(i)
                                 Case ColumnType.Int4
                                     If isNull Then w.Write(CByte(0)) Else w.Write(CByte(4)) : w.Write(Convert.ToInt32(v))
                                 Case ColumnType.Int8
                                     If isNull Then w.Write(CByte(0)) Else w.Write(CByte(8)) : w.Write(Convert.ToInt64(v))
                                 Case ColumnType.Float
                                     If isNull Then w.Write(CByte(0)) Else w.Write(CByte(8)) : w.Write(Convert.ToDouble(v))
                                 Case ColumnType.DateTime
                                     If isNull Then
                                         w.Write(CByte(0))
                                     Else
                                         Dim dt = Convert.ToDateTime(v)
                                         w.Write(CByte(8)) : w.Write(CInt((dt.Date - New Date(1900, 1, 1)).TotalDays))
                                         w.Write(CUInt(Math.Round(dt.TimeOfDay.TotalMilliseconds * 0.3)))
                                     End If
                                 Case Else
                                     If isNull Then
                                         w.Write(ULong.MaxValue)
                                     Else
                                         Dim b = If(TypeOf v Is Byte(), DirectCast(v, Byte()), Encoding.Unicode.GetBytes(Convert.ToString(v)))
                                         w.Write(CULng(b.Length))
                                         If b.Length > 0 Then w.Write(b.Length) : w.Write(b)
                                         w.Write(0)
                                     End If
                             End Select
                         Next
                     End Sub)
    End Function

    ''' <summary>Reads one RPC parameter: its TYPE_INFO, then its value.</summary>
    Public Function ReadValue(ByVal d As Byte(), ByRef pos As Integer) As Object
        ' Decimal and numeric parameters come back as Double here, and any type outside the two
        ' lists below throws. SQL Server accepts more parameter types, among them xml and
        ' table-valued ones.
        Dim type = d(pos) : pos += 1
        Select Case type
            Case &H26, &H68, &H6D, &H6F, &H24, &H6A, &H6C, &H2A, &H28
                Dim scale As Integer = 0
                If type = &H6A OrElse type = &H6C Then
                    pos += 1 : scale = d(pos + 1) : pos += 2
                ElseIf type = &H2A Then
                    scale = d(pos) : pos += 1
                ElseIf type <> &H28 Then
                    pos += 1
                End If
                Dim len = d(pos) : pos += 1
                If len = 0 Then Return DBNull.Value
                Dim v = d.Skip(pos).Take(len).ToArray : pos += len
                Select Case type
                    Case &H26 : Return If(len = 1, CLng(v(0)), If(len = 2, CLng(BitConverter.ToInt16(v, 0)), If(len = 4, CLng(BitConverter.ToInt32(v, 0)), BitConverter.ToInt64(v, 0))))
                    Case &H68 : Return CLng(v(0))
                    Case &H6D : Return If(len = 4, CDbl(BitConverter.ToSingle(v, 0)), BitConverter.ToDouble(v, 0))
                    Case &H6F
                        If len = 4 Then Return New Date(1900, 1, 1).AddDays(BitConverter.ToUInt16(v, 0)).AddMinutes(BitConverter.ToUInt16(v, 2))
                        Return New Date(1900, 1, 1).AddDays(BitConverter.ToInt32(v, 0)).AddMilliseconds(BitConverter.ToUInt32(v, 4) / 0.3)
                    Case &H24 : Return New Guid(v).ToString
                    Case &H28 : Return New Date(1, 1, 1).AddDays(v(0) Or CInt(v(1)) << 8 Or CInt(v(2)) << 16)
                    Case &H2A
                        Dim t As Long = 0
                        For i = len - 4 To 0 Step -1
                            t = (t << 8) Or v(i)
                        Next
                        Dim days = v(len - 3) Or CInt(v(len - 2)) << 8 Or CInt(v(len - 1)) << 16
                        Return New Date(1, 1, 1).AddDays(days).AddTicks(CLng(t * Math.Pow(10, 7 - scale)))
                    Case Else
                        Dim m As Decimal = 0
                        For i = len - 1 To 1 Step -1
                            m = m * 256 + v(i)
                        Next
                        m /= CDec(Math.Pow(10, scale))
                        Return CDbl(If(v(0) = 0, -m, m))
                End Select
            Case &HE7, &HEF, &HA7, &HAF, &HA5, &HAD
                Dim maxLen = BitConverter.ToUInt16(d, pos) : pos += 2
                Dim isText = type <> &HA5 AndAlso type <> &HAD
                If isText Then pos += 5
                Dim data As Byte()
                If maxLen = &HFFFF Then
                    Dim total = BitConverter.ToUInt64(d, pos) : pos += 8
                    If total = ULong.MaxValue Then Return DBNull.Value
                    Dim ms As New MemoryStream
                    Do
                        Dim chunk = BitConverter.ToInt32(d, pos) : pos += 4
                        If chunk = 0 Then Exit Do
                        ms.Write(d, pos, chunk) : pos += chunk
                    Loop
                    data = ms.ToArray
                Else
                    Dim len = BitConverter.ToUInt16(d, pos) : pos += 2
                    If len = &HFFFF Then Return DBNull.Value
                    data = d.Skip(pos).Take(len).ToArray : pos += len
                End If
                If Not isText Then Return data
                Return If(type = &HE7 OrElse type = &HEF, Encoding.Unicode.GetString(data), Encoding.GetEncoding(1252).GetString(data))
            Case Else
                Throw New NotSupportedException("parameter type 0x" & Hex(type))
        End Select
    End Function
End Module
