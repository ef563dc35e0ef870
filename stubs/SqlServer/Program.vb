' Part of the stand-in for Microsoft SQL Server: listens for TDS clients on 127.0.0.1 and serves
' each connection on its own thread with its own engine session on PostgreSQL.
' Settings: --port or SQLSTANDIN_PORT (14330); --pg or SQLSTANDIN_PG (the PostgreSQL connection
' string; its Database is replaced by the login's database, lower-cased, or postgres for master).
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module Program
    Sub Main(ByVal args As String())
        Dim port = Setting(args, "--port", "SQLSTANDIN_PORT", "14330")
        Dim pg = Setting(args, "--pg", "SQLSTANDIN_PG", "Host=127.0.0.1;Port=54330;Username=postgres;Database=postgres")
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(port))
        listener.Start()
        Console.WriteLine("listening on 127.0.0.1:" & port)
        Dim spid = 50
        Do
            Dim client = listener.AcceptTcpClient()
            client.NoDelay = True
            spid = If(spid >= 32000, 51, spid + 1)
            Dim connection As New TdsConnection(client, pg, spid)
            Dim thread As New Thread(AddressOf connection.Run) With {.IsBackground = True}
            thread.Start()
        Loop
    End Sub

    Private Function Setting(ByVal args As String(), ByVal name As String, ByVal variable As String, ByVal fallback As String) As String
        Dim i = Array.IndexOf(args, name)
        If i >= 0 AndAlso i + 1 < args.Length Then Return args(i + 1)
        Dim value = Environment.GetEnvironmentVariable(variable)
        Return If(String.IsNullOrEmpty(value), fallback, value)
    End Function
End Module
