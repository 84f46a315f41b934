Imports System.IO
Imports GallaTor.Data
Imports GallaTor.Hosting
Imports Lordaren.Core.Data
Imports Microsoft.Extensions.DependencyInjection
Imports MySqlConnector

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Points every database id at the local MariaDB (LORDAREN_DB_HOST / LORDAREN_DB_PORT, by default
''' 127.0.0.1:3306), as a host's settings store does.
''' </summary>
Public Class LocalDbSettingsStore
    Implements IDbSettingsStore

    Public Shared ReadOnly Property Host As String = If(Environment.GetEnvironmentVariable("LORDAREN_DB_HOST"), "127.0.0.1")
    Public Shared ReadOnly Property Port As Integer = CInt(If(Environment.GetEnvironmentVariable("LORDAREN_DB_PORT"), "3306"))

    Public Function RetrieveDbSettings(dbId As DBId) As DbSettings Implements IDbSettingsStore.RetrieveDbSettings
        Return New DbSettings With {.Server = Host, .Port = Port, .Database = dbId.Name, .UserName = "lordaren", .Password = "lordaren"}
    End Function
End Class

''' <summary>
''' Does the host's part once for the whole run: registers the services, connects the data layer
''' and loads the rows of rows/*.sql before the first look-up (the library keeps process-wide caches).
''' </summary>
Public Class DatabaseFixture

    Public Sub New()
        Dim services As New ServiceCollection()
        services.AddSingleton(Of IDbSettingsStore, LocalDbSettingsStore)()
        services.AddSingleton(Of Lordaren.InterServices.Objets.ITiersLoader, TiersLoaderDeTest)()
        services.AddSingleton(Of Lordaren.Apps.GestIpg.GestIpgRuntimeSettings)()
        Dim provider = services.BuildServiceProvider()
        NewLordarenDataWorker.ConnectDIHost(provider)
        LegacyAppContext.Services = provider

        Dim cnx As New MySqlConnectionStringBuilder With {.Server = LocalDbSettingsStore.Host, .Port = CUInt(LocalDbSettingsStore.Port), .UserID = "lordaren", .Password = "lordaren"}
        Using connection As New MySqlConnection(cnx.ConnectionString)
            connection.Open()
            For Each script In Directory.GetFiles(Path.Combine(AppContext.BaseDirectory, "rows"), "*.sql").Order()
                Using cmd As New MySqlCommand(File.ReadAllText(script), connection)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

End Class

<CollectionDefinition("Database")>
Public Class DatabaseCollection
    Implements ICollectionFixture(Of DatabaseFixture)
End Class
