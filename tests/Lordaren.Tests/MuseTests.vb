Imports Lordaren.ComptaMuse.Objets

''' <summary>
''' The MUSE accounting data (ComptaMuse): prices, third parties, liquidations and titles, posting
''' rules and analytics, read from the muse rows of rows/30_muse.sql.
''' </summary>
<Collection("Database")>
Public Class MuseTests

    <Fact>
    Public Sub TarifProduit_PriceInForceAtADate_FromMuseDates()
        Dim col = TarifProduitMuseCollection.NewInstance({New TarifProduitMuse(20240101, 10D, 12D, 20240701, 0),
                                                          New TarifProduitMuse(20240701, 11D, 13.2D, 0, 20251231)})
        ' An end date stops the range the day before; without one the usage limit ends it.
        Assert.Equal(New DateOnly(2024, 6, 30), col(0).DateFin)
        Assert.Equal(New DateOnly(2025, 12, 31), col(1).DateFin)
        Assert.Equal(10D, col.GetTarif(New DateOnly(2024, 6, 30)).MontantHT)
        Assert.Equal(13.2D, col.GetTarif(New DateOnly(2024, 7, 1)).MontantTtc)
        Assert.Null(col.GetTarif(New DateOnly(2023, 12, 31)))
        Assert.Null(TarifProduitMuseCollection.NewInstance().GetTarif(New DateOnly(2024, 1, 1)))
        Dim copy = col(1).Copy()
        Assert.NotSame(col(1), copy)
        Assert.Equal((New DateOnly(2024, 7, 1), 11D, 13.2D, New DateOnly(2025, 12, 31)), (copy.DateDebut, copy.MontantHT, copy.MontantTtc, copy.DateFin))
    End Sub

End Class
