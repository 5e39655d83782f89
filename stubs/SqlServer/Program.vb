' Stand-in for SQL Server: a TDS server on 127.0.0.1 that runs the program's T-SQL on SQLite.
' Start: mono SqlServerStub.exe PORT DATABASE_FILE (a new file gets the schema, src/Schema.sql).
Public Module Program
    Sub Main(args() As String)
        Dim server As New TdsServer(CInt(args(0)), args(1))
        server.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & args(0))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
