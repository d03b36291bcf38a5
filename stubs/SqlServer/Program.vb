' Stand-in for Microsoft SQL Server (stubs/SqlServer): entry point - command line, database set-up, TCP listener
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module Program
    ' Folder holding one SQLite file per database: <DataDir>/<NAME>.db
    Public DataDir As String

    Function Main(args As String()) As Integer
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: SqlServer <port> <datadir> [<DBNAME>=<file1.sql>[,<file2.sql>...]] ...")
            Return 2
        End If
        Dim port = Integer.Parse(args(0))
        DataDir = Path.GetFullPath(args(1))
        Directory.CreateDirectory(DataDir)
        For Each arg In args.Skip(2)
            Dim eq = arg.IndexOf("="c)
            If eq <= 0 Then
                Console.Error.WriteLine("bad argument (expected NAME=file.sql[,file.sql...]): " & arg)
                Return 2
            End If
            Try
                SqlBackend.CreateDatabase(arg.Substring(0, eq), arg.Substring(eq + 1).Split(","c))
            Catch ex As Exception
                Console.Error.WriteLine("cannot set up database " & arg.Substring(0, eq) & ": " & ex.Message)
                Return 1
            End Try
        Next

        ' Listens only on the loopback address, unlike SQL Server, which can accept TCP
        ' connections from other machines on its configured addresses.
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("listening on 127.0.0.1:" & port)
        Console.Out.Flush()
        Dim spid = 50
        Do
            Dim client = listener.AcceptTcpClient()
            spid += 1
            Dim t As New Thread(AddressOf New Session(client, spid).Run) With {.IsBackground = True}
            t.Start()
        Loop
    End Function
End Module
