Imports GallaTor.Objets.References
Imports Lordaren.ComptaMuse.Objets
Imports Lordaren.InterServices.Objets
Imports MySqlConnector

''' <summary>
''' The MUSE accounting data (ComptaMuse): prices, third parties, liquidations and titles, posting
''' rules and analytics, read from the muse rows of rows/30_muse.sql for ledger CAI, whose MUSE
''' establishment at the closing date DT_MUSE_ARRET (2024-12-31) is "02".
''' </summary>
<Collection("Database")>
Public Class MuseTests

    ''' <summary>
    ''' The ledger is fetched on every access, so after ResetDictionaries the tests get the newly
    ''' cached instance. Assert.Same against a loaded object's Comptabilite relies on the lookup
    ''' returning that cached instance.
    ''' </summary>
    Private Shared ReadOnly Property Cai As Comptabilite
        Get
            Return Comptabilite.GetComptabilite("CAI")
        End Get
    End Property

    ''' <summary>
    ''' Test setup writes go through their own short-lived connection, outside the data layer and
    ''' its caches.
    ''' </summary>
    Private Shared Sub Execute(sql As String)
        Using connection As New MySqlConnection($"Server={LocalDbSettingsStore.Host};Port={LocalDbSettingsStore.Port};User ID=lordaren;Password=lordaren")
            connection.Open()
            Call New MySqlCommand(sql, connection).ExecuteNonQuery()
        End Using
    End Sub

    <Fact>
    Public Sub TarifProduit_PriceInForceAtADate_FromMuseDates()
        Dim col = TarifProduitMuseCollection.NewInstance({New TarifProduitMuse(20240101, 10D, 12D, 20240701, 0),
                                                          New TarifProduitMuse(20240701, 11D, 13.2D, 0, 20251231)})
        ' An end date stops the range the day before; without one the usage limit ends it.
        Assert.Equal(New DateOnly(2024, 6, 30), col(0).DateFin)
        Assert.Equal(New DateOnly(2025, 12, 31), col(1).DateFin)
        ' GetTarif picks the range that contains the day. The last day of the first range gives
        ' its price and the first day of the second range gives the other price, so the two ranges
        ' neither overlap nor leave a gap. A day before every range, or an empty collection, gives
        ' Nothing.
        Assert.Equal(10D, col.GetTarif(New DateOnly(2024, 6, 30)).MontantHT)
        Assert.Equal(13.2D, col.GetTarif(New DateOnly(2024, 7, 1)).MontantTtc)
        Assert.Null(col.GetTarif(New DateOnly(2023, 12, 31)))
        Assert.Null(TarifProduitMuseCollection.NewInstance().GetTarif(New DateOnly(2024, 1, 1)))
        ' Copy yields a separate tariff whose start date, amounts and computed end date are the
        ' same.
        Dim copy = col(1).Copy()
        Assert.NotSame(col(1), copy)
        Assert.Equal((New DateOnly(2024, 7, 1), 11D, 13.2D, New DateOnly(2025, 12, 31)), (copy.DateDebut, copy.MontantHT, copy.MontantTtc, copy.DateFin))
    End Sub

    <Fact>
    Public Sub TiersMuse_WithADiscount_OfOneLedger()
        Dim notified = 0
        ' The handler is called during loading. The collection holds T001 then T003 in that order,
        ' and LoadAvecRemise gives the same count.
        Dim col = TiersMuseCollection.Load(Cai, Sub(s, e) notified += 1)
        Assert.Equal({"T001", "T003"}, col.Select(Function(t) t.IdTiers))
        Assert.Equal(("SCEA DURAND", 2.5D), (col(1).RaisonSociale, col(1).TauxRemise))
        Assert.True(notified > 0)
        Assert.Equal(2, TiersMuseCollection.LoadAvecRemise(Cai).Count)
        ' A Nothing ledger is refused with ArgumentNullException rather than producing an empty
        ' collection.
        Assert.Throws(Of ArgumentNullException)(Function() TiersMuseCollection.LoadAvecRemise(Nothing))
    End Sub

    <Fact>
    Public Sub Liquidation_ByKeyAndByTitle_ItsReductions_LedgerAndCopy()
        ' CodeEtablissement "02" is not part of the key: it comes from the ledger's options at the
        ' closing date. IdentiteEntiteMetier joins establishment, MUSE code, type, year and
        ' journal, then pads the number to seven digits, so 12 becomes 0000012.
        Dim liq = Liquidation.Load(Cai, "BU", "OR", 2024, "RE", 12)
        Assert.Equal(("CAI", "02", "BU", "OR", 2024, "RE", 12, 42),
                     (liq.CodeComptabilite, liq.CodeEtablissement, liq.CodeComptabiliteMuse, liq.TypeLiquidation,
                      liq.ExerciceMuse, liq.JournalLiquidation, liq.NumeroLiquidation, liq.NumeroMandat))
        Assert.Same(Cai, liq.Comptabilite)
        Assert.Equal("02-BU-OR-2024-RE-0000012", liq.IdentiteEntiteMetier)
        Assert.Null(Liquidation.Load(Cai, "BU", "OR", 2024, "RE", 99))

        ' Loading by year and mandat number finds the liquidation of that title: mandat 42 gives
        ' liquidation 12, and a mandat with no title gives Nothing.
        Dim titre = Liquidation.Load(Cai, New Annee(2024), 42)
        Assert.Equal(12, titre.NumeroLiquidation)
        Assert.Null(Liquidation.Load(Cai, New Annee(2024), 43))
        ' The reductions of the title are those of its year that refer to its mandat.
        Assert.Equal({15, 16}, LiquidationCollection.LoadDiminutionsRecette(titre).Select(Function(l) l.NumeroLiquidation))
        ' A reduction has no reductions of its own, so looking them up from the first one gives an
        ' empty list.
        Assert.Empty(LiquidationCollection.LoadDiminutionsRecette(LiquidationCollection.LoadDiminutionsRecette(titre)(0)))

        Dim copy = titre.Copy()
        Assert.NotSame(titre, copy)
        Assert.Equal(("CAI", titre.IdentiteEntiteMetier, 42), (copy.CodeComptabilite, copy.IdentiteEntiteMetier, copy.NumeroMandat))
        ' The copy keeps the key and can reload itself. SaveToDatabase on a liquidation throws
        ' NotSupportedException instead of writing.
        Assert.True(copy.Reload())
        Assert.Throws(Of NotSupportedException)(Function() titre.SaveToDatabase())
        Assert.Throws(Of ArgumentNullException)(Function() Liquidation.Load(Cai, Nothing, 42))
        Assert.Throws(Of ArgumentNullException)(Function() LiquidationCollection.LoadDiminutionsRecette(Nothing))
    End Sub

    <Fact>
    Public Sub Liquidation_OfACabTitle_ReadsMuseCode03BeforeYear2008()
        ' CAB has no MUSE establishment among the ledger rows: one is given for this test only.
        Execute("INSERT INTO dbo.REF_COMPTABILITE_PARAM (IdParamCompta, CdComptabilite, CdParametre, Valeur, DtDebValidite) VALUES (9801, 'CAB', 'MUCE', 'E67', '2020-01-01')")
        Try
            ' Ledgers and their options are cached, so the dictionaries must be reset before CAB
            ' can see the inserted MUCE row. Finally resets them again after the delete, so no
            ' later test reads the removed row from the cache.
            Comptabilite.ResetDictionaries()
            Dim cab = Comptabilite.GetComptabilite("CAB")
            ' The same mandat number in two years selects a different MUSE code: years before 2008
            ' read code "03", later ones read "BU". Each year's mandat 7 therefore resolves to a
            ' different liquidation.
            Assert.Equal(("03", 1), (Liquidation.Load(cab, New Annee(2007), 7).CodeComptabiliteMuse, Liquidation.Load(cab, New Annee(2007), 7).NumeroLiquidation))
            Assert.Equal(("BU", 2), (Liquidation.Load(cab, New Annee(2008), 7).CodeComptabiliteMuse, Liquidation.Load(cab, New Annee(2008), 7).NumeroLiquidation))
        Finally
            Execute("DELETE FROM dbo.REF_COMPTABILITE_PARAM WHERE IdParamCompta = 9801")
            Comptabilite.ResetDictionaries()
        End Try
    End Sub

    <Fact>
    Public Sub TiersExterne_OfALedger()
        Dim t = TiersExterneMuse.Load(Cai, "TG01")
        ' Fields with no stored value come back as empty strings, not Nothing.
        Assert.Equal(("LAITERIE DU LAC", "12 RUE DU PORT", "BP 4", "", "44000", "NANTES", "FRANCE", ""),
                     (t.RaisonSociale, t.Adresse1, t.Adresse2, t.Adresse3, t.CodePostal, t.Commune, t.Pays, t.Telecopie))
        Assert.Equal(("123456789", "00012", "1051A", "FR12123456789", "D4401", "contact@laiterie.example"),
                     (t.NumeroSiren, t.NumeroNic, t.CodeNaf, t.NumeroTvaIntracommunautaire, t.NumeroDetenteur, t.Mail))
        Assert.Equal(New DateTime(2024, 3, 15), t.DateSaisie)
        Assert.Same(Cai, t.Comptabilite)
        ' Copy keeps DateSaisie, and an unknown code gives Nothing.
        Assert.Equal(t.DateSaisie, t.Copy().DateSaisie)
        Assert.Null(TiersExterneMuse.Load(Cai, "TG99"))
    End Sub

    <Fact>
    Public Sub Imputation_OfAProduct_UnderMuseCodeBU()
        ' The establishment and MUSE code "BU" are chosen from the ledger options at the closing
        ' date. Both the internal and the external accounts are read for the product.
        Dim imp = ImputationProduitMuse.Load(Cai, "P1")
        Assert.Equal(("02", "BU", "OI", "706100", "S10", "OE", "706200", "S20", "411000", "411100"),
                     (imp.CodeEtablissement, imp.CodeComptabiliteMuse, imp.OrigineInterne, imp.CompteInterne, imp.ServiceInterne,
                      imp.OrigineExterne, imp.CompteExterne, imp.ServiceExterne, imp.CompteGeneralInterne, imp.CompteGeneralExterne))
        Assert.Equal("706200", imp.Copy().CompteExterne)
        Assert.Null(ImputationProduitMuse.Load(Cai, "P9"))
    End Sub

    <Fact>
    Public Sub Analytique_OfAProduct_ForOneSectionAndForAll()
        ' IdentiteEntiteMetier is the product and section joined by " : ". An unknown section
        ' gives Nothing.
        Dim a = AnalytiqueProduitMuse.Load(Cai, "P1", "S2")
        Assert.Equal(("PRJ2", "D44", "P1 : S2"), (a.ProjetAnalytique, a.DepartementAnalytique, a.IdentiteEntiteMetier))
        Assert.Null(AnalytiqueProduitMuse.Load(Cai, "P1", "S9"))
        ' The collection holds one entry per section, in the order S1 then S2. A missing
        ' department comes back as an empty string, and an unknown product gives an empty
        ' collection even when the last argument is Nothing.
        Dim all = AnalytiqueProduitMuseCollection.Load(Cai, "P1")
        Assert.Equal({"S1", "S2"}, all.Select(Function(x) x.SectionAnalytique))
        Assert.Equal(("PRJ1", ""), (all(0).ProjetAnalytique, all(0).DepartementAnalytique))
        Assert.Equal("PRJ1", all(0).Copy().ProjetAnalytique)
        Assert.Empty(AnalytiqueProduitMuseCollection.Load(Cai, "P9", Nothing))
    End Sub

    <Fact>
    Public Sub ClosingDate_ChoosesTheLedgerOptions_AndIsRequired()
        Try
            ' Each load reads DT_MUSE_ARRET again. Moving it earlier reaches the options of that
            ' day, with establishment "01" and its account, without any cache reset because
            ' options are cached per day.
            Execute("UPDATE dbo.REF_PARAM_DIVERS SET DtParam = '2022-06-30' WHERE CdParam = 'DT_MUSE_ARRET'")
            Assert.Equal(("01", "706001"), (ImputationProduitMuse.Load(Cai, "P1").CodeEtablissement, ImputationProduitMuse.Load(Cai, "P1").CompteInterne))
            ' With no closing date, every MUSE loader throws InvalidOperationException. Finally
            ' puts back the seeded date that the other tests expect.
            Execute("UPDATE dbo.REF_PARAM_DIVERS SET DtParam = NULL WHERE CdParam = 'DT_MUSE_ARRET'")
            Assert.Throws(Of InvalidOperationException)(Function() ImputationProduitMuse.Load(Cai, "P1"))
            Assert.Throws(Of InvalidOperationException)(Function() AnalytiqueProduitMuseCollection.Load(Cai, "P1"))
            Assert.Throws(Of InvalidOperationException)(Function() Liquidation.Load(Cai, New Annee(2024), 42))
        Finally
            Execute("UPDATE dbo.REF_PARAM_DIVERS SET DtParam = '2024-12-31' WHERE CdParam = 'DT_MUSE_ARRET'")
        End Try
    End Sub

    <Fact>
    Public Sub IdentifiantTitre_LabelLettrageCodesComparisonAndCopy()
        Dim cab = Comptabilite.GetComptabilite("CAB")
        ' Libelle begins with the ledger code. For a CAB title, Lettrage keeps the padded number,
        ' while LettrageCARA and LettrageCAIA write 67 into its first two digits.
        Dim id As New IdentifiantTitreMuse(cab, "E67", "OR", New Annee(2024), "BU", 42)
        Assert.Equal("CAB-E67-BU-OR-2024-0000042", id.Libelle)
        Assert.Equal(("OR-2024-BU-0000042", "OR-2024-BU-6700042", "OR-2024-BU-6700042"), (id.Lettrage, id.LettrageCARA, id.LettrageCAIA))
        ' CAR takes the CAB offset in LettrageCAIA only; CRA has its own; other ledgers, or none, get Lettrage.
        Dim car As New IdentifiantTitreMuse(Comptabilite.GetComptabilite("CAR"), id)
        Assert.Equal(("OR-2024-BU-0000042", "OR-2024-BU-6700042"), (car.LettrageCARA, car.LettrageCAIA))
        Dim cra As New IdentifiantTitreMuse(Comptabilite.GetComptabilite("CRA"), id)
        Assert.Equal(("OR-2024-BU-9900042", "OR-2024-BU-9900042"), (cra.LettrageCARA, cra.LettrageCAIA))
        Assert.Equal(("OR-2024-BU-0000042", "OR-2024-BU-0000042"), (New IdentifiantTitreMuse(Cai, id).LettrageCARA, New IdentifiantTitreMuse(Cai, id).LettrageCAIA))
        ' With no ledger, ToString shows "[N/A]" in place of the code, and LettrageCAIA falls back
        ' to the plain Lettrage.
        Dim none As New IdentifiantTitreMuse(Nothing, id)
        Assert.Equal(("[N/A]-E67-BU-OR-2024-0000042", "OR-2024-BU-0000042"), (none.ToString(), none.LettrageCAIA))

        ' Journal and liquidation number are not part of the identity.
        Dim full As New IdentifiantTitreMuse(cab, "E67", "OR", New Annee(2024), "BU", "RE", 12, 42)
        ' Equality and hash codes ignore the journal and the liquidation number. Ordering compares
        ' the ledger, so a CAB title sorts before the same title under CRA, and Nothing sorts
        ' before any identifier.
        Assert.True(id = full)
        Assert.Equal(id.GetHashCode(), full.GetHashCode())
        Assert.True(id <> cra AndAlso id < cra AndAlso cra > id AndAlso id <= full AndAlso id >= full)
        Assert.True(Nothing < id AndAlso Not id = Nothing)
        ' A title built without a liquidation number reports -1 for NumeroLiquidation, and Copy
        ' keeps that value.
        Assert.Equal(-1, id.Copy().NumeroLiquidation)
        Dim copy = full.Copy()
        Assert.NotSame(full, copy)
        Assert.Equal(full, copy)
        Assert.Equal(("RE", 12, 2024), (copy.JournalLiquidation, copy.NumeroLiquidation, copy.Exercice.AnneeNumber))
        ' A Nothing year is refused by the constructor. CompareTo also throws on Nothing, even
        ' though the comparison operators accept it.
        Assert.Throws(Of ArgumentNullException)(Function() New IdentifiantTitreMuse(cab, "E67", "OR", Nothing, "BU", 42))
        Assert.Throws(Of ArgumentNullException)(Function() id.CompareTo(Nothing))
    End Sub

End Class
