' Stands in for SQL Server: listens on 127.0.0.1 and serves each client connection on its own thread.
' "SqlServer.exe --load file.sql ..." instead sends GO-separated scripts through the listener.

Public Module Program
    Public Function Setting(key As String, fallback As String) As String
        Dim v = Configuration.ConfigurationManager.AppSettings(key)
        Return If(String.IsNullOrEmpty(v), fallback, v)
    End Function

    Public Function PgConnection(db As String) As String
        Return "Host=" & Setting("PgHost", "127.0.0.1") & ";Port=" & Setting("PgPort", "5433") & ";Username=" & Setting("PgUser", "postgres") &
            ";Password=" & Setting("PgPassword", "") & ";Database=" & db & ";Enlist=false"
    End Function

    Public Function Main(args As String()) As Integer
        Dim port = CInt(Setting("Port", "1433"))
        If args.Length > 0 AndAlso args(0) = "--load" Then
            Return Load(args.Skip(1), "Data Source=127.0.0.1," & port & ";Initial Catalog=" & Setting("Database", "posbackoffice") & ";User ID=sa;Password=x;Pooling=false")
        End If
        ' Listens on the loopback address only, while SQL Server can also take connections from
        ' other machines.
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & port)
        Dim spid = 50
        Do
            Dim c = listener.AcceptTcpClient()
            spid += 1
            Dim s As New Session(c, spid)
            Dim th As New Threading.Thread(AddressOf s.Run) With {.IsBackground = True}
            th.Start()
        Loop
    End Function

    Private Function Load(files As IEnumerable(Of String), conString As String) As Integer
        Using con As New SqlClient.SqlConnection(conString)
            con.Open()
            For Each f In files
                Dim n = 0
                For Each batch In Regex.Split(File.ReadAllText(f), "^\s*GO\s*;?\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                    n += 1
                    If batch.Trim() = "" Then Continue For
                    Try
                        Using cmd As New SqlClient.SqlCommand(batch, con)
                            cmd.ExecuteNonQuery()
                        End Using
                    Catch ex As SqlClient.SqlException
                        Console.Error.WriteLine(f & ", batch " & n & ": " & ex.Message)
                        Return 1
                    End Try
                Next
                Console.WriteLine("loaded " & f)
            Next
        End Using
        Return 0
    End Function
End Module
