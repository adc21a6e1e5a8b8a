' Stand-in for SQL Server (not on this machine): starts the TDS server and the SQL Browser
' answer for instance SQLEXPRESS on this machine, over SQLite databases in a data folder.
'   mono SqlServer.exe <data folder> [tcp port, default 1433]
Module Program
    Sub Main(ByVal args As String())
        If args.Length < 1 Then
            Console.Error.WriteLine("usage: SqlServer.exe <data folder> [tcp port]")
            Environment.Exit(2)
        End If
        Dim server As New Server(args(0), If(args.Length > 1, CInt(args(1)), Server.DefaultPort))
        server.Start()
        Console.WriteLine("SQL Server stand-in: instance SQLEXPRESS on 127.0.0.1," & server.Port & ", data in " & args(0))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
