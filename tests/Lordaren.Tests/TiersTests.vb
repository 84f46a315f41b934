Imports System.Runtime.Serialization
Imports GallaTor.Objets.References
Imports Lordaren.Core.Entities
Imports Lordaren.InterServices.Objets
Imports Lordaren.Octagri.Objets

''' <summary>A tiers as a host's loader gives it: its number set, then reloaded from its latest row.</summary>
<Serializable>
Public Class TiersDeTest
    Inherits Tiers

    ''' <summary>
    ''' Sets only the number; the rest of the fields come from Reload, as TiersLoaderDeTest does.
    ''' </summary>
    Public Sub New(numero As IdentifiantTiers)
        SetNumeroTiers(numero)
    End Sub

    ''' <summary>
    ''' Passes the serialization data to the base constructor, so this subclass deserializes the
    ''' same way Tiers does.
    ''' </summary>
    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class

''' <summary>The host's ITiersLoader, registered by DatabaseFixture.</summary>
Public Class TiersLoaderDeTest
    Implements ITiersLoader

    ''' <summary>
    ''' Nothing gives Nothing. Otherwise the tiers is reloaded from its latest row, and a number
    ''' with no row gives Nothing.
    ''' </summary>
    Public Function LoadTiers(numeroTiers As IdentifiantTiers) As Tiers Implements ITiersLoader.LoadTiers
        If numeroTiers Is Nothing Then Return Nothing
        Dim t As New TiersDeTest(numeroTiers)
        Return If(t.Reload(), t, Nothing)
    End Function

    ''' <summary>
    ''' The search date is ignored, so every overload returns the latest row.
    ''' </summary>
    Public Function LoadTiers(numeroTiers As IdentifiantTiers, dtRech As DateOnly) As Tiers Implements ITiersLoader.LoadTiers
        Return LoadTiers(numeroTiers)
    End Function

    ''' <summary>
    ''' The search date and the holder number are ignored as well.
    ''' </summary>
    Public Function LoadTiers(numeroTiers As IdentifiantTiers, dtRech As DateOnly, numDetenteur As String) As Tiers Implements ITiersLoader.LoadTiers
        Return LoadTiers(numeroTiers)
    End Function
End Class

Public Class IdentifiantTiersTests

    <Fact>
    Public Sub Identifiant_PrefixValidityFormsAndDepartement()
        ' " FR67123456 " is trimmed and loses its FR prefix in DBQueryNumber. It is formatted as
        ' FR plus groups of 2, 3 and 3 digits, and gives department 67.
        Dim prop As New IdentifiantTiers(" FR67123456 ", TypeTiersEnum.Proprietaire)
        Assert.Equal("67123456", prop.DBQueryNumber)
        Assert.True(prop.IsValid)
        Assert.Equal("FR 67 123 456", prop.IdentifiantTiersFormatted)
        ' The non-breaking form is the formatted text with each space replaced by U+00A0.
        Assert.Equal("FR 67 123 456".Replace(" ", ChrW(&HA0)), prop.IdentifiantTiersFormattedInsecable)
        Assert.Equal(CType(67, Departement), prop.ToDepartement())
        Assert.Equal("Proprietaire-67123456", prop.GlobalId)
        ' A number too short for its type is formatted as "# NON VALIDE #".
        Assert.Equal("# NON VALIDE #", New IdentifiantTiers("FR6712", TypeTiersEnum.Proprietaire).IdentifiantTiersFormatted)

        ' For Exploitant, the E prefix stays in DBQueryNumber and IdentifiantTiersFormatted but
        ' not in NumeroSansEntete. UniqueId begins with the number followed by the third argument
        ' in brackets.
        Dim expl As New IdentifiantTiers("E012345678", TypeTiersEnum.Exploitant, "D1")
        Assert.Equal("012345678", expl.NumeroSansEntete)
        Assert.Equal("E012345678", expl.DBQueryNumber)
        Assert.Equal("E012345678", expl.IdentifiantTiersFormatted)
        Assert.StartsWith("E012345678[D1]-(", expl.UniqueId)
        Assert.Equal(Departement.Aucun, expl.ToDepartement())
        Assert.False(New IdentifiantTiers("000000000", TypeTiersEnum.Exploitant).IsValid)
        ' Equality ignores letter case: "e012345678" equals "E012345678" of the same type.
        Assert.True(New IdentifiantTiers("e012345678", TypeTiersEnum.Exploitant, "D1") = expl)

        Dim cheptel As New IdentifiantTiers("67123001", TypeTiersEnum.Cheptel)
        Assert.True(cheptel.IsValid)
        Assert.Equal("67123001", cheptel.IdentifiantTiersFormatted)
        ' Clear empties the identifier, and type Aucun counts as empty even with digits.
        cheptel.Clear()
        Assert.True(cheptel.IsEmpty)
        Assert.True(New IdentifiantTiers("67123001", TypeTiersEnum.Aucun).IsEmpty)
    End Sub

    <Fact>
    Public Sub Identifiant_EqualityAndOrdering()
        Dim a As New IdentifiantTiers("67123001", TypeTiersEnum.Cheptel)
        ' Surrounding spaces do not affect equality or hash code.
        Assert.True(a = New IdentifiantTiers(" 67123001 ", TypeTiersEnum.Cheptel))
        Assert.Equal(a.GetHashCode(), New IdentifiantTiers("67123001", TypeTiersEnum.Cheptel).GetHashCode())
        ' The same digits with a different type are not equal.
        Assert.True(a <> New IdentifiantTiers("67123001", TypeTiersEnum.EntrepriseOctagri))
        Assert.True(a < New IdentifiantTiers("67123002", TypeTiersEnum.Cheptel))
        ' "9" Cheptel sorts before "1" EntrepriseOctagri, so ordering compares the type before the
        ' number.
        Assert.True(New IdentifiantTiers("9", TypeTiersEnum.Cheptel) < New IdentifiantTiers("1", TypeTiersEnum.EntrepriseOctagri))
        ' The operators accept Nothing on both sides, and two Nothings are equal.
        Assert.True(CType(Nothing, IdentifiantTiers) = CType(Nothing, IdentifiantTiers))
        Assert.False(CType(Nothing, IdentifiantTiers) <> CType(Nothing, IdentifiantTiers))
    End Sub

    <Fact>
    Public Sub Identifiant_ToString_PutsThePrefixOnce()
        ' ToString adds the type's prefix once, E or FR, to the bare number.
        Assert.Equal("E123456789", New IdentifiantTiers("123456789", TypeTiersEnum.Exploitant).ToString())
        Assert.Equal("FR12345678", New IdentifiantTiers("12345678", TypeTiersEnum.Proprietaire).ToString())
    End Sub

    <Fact>
    Public Sub Identifiant_Copy_KeepsTheActivityStartDate()
        ' Copy keeps the activity start date, UniqueId and ordering position of the source.
        Dim id As New IdentifiantTiers("123456789", TypeTiersEnum.Exploitant, "D1")
        id.SetDateDebutActivite(New DateOnly(2020, 1, 1))
        Dim copie = id.Copy()
        Assert.Equal(New DateOnly(2020, 1, 1), copie.DateDebutActivite)
        Assert.Equal(id.UniqueId, copie.UniqueId)
        Assert.Equal(0, id.CompareTo(copie))
        Assert.True(copie.IsValid)
        ' A subclass's explicit prefix, here "X", survives Copy.
        Assert.Equal("X123456789", New IdentifiantAEntete().Copy().ToString())
    End Sub

    ''' <summary>An Exploitant identifier with an explicit prefix of its own.</summary>
    Private Class IdentifiantAEntete
        Inherits IdentifiantTiers
        ''' <summary>
        ''' The four-argument base constructor takes the prefix first, then number, type and the
        ''' bracketed suffix.
        ''' </summary>
        Public Sub New()
            MyBase.New("X", "123456789", TypeTiersEnum.Exploitant, "")
        End Sub
    End Class

