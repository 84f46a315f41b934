Imports GallaTor.Data
Imports GallaTor.Hosting
Imports Lordaren.Apps.GestIpg
Imports Lordaren.Authentication.Entities
Imports Lordaren.Core.Data
Imports Lordaren.Data
Imports Lordaren.Hosting
Imports Lordaren.InterServices.Objets
Imports Lordaren.Progs.Objets.Security
Imports Microsoft.Extensions.DependencyInjection

''' <summary>
''' A host's part, then a handful of look-ups through the library on the sample of sample.sql.
''' </summary>
Module Program

    ''' <summary>Every database id points at the local MariaDB.</summary>
    Private Class LocalDbSettingsStore
        Implements IDbSettingsStore

        Public Function RetrieveDbSettings(dbId As DBId) As DbSettings Implements IDbSettingsStore.RetrieveDbSettings
            Return New DbSettings With {.Server = If(Environment.GetEnvironmentVariable("LORDAREN_DB_HOST"), "127.0.0.1"),
                                        .Port = CInt(If(Environment.GetEnvironmentVariable("LORDAREN_DB_PORT"), "3306")),
                                        .Database = dbId.Name, .UserName = "lordaren", .Password = "lordaren"}
        End Function
    End Class

    ''' <summary>A tiers as the host loads it: its number set, then read from its latest row.</summary>
    Private Class HostTiers
        Inherits Tiers

        ''' <summary>
        ''' Only the number is set here. The other fields stay unset until Reload reads the row.
        ''' </summary>
        Public Sub New(numero As IdentifiantTiers)
            SetNumeroTiers(numero)
        End Sub
    End Class

    Private Class HostTiersLoader
        Implements ITiersLoader

        ''' <summary>
        ''' If Reload returns False, the caller gets Nothing, not a tiers with only its number set.
        ''' </summary>
        Public Function LoadTiers(numeroTiers As IdentifiantTiers) As Tiers Implements ITiersLoader.LoadTiers
            Dim t As New HostTiers(numeroTiers)
            Return If(t.Reload(), t, Nothing)
        End Function

        ''' <summary>
        ''' dtRech is ignored, so the result is the same as the one-argument overload (the latest
        ''' row).
        ''' </summary>
        Public Function LoadTiers(numeroTiers As IdentifiantTiers, dtRech As DateOnly) As Tiers Implements ITiersLoader.LoadTiers
            Return LoadTiers(numeroTiers)
        End Function

        ''' <summary>
        ''' dtRech and numDetenteur are both ignored and the latest row is returned.
        ''' </summary>
        Public Function LoadTiers(numeroTiers As IdentifiantTiers, dtRech As DateOnly, numDetenteur As String) As Tiers Implements ITiersLoader.LoadTiers
            Return LoadTiers(numeroTiers)
        End Function
    End Class

    Sub Main()
        Dim services As New ServiceCollection()
        ' Singletons, so each resolve returns one instance for the whole provider.
        services.AddSingleton(Of IDbSettingsStore, LocalDbSettingsStore)()
        ' The user's organisme is "67" and the allowed list is "67;68", separated by ";" as User
        ' expects. Entities tied to an organisme take their permissions from these values.
        services.AddSingleton(New GestIpgRuntimeSettings With {.User = New User With {.CdOrganisme = "67", .AllowedOrganismes = "67;68"}})
        services.AddSingleton(Of ITiersLoader, HostTiersLoader)()
        Dim provider = services.BuildServiceProvider()
        ' The provider has to reach both the new data worker and the legacy context before the
        ' first database look-up below. Those look-ups resolve their settings through it.
        NewLordarenDataWorker.ConnectDIHost(provider)
        LegacyAppContext.Services = provider

        Dim contexte = ContexteExecutionBuilder.GetContexte(SiteExecProg.Test, ModeExecProg.PreProduction, False, True)
        ' The context is set on LordarenOracleWorker before any look-up that may use it.
        LordarenOracleWorker.Contexte = contexte
        Console.WriteLine($"Contexte {contexte.Site}: publication {contexte.PublicationDirectory}")

        Console.WriteLine($"Base EdeNew à la version attendue : {New NewEdeDataChecker().IsDatabaseVersionValid()}")

        For Each app As LordarenApplication In LordarenApplicationCollection.Load()
            Console.WriteLine($"Application {app.IdApplication} {app.CodeApplication} : {app.Nom}")
        Next

        Dim user = RegisteredUser.GetUser("jdupont")
        Console.WriteLine($"Utilisateur {user} ({user.LibelleOrganismeNomCourt}), organismes autorisés : {user.AllowedOrganismesText}")

        Dim options = Comptabilite.GetComptabilite("CAB").GetOptions(Date.Today)
        Console.WriteLine($"Comptabilité CAB : logiciel {options.CodeLogiciel}, établissement MUSE {options.MuseCodeEtablissement}, Octagri {options.UsesOctagri}")

        Dim tiersOctagri = Tiers.LoadTiersCodeOctagri("OCT100")
        ' The formatted address is multi-line. Replacing each line break with ", " keeps the
        ' output on one console line.
        Console.WriteLine($"Tiers OCT100 : {tiersOctagri.LibelleTiersComplet} - {tiersOctagri.AdresseCompleteFormatted.Replace(Environment.NewLine, ", ")}")
        ' With ?., a tiers that has no Octagri company prints an empty denomination instead of
        ' throwing.
        Console.WriteLine($"Entreprise Octagri : {tiersOctagri.EntrepriseOctagri?.Denomination} {tiersOctagri.LienHttpOctagri}")
    End Sub

End Module
