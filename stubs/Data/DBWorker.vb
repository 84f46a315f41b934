' Stand-in for the framework's GallaTor.Data.DBWorker: the base of every data worker. It holds
' the connection string, the database name and the schema of one data source, and runs commands
' on the connection that a derived worker opens.
Imports System.Data.Common
Imports GallaTor.UI.Core

Namespace GallaTor.Data
    Public MustInherit Class DBWorker

        Protected Sub New(sCnxString As String, sDatabaseName As String, schema As String)
            ChaineConnexion = sCnxString
            DatabaseName = sDatabaseName
            Me.Schema = schema
        End Sub

        Public Property ChaineConnexion As String
        Public ReadOnly Property DatabaseName As String
        Public ReadOnly Property Schema As String

        ''' <summary>
        ''' The server part of the connection string ("host" or "host,port"), empty when it has none.
        ''' </summary>
        Public ReadOnly Property Serveur As String
            Get
                Dim builder As New DbConnectionStringBuilder()
                Try
                    builder.ConnectionString = ChaineConnexion
                Catch ex As ArgumentException
                    Return String.Empty
                End Try
                Dim value As Object = Nothing
                If builder.TryGetValue("Server", value) OrElse builder.TryGetValue("Data Source", value) Then Return CStr(value)
                Return String.Empty
            End Get
        End Property

        ''' <summary>Progress of the worker's queries.</summary>
        Public Event DataProcessing As EventHandler(Of DataProcessingEventArgs)

        Protected Overridable Function OpenConnection() As DbConnection
            Throw New NotSupportedException(DatabaseName & " : aucune connexion n'est disponible.")
        End Function

        Protected Overridable Function CreateCommand(connection As DbConnection, commandType As CommandType, commandText As String, parameters As DbParameter()) As DbCommand
            Dim cmd = connection.CreateCommand()
            cmd.CommandType = commandType
            cmd.CommandText = commandText
            cmd.Parameters.AddRange(parameters)
            Return cmd
        End Function

        ''' <summary>Runs the command and returns its rows; Nothing when it fails.</summary>
        Public Function GetDataTable(handler As EventHandler(Of DataProcessingEventArgs), commandType As CommandType, commandText As String, ParamArray parameters As DbParameter()) As DataTable
            Notify(handler, New DataProcessingEventArgs(commandText, 0, 0))
            Dim table As DataTable
            Try
                table = QueryTable(commandType, commandText, parameters)
            Catch ex As DbException
                UserMessage.MessageException(ex)
                Return Nothing
            End Try
            Notify(handler, New DataProcessingEventArgs(commandText, table.Rows.Count, table.Rows.Count))
            Return table
        End Function

        ''' <summary>Runs the query on the worker's connection and reads its rows into a table.</summary>
        Protected Overridable Function QueryTable(commandType As CommandType, commandText As String, parameters As DbParameter()) As DataTable
            Dim table As New DataTable()
            Using connection = OpenConnection(), cmd = CreateCommand(connection, commandType, commandText, parameters), reader = cmd.ExecuteReader()
                For i = 0 To reader.FieldCount - 1
                    table.Columns.Add(reader.GetName(i), reader.GetFieldType(i))
                Next
                While reader.Read()
                    Dim values(reader.FieldCount - 1) As Object
                    reader.GetValues(values)
                    table.Rows.Add(values)
                End While
            End Using
            Return table
        End Function

        ''' <summary>The first row of the command's result; Nothing when there is none or it fails.</summary>
        Public Function GetDataRow(commandType As CommandType, commandText As String, ParamArray parameters As DbParameter()) As DataRow
            Dim table = GetDataTable(Nothing, commandType, commandText, parameters)
            If table Is Nothing OrElse table.Rows.Count = 0 Then Return Nothing
            Return table.Rows(0)
        End Function

        Public Function ExecuteScalar(commandType As CommandType, commandText As String, ParamArray parameters As DbParameter()) As Object
            Using connection = OpenConnection(), cmd = CreateCommand(connection, commandType, commandText, parameters)
                Return cmd.ExecuteScalar()
            End Using
        End Function

        ''' <summary>Runs a command that returns no rows; a failure is reported in the result.</summary>
        Public Function ExecuteNonQuery(commandType As CommandType, commandText As String, ParamArray parameters As DbParameter()) As QueryResult
            Try
                Using connection = OpenConnection(), cmd = CreateCommand(connection, commandType, commandText, parameters)
                    cmd.ExecuteNonQuery()
                    Return New QueryResult(True, Nothing)
                End Using
            Catch ex As DbException
                Return New QueryResult(False, ex.Message)
            End Try
        End Function

        ''' <summary>The schema version held in the database property the worker names; Nothing without one.</summary>
        Public Function ReadDatabaseVersion() As String
            Dim name = FindDatabaseVersionPropertyName()
            If String.IsNullOrEmpty(name) Then Return Nothing
            Return ReadDatabaseProperty(name)
        End Function

        Protected Overridable Function ReadDatabaseProperty(name As String) As String
            Return Nothing
        End Function

        Private Sub Notify(handler As EventHandler(Of DataProcessingEventArgs), e As DataProcessingEventArgs)
            RaiseEvent DataProcessing(Me, e)
            If handler IsNot Nothing AndAlso (DataProcessingEvent Is Nothing OrElse Not DataProcessingEvent.GetInvocationList().Contains(handler)) Then handler(Me, e)
        End Sub

        ''' <summary>Name of the database property that holds the schema version ("" for none).</summary>
        Protected MustOverride Function FindDatabaseVersionPropertyName() As String

        ''' <summary>Name of the database property that holds the date of the schema update ("" for none).</summary>
        Protected MustOverride Function FindDatabaseUpdateDatePropertyName() As String

    End Class
End Namespace
