' Stand-in for Microsoft SQL Server: a TDS server on 127.0.0.1 that hands the SQL to SQLite.
' Usage: SqlServerStandIn.exe <port> <data folder> <login> <password> <certificate.pfx> [database=script.sql,script.sql ...]
' Each *.db file of the data folder is a database; a database named on the command line is made
' from its scripts when it does not exist yet.
Module Program
    Sub Main(ByVal args() As String)
        If args.Length < 5 Then
            Console.Error.WriteLine("usage: SqlServerStandIn <port> <data folder> <login> <password> <certificate.pfx> [database=script.sql,...]")
            Environment.Exit(2)
        End If
        Dim server As New TdsServer(CInt(args(0)), args(1), args(2), args(3), args(4))
        For Each db In args.Skip(5)
            Dim parts = db.Split("="c)
            server.CreateDatabase(parts(0), String.Join(vbLf, parts(1).Split(","c).Select(Function(f) File.ReadAllText(f))))
        Next
        server.Start()
        Console.WriteLine("SQL Server stand-in on 127.0.0.1," & server.Port & ", data in " & args(1))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
