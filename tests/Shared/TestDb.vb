' Shared by the test projects that run against the SQL Server stand-in (linked into each of them).
Public Module TestDb
    ''' <summary>The stand-in's connection; POS_TEST_CONNECTION overrides it (e.g. another database).</summary>
    Public ReadOnly Property ConnectionString As String
        Get
            Dim s = Environment.GetEnvironmentVariable("POS_TEST_CONNECTION")
            Return If(String.IsNullOrEmpty(s), "Data Source=127.0.0.1,1433;Initial Catalog=posbackoffice;User ID=sa;Password=x", s)
        End Get
    End Property

    ''' <summary>Runs a batch of statements (test set-up: deletes and inserts).</summary>
    Public Sub Exec(sql As String)
        Using con As New SqlClient.SqlConnection(ConnectionString)
            con.Open()
            Using cmd As New SqlClient.SqlCommand(sql, con)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>The first table a query returns.</summary>
    Public Function Query(sql As String) As DataTable
        Dim ds As New DataSet
        Using da As New SqlClient.SqlDataAdapter(sql, ConnectionString)
            da.Fill(ds)
        End Using
        Return ds.Tables(0)
    End Function
End Module
