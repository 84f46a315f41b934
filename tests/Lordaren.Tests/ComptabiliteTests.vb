Imports GallaTor.Objets.Core
Imports Lordaren.ComptaMuse.Data
Imports Lordaren.InterServices.Objets

<Collection("Database")>
Public Class ComptabiliteTests

    ''' <summary>
    ''' Reads the ledger from a full collection load instead of through GetComptabilite, so the
    ''' assertion sees the loader's result from storage rather than an object that may be held by
    ''' the lookup. SingleOrDefault returns Nothing when the id is absent and throws if two rows
    ''' share it.
    ''' </summary>
    Private Shared Function InDatabase(id As String) As Comptabilite
        Return ComptabiliteCollection.Load().SingleOrDefault(Function(c) c.IdComptabilite = id)
    End Function

    <Fact>
    Public Sub Ledger_ByCodeAndExistence()
        ' A ledger with no end of validity reports Date.MinValue for DateFinValidite, as CAB does
        ' here, while CRA shows a stored end date.
        Dim cab = Comptabilite.GetComptabilite("CAB")
        Assert.Equal("Chambre du Bas-Rhin", cab.ToString())
        Assert.Equal("CAAL", cab.Groupe)
        Assert.True(cab.EstComptabiliteCAAlsace)
        Assert.Equal(#2000-01-01#, cab.DateDebutValidite)
        Assert.Equal(Date.MinValue, cab.DateFinValidite)
        Assert.Equal(#2030-12-31#, Comptabilite.GetComptabilite("CRA").DateFinValidite)
        ' An unknown code gives Nothing, not an exception. The next two asserts show that the
        ' type's = and <> operators accept Nothing on either side without throwing.
        Dim missing = Comptabilite.GetComptabilite("ZZZ")
        Assert.Null(missing)
        Assert.True(missing = Nothing)
        Assert.False(missing <> Nothing)
        ' ComptabiliteExists answers from the same codes as GetComptabilite: a seeded code is
        ' found and an unknown one is not.
        Assert.True(Comptabilite.ComptabiliteExists("CAI"))
        Assert.False(Comptabilite.ComptabiliteExists("ZZZ"))
    End Sub

    <Fact>
    Public Sub Ledger_ByMuseTypeIncludingArchive_AndItsMuseType()
        ' Lookup by MUSE type sends each archive type to the ledger of its live type, and returns
        ' the very same instance for Caia and CaiaArchive. ModeManuel has no ledger and gives
        ' Nothing.
        Dim cai = Comptabilite.GetComptabilite(TypeComptaMuse.Caia)
        Assert.Equal("CAI", cai.IdComptabilite)
        Assert.Same(cai, Comptabilite.GetComptabilite(TypeComptaMuse.CaiaArchive))
        Assert.Equal("CRA", Comptabilite.GetComptabilite(TypeComptaMuse.CraArchive).IdComptabilite)
        Assert.Equal("CAR", Comptabilite.GetComptabilite(TypeComptaMuse.CaraArchive).IdComptabilite)
        Assert.Null(Comptabilite.GetComptabilite(TypeComptaMuse.ModeManuel))
        ' TypeBaseMuse maps in the other direction, from ledger to MUSE type. A ledger with no
        ' MUSE base, such as XER, gets NonDefini rather than Nothing.
        Assert.Equal(TypeComptaMuse.Caia, cai.TypeBaseMuse)
        Assert.Equal(TypeComptaMuse.CA67, Comptabilite.GetComptabilite("CAB").TypeBaseMuse)
        Assert.Equal(TypeComptaMuse.NonDefini, Comptabilite.GetComptabilite("XER").TypeBaseMuse)
    End Sub

    <Fact>
    Public Sub Ledgers_AllGroupAndSharedList()
        Dim all = ComptabiliteCollection.Load()
        ' Subset is used instead of equality because other tests add ledgers such as TS1. The
        ' check therefore only requires the seeded codes to be present.
        Assert.Subset(all.Select(Function(c) c.IdComptabilite).ToHashSet(), {"CAB", "CRA", "CAR", "CAI", "TS2", "XER"}.ToHashSet())
        Dim events = 0
        ' The overload taking a handler and a group code calls the handler at least once while
        ' loading. It keeps only the two CAAL ledgers, in the order CAB then CRA.
        Dim alsace = ComptabiliteCollection.Load(Sub(s, e) events += 1, "CAAL")
        Assert.Equal({"CAB", "CRA"}, alsace.Select(Function(c) c.IdComptabilite))
        Assert.True(events > 0)
        ' An unknown group yields an empty collection, not Nothing.
        Assert.Empty(ComptabiliteCollection.Load("NONE"))
        ' GetComptabiliteCollection hands out one shared instance on every call. NewInstance wraps
        ' an existing sequence and keeps its two ledgers.
        Assert.Same(ComptabiliteCollection.GetComptabiliteCollection(), ComptabiliteCollection.GetComptabiliteCollection())
        Assert.Equal(2, ComptabiliteCollection.NewInstance(alsace).Count)
    End Sub

    <Fact>
    Public Sub NewLedger_SavedAndReadBack_IdFixedOnceSaved()
        Dim compta As New Comptabilite With {.IdComptabilite = "TS1", .Libelle = "Ledger saved", .Groupe = "TEST",
                                             .DateDebutValidite = #2024-01-01#, .DateFinValidite = #2024-12-31#}
        ' TS1 must be absent beforehand, so a later successful read can only come from this save.
        Assert.Null(Comptabilite.GetComptabilite("TS1"))
        ' A successful save returns True and moves the object's DataState to Persistant.
        Assert.True(compta.SaveToDatabase())
        Assert.Equal(DataState.Persistant, compta.DataState)
        Dim back = Comptabilite.GetComptabilite("TS1")
        ' The object read back is a different instance, so the fields asserted below went through
        ' storage.
        Assert.NotSame(compta, back)
        Assert.Equal("Ledger saved", back.Libelle)
        Assert.Equal("TEST", back.Groupe)
        Assert.Equal(#2024-12-31#, back.DateFinValidite)
        ' Once the ledger is persisted, setting its id is ignored and the value stays TS1. Reload
        ' still succeeds, so the row is found again under the unchanged key.
        back.IdComptabilite = "TS9"
        Assert.Equal("TS1", back.IdComptabilite)
        Assert.True(back.Reload())
    End Sub

    <Fact>
    Public Sub EditedLedger_SavedAndReadBack()
        Dim compta = Comptabilite.GetComptabilite("TS2")
        compta.Libelle = "Ledger edited"
        compta.DateFinValidite = #2029-06-30#
        ' Changing any field of a persisted ledger moves its DataState to Modified.
        Assert.Equal(DataState.Modified, compta.DataState)
        Assert.True(compta.SaveToDatabase())
        Dim back = InDatabase("TS2")
        Assert.Equal("Ledger edited", back.Libelle)
        Assert.Equal(#2029-06-30#, back.DateFinValidite)
        ' After the save, both the collection load and GetComptabilite return the new label, so
        ' the lookup does not keep serving the old value.
        Assert.Equal("Ledger edited", Comptabilite.GetComptabilite("TS2").Libelle)
    End Sub

    <Fact>
    Public Sub InvalidLedger_WarnedAndNotSaved()
        ' Console.Error is redirected to capture the save warnings. Finally restores it even when
        ' an assertion fails, so later tests do not write into this StringWriter.
        Dim messages As New StringWriter(), stdErr = Console.Error
        Console.SetError(messages)
        Try
            ' Each rejected save fixes the previous defect and brings in the next one: a missing
            ' id, a missing label, a missing start date, then an end date equal to the start date.
            ' The last case shows that an end on the start day is refused, not only an end before
            ' it.
            Dim compta As New Comptabilite With {.Libelle = "Ledger invalid", .DateDebutValidite = #2024-01-01#}
            Assert.False(compta.SaveToDatabase())
            compta.IdComptabilite = "TS3"
            compta.Libelle = Nothing
            Assert.False(compta.SaveToDatabase())
            compta.Libelle = "Ledger invalid"
            compta.DateDebutValidite = Nothing
            Assert.False(compta.SaveToDatabase())
            compta.DateDebutValidite = #2024-01-01#
            compta.DateFinValidite = #2024-01-01#
            Assert.False(compta.SaveToDatabase())
        Finally
            Console.SetError(stdErr)
        End Try
        ' Empty entries are removed so that the trailing newline does not count. Four lines means
        ' exactly one warning per rejected save.
        Dim lines = messages.ToString().Split(Environment.NewLine, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal(4, lines.Length)
        Assert.All(lines, Sub(l) Assert.StartsWith("[Warning] Saisie inco", l))
        ' The rejected object never reached storage under TS3.
        Assert.Null(InDatabase("TS3"))
    End Sub

#Disable Warning BC40000 ' SetLastSync is obsolete, yet the class still offers it
    ''' <summary>
    ''' Last-sync data is kept per ledger and per software code. Before any set, the date is
    ''' Date.MinValue and the user is Nothing.
    ''' </summary>
    <Fact>
    Public Sub LastSync_SetAndReadPerLedger()
        Dim cai = Comptabilite.GetComptabilite("CAI")
        Assert.Equal(Date.MinValue, cai.GetLastSyncDate("MUSE"))
        Assert.Null(cai.GetLastSyncUser("MUSE"))
        cai.SetLastSync("MUSE", #2024-05-02 10:30:00#, "jdupont")
        Assert.Equal(#2024-05-02 10:30:00#, cai.GetLastSyncDate("MUSE"))
        Assert.Equal("jdupont", cai.GetLastSyncUser("MUSE"))
        ' Setting CAI's record leaves CAB's untouched.
        Assert.Equal(Date.MinValue, Comptabilite.GetComptabilite("CAB").GetLastSyncDate("MUSE"))
        ' A date given as Nothing is refused with ArgumentNullException instead of being stored as
        ' Date.MinValue.
        Assert.Throws(Of ArgumentNullException)(Sub() cai.SetLastSync("MUSE", Nothing, "jdupont"))
    End Sub
#Enable Warning BC40000

    <Fact>
    Public Sub Options_TypedValuesOnADay()
        ' GetOptions turns the CAI parameters valid on the given day into typed properties. On
        ' this day the MUSE establishment code is "02" and the Octagri flag is set.
        Dim opt = Comptabilite.GetComptabilite("CAI").GetOptions(New DateOnly(2023, 6, 1))
        Assert.Equal("MUSE", opt.CodeLogiciel)
        Assert.True(opt.EstComptabiliteMuse)
        Assert.False(opt.EstComptabiliteQualiac)
        Assert.Equal("02", opt.MuseCodeEtablissement)
        Assert.Equal({"123456", "30001 00001 0000000001 12", "FR7630001000010000000000112", "BDFEFRPP", "Banque de Lyon", "Agent comptable", "jdupont", "FR12ZZZ123456", "CAI-"},
                     {opt.NumeroNationalEmetteur, opt.ReleveIdentiteBancaire, opt.Iban, opt.Bic, opt.DomiciliationRib, opt.OrdreCheque, opt.UserMajEtatRestes, opt.NumEmetteurSepa, opt.OctagriPrefixeCodeExterne})
        Assert.Equal(#2024-03-15#, opt.DateMajEtatRestes)
        Assert.True(opt.UsesOctagri)
        ' The DateTime overload uses only the date part. A time late on the last day of the
        ' earlier MUCE row still gets "01".
        Assert.Equal("01", Comptabilite.GetComptabilite("CAI").GetOptions(#2022-12-31 18:00:00#).MuseCodeEtablissement)
        ' CRA's options mark it as a Qualiac ledger with no Octagri.
        Dim cra = Comptabilite.GetComptabilite("CRA").GetOptions(#2024-01-01#)
        Assert.True(cra.EstComptabiliteQualiac)
        Assert.False(cra.UsesOctagri)
    End Sub

    <Fact>
    Public Sub Options_UnknownCodeOrBadOctagriFlag_Throw()
        Dim xer = Comptabilite.GetComptabilite("XER")
        ' Each XER day in the seed rows holds a different defect. On the first day the message
        ' refers to the OCTA flag; on the second it names the unknown code ZZZZ.
        Assert.Contains("OCTA = oui", Assert.Throws(Of InvalidOperationException)(Function() xer.GetOptions(New DateOnly(2020, 6, 1))).Message)
        Assert.Contains("ZZZZ", Assert.Throws(Of InvalidOperationException)(Function() xer.GetOptions(New DateOnly(2021, 6, 1))).Message)
    End Sub

    <Fact>
    Public Sub Options_CachedPerLedgerAndDay()
        Dim cai = Comptabilite.GetComptabilite("CAI")
        ' Options are cached per ledger and per day. A DateTime with a time and the DateOnly of
        ' the same day return the same object, while another day or another ledger returns a new
        ' one.
        Dim opt = cai.GetOptions(#2023-06-01 08:00:00#)
        Assert.Same(opt, cai.GetOptions(New DateOnly(2023, 6, 1)))
        Assert.NotSame(opt, cai.GetOptions(New DateOnly(2023, 6, 2)))
        Assert.NotSame(opt, Comptabilite.GetComptabilite("CRA").GetOptions(New DateOnly(2023, 6, 1)))
    End Sub

    <Fact>
    Public Sub Parameters_ByIdByLedgerCodeAndDate_AllAndOfALedgerOnADay()
        ' Loading by id fills every column. A row without an end of validity reports
        ' Date.MinValue, and an unknown id gives Nothing.
        Dim p = ComptabiliteParam.Load(11)
        Assert.Equal({"CAI", "MUCE", "01"}, {p.CodeComptabilite, p.CodeParametre, p.Valeur})
        Assert.Equal(#2020-01-01#, p.DateDebutValidite)
        Assert.Equal(#2022-12-31#, p.DateFinValidite)
        Assert.Equal(Date.MinValue, ComptabiliteParam.Load(1).DateFinValidite)
        Assert.Null(ComptabiliteParam.Load(999))
        Dim cai = Comptabilite.GetComptabilite("CAI")
        ' The ledger, code and date overload picks the row whose range contains the date. A time
        ' on the last day of row 11 still picks 11, the next day picks row 12 with "02", a day
        ' before any range gives Nothing, and so does an empty code.
        Assert.Equal(11, ComptabiliteParam.Load(cai, "MUCE", #2022-12-31 18:00:00#).IdParamComptabilite)
        Assert.Equal("02", ComptabiliteParam.Load(cai, "MUCE", #2023-01-01#).Valeur)
        Assert.Null(ComptabiliteParam.Load(cai, "MUCE", #2019-12-31#))
        Assert.Null(ComptabiliteParam.Load(cai, "", #2023-01-01#))
        ' This count of all seeded parameter rows holds only because tests run one at a time and
        ' MuseTests deletes its extra row in Finally.
        Assert.Equal(18, ComptabiliteParamCollection.Load().Count)
        ' For CAI on this day, 13 parameters are in force, with row 12 as the single MUCE row.
        Dim onDay = ComptabiliteParamCollection.Load(cai, New DateOnly(2023, 6, 1))
        Assert.Equal(13, onDay.Count)
        Assert.Equal(12, onDay.Single(Function(x) x.CodeParametre = "MUCE").IdParamComptabilite)
        ' A Nothing date gives Nothing rather than an empty collection.
        Assert.Null(ComptabiliteParamCollection.Load(cai, Nothing))
    End Sub

    <Fact>
    Public Sub Parameter_Validation()
        ' Each failed save fixes one defect and brings in the next: no ledger code, an empty
        ' parameter code, no value, no start date, then an end before the start.
        Dim p As New ComptabiliteParam With {.CodeParametre = "MUCE", .Valeur = "03", .DateDebutValidite = #2025-01-01#}
        Assert.False(p.SaveToDatabase())
        p.CodeComptabilite = "CAI"
        p.CodeParametre = ""
        Assert.False(p.SaveToDatabase())
        p.CodeParametre = "MUCE"
        p.Valeur = Nothing
        Assert.False(p.SaveToDatabase())
        p.Valeur = "03"
        p.DateDebutValidite = Nothing
        Assert.False(p.SaveToDatabase())
        p.DateDebutValidite = #2025-01-01#
        p.DateFinValidite = #2024-12-31#
        Assert.False(p.SaveToDatabase())
        p.DateFinValidite = #2025-12-31#
        ' Once every check passes, SaveToDatabase throws NotSupportedException instead of
        ' returning True or False.
        Assert.Throws(Of NotSupportedException)(Function() p.SaveToDatabase())
    End Sub

    <Fact>
    Public Sub Parameter_CopyIsEqualAndSeparate()
        Dim p = ComptabiliteParam.Load(12)
        ' Copy yields a separate object with the same id, fields and Persistant state. Changing
        ' the copy's value leaves the original as it was.
        Dim copy = p.Copy()
        Assert.NotSame(p, copy)
        Assert.Equal(p.ToString(), copy.ToString())
        Assert.Equal(12, copy.IdParamComptabilite)
        Assert.Equal({"CAI", "MUCE", "02"}, {copy.CodeComptabilite, copy.CodeParametre, copy.Valeur})
        Assert.Equal(#2023-01-01#, copy.DateDebutValidite)
        Assert.Equal(Date.MinValue, copy.DateFinValidite)
        Assert.Equal(DataState.Persistant, copy.DataState)
        copy.Valeur = "99"
        Assert.Equal("02", p.Valeur)
    End Sub

End Class
