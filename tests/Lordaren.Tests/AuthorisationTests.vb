Imports System.Runtime.Serialization
Imports GallaTor.FastSerializer
Imports GallaTor.Hosting
Imports GallaTor.Objets.Core
Imports Lordaren.Apps.GestIpg
Imports Lordaren.Authentication.Entities
Imports Lordaren.Core.Objets
Imports Lordaren.Core.UI
Imports Lordaren.InterServices.Objets
Imports Microsoft.Extensions.DependencyInjection
Imports R = Lordaren.Core.Objets.RegleAutorisationEntite

''' <summary>Read-only entity of an organisation, built from its row as the library's callers do.</summary>
Public Class EntiteLecture
    Inherits BaseLordarenDataEntity

    ''' <summary>
    ''' Builds a one-column table holding only this code and passes its single row, as position 1,
    ''' to the base constructor with the rule, so the entity is filled from that row.
    ''' </summary>
    Public Sub New(regle As R, code As String)
        MyBase.New(regle, AuthorisationTests.Table(code).Rows(0), 1)
    End Sub

    Public Overrides ReadOnly Property IdentiteEntiteMetier As String
        Get
            Return CodeOrganisme
        End Get
    End Property

    Public Overrides ReadOnly Property TypeEntiteMetier As String
        Get
            Return "Entité de test"
        End Get
    End Property

    ''' <summary>
    ''' Reads only the CdOrganisme column as text, and the tests read that code back through
    ''' IdentiteEntiteMetier.
    ''' </summary>
    Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)
        CodeOrganisme = dRow("CdOrganisme").ToString()
    End Sub

    ''' <summary>
    ''' With no row, DataEntity.Reload returns False without refilling the entity.
    ''' </summary>
    Protected Overrides ReadOnly Property ReloadDataRow As DataRow
        Get
            Return Nothing
        End Get
    End Property
End Class

''' <summary>Updatable InterServices entity: four rules when new, none when read from a row.</summary>
<Serializable>
Public Class EntiteMaj
    Inherits NewInterServicesLordarenUpdatableDataEntity

    ''' <summary>
    ''' The four rules are given in the order display, add, edit, delete, the same order Droits
    ''' prints.
    ''' </summary>
    Public Sub New(affichage As R, ajout As R, modification As R, suppression As R)
        MyBase.New(affichage, ajout, modification, suppression)
    End Sub

    ''' <summary>
    ''' Entities made this way get no rule, and the test on the collection expects all four
    ''' permissions refused.
    ''' </summary>
    Private Sub New(dRow As DataRow, rowPosition As Integer)
        MyBase.New(dRow, rowPosition)
    End Sub

    Private Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Both Placer overloads move the entity to another organisation, and the test expects its
    ''' permissions and codes recomputed each time.
    ''' </summary>
    Public Sub Placer(code As String)
        CodeOrganisme = code
    End Sub

    Public Sub Placer(org As Organisme)
        Organisme = org
    End Sub

    Public Overrides ReadOnly Property IdentiteEntiteMetier As String
        Get
            Return CodeOrganisme
        End Get
    End Property

    Public Overrides ReadOnly Property TypeEntiteMetier As String
        Get
            Return "Entité de test"
        End Get
    End Property

    Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)
        CodeOrganisme = dRow("CdOrganisme").ToString()
    End Sub

    Protected Overrides ReadOnly Property ReloadDataRow As DataRow
        Get
            Return Nothing
        End Get
    End Property
End Class

Public Class EntitesMaj
    Inherits NewBaseInterServicesLordarenUpdatableDataEntityCollection(Of EntiteMaj)

    Public Sub New(table As DataTable)
        ' The test on this collection expects one entity per row, in the table's row order.
        Fill(True, table)
    End Sub
End Class

''' <summary>Edition history record of an organisation, built from its row with its four rules.</summary>
Public Class EntiteHisto
    Inherits BaseLordarenEditHisto

    ''' <summary>
    ''' Unlike EntiteMaj, takes the four rules and a row together, so the permissions are computed
    ''' for the row's organisation from the start.
    ''' </summary>
    Public Sub New(code As String, affichage As R, ajout As R, modification As R, suppression As R)
        MyBase.New(affichage, ajout, modification, suppression, AuthorisationTests.Table(code).Rows(0), 1)
    End Sub

    Public Sub Placer(code As String)
        CodeOrganisme = code
    End Sub

    Public Sub Placer(org As Organisme)
        Organisme = org
    End Sub

    Public Overrides ReadOnly Property IdentiteEntiteMetier As String
        Get
            Return CodeOrganisme
        End Get
    End Property

    Public Overrides ReadOnly Property TypeEntiteMetier As String
        Get
            Return "Historique de test"
        End Get
    End Property

    Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)
        CodeOrganisme = dRow("CdOrganisme").ToString()
    End Sub

    Protected Overrides ReadOnly Property ReloadDataRow As DataRow
        Get
            Return Nothing
        End Get
    End Property
End Class

