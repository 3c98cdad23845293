' Stand-in for the host program's SQL Server. It listens on 127.0.0.1 and answers SqlClient's
' TDS requests for the host database's stored procedures from a DataSet kept in an XML file.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module Program

    ''' <summary>
    ''' Arguments: the port to listen on and the XML data file.
    ''' </summary>
    Public Function Main(ByVal args As String()) As Integer
        If args.Length <> 2 Then
            Console.Error.WriteLine("usage: SqlServer.exe PORT DATAFILE")
            Return 2
        End If

        Dim database As New HostDatabase(args(1))
        Dim listener As New TcpListener(IPAddress.Loopback, Integer.Parse(args(0)))
        listener.Start()
        Console.WriteLine("Listening on 127.0.0.1:" & args(0))

        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim session As New TdsSession(client, database)
            Dim worker As New Thread(AddressOf session.Run)
            worker.IsBackground = True
            worker.Start()
        Loop
    End Function

End Module
