' Holds a dated product tariff (start date, amounts before and after tax, end date) and a
' collection that picks the tariff in force on a given date. The entity is built from integer
' dates by a Friend constructor and exposes only read-only properties. It round-trips through the
' base class's serialization hooks, which must write and read the fields in the same order. The
' collection is created only through its shared NewInstance factories and answers lookups with
' GetTarif, which searches by start date alone.
Imports GallaTor.Extensions

Namespace ComptaMuse.Objets
<Serializable>
Public NotInheritable Class TarifProduitMuse
  Inherits GallaTor.Objets.Core.BaseEntity
  Implements GallaTor.Objets.Core.ICopyable(Of TarifProduitMuse)

  ''' <summary>
  ''' Integer dates are converted with ToOracleDateOnly, and the end date comes from one of two
  ''' sources depending on whether dtFin is zero.
  ''' </summary>
  Friend Sub New(dtDebut As Integer, _
                 montantHT As Decimal, _
                 montantTTC As Decimal, _
                 dtFin As Integer, _
                 dtLimiteUtilisation As Integer)
    _DateDebut = dtDebut.ToOracleDateOnly(True)
    _MontantHT = montantHT
    _MontantTTC = montantTTC
    ' When dtFin is zero, the usage limit date becomes the end date unchanged; otherwise the end
    ' is one day before dtFin, so a dtFin that converts to 1 March gives an end of 28 or 29
    ' February.
    _DateFin = If(dtFin = 0, _
                  dtLimiteUtilisation.ToOracleDateOnly(True), _
                  dtFin.ToOracleDateOnly(True).AddDays(-1))
  End Sub

#Region " Serialization "
  Private Sub New(info As System.Runtime.Serialization.SerializationInfo, _
                  context As System.Runtime.Serialization.StreamingContext)
    MyBase.New(info, context)
  End Sub


  <System.Security.SecurityCritical()> _
  Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, _
                                     ByVal context As System.Runtime.Serialization.StreamingContext)
    MyBase.GetObjectData(info, context)
  End Sub

  ''' <summary>
  ''' The base data is written first, then the four fields in the exact order
  ''' InternalDeserializeOwnedData reads them back; changing the order or adding a field on one side
  ''' only corrupts every later read.
  ''' </summary>
  Protected Overrides Sub InternalSerializeOwnedData( _
                              ByVal writer As GallaTor.FastSerializer.SerializationWriter, _
                              ByVal context As Object)
    ArgumentNullException.ThrowIfNull(writer, NameOf(writer))
    MyBase.InternalSerializeOwnedData(writer, context)
    writer.WriteOptimized(_DateDebut)
    writer.WriteOptimized(_MontantHT)
    writer.WriteOptimized(_MontantTTC)
    writer.WriteOptimized(_DateFin)
  End Sub

  Protected Overrides Sub InternalDeserializeOwnedData( _
                              ByVal reader As GallaTor.FastSerializer.SerializationReader, _
                              ByVal context As Object)
    ArgumentNullException.ThrowIfNull(reader, NameOf(reader))
    MyBase.InternalDeserializeOwnedData(reader, context)
    ' The types must mirror the writer: both dates come back as DateOnly and both amounts as
    ' Decimal.
    With reader
      _DateDebut = .ReadOptimizedDateOnly
      _MontantHT = .ReadOptimizedDecimal
      _MontantTTC = .ReadOptimizedDecimal
      _DateFin = .ReadOptimizedDateOnly
    End With
  End Sub
#End Region

#Region " Copiable "
  Public Function Copy() As TarifProduitMuse Implements GallaTor.Objets.Core.ICopyable(Of TarifProduitMuse).Copy
    Return CType(CopyCore(), TarifProduitMuse)
  End Function
#End Region

#Region " Generic object management "
  ''' <summary>
  ''' The start date uses the current culture's short date format, while the amount is formatted
  ''' invariantly.
  ''' </summary>
  Public Overrides ReadOnly Property IdentiteEntiteMetier As String
    Get
      Return "{0} - {1} HT".ToFormatInvariant(_DateDebut.ToShortDateString, _MontantHT)
    End Get
  End Property

  Public Overrides ReadOnly Property TypeEntiteMetier As String
    Get
      Return "Tarif Produit Muse"
    End Get
  End Property
#End Region

#Region " Properties "
  Private _DateDebut As DateOnly
  Private _MontantHT As Decimal
  Private _MontantTTC As Decimal
  Private _DateFin As DateOnly

  Public ReadOnly Property DateDebut As DateOnly
    Get
      Return _DateDebut
    End Get
  End Property

  Public ReadOnly Property MontantHT As Decimal
    Get
      Return _MontantHT
    End Get
  End Property

  Public ReadOnly Property MontantTtc As Decimal
    Get
      Return _MontantTTC
    End Get
  End Property

  Public ReadOnly Property DateFin As DateOnly
    Get
      Return _DateFin
    End Get
  End Property
#End Region

End Class


<Serializable()> _
Public NotInheritable Class TarifProduitMuseCollection
  Inherits GallaTor.Objets.Core.BaseEntityCollection(Of TarifProduitMuse)

#Region " Constructor "
  Private Sub New()
    ' Force use of Factory Methods
  End Sub

#Region " Serialization "
  Private Sub New(info As System.Runtime.Serialization.SerializationInfo, _
                  context As System.Runtime.Serialization.StreamingContext)
    MyBase.New(info, context)
  End Sub

  <System.Security.SecurityCritical()> _
  Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, _
                                     ByVal context As System.Runtime.Serialization.StreamingContext)
    MyBase.GetObjectData(info, context)
  End Sub
#End Region
#End Region

  ''' <summary>
  ''' Only DateDebut is compared: tariffs are scanned from the latest start to the earliest, and the
  ''' first one starting on or before dtRech wins. With starts on 1 January and 1 July, a search on
  ''' 15 March returns the January tariff, and a search before 1 January returns Nothing. Tariffs
  ''' with equal start dates keep their collection order because OrderByDescending is stable.
  ''' </summary>
  Public Function GetTarif(dtRech As DateOnly) As TarifProduitMuse
    If Count = 0 Then
      Return Nothing
    End If

    For Each ta In Items.OrderByDescending(Function(t) t.DateDebut)
      If ta.DateDebut <= dtRech Then
        Return ta
      End If
    Next

    Return Nothing
  End Function

  ''' <summary>
  ''' The private constructor leaves these shared factories as the only way to create a collection.
  ''' </summary>
  Public Shared Shadows Function NewInstance() As TarifProduitMuseCollection
    Return New TarifProduitMuseCollection
  End Function

  ''' <summary>
  ''' The base InitializeCollection loads the items into a fresh empty instance.
  ''' </summary>
  Public Shared Shadows Function NewInstance(ByVal queryResult As IEnumerable(Of TarifProduitMuse)) As TarifProduitMuseCollection
    Dim NewObj As TarifProduitMuseCollection = NewInstance()
    NewObj.InitializeCollection(queryResult)

    Return NewObj
  End Function

End Class
End Namespace
