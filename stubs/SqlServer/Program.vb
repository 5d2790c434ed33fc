' Stand-in for Microsoft SQL Server: a small TDS listener on 127.0.0.1 that runs the SQL of
' System.Data.SqlClient on PostgreSQL. Usage: SqlServer [port]   (default 14330)
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Module Program
    Sub Main(args As String())
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        Dim port = If(args.Length > 0, Integer.Parse(args(0)), 14330)
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:{0}", port)
        Dim count = 0
        Do
            Dim client = listener.AcceptTcpClient()
            client.NoDelay = True
            count += 1
            Dim session As New Session(client, count)
            Dim thread As New Thread(AddressOf session.Run) With {.IsBackground = True}
            thread.Start()
        Loop
    End Sub
End Module
