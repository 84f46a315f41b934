Imports GallaTor.FastSerializer
Imports Lordaren.Authentication.Entities
Imports Lordaren.InterServices.Objets
Imports Lordaren.Progs.Objets.Security
Imports MySqlConnector
Imports DataModels = Lordaren.Authentication.DataModels

''' <summary>
''' Registered users, profiles, right types and organisations, against the rows of
''' rows/11_progs_security.sql and rows/20_dbo_organismes.sql.
''' </summary>
<Collection("Database")>
Public Class SecurityTests

    ''' <summary>
    ''' Builds an Application carrying only its AppId, which is all the profile and right lookups
    ''' below need from it.
    ''' </summary>
    Private Shared Function App(id As Integer) As Application
        Return New Application With {.Id = New ApplicationId With {.AppId = id}}
    End Function

    ''' <summary>
    ''' Opens a fresh connection to the local test server for each call and disposes it with Using.
    ''' It runs the text as one non-query command; the test below passes two statements separated by
    ''' semicolons.
    ''' </summary>
    Private Shared Sub Exec(sql As String)
        Using connection As New MySqlConnection($"Server={LocalDbSettingsStore.Host};Port={LocalDbSettingsStore.Port};User ID=lordaren;Password=lordaren")
            connection.Open()
            Call New MySqlCommand(sql, connection).ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Same write-rewind-read round trip as in the Octagri tests; the rewind is needed because the
    ''' writer leaves the position at the end.
    ''' </summary>
    Private Shared Function RoundTrip(Of T)(item As T) As T
        Using stream As New MemoryStream()
            Call New SerializationWriter(stream).WriteObject(item)
            stream.Position = 0
            Return DirectCast(New SerializationReader(stream).ReadObject(), T)
        End Using
    End Function

#Region "Registered users"

    <Fact>
    Public Sub User_ByIdentityAndById()
        ' The identity is trimmed and upper-cased before lookup: " jdupont " finds the stored
        ' JDUPONT.
        Dim user = RegisteredUser.GetUser(" jdupont ")
        Assert.Equal(1, user.IdUser)
        Assert.Equal("JDUPONT", user.WindowsIdentity)
        Assert.Equal("CA67", user.Domaine)
        Assert.Equal("JDU", user.NomCourt)
        Assert.Equal("DUPONT Jean", user.ToString())
        Assert.Equal("OCT-1", user.IdentifiantOctagri)
        Assert.True(user.Active)
        ' A missing domain reads as String.Empty.
        Assert.Equal(String.Empty, RegisteredUser.GetUser(2).Domaine)
        Assert.Null(RegisteredUser.GetUser("INCONNU"))
        ' The match is exact, not by prefix: "JDUP" finds nothing.
        Assert.Null(RegisteredUser.GetUser("JDUP"))
        Assert.Null(RegisteredUser.GetUser(""))
        ' Both empty and Nothing identities give Nothing, without throwing.
        Assert.Null(RegisteredUser.GetUser(CType(Nothing, String)))
        Assert.Null(RegisteredUser.GetUser(99))
    End Sub

    <Fact>
    Public Sub UserExists_ExactIdentityOrIdInDatabase()
        ' UserExists applies the same trimming and case rule as GetUser, so "jdupont " counts as
        ' existing.
        Assert.True(RegisteredUser.UserExists("jdupont "))
        Assert.False(RegisteredUser.UserExists("JDUP"))
        Assert.True(RegisteredUser.UserExists(3))
        Assert.False(RegisteredUser.UserExists(99))
    End Sub

    <Fact>
    Public Sub Users_AllOfAProfilAndAvailableForIt()
        Dim admin = Profil.GetProfil(10)
        ' Load() gives all three users.
        Assert.Equal(3, RegisteredUserCollection.Load().Count)
        ' Load(profil) gives only the profile's members.
        Assert.Equal({1}, RegisteredUserCollection.Load(admin).Select(Function(u) u.IdUser))
        ' LoadDispoForProfil gives the non-members, in the order {3, 2}, not by id.
        Assert.Equal({3, 2}, RegisteredUserCollection.LoadDispoForProfil(admin).Select(Function(u) u.IdUser))
    End Sub

    <Fact>
    Public Sub User_ProfilsAndUse()
        Dim user = RegisteredUser.GetUser(1)
        ' User 1 belongs to profiles 10 and 20, and NombreProfils gives their count.
        Assert.Equal({10, 20}, user.Profils.Select(Function(a) a.IdProfil))
        Assert.Equal(2, user.NombreProfils)
        ' IsUsed and EstUtilise answer the same question; user 3, who is in no profile, is not
        ' used.
        Assert.True(RegisteredUser.IsUsed(user))
        Assert.False(RegisteredUser.GetUser(3).EstUtilise)
    End Sub

    <Fact>
    Public Sub User_OrganisationAndAllowedOrganisations()
        Dim user = RegisteredUser.GetUser(1)
        Assert.Equal("67", user.CodeOrganisme)
        Assert.Equal("CA67", user.LibelleOrganismeNomCourt)
        Assert.Equal("Chambre d'agriculture du Bas-Rhin", user.LibelleOrganismeNomLong)
        ' The allowed organisations are joined with ";" in AllowedOrganismesText.
        Assert.Equal("67;68", user.AllowedOrganismesText)
        ' Empty column: no organisation, empty text. Unknown codes are left out.
        Assert.Empty(RegisteredUser.GetUser(2).AllowedOrganismes)
        Assert.Equal(String.Empty, RegisteredUser.GetUser(2).AllowedOrganismesText)
        Dim other = RegisteredUser.GetUser(3)
        ' User 3 has no main organisation: Organisme is Nothing and the labels are empty, yet it
        ' still has an allowed list.
        Assert.Null(other.Organisme)
        Assert.Equal(String.Empty, other.LibelleOrganismeNomCourt)
        Assert.Equal("68", other.AllowedOrganismesText)

        ' CodeOrganisme follows the Organisme property. Setting it gives "68", and clearing it
        ' gives String.Empty rather than Nothing.
        Dim created As New RegisteredUser() With {.Organisme = Organisme.GetOrganisme("68")}
        Assert.Equal("68", created.CodeOrganisme)
        created.Organisme = Nothing
        Assert.Equal(String.Empty, created.CodeOrganisme)
    End Sub

    <Fact>
    Public Sub UserExtensions_OrganisationAndAllowedOrganisations()
        Dim org = Organisme.GetOrganisme("67")
        ' Organisms are looked up by code; an empty or unknown code gives Nothing.
        Assert.Equal("C67", org.CodeComptabilite)
        Assert.Null(Organisme.GetOrganisme(""))
        Assert.Null(Organisme.GetOrganisme("99"))

        Dim user As New User With {.CdOrganisme = "68", .AllowedOrganismes = "67;;99;68"}
        Assert.Equal("CA68", user.GiveOrganisme().LibelleCourt)
        ' "67;;99;68" yields {67, 68}: the empty segment is skipped and unknown code 99 is
        ' dropped, and the order of the text is kept.
        Assert.Equal({"67", "68"}, user.GiveAllowedOrganismes().Select(Function(o) o.IdOrganisme))
        ' A Nothing user gives Nothing for the organisation and an empty list for allowed
        ' organisations, with no exception.
        Assert.Null(UserExtensions.GiveOrganisme(Nothing))
        Assert.Empty(UserExtensions.GiveAllowedOrganismes(Nothing))
        Assert.Empty((New User With {.AllowedOrganismes = ""}).GiveAllowedOrganismes())

        Dim fwUser As New GallaTor.Authorization.DataModels.User With {.CdOrganisme = "67", .AllowedOrganismes = "68"}
        ' The same helpers exist for the framework User type. Assert.Same shows that
        ' GetOrganisme("67") returns the same instance each time.
        Assert.Same(org, DataModels.GiveOrganisme(fwUser))
        Assert.Equal("68", DataModels.GiveAllowedOrganismes(fwUser).Single().IdOrganisme)
        Assert.Null(DataModels.GiveOrganisme(Nothing))
        Assert.Empty(DataModels.GiveAllowedOrganismes(New GallaTor.Authorization.DataModels.User()))
    End Sub

#End Region

#Region "Profiles"

    <Fact>
    Public Sub Profil_ByIdExistenceAndApplication()
        Dim admin = Profil.GetProfil(10)
        Assert.Equal("Administrateur", admin.NomProfil)
        Assert.Equal("Tous les droits", admin.Description)
        Assert.Equal("GESTIPG", admin.Application.CodeApplication)
        Assert.Equal("Gestion IPG", admin.NomApplication)
        ' A missing description reads as String.Empty.
        Assert.Equal(String.Empty, Profil.GetProfil(11).Description)
        Assert.Null(Profil.GetProfil(99))
        Assert.True(Profil.ProfilExists(11))
        Assert.False(Profil.ProfilExists(99))
    End Sub

    <Fact>
    Public Sub Profil_NameTakenOnlyByAnotherProfilOfItsApplication()
        ' The new profile takes CodeApplication 1 from App(1).
        Dim created As New Profil(App(1)) With {.NomProfil = "Administrateur"}
        Assert.Equal(1, created.CodeApplication)
        ' NomExists is True here because profile 10 of application 1 already has this name.
        Assert.True(Profil.NomExists(created))
        ' The same name in application 3 is free. An existing profile does not clash with its own
        ' row.
        Assert.False(Profil.NomExists(New Profil(App(3)) With {.NomProfil = "Administrateur"}))
        Assert.False(Profil.NomExists(Profil.GetProfil(10)))
    End Sub

    <Fact>
    Public Sub Profils_AllByApplicationByUserAndAvailable()
        Dim user = RegisteredUser.GetUser(1)
        Assert.Equal(3, ProfilCollection.Load().Count)
        ' Only profiles of application 1 are returned.
        Assert.Equal({10, 11}, ProfilCollection.Load(App(1)).Select(Function(p) p.IdProfil))
        ' Order() is applied because the order in which Load(user) returns profiles is not
        ' asserted.
        Assert.Equal({10, 20}, ProfilCollection.Load(user).Select(Function(p) p.IdProfil).Order())
        Assert.Equal({20}, ProfilCollection.Load(user, App(2)).Select(Function(p) p.IdProfil))
        ' There are three profiles, 10, 11 and 20. User 1 has 10 and 20, so only 11 is available.
        Assert.Equal({11}, ProfilCollection.LoadDispoForUser(user).Select(Function(p) p.IdProfil))
    End Sub

    <Fact>
    Public Sub Profil_RightsAndUsers()
        Dim admin = Profil.GetProfil(10)
        Assert.Equal({"ECRIRE", "LIRE"}, admin.Droits.Select(Function(d) d.IdTypeDroit))
        Assert.Equal(2, admin.NombreDroits)
        ' Utilisateurs lists the profile's members, here only user 1.
        Assert.Equal({1}, admin.Utilisateurs.Select(Function(a) a.IdUser))
        Assert.Equal(1, admin.NombreUtilisateurs)
    End Sub

    <Fact>
    Public Sub ProfilsAndRights_LoadedOnceUntilReloaded()
        ' The objects are taken from the collection loads and read once here, so their lists are
        ' loaded and then kept.
        Dim user = RegisteredUserCollection.Load().Single(Function(u) u.IdUser = 2)
        Dim prof = ProfilCollection.Load().Single(Function(p) p.IdProfil = 11)
        Assert.Equal(1, user.NombreProfils)
        Assert.Equal(1, prof.NombreDroits)
        ' Adds one profile to user 2 and one right to profile 11 directly in the database, behind
        ' the loaded objects.
        Exec("INSERT INTO progs.AUTH_PROFILS_USERS VALUES (10, 2); INSERT INTO progs.AUTH_PROFILS_DROITS VALUES (11, 'ECRIRE', 1)")
        Try
            ' The kept list is not refreshed by itself; only ReloadProfils and ReloadDroits pick
            ' up the new rows.
            Assert.Equal(1, user.NombreProfils)
            user.ReloadProfils()
            Assert.Equal(2, user.NombreProfils)
            Assert.Equal(1, prof.NombreDroits)
            prof.ReloadDroits()
            Assert.Equal(2, prof.NombreDroits)
        Finally
            ' Deletes the inserted rows even when an assertion fails, so other tests in the
            ' collection see the original data.
            Exec("DELETE FROM progs.AUTH_PROFILS_USERS WHERE CdProfil = 10 AND CdUser = 2; DELETE FROM progs.AUTH_PROFILS_DROITS WHERE CdProfil = 11 AND CdTypeDroit = 'ECRIRE'")
        End Try
    End Sub

#End Region

#Region "Right types"

    <Fact>
    Public Sub TypeDroit_ByIdAndApplication()
        ' The same right id exists in two applications as distinct objects with different labels
        ' and UniqueIds, so a right is keyed by id and application together.
        Dim lire1 = TypeDroit.GetTypeDroit("LIRE", 1)
        Dim lire2 = TypeDroit.GetTypeDroit("LIRE", 2)
        Assert.Equal("Lire les fiches", lire1.Libelle)
        Assert.Equal("Lire les factures", lire2.Libelle)
        Assert.Equal("Facturation", lire2.NomApplication)
        Assert.NotEqual(lire1.UniqueId, lire2.UniqueId)
        Assert.Null(TypeDroit.GetTypeDroit("LIRE", 3))
        Assert.True(TypeDroit.TypeDroitExists("ECRIRE", 1))
        ' ECRIRE exists only in application 1.
        Assert.False(TypeDroit.TypeDroitExists("ECRIRE", 2))
    End Sub

    <Fact>
    Public Sub TypeDroit_ProfilsAndUseWithinItsApplication()
        Dim lire1 = TypeDroit.GetTypeDroit("LIRE", 1)
        Assert.Equal({10, 11}, lire1.Profils.Select(Function(a) a.IdProfil))
        Assert.Equal(2, lire1.NombreProfils)
        Assert.True(lire1.EstUtilise)
        Assert.False(TypeDroit.GetTypeDroit("LIRE", 2).EstUtilise)
        ' A right of application 2 checked against application 1 is not used, so use is counted
        ' only within the given application.
        Assert.False(TypeDroit.IsUsed(LordarenApplication.GetApplication(1), TypeDroit.GetTypeDroit("FACT_EDIT", 2)))
    End Sub

    <Fact>
    Public Sub TypeDroits_AllByApplicationAndAvailableForProfil()
        ' There are four right types in all, and application 1 has ECRIRE and LIRE.
        Assert.Equal(4, TypeDroitCollection.Load().Count)
        Assert.Equal({"ECRIRE", "LIRE"}, TypeDroitCollection.Load(LordarenApplication.GetApplication(1)).Select(Function(t) t.IdTypeDroit))
        ' Profile 11 already holds LIRE (its single right), so only ECRIRE is available to it.
        Assert.Equal({"ECRIRE"}, TypeDroitCollection.LoadDispoForProfil(Profil.GetProfil(11)).Select(Function(t) t.IdTypeDroit))
    End Sub

#End Region

    <Fact>
    Public Sub UserProfilAndTypeDroit_SerializedReadBackEqual()
        ' The copy keeps its profiles. Reload returns True when the row is found and refills
        ' fields such as Nom.
        Dim user = RoundTrip(RegisteredUser.GetUser(1))
        Assert.Equal("JDUPONT", user.WindowsIdentity)
        Assert.Equal("OCT-1", user.IdentifiantOctagri)
        Assert.Equal("67;68", user.AllowedOrganismesText)
        Assert.Equal({10, 20}, user.Profils.Select(Function(a) a.IdProfil))
        Assert.True(user.Reload())
        Assert.Equal("DUPONT", user.Nom)

        Dim admin = Profil.GetProfil(10)
        ' Reading NombreDroits loads the rights before the round trip, so the copy is checked for
        ' carrying them.
        Assert.Equal(2, admin.NombreDroits)
        Dim prof = RoundTrip(admin)
        Assert.Equal(("Administrateur", 1, 10), (prof.NomProfil, prof.CodeApplication, prof.IdProfil))
        Assert.Equal({"ECRIRE", "LIRE"}, prof.Droits.Select(Function(d) d.IdTypeDroit))

        ' A right type keeps its label and application name through serialization, and can reload
        ' itself afterwards.
        Dim droit = RoundTrip(TypeDroit.GetTypeDroit("LIRE", 2))
        Assert.Equal(("Lire les factures", "Facturation"), (droit.Libelle, droit.NomApplication))
        Assert.True(droit.Reload())
    End Sub

    <Fact>
    Public Sub NothingArguments_AreRefused()
        ' Methods that need an object throw ArgumentNullException on Nothing, unlike the lookups
        ' above that return Nothing for empty keys.
        Assert.Throws(Of ArgumentNullException)(Function() RegisteredUser.IsUsed(Nothing))
        Assert.Throws(Of ArgumentNullException)(Function() RegisteredUserCollection.Load(CType(Nothing, Profil)))
        Assert.Throws(Of ArgumentNullException)(Function() RegisteredUserCollection.LoadDispoForProfil(Nothing))
        Assert.Throws(Of ArgumentNullException)(Function() New Profil(Nothing))
        Assert.Throws(Of ArgumentNullException)(Function() Profil.NomExists(Nothing))
        Assert.Throws(Of ArgumentNullException)(Function() ProfilCollection.Load(CType(Nothing, Application)))
        Assert.Throws(Of ArgumentNullException)(Function() ProfilCollection.Load(CType(Nothing, RegisteredUser)))
        Assert.Throws(Of ArgumentNullException)(Function() ProfilCollection.Load(RegisteredUser.GetUser(1), CType(Nothing, Application)))
        Assert.Throws(Of ArgumentNullException)(Function() ProfilCollection.LoadDispoForUser(Nothing))
        Assert.Throws(Of ArgumentNullException)(Function() TypeDroit.IsUsed(Nothing, TypeDroit.GetTypeDroit("LIRE", 1)))
        Assert.Throws(Of ArgumentNullException)(Function() TypeDroit.IsUsed(LordarenApplication.GetApplication(1), Nothing))
        Assert.Throws(Of ArgumentNullException)(Function() TypeDroitCollection.Load(CType(Nothing, LordarenApplication)))
        Assert.Throws(Of ArgumentNullException)(Function() TypeDroitCollection.LoadDispoForProfil(Nothing))
    End Sub

End Class
