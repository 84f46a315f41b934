' Stand-in for the framework's GallaTor.Data.SqlServer.SqlServerWorker. SQL Server does not run
' here: a connection string in SQL Server form (Server=host,port;User=…;Pwd=…) opens a MariaDB
' connection through MySqlConnector, where each SQL Server schema is a database of that name.
' The SqlParameters are carried over by name, value and direction.
Imports System.Data.Common
Imports MySqlConnector

Namespace GallaTor.Data.SqlServer
    Public MustInherit Class SqlServerWorker
        Inherits DBWorker

        Protected Sub New(sCnxString As String, sDatabaseName As String, schema As String)
            MyBase.New(sCnxString, sDatabaseName, schema)
        End Sub

        Protected Overrides Function OpenConnection() As DbConnection
            Dim source As New DbConnectionStringBuilder() With {.ConnectionString = ChaineConnexion}
            Dim server = Serveur.Split(","c)
            Dim target As New MySqlConnectionStringBuilder() With {
                .Server = server(0),
                .Port = If(server.Length > 1, CUInt(server(1)), 3306UI),
                .UserID = If(source.ContainsKey("User"), CStr(source("User")), ""),
                .Password = If(source.ContainsKey("Pwd"), CStr(source("Pwd")), "")
            }
            Dim connection As New MySqlConnection(target.ConnectionString)
            connection.Open()
            Return connection
        End Function

        Protected Overrides Function CreateCommand(connection As DbConnection, commandType As CommandType, commandText As String, parameters As DbParameter()) As DbCommand
            Dim cmd As New MySqlCommand(commandText, DirectCast(connection, MySqlConnection)) With {.CommandType = commandType}
            For Each p In parameters
                Dim value = If(p.Value, DBNull.Value)
                If TypeOf value Is [Enum] Then value = Convert.ToInt32(value)
                cmd.Parameters.Add(New MySqlParameter(p.ParameterName, value) With {.Direction = p.Direction})
            Next
            Return cmd
        End Function

        ''' <summary>A database-level property, kept in sqlserver.extended_properties.</summary>
        Protected Overrides Function ReadDatabaseProperty(name As String) As String
            Dim value = ExecuteScalar(CommandType.Text, "SELECT p.value FROM sqlserver.extended_properties p WHERE p.database_name = @db AND p.name = @name",
                                      New MySqlParameter("@db", DatabaseName), New MySqlParameter("@name", name))
            Return If(value Is Nothing OrElse TypeOf value Is DBNull, Nothing, CStr(value))
        End Function

    End Class
End Namespace
