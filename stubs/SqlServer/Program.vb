' Stand-in for Microsoft SQL Server (which cannot be had here): a TDS 7.4 server on 127.0.0.1 that runs
' the program's T-SQL on PostgreSQL. Usage:
'   SqlServer [--port 14330] [--pg "Host=127.0.0.1;Port=5432;Username=elrivo;Password=elrivo"]
'   SqlServer load <CATALOG> <file.sql> [--server 127.0.0.1,14330]   (sends the file in GO batches)

Module Program
    ''' <summary>
    ''' Parses --name value options and positional words; with load it sends a script's GO-separated
    ''' batches through SqlClient and stops at the first failure, otherwise it listens on loopback
    ''' and runs each client's session on its own background thread.
    ''' </summary>
    Function Main(args As String()) As Integer
        Dim opt As New Dictionary(Of String, String)
        Dim pos As New List(Of String)
        Dim i = 0
        While i < args.Length
            If args(i).StartsWith("--") AndAlso i + 1 < args.Length Then
                opt(args(i).Substring(2)) = args(i + 1) : i += 2
            Else
                pos.Add(args(i)) : i += 1
            End If
        End While
        If pos.Count > 0 AndAlso pos(0) = "load" Then
            If pos.Count < 3 Then Console.Error.WriteLine("usage: SqlServer load CATALOG file.sql [--server host,port]") : Return 2
            Return Load(pos(1), pos(2), If(opt.GetValueOrDefault("server"), "127.0.0.1,14330"))
        End If
        Session.PgBase = If(opt.GetValueOrDefault("pg"), "Host=127.0.0.1;Port=5432;Username=elrivo;Password=elrivo")
        Dim port = CInt(If(opt.GetValueOrDefault("port"), "14330"))
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & port)
        Do
            Dim client = listener.AcceptTcpClient()
            client.NoDelay = True
            Dim th As New Threading.Thread(Sub()
                                               Using client
                                                   Call New Session(client.GetStream()).Run()
                                               End Using
                                           End Sub)
            th.IsBackground = True
            th.Start()
        Loop
    End Function

    Function Load(catalog As String, file As String, server As String) As Integer
        Dim cs = "Data Source=" & server & ";Initial Catalog=" & catalog & ";User ID=elrivo;Password=elrivo;Encrypt=False;Pooling=false"
        Dim batches = Regex.Split(IO.File.ReadAllText(file), "^[ \t]*GO[ \t]*\r?$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
        Using cn As New System.Data.SqlClient.SqlConnection(cs)
            cn.Open()
            Dim n = 0
            For Each b In batches
                n += 1
                If b.Trim() = "" Then Continue For
                Try
                    Using cmd As New System.Data.SqlClient.SqlCommand(b, cn)
                        cmd.CommandTimeout = 0
                        cmd.ExecuteNonQuery()
                    End Using
                Catch ex As System.Data.SqlClient.SqlException
                    Console.Error.WriteLine(file & ": batch " & n & " failed: " & ex.Message)
                    Console.Error.WriteLine(b.Trim())
                    Return 1
                End Try
            Next
            Console.WriteLine(file & ": " & n & " batches loaded into " & catalog)
        End Using
        Return 0
    End Function
End Module
