' Stand-in for the SQL Server instance that holds BDPdv; it is not SQL Server. It listens for the
' part of TDS 7.2 that System.Data.SqlClient uses on 127.0.0.1 and hands every statement, turned into
' PostgreSQL by TSqlRunner, to a PostgreSQL server through Npgsql. Any login is accepted.
'
' Usage: SqlServerStandIn <PostgreSQL connection string> [port, 1433] [database, BDPdv] [T-SQL file...]
' The files are run in that database when the stand-in creates it.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Npgsql

Module Program

    Public PgConnectionString As String

    Function Main(args As String()) As Integer
        Text.Encoding.RegisterProvider(Text.CodePagesEncodingProvider.Instance)
        PgConnectionString = If(args.Length > 0, args(0), "Host=127.0.0.1;Username=postgres")
        Dim port As Integer = If(args.Length > 1, Integer.Parse(args(1)), 1433)
        Dim database As String = If(args.Length > 2, args(2), "BDPdv")

        If EnsureDatabase(database) Then
            Using cnn As NpgsqlConnection = OpenDatabase(database)
                Dim runner As New TSqlRunner(cnn)
                For Each file As String In args.Skip(3)
                    runner.Run(IO.File.ReadAllText(file), New List(Of NpgsqlParameter), New List(Of StatementResult))
                    Console.WriteLine("Loaded " & file & " into " & database)
                Next
            End Using
        End If

        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & port)
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim session As New TdsSession(client)
            Dim worker As New Thread(AddressOf session.Run)
            worker.IsBackground = True
            worker.Start()
        Loop
    End Function

    Private ReadOnly _createLock As New Object()

    ''' <summary>
    ''' Creates the PostgreSQL database for a SQL Server database name (folded to lower case, as
    ''' PostgreSQL folds unquoted names). Returns True when it was created now.
    ''' </summary>
    Public Function EnsureDatabase(name As String) As Boolean
        SyncLock _createLock
            Using cnn As NpgsqlConnection = OpenDatabase("postgres")
                Using cmd As New NpgsqlCommand("SELECT 1 FROM pg_database WHERE datname = @name", cnn)
                    cmd.Parameters.AddWithValue("name", name.ToLowerInvariant())
                    If cmd.ExecuteScalar() IsNot Nothing Then Return False
                End Using
                Using cmd As New NpgsqlCommand("CREATE DATABASE """ & name.ToLowerInvariant().Replace("""", """""") & """", cnn)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
            Return True
        End SyncLock
    End Function

    Public Function OpenDatabase(name As String) As NpgsqlConnection
        Dim builder As New NpgsqlConnectionStringBuilder(PgConnectionString)
        builder.Database = name.ToLowerInvariant()
        Dim cnn As New NpgsqlConnection(builder.ConnectionString)
        cnn.Open()
        Return cnn
    End Function

End Module
