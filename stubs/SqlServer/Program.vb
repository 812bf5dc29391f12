' Stand-in for Microsoft SQL Server: a TDS server on 127.0.0.1 that hands the SQL to SQLite.
' Usage: SqlServerStandIn.exe <port> <data folder> <login> <password> <certificate.pfx> [schema.sql database]
' Each *.db file of the data folder is a database; the optional schema makes that database first.
Module Program
    Sub Main(ByVal args() As String)
        If args.Length < 5 Then
            Console.Error.WriteLine("usage: SqlServerStandIn <port> <data folder> <login> <password> <certificate.pfx> [schema.sql database]")
            Environment.Exit(2)
        End If
        Dim server As New TdsServer(CInt(args(0)), args(1), args(2), args(3), args(4))
        If args.Length >= 7 Then server.CreateDatabase(args(6), File.ReadAllText(args(5)))
        server.Start()
        Console.WriteLine("SQL Server stand-in on 127.0.0.1," & server.Port & ", data in " & args(1))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
