' Stand-in for the framework's GallaTor.Data.DBWorker: the base of every data worker. It holds
' the connection string, the database name and the schema of one data source.
Imports System.Data.Common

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

        ''' <summary>Name of the database property that holds the schema version ("" for none).</summary>
        Protected MustOverride Function FindDatabaseVersionPropertyName() As String

        ''' <summary>Name of the database property that holds the date of the schema update ("" for none).</summary>
        Protected MustOverride Function FindDatabaseUpdateDatePropertyName() As String

    End Class
End Namespace