''' <summary>
''' Tests in the same xUnit collection never run in parallel, which matters because each test swaps
''' the user held by the shared settings.
''' </summary>
<Collection("Database")>
Public Class AuthorisationTests
    Implements IDisposable

    ''' <summary>
    ''' The settings come from the application-wide service provider, so every test class sees the
    ''' same instance; the user found there is kept to be put back in Dispose.
    ''' </summary>
    Private ReadOnly _Settings As GestIpgRuntimeSettings = LegacyAppContext.Services.GetRequiredService(Of GestIpgRuntimeSettings)()
    Private ReadOnly _UserAvant As User = _Settings.User

    ''' <summary>By default the current user belongs to 67 and is allowed 68 and 167.</summary>
    Public Sub New()
        ' xUnit builds a new instance for each test, so every test starts as a member of 67
        ' allowed 68 and 167, and Dispose runs after each one.
        Connecter("67", "68;167")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _Settings.User = _UserAvant
    End Sub

    Private Sub Connecter(cdOrganisme As String, allowed As String)
        ' A new User replaces the old one rather than changing it, so _UserAvant still points to
        ' the user found at start.
        _Settings.User = New User With {.CdOrganisme = cdOrganisme, .AllowedOrganismes = allowed}
    End Sub

    ''' <summary>
    ''' Columns.Add with a name only makes a String column, so codes are stored as given, one row
    ''' per code, in order; with no codes there is no row 0 and the callers fail.
    ''' </summary>
    Friend Shared Function Table(ParamArray codes As String()) As DataTable
        Dim dt As New DataTable()
        dt.Columns.Add("CdOrganisme")
        For Each code In codes
            dt.Rows.Add(code)
        Next
        Return dt
    End Function

    ''' <summary>Display, add, edit, delete as "1" (allowed) or "0".</summary>
    Private Shared Function Droits(e As DataEntity) As String
        ' For example, "1010" means display and edit are allowed, and add and delete are refused.
        Return String.Concat({e.IsAllowedAffichage, e.IsAllowedAjout, e.IsAllowedModification, e.IsAllowedSuppression}.Select(Function(b) If(b, "1", "0")))
    End Function

    ''' <summary>Display permission of a read-only entity of 67, 167, 68 and an unknown code.</summary>
    Private Shared Function Affichage(regle As R) As String
        ' Each code gets its own entity and table; under the default user,
        ' SelonOrganismeAppartenance gives "1000" because only 67 is the user's organisation.
        Return String.Concat({"67", "167", "68", "99"}.Select(Function(c) If(New EntiteLecture(regle, c).IsAllowedAffichage, "1", "0")))
    End Function

    <Fact>
    Public Sub EachRule_ForUsersInsideAndOutsideTheOrganisation()
        Assert.Equal("0000", Affichage(R.NonDefini))
        ' NonDefini refuses as JamaisAutorise does, and ToujoursAutorise grants even the unknown
        ' code 99.
        Assert.Equal("0000", Affichage(R.JamaisAutorise))
        Assert.Equal("1111", Affichage(R.ToujoursAutorise))
        Assert.Equal("1000", Affichage(R.SelonOrganismeAppartenance))
        ' "68;167" holds the text "67" (in 167), yet 67 is not in the list.
        Assert.Equal("0110", Affichage(R.SelonOrganismesAutorises))

        ' Membership now matches only 167, and the allowed list "67" matches only 67: code 167 is
        ' not taken as matching the entry 67.
        Connecter("167", "67")
        Assert.Equal("0100", Affichage(R.SelonOrganismeAppartenance))
        Assert.Equal("1000", Affichage(R.SelonOrganismesAutorises))
        ' An empty allowed list allows no code.
        Connecter("68", "")
        Assert.Equal("0000", Affichage(R.SelonOrganismesAutorises))
    End Sub

    <Fact>
    Public Sub UpdatableEntity_ChangeOfOrganisation_RecomputesAndKeepsAccountingInStep()
        ' Traced for organisation 67 under the default user: always gives 1, membership 1, allowed
        ' list 0 (67 is not in "68;167"), never 0, so "1100".
        Dim e As New EntiteMaj(R.ToujoursAutorise, R.SelonOrganismeAppartenance, R.SelonOrganismesAutorises, R.JamaisAutorise)
        e.Placer(Organisme.GetOrganisme("67"))
        Assert.Equal("1100", Droits(e))
        Assert.Equal("C67", e.CodeComptabilite)
        Assert.Equal("CA67", e.LibelleOrganismeNomCourt)

        ' Traced for 167: always 1, membership 0, allowed list 1, never 0, so "1010".
        e.Placer("167")
        Assert.Equal("1010", Droits(e))
        Assert.Equal("167", e.IdentiteEntiteMetier)
        Assert.Equal("CAB", e.Comptabilite.IdComptabilite)
        Assert.Equal("Chambre de test 167", e.LibelleOrganismeNomLong)

        ' The copy keeps its codes, permissions and rules.
        Dim copie As EntiteMaj
        ' The same writer and reader round trip that SerializableObject.CopyCore uses, so the copy
        ' is a separate object rebuilt from its serialized data.
        Using stream As New MemoryStream()
            Call New SerializationWriter(stream).WriteObject(e)
            stream.Position = 0
            copie = DirectCast(New SerializationReader(stream).ReadObject(), EntiteMaj)
        End Using
        Assert.Equal("CAB", copie.CodeComptabilite)
        Assert.Equal("1010", Droits(copie))
        ' The copy still recomputes its permissions when moved, so its four rules survived the
        ' round trip too.
        copie.Placer("67")
        Assert.Equal("1100", Droits(copie))

        ' An unknown code clears both codes; so does no organisation.
        e.Placer("999")
        ' With no known organisation, only the ToujoursAutorise rule still grants, which gives
        ' "1000" below.
        Assert.Equal("", e.IdentiteEntiteMetier)
        Assert.Equal("", e.CodeComptabilite)
        Assert.Equal("", e.LibelleOrganismeNomCourt)
        Assert.Equal("1000", Droits(e))
        e.Placer("68")
        Assert.Equal("C68", e.CodeComptabilite)
        ' The cast selects the Organisme overload, because a bare Nothing fits both the String and
        ' the Organisme overloads.
        e.Placer(CType(Nothing, Organisme))
        Assert.Equal("", e.CodeComptabilite)
        Assert.Null(e.Comptabilite)
    End Sub

    <Fact>
    Public Sub UpdatableEntitiesReadFromRows_HaveNoRule_AndAreRefused()
        Dim col As New EntitesMaj(Table("67", "167"))
        Assert.Equal({"67", "167"}, col.Select(Function(e) e.IdentiteEntiteMetier))
        ' Row order is kept: index 1 is the second code, 167.
        Assert.Equal("CAB", col(1).CodeComptabilite)
        ' Even display is refused: with no rule, nothing is granted.
        Assert.All(col, Sub(e) Assert.Equal("0000", Droits(e)))
    End Sub

    <Fact>
    Public Sub EditHisto_FromItsRow_ThenOnChangeOfOrganisation()
        Dim h As New EntiteHisto("67", R.SelonOrganismeAppartenance, R.SelonOrganismesAutorises, R.ToujoursAutorise, R.NonDefini)
        ' Traced for 67 under the default user: membership 1, allowed list 0, always 1, NonDefini
        ' 0, so "1010"; for 167 it becomes 0, 1, 1, 0, so "0110".
        Assert.Equal("1010", Droits(h))
        Assert.Equal("CA67", h.LibelleOrganismeNomCourt)
        h.Placer("167")
        Assert.Equal("0110", Droits(h))
        Assert.Equal("CA167", h.LibelleOrganismeNomCourt)
        ' Changing the user does not recompute the entity by itself; the next Placer does: 68
        ' under user 167 with no list gives "0010".
        Connecter("167", "")
        h.Placer(Organisme.GetOrganisme("68"))
        Assert.Equal("0010", Droits(h))
        h.Placer("167")
        Assert.Equal("1010", Droits(h))
        ' An unknown code leaves only the ToujoursAutorise edit right, as with EntiteMaj.
        h.Placer("999")
        Assert.Equal("", h.IdentiteEntiteMetier)
        Assert.Equal("", h.LibelleOrganismeNomLong)
        Assert.Equal("0010", Droits(h))
    End Sub

    <Fact>
    Public Sub Publipostage_OneLayoutPerOrganisation_SurvivesSerialization()
        Dim dic As New LordarenPublipostageDictionary()
        dic.Add(Organisme.GetOrganisme("67"), GetType(EntiteLecture))
        dic.Add(Organisme.GetOrganisme("167"), GetType(EntiteHisto))
        ' A second layout for the same organisation is refused with InvalidOperationException,
        ' whose message ends with the organisation's code, rather than with the ArgumentException
        ' of Dictionary.Add.
        Dim ex = Assert.Throws(Of InvalidOperationException)(Sub() dic.Add(Organisme.GetOrganisme("67"), GetType(EntiteHisto)))
        Assert.EndsWith(" 67.", ex.Message)
        ' Entries are looked up by the organisation's code as a string.
        Assert.Equal(GetType(EntiteLecture), dic("67"))

        Dim copie As LordarenPublipostageDictionary
        Using stream As New MemoryStream()
            Call New SerializationWriter(stream).WriteObject(dic)
            stream.Position = 0
            copie = DirectCast(New SerializationReader(stream).ReadObject(), LordarenPublipostageDictionary)
        End Using
        Assert.Equal(GetType(EntiteLecture), copie("67"))
        Assert.Equal(GetType(EntiteHisto), copie("167"))
        ' The refused Add left no entry behind, and the round trip kept exactly two.
        Assert.Equal(2, copie.Count)
        ' The copy still refuses a second layout for an organisation, so the duplicate check holds
        ' after deserialization too.
        Assert.Throws(Of InvalidOperationException)(Sub() copie.Add(Organisme.GetOrganisme("167"), GetType(EntiteLecture)))
    End Sub

End Class
