Imports GallaTor.FastSerializer
Imports Lordaren.Core.Data
Imports Lordaren.Data
Imports Lordaren.Progs.Objets.Security

<Collection("Database")>
Public Class DataLayerTests

    <Fact>
    Public Sub NewInstance_OneCachedWorkerPerDatabase()
        ' One worker is cached per database id, so the Ede factory and the generic factory with
        ' EdeNew return the same object. Its host and port come from the settings store registered
        ' by the fixture.
        Dim ede = NewEdeDataWorker.NewInstance()
        Assert.Same(ede, NewLordarenDataWorker.NewInstance(LordarenDatabases.EdeNew))
        Assert.Equal(LordarenDatabases.EdeNew, ede.DbId)
        Assert.NotSame(ede, NewInterServicesDataWorker.NewInstance())
        Assert.Equal("EdeNew", ede.DatabaseName)
        Assert.Equal(LocalDbSettingsStore.Port, ede.ServerPort)
        Assert.Equal(LocalDbSettingsStore.Host, ede.ServerNameOrIp)
        ' A worker with a hand-set connection string takes its server from the "Server=" part and
        ' reports port 0 when none is given.
        Dim bare As New WorkerDeTest() With {.ChaineConnexion = "Server=srv01;Database=Ede"}
        Assert.Equal("srv01", bare.ServerNameOrIp)
        Assert.Equal(0, bare.ServerPort)
    End Sub

    ''' <summary>A worker on a connection string that names its server without a port.</summary>
    Private Class WorkerDeTest
        Inherits NewLordarenDataWorker
    End Class

    <Fact>
    Public Sub MiscOdbcDataWorker_QueriesTheLocalDatabase()
        Dim odbc = MiscOdbcDataWorker.NewInstance()
        ' The ODBC worker is a process-wide instance, so this connection string remains in place
        ' for any later user of it.
        odbc.ChaineConnexion = $"Driver={{MariaDB Unicode}};Server={LocalDbSettingsStore.Host};Port={LocalDbSettingsStore.Port};User=lordaren;Password=lordaren"
        Dim table = odbc.GetDataTable(Nothing, CommandType.Text, "SELECT Nom FROM progs.AUTH_APPLICATION WHERE CodeApplication = 'FACT'")
        Assert.Equal("Facturation", table.Rows.Cast(Of DataRow)().Single().Field(Of String)("Nom"))
    End Sub

    <Fact>
    Public Sub DataCheckers_PassAtTheirExpectedVersion()
        ' Each checker compares the version stored for its database with the version it expects,
        ' so the seed rows must hold exactly those versions.
        Assert.True(New NewEdeDataChecker().IsDatabaseVersionValid())
        Assert.True(New NewInterServicesDataChecker().IsDatabaseVersionValid())
        Assert.True(New NewElevageDataChecker().IsDatabaseVersionValid())
        Assert.True(New NewInfraElevageDataChecker().IsDatabaseVersionValid())
        Assert.True(New NewArsoeIpgDataChecker().IsDatabaseVersionValid())
        Assert.True(New NewArsoeIpg2DataChecker().IsDatabaseVersionValid())
        Assert.True(New NewArsoePerfDataChecker().IsDatabaseVersionValid())
        Assert.True(New NewArsoeCpbDataChecker().IsDatabaseVersionValid())
    End Sub

    <Fact>
    Public Sub DataChecker_FailsAtAnotherVersion()
        Using connection As New MySqlConnector.MySqlConnection($"Server={LocalDbSettingsStore.Host};Port={LocalDbSettingsStore.Port};User ID=lordaren;Password=lordaren")
            connection.Open()
            ' The version is changed only for the duration of the assertion. The value restored in
            ' Finally must be the one the Ede checker accepts, or
            ' DataCheckers_PassAtTheirExpectedVersion would fail afterwards.
            Dim cmd As New MySqlConnector.MySqlCommand("UPDATE sqlserver.extended_properties SET value = '40' WHERE database_name = 'EdeNew' AND name = 'DB_Version'", connection)
            cmd.ExecuteNonQuery()
            Try
                Assert.False(New NewEdeDataChecker().IsDatabaseVersionValid())
            Finally
                cmd.CommandText = "UPDATE sqlserver.extended_properties SET value = '41' WHERE database_name = 'EdeNew' AND name = 'DB_Version'"
                cmd.ExecuteNonQuery()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Applications_ByCodeAndId_ExistenceListAndUse()
        ' Lookups work by code or by id, and both give Nothing when nothing matches.
        ' ApplicationExists follows the same rule.
        Dim app = LordarenApplication.GetApplication("GESTIPG")
        Assert.Equal(1, app.IdApplication)
        Assert.Equal("Gestion IPG", app.Nom)
        Assert.Equal("FACT", LordarenApplication.GetApplication(2).CodeApplication)
        Assert.Null(LordarenApplication.GetApplication("INCONNUE"))
        Assert.Null(LordarenApplication.GetApplication(99))
        Assert.True(LordarenApplication.ApplicationExists("FACT"))
        Assert.False(LordarenApplication.ApplicationExists(99))
        Assert.Equal(3, LordarenApplicationCollection.Load().Count)
        ' IsUsed and EstUtilise both report whether anything refers to the application. The seeded
        ' VIDE application has no such reference.
        Assert.True(LordarenApplication.IsUsed(app))
        Assert.True(LordarenApplication.GetApplication(2).EstUtilise)
        Assert.False(LordarenApplication.IsUsed(LordarenApplication.GetApplication("VIDE")))
    End Sub

    <Fact>
    Public Sub Application_SerializedReadsBackEqual()
        Dim app = LordarenApplication.GetApplication(1)
        Using stream As New IO.MemoryStream()
            ' The stream is rewound before reading, because the reader starts at the current
            ' position. The round trip keeps id, name and code, and Reload succeeds on the copy
            ' from its deserialized key.
            Call New SerializationWriter(stream).WriteObject(app)
            stream.Position = 0
            Dim copy = DirectCast(New SerializationReader(stream).ReadObject(), LordarenApplication)
            Assert.Equal(app.IdApplication, copy.IdApplication)
            Assert.Equal(app.Nom, copy.Nom)
            Assert.Equal(app.CodeApplication, copy.CodeApplication)
            Assert.True(copy.Reload())
            Assert.Equal("Gestion IPG", copy.Nom)
        End Using
    End Sub

End Class
