Imports GallaTor.Data
Imports GallaTor.FastSerializer
Imports Lordaren.Core.Entities
Imports Lordaren.InterServices.Objets
Imports Lordaren.Octagri.Objets

''' <summary>
''' Puts the class in the xUnit "Database" collection, so its tests do not run in parallel with
''' other classes in that collection; each test reads fixed rows and asserts exact values from them.
''' </summary>
<Collection("Database")>
Public Class OctagriTests

    ''' <summary>
    ''' Order id shared by most tests below; it has exactly two BAFs, Baf1 and Baf2.
    ''' </summary>
    Private Const OppId As String = "CU66813AA204637C"
    Private Const Baf1 As String = "BAF00000000000000000000000000001"
    Private Const Baf2 As String = "BAF00000000000000000000000000002"

    ''' <summary>
    ''' Writes the value with SerializationWriter and reads it back from the same stream, so callers
    ''' can check which loaded data survives serialization.
    ''' </summary>
    Private Shared Function RoundTrip(Of T)(value As T) As T
        Using stream As New MemoryStream()
            Call New SerializationWriter(stream).WriteObject(value)
            ' The writer leaves the position at the end, so the stream must be rewound or the
            ' reader would start past the data.
            stream.Position = 0
            ' DirectCast throws if the reader gives back an object of another type, so a type
            ' change also fails the test.
            Return DirectCast(New SerializationReader(stream).ReadObject(), T)
        End Using
    End Function

    <Fact>
    Public Sub Commande_ByIdAndRdoKey_WithActorsHerdNumberLinkAndBafs()
        Dim cde = CommandeOctagri.LoadId(OppId)
        Assert.Equal("Contrôle laitier 2024", cde.Titre)
        Assert.Equal(New DateOnly(2024, 3, 1), cde.DateCommande)
        Assert.Equal(New DateTime(2024, 2, 15, 10, 0, 0), cde.DateCreation)
        Assert.Equal(120D, cde.MontantTtc)
        Assert.True(cde.Prelevement)
        Assert.Equal("Validée", cde.LibelleStatut)
        Assert.Equal("Sans avoir", cde.LibelleAvoirCommande)
        ' A missing reference number is read as String.Empty, not Nothing.
        Assert.Equal(String.Empty, cde.NumeroReferenceCommande)
        Assert.Equal("Martin Claire", cde.UserValideur)
        Assert.Equal("Dupont Jean", cde.ActeurCreation.NomPrenom)
        ' The herd number comes back as an IdentifiantTiers of type Cheptel and is compared by
        ' value equality, not by reference.
        Assert.Equal(New IdentifiantTiers("67123001", TypeTiersEnum.Cheptel), cde.NumeroCheptel)
        ' Only the path suffix is checked, so the test does not depend on the base address of the
        ' link.
        Assert.EndsWith("/opportunite/" & OppId, cde.LienHttpOctagri.AbsoluteUri)

        Dim bafs = cde.BonsAFacturer
        ' Baf1 has NumeroBaf 2, and BafsOfAnOrder gets the numbers {1, 2}, so Baf2 carries number
        ' 1. The list is therefore in BAF-number order, not in id order.
        Assert.Equal({Baf2, Baf1}, bafs.Select(Function(b) b.Id))
        ' The list is kept after the first read: a second access returns the same instance.
        Assert.Same(bafs, cde.BonsAFacturer)

        ' The RDO key resolves to the same order as the id lookup.
        Assert.Equal(OppId, CommandeOctagri.LoadCleRdo("C0225111730").Id)
    End Sub

    <Fact>
    Public Sub Commande_EmptyOrUnknownActorCode_GivesNoActorAndEmptyName()
        Dim cde = CommandeOctagri.LoadId(OppId)
        ' OppActId is NULL: an empty code.
        Assert.Null(cde.ActeurCommande)
        Assert.Equal(String.Empty, cde.UserCommande)
        ' OppModId is ACT99, no actor.
        Assert.Equal("ACT99", cde.CodeUserModification)
        Assert.Null(cde.ActeurModification)
        Assert.Equal(String.Empty, cde.UserModification)
    End Sub

    <Fact>
    Public Sub Commande_UnknownOrEmptyKeys_GiveNothing()
        ' Unknown ids and the empty string give Nothing rather than throwing.
        Assert.Null(CommandeOctagri.LoadId("NOPE"))
        Assert.Null(CommandeOctagri.LoadId(""))
        Assert.Null(CommandeOctagri.LoadCleRdo("NOPE"))
        Dim sansBaf = CommandeOctagri.LoadId("CU7700000000000B")
        ' An order with no BAFs gets an empty collection, not Nothing.
        Assert.Empty(sansBaf.BonsAFacturer)
        ' FR1234 is not a herd number.
        Assert.Null(sansBaf.NumeroCheptel)
        ' A missing validator gives Nothing.
        Assert.Null(sansBaf.ActeurValideur)
    End Sub

    <Fact>
    Public Sub CommandesOfAnInvoice()
        ' Invoice 501 lists both orders in this order. An unknown invoice gives an empty
        ' collection, but 0 gives Nothing, so zero is treated as "no invoice" rather than looked
        ' up.
        Assert.Equal({OppId, "CU7700000000000B"}, CommandeOctagriCollection.LoadFacture(501).Select(Function(c) c.Id))
        Assert.Empty(CommandeOctagriCollection.LoadFacture(999))
        Assert.Null(CommandeOctagriCollection.LoadFacture(0))
    End Sub

    <Fact>
    Public Sub Baf_ByIdAndQualiacId_WithAmountsDatesActorsAndLink()
        Dim baf = BafOctagri.LoadId(Baf1)
        Assert.Equal(OppId, baf.CodeCommande)
        Assert.Equal(2, baf.NumeroBaf)
        Assert.Equal(60D, baf.MontantTTC)
        ' Missing amounts read as 0, not Nothing; Baf2 below has non-zero values in these columns.
        Assert.Equal(0D, baf.MontantDiminutionRecette)
        Assert.Equal(10D, baf.MontantEncaissement)
        Assert.Equal(0D, baf.MontantAvoir)
        Assert.Equal(New DateOnly(2024, 3, 6), baf.DateSaisieFacture)
        Assert.Equal("Facturé", baf.LibelleStatut)
        Assert.Equal("Prélèvement", baf.LibelleModePaiement)
        Assert.Equal("Martin Claire", baf.UserCreation)
        Assert.Equal("Dupont Jean", baf.UserModification)
        Assert.Equal(New IdentifiantTiers("67123001", TypeTiersEnum.Cheptel), baf.NumeroCheptel)
        Assert.EndsWith("/baf/" & Baf1, baf.LienHttpOctagri.AbsoluteUri)
        ' The Qualiac technical id finds the same BAF as the id lookup.
        Assert.Equal(Baf1, BafOctagri.LoadTechIdQualiac("Q123").Id)

        Dim sansDates = BafOctagri.LoadId(Baf2)
        ' A missing date comes back as DateOnly.MinValue.
        Assert.Equal(DateOnly.MinValue, sansDates.DateCreationBL)
        Assert.Equal(5D, sansDates.MontantDiminutionRecette)
        Assert.Equal(1.5D, sansDates.MontantAvoir)
        ' A missing payment mode is String.Empty.
        Assert.Equal(String.Empty, sansDates.ModePaiement)
        Assert.Null(sansDates.NumeroCheptel)

        Assert.Null(BafOctagri.LoadId("NOPE"))
        Assert.Null(BafOctagri.LoadTechIdQualiac("NOPE"))
        Assert.Null(BafOctagri.LoadTechIdQualiac(""))
    End Sub

    <Fact>
    Public Sub BafsOfAnOrder_ReportProgressToTheHandler()
        Dim events As Integer = 0
        ' The lambda closes over events, so each progress notification raised during the load
        ' increments the local counter.
        Dim handler As EventHandler(Of DataProcessingEventArgs) = Sub(sender, e) events += 1
        Dim bafs = BafOctagriCollection.LoadFromCommande(OppId, handler)
        Assert.Equal({1, 2}, bafs.Select(Function(b) b.NumeroBaf))
        ' Only checks that at least one event was raised, not how many.
        Assert.True(events > 0)
        ' The handler argument is optional. An unknown order gives an empty collection, while an
        ' empty code gives Nothing.
        Assert.Empty(BafOctagriCollection.LoadFromCommande("NOPE"))
        Assert.Null(BafOctagriCollection.LoadFromCommande(""))
    End Sub

    <Fact>
    Public Sub Lieu_ByIdHerdNumberAndCode_WithLegalAddressActorsAndLink()
        Dim lieu = LieuGeographique.LoadId("LG100")
        Assert.Equal("ETA1", lieu.EtablissementId)
        Assert.Equal(New DateOnly(2010, 1, 1), lieu.DateOuverture)
        Assert.Equal("Elevage", lieu.TypeActivite)
        Assert.Equal("Active", lieu.StatutFicheLibelle)
        Assert.True(lieu.EstActif)
        Assert.Equal("Dupont Jean", lieu.UserCreation)
        Assert.Equal("Martin Claire", lieu.ActeurModification.NomPrenom)
        Assert.EndsWith("/lieugeographique/LG100", lieu.LienHttpOctagri.AbsoluteUri)

        Dim adresse = lieu.AdresseJuridique
        Assert.Equal("12 rue des Prés, 88000 Epinal", adresse.IdentiteEntiteMetier)
        ' The legal address is kept after its first load, so both reads return the same instance.
        Assert.Same(adresse, lieu.AdresseJuridique)

        Dim numero = lieu.NumeroCheptel
        ' The same digits as the order's herd number, but typed LieuGeographique, because the type
        ' comes from the record that owns the number.
        Assert.Equal(New IdentifiantTiers("67123001", TypeTiersEnum.LieuGeographique), numero)
        ' LoadNumTiers accepts the identifier the place itself produced.
        Assert.Equal("LG100", LieuGeographique.LoadNumTiers(numero).Id)
        Assert.Equal("LG100", LieuGeographique.LoadCodeIdentification("CI001").Id)
    End Sub

    <Fact>
    Public Sub Lieu_WithoutLegalAddress_UnknownIdOrWrongType_GiveNothing()
        ' LG101 has a delivery address, and a legal address only under the establishment table.
        Dim lieu = LieuGeographique.LoadId("LG101")
        Assert.Null(lieu.AdresseJuridique)
        Assert.Null(lieu.NumeroCheptel)
        ' A missing opening date gives DateOnly.MinValue, and the place is not active.
        Assert.Equal(DateOnly.MinValue, lieu.DateOuverture)
        Assert.False(lieu.EstActif)
        Assert.Null(LieuGeographique.LoadId("NOPE"))
        Assert.Null(LieuGeographique.LoadCodeIdentification("NOPE"))
        ' The right digits with the Cheptel type give Nothing, so the lookup matches on type as
        ' well as on number.
        Assert.Null(LieuGeographique.LoadNumTiers(New IdentifiantTiers("67123001", TypeTiersEnum.Cheptel)))
        Assert.Null(LieuGeographique.LoadNumTiers(New IdentifiantTiers("99999999", TypeTiersEnum.LieuGeographique)))
    End Sub

    <Fact>
    Public Sub LieuxOfACompanyAndOfAnEstablishment()
        Dim entreprise = EntrepriseOctagri.LoadCodeOctagri("OCT100")
        ' The company gets both of its places. Establishment ETA2 gets only LG101.
        Assert.Equal({"LG100", "LG101"}, LieuGeographiqueCollection.Load(entreprise).Select(Function(l) l.Id))
        Assert.Equal({"LG101"}, LieuGeographiqueCollection.Load(Etablissement.LoadId("ETA2")).Select(Function(l) l.Id))
        ' A Nothing establishment gives Nothing instead of throwing.
        Assert.Null(LieuGeographiqueCollection.Load(CType(Nothing, Etablissement)))
        Assert.Null(Etablissement.LoadId("NOPE"))
    End Sub

    <Fact>
    Public Sub UpdateInfo_SameOnTheThreeRecords()
        ' The three record types are used through the shared IOctagriUpdateInfo interface.
        Dim infos As IOctagriUpdateInfo() = {CommandeOctagri.LoadId(OppId), BafOctagri.LoadId(Baf2), LieuGeographique.LoadId("LG100")}
        Assert.Equal({"ACT01", "ACT01", "ACT01"}, infos.Select(Function(i) i.CodeUserCreation))
        Assert.Equal({"Dupont Jean", "Dupont Jean", "Dupont Jean"}, infos.Select(Function(i) i.UserCreation))
        ' The order's modifier code matches no actor, so its name is empty; the other two resolve
        ' to names.
        Assert.Equal({"", "Dupont Jean", "Martin Claire"}, infos.Select(Function(i) i.UserModification))
        ' infos(2) is the place LG100.
        Assert.Equal(New DateTime(2024, 1, 10, 8, 0, 0), infos(2).DateModification)
    End Sub

    <Fact>
    Public Sub Serialization_CarriesTheLoadedBafsAndLegalAddress()
        Dim cde = CommandeOctagri.LoadId(OppId)
        ' Reading BonsAFacturer first loads the list, so the round trip checks that an already
        ' loaded list is written with the order.
        Assert.Equal(2, cde.BonsAFacturer.Count)
        Dim copie = RoundTrip(cde)
        Assert.Equal(OppId, copie.Id)
        Assert.Equal(120D, copie.MontantTtc)
        Assert.Equal({Baf2, Baf1}, copie.BonsAFacturer.Select(Function(b) b.Id))

        Dim lieu = LieuGeographique.LoadId("LG100")
        ' The same holds for the legal address: it is loaded before serializing, then read back on
        ' the copy.
        Assert.NotNull(lieu.AdresseJuridique)
        Dim lieuCopie = RoundTrip(lieu)
        Assert.Equal("12 rue des Prés, 88000 Epinal", lieuCopie.AdresseJuridique.IdentiteEntiteMetier)
    End Sub

End Class