End Class

<Collection("Database")>
Public Class TiersTests

    ''' <summary>
    ''' The workbook is read from the data folder under the test output directory.
    ''' </summary>
    Private Shared ReadOnly Classeur As String = Path.Combine(AppContext.BaseDirectory, "data", "tiers.xls")

    ''' <summary>
    ''' Goes through the same loader the fixture registers, so missing numbers give Nothing here
    ''' too.
    ''' </summary>
    Private Shared Function Cheptel(numero As String) As Tiers
        Return New TiersLoaderDeTest().LoadTiers(New IdentifiantTiers(numero, TypeTiersEnum.Cheptel))
    End Function

    <Fact>
    Public Sub Tiers_ReadFromItsLatestRow_IdentityAddressAndLabels()
        Dim t = Cheptel("67123001")
        Dim debut As New DateOnly(2020, 1, 1)
        Assert.Equal("EARL DU MOULIN", t.DenominationTiers)
        ' The activity start date is set both on the tiers and on its number.
        Assert.Equal(debut, t.DateDebutActivite)
        Assert.Equal(debut, t.NumeroTiers.DateDebutActivite)
        Assert.Equal("FR67123001", t.NumeroTiers.NumeroDetenteur)
        Assert.Equal("Cheptel-67123001", t.TiersGlobalId)
        Assert.Equal("Cheptel", t.LibelleTypeTiers)
        Assert.Equal("12345678900012", t.Siret)
        Assert.Equal("EARL DU MOULIN", t.Destinataire1)
        Assert.Equal("STRASBOURG", t.CommuneTiers)
        ' The address lines are joined with Environment.NewLine.
        Assert.Equal(String.Join(Environment.NewLine, "Batiment B", "2 rue du Moulin", "BP 12", "67000 STRASBOURG"), t.AdresseSeuleFormatted)
        Assert.Equal("03 88 12 34 56 / 06 12 34 56 78 - Fax : 03 88 12 34 57", t.TelephonesFaxFormatted)
        ' Only the end is checked. The dates use the current culture's short form, so the expected
        ' text is built with ToShortDateString too.
        Assert.EndsWith("67123001 - EARL DU MOULIN STRASBOURG (" & debut.ToShortDateString() & "- Pas de fin)", t.LibelleTiersComplet)

        Dim ferme = Cheptel("67123002")
        Assert.Equal("GAEC DES PRES (" & New DateOnly(2018, 3, 15).ToShortDateString() & "-" & New DateOnly(2024, 12, 31).ToShortDateString() & ")",
                     ferme.LibelleDenominationDate)
        ' Two separate loads of one number are equal, and ordering follows the number: 67123001
        ' sorts before 67123002.
        Assert.True(t = Cheptel("67123001"))
        Assert.True(t < ferme)
        ' A tiers without a number is not equal to a loaded one, and two such tiers share a hash
        ' code.
        Dim vide As New TiersDeTest(Nothing)
        Assert.False(vide = t)
        Assert.Equal(vide.GetHashCode(), New TiersDeTest(Nothing).GetHashCode())
        Assert.Null(Cheptel("99999999"))
    End Sub

    <Fact>
    Public Sub Tiers_OctagriCompanyOnDemandAndLink()
        Dim t = Cheptel("67123001")
        ' The company is loaded on first access and kept, as Assert.Same shows; it is typed
        ' EntrepriseOctagri.
        Dim entreprise = t.EntrepriseOctagri
        Assert.Equal("ENT100", entreprise.ExternalTableId)
        Assert.Equal(TypeTiersEnum.EntrepriseOctagri, entreprise.NumeroTiers.TypeTiers)
        Assert.Equal("SCEA OCTAGRI", entreprise.Denomination)
        Assert.Same(entreprise, t.EntrepriseOctagri)
        Assert.EndsWith("/entreprise/LG100", t.LienHttpOctagri.AbsoluteUri)

        Dim sansCode = Cheptel("67123002")
        ' Without an Octagri code there is neither company nor link.
        Assert.Null(sansCode.EntrepriseOctagri)
        Assert.Null(sansCode.LienHttpOctagri)
    End Sub

    <Fact>
    Public Sub Tiers_ByOctagriCode_ThroughTheRegisteredLoader()
        ' The static lookup builds its result through the registered loader, hence the TiersDeTest
        ' type.
        Dim t = Tiers.LoadTiersCodeOctagri("OCT200")
        Assert.IsType(Of TiersDeTest)(t)
        Assert.Equal("68200003", t.NumeroTiers.Numero)
        Assert.Equal("EARL DU RIED", t.Denomination)
        Assert.Null(Tiers.LoadTiersCodeOctagri("INCONNU"))
    End Sub

    <Fact>
    Public Sub Import_ResolvesEachNumberOfTheSheet()
        ' The sheet has five rows. The empty id cell gives a Nothing number, and the unknown
        ' number is kept but not valid.
        Dim col = ImportTiersCollection.Load(Classeur, "Tiers", TypeTiersEnum.Cheptel)
        Assert.Equal({"67123001", "67123002", Nothing, "68200003", "99999999"}, col.Select(Function(i) i.NumeroTiers?.Numero))
        Assert.Equal({True, True, False, True, False}, col.Select(Function(i) i.TiersIsValid))
        ' The type comes from the Load argument, not from the sheet.
        Assert.Equal(TypeTiersEnum.Cheptel, col(3).NumeroTiers.TypeTiers)
        Assert.Equal("EARL DU RIED", col(3).Tiers.Denomination)

        ' Copy gives an entry equal to the source by number and by tiers, with the address fields
        ' filled.
        Dim copie = col(0).Copy()
        Assert.True(copie.NumeroTiers = col(0).NumeroTiers)
        Assert.True(copie.Tiers = col(0).Tiers)
        Assert.Equal("2 rue du Moulin", copie.Tiers.AdresseVoie)

        ' A sheet that does not exist gives Nothing.
        Assert.Null(ImportTiersCollection.Load(Classeur, "Absente", TypeTiersEnum.Cheptel))
    End Sub

    <Fact>
    Public Sub Import_RowWithAnEmptyIdCell_Survives()
        ' Row 2 is the one whose id cell is empty; loading it neither fails nor drops it.
        Dim vide = ImportTiersCollection.Load(Classeur, "Tiers", TypeTiersEnum.Cheptel)(2)
        Assert.Null(vide.NumeroTiers)
        Assert.False(vide.TiersIsValid)
        Assert.Equal(String.Empty, vide.IdentiteEntiteMetier)
    End Sub

End Class
