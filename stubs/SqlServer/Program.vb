' Stand-in for SQL Server: listens on 127.0.0.1 at the port given as first argument and serves each
' client that speaks TDS (PRELOGIN, LOGIN7, SQL batch, RPC, transactions). It does no data work of
' its own: the login opens a PostgreSQL connection (second argument: host and port in Npgsql's
' form) and every procedure call runs the PostgreSQL function of that name.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Module Program

    Sub Main(args As String())
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        Dim listener As New TcpListener(IPAddress.Loopback, Integer.Parse(args(0)))
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & args(0))
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim session As New TdsSession(client, args(1))
            Dim worker As New Thread(AddressOf session.Run) With {.IsBackground = True}
            worker.Start()
        Loop
    End Sub

End Module
