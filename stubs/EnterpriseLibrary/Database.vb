' Stand-in for the Enterprise Library Data Access Application Block (Microsoft.Practices.EnterpriseLibrary.Data):
' Database and Sql.SqlDatabase run commands for real through the ADO.NET provider, here System.Data.SqlClient.
Namespace Microsoft.Practices.EnterpriseLibrary.Data

    ''' <summary>A database reached through one connection string; each call opens and closes its own connection.</summary>
    Public MustInherit Class Database
        Private ReadOnly connectionString As String
        Private ReadOnly factory As DbProviderFactory

        Protected Sub New(connectionString As String, factory As DbProviderFactory)
            Me.connectionString = connectionString
            Me.factory = factory
        End Sub

        Public Function GetSqlStringCommand(query As String) As DbCommand
            Dim command = factory.CreateCommand()
            command.CommandType = CommandType.Text
            command.CommandText = query
            Return command
        End Function

        Public Function ExecuteNonQuery(command As DbCommand) As Integer
            Using connection = Open(command)
                Return command.ExecuteNonQuery()
            End Using
        End Function

        Public Function ExecuteDataSet(command As DbCommand) As DataSet
            Dim result As New DataSet
            Using connection = Open(command), adapter = factory.CreateDataAdapter()
                adapter.SelectCommand = command
                adapter.Fill(result)
            End Using
            Return result
        End Function

        Private Function Open(command As DbCommand) As DbConnection
            Dim connection = factory.CreateConnection()
            connection.ConnectionString = connectionString
            connection.Open()
            command.Connection = connection
            Return connection
        End Function
    End Class

End Namespace

Namespace Microsoft.Practices.EnterpriseLibrary.Data.Sql

    ''' <summary>A SQL Server database: its commands are SqlCommands.</summary>
    Public Class SqlDatabase
        Inherits Microsoft.Practices.EnterpriseLibrary.Data.Database

        Public Sub New(connectionString As String)
            MyBase.New(connectionString, SqlClientFactory.Instance)
        End Sub
    End Class

End Namespace
