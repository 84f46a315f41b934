' Represents an external third party read from a database row keyed by an accounting code and a
' party identifier, with address, phone, registration and e-mail fields. Load calls ReadData,
' which runs a stored procedure, and wraps the returned row in a new entity. FillEntityFromDataRow
' maps the row's columns onto private fields, and ReloadDataRow reruns the same query from the two
' stored key fields. All data is exposed through read-only properties, and the fields pass through
' the serialization hooks in a fixed order that the writer and reader must share.
Imports GallaTor.Extensions

Namespace ComptaMuse.Objets
<Serializable()> _
Public NotInheritable Class TiersExterneMuse
  Inherits GallaTor.Objets.Core.DataEntity
  Implements GallaTor.Objets.Core.ICopyable(Of TiersExterneMuse)

#Region " Constructors "
  ''' <summary>
  ''' The constructor is private, so instances come only from Load or from deserialization; the row
  ''' and its position are handed straight to the base class.
  ''' </summary>
  Private Sub New(dRow As DataRow, rowPosition As Integer)
    MyBase.New(dRow, rowPosition)
  End Sub
#End Region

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
  ''' After the base data, the twenty fields are written in a fixed sequence that
  ''' InternalDeserializeOwnedData replays. _DADESA is the only integer among strings, so its
  ''' position matters as much as its type.
  ''' </summary>
  Protected Overrides Sub InternalSerializeOwnedData( _
                              ByVal writer As GallaTor.FastSerializer.SerializationWriter, _
                              ByVal context As Object)
    ArgumentNullException.ThrowIfNull(writer, NameOf(writer))
    MyBase.InternalSerializeOwnedData(writer, context)
    writer.WriteOptimized(_CdComptabilite)
    writer.WriteOptimized(_IDTIGR)
    writer.WriteOptimized(_RASOCI)
    writer.WriteOptimized(_ADRES1)
    writer.WriteOptimized(_ADRES2)
    writer.WriteOptimized(_ADRES3)
    writer.WriteOptimized(_ADRES4)
    writer.WriteOptimized(_ADRES5)
    writer.WriteOptimized(_COPOST)
    writer.WriteOptimized(_VITIER)
    writer.WriteOptimized(_PATIER)
    writer.WriteOptimized(_TELEPH)
    writer.WriteOptimized(_TELECO)
    writer.WriteOptimized(_NUSIRE)
    writer.WriteOptimized(_NUMNIC)
    writer.WriteOptimized(_NUMNAF)
    writer.WriteOptimized(_NTVINT)
    writer.WriteOptimized(_DADESA)
    writer.WriteOptimized(_NUDETE)
    writer.WriteOptimized(_TIMAIL)
  End Sub

  Protected Overrides Sub InternalDeserializeOwnedData( _
                              ByVal reader As GallaTor.FastSerializer.SerializationReader, _
                              ByVal context As Object)
    ArgumentNullException.ThrowIfNull(reader, NameOf(reader))
    MyBase.InternalDeserializeOwnedData(reader, context)
    ' Each read must match the writer's order and type one for one; a missing or swapped line
    ' shifts every field that follows.
    With reader
      _CdComptabilite = .ReadOptimizedString
      _IDTIGR = .ReadOptimizedString
      _RASOCI = .ReadOptimizedString
      _ADRES1 = .ReadOptimizedString
      _ADRES2 = .ReadOptimizedString
      _ADRES3 = .ReadOptimizedString
      _ADRES4 = .ReadOptimizedString
      _ADRES5 = .ReadOptimizedString
      _COPOST = .ReadOptimizedString
      _VITIER = .ReadOptimizedString
      _PATIER = .ReadOptimizedString
      _TELEPH = .ReadOptimizedString
      _TELECO = .ReadOptimizedString
      _NUSIRE = .ReadOptimizedString
      _NUMNIC = .ReadOptimizedString
      _NUMNAF = .ReadOptimizedString
      _NTVINT = .ReadOptimizedString
      _DADESA = .ReadOptimizedInt32
      _NUDETE = .ReadOptimizedString
      _TIMAIL = .ReadOptimizedString
    End With
  End Sub
#End Region

#Region " Copiable "
  Public Function Copy() As TiersExterneMuse Implements GallaTor.Objets.Core.ICopyable(Of TiersExterneMuse).Copy
    Return CType(CopyCore(), TiersExterneMuse)
  End Function
#End Region

#Region " Generic object management "
  ''' <summary>
  ''' The party identifier alone serves as the business identity, without the accounting code.
  ''' </summary>
  Public Overrides ReadOnly Property IdentiteEntiteMetier As String
    Get
      Return _IDTIGR
    End Get
  End Property

  Public Overrides ReadOnly Property TypeEntiteMetier As String
    Get
      Return "Tiers Ext. Muse"
    End Get
  End Property
#End Region

#Region " Member data "
  Private _CdComptabilite As String
  Private _IDTIGR As String
  Private _RASOCI As String
  Private _ADRES1 As String
  Private _ADRES2 As String
  Private _ADRES3 As String
  Private _ADRES4 As String
  Private _ADRES5 As String
  Private _COPOST As String
  Private _VITIER As String
  Private _PATIER As String
  Private _TELEPH As String
  Private _TELECO As String
  Private _NUSIRE As String
  Private _NUMNIC As String
  Private _NUMNAF As String
  Private _NTVINT As String
  Private _DADESA As Integer
  Private _NUDETE As String
  Private _TIMAIL As String
#End Region

#Region " Properties "
  ''' <summary>
  ''' Columns tested with IsNull become String.Empty when null; the others go through ToString,
  ''' which also yields an empty string for DBNull. If a column name is absent from the row's table,
  ''' Item throws.
  ''' </summary>
  Protected Overrides Sub FillEntityFromDataRow(dRow As System.Data.DataRow, rowPosition As Integer)
    ArgumentNullException.ThrowIfNull(dRow, NameOf(dRow))

    _CdComptabilite = dRow.Item("CdComptabilite").ToString
    _IDTIGR = dRow.Item("IDTIGR").ToString
    _RASOCI = dRow.Item("RASOCI").ToString
    _ADRES1 = dRow.Item("ADRES1").ToString
    _ADRES2 = If(Not dRow.IsNull("ADRES2"), dRow.Item("ADRES2").ToString, String.Empty)
    _ADRES3 = If(Not dRow.IsNull("ADRES3"), dRow.Item("ADRES3").ToString, String.Empty)
    _ADRES4 = If(Not dRow.IsNull("ADRES4"), dRow.Item("ADRES4").ToString, String.Empty)
    _ADRES5 = If(Not dRow.IsNull("ADRES5"), dRow.Item("ADRES5").ToString, String.Empty)
    _COPOST = dRow.Item("COPOST").ToString
    _VITIER = dRow.Item("VITIER").ToString
    _PATIER = dRow.Item("PATIER").ToString
    _TELEPH = If(Not dRow.IsNull("TELEPH"), dRow.Item("TELEPH").ToString, String.Empty)
    _TELECO = If(Not dRow.IsNull("TELECO"), dRow.Item("TELECO").ToString, String.Empty)
    _NUSIRE = If(Not dRow.IsNull("NUSIRE"), dRow.Item("NUSIRE").ToString, String.Empty)
    _NUMNIC = If(Not dRow.IsNull("NUMNIC"), dRow.Item("NUMNIC").ToString, String.Empty)
    _NUMNAF = If(Not dRow.IsNull("NUMNAF"), dRow.Item("NUMNAF").ToString, String.Empty)
    _NTVINT = If(Not dRow.IsNull("NTVINT"), dRow.Item("NTVINT").ToString, String.Empty)
    ' DADESA must hold a value convertible to Integer, because CType throws on DBNull or on a
    ' value it cannot convert.
    _DADESA = CType(dRow.Item("DADESA"), Integer)
    _NUDETE = If(Not dRow.IsNull("NUDETE"), dRow.Item("NUDETE").ToString, String.Empty)
    _TIMAIL = If(Not dRow.IsNull("TIMAIL"), dRow.Item("TIMAIL").ToString, String.Empty)
  End Sub

  ''' <summary>
  ''' Refetches the row using the accounting code and party identifier held in this instance, so
  ''' both fields must be filled before a reload.
  ''' </summary>
  Protected Overrides ReadOnly Property ReloadDataRow As System.Data.DataRow
    Get
      Return ReadData(_CdComptabilite, _IDTIGR)
    End Get
  End Property

  Public ReadOnly Property CodeComptabilite As String
    Get
      Return _CdComptabilite
    End Get
  End Property

  ''' <summary>
  ''' Each access first checks that the code exists and then fetches, returning Nothing rather than
  ''' calling GetComptabilite on an unknown code; no result is cached.
  ''' </summary>
  Public ReadOnly Property Comptabilite As Lordaren.InterServices.Objets.Comptabilite
    Get
      If Not Lordaren.InterServices.Objets.Comptabilite.ComptabiliteExists(_CdComptabilite) Then
        Return Nothing
      End If

      Return Lordaren.InterServices.Objets.Comptabilite.GetComptabilite(_CdComptabilite)
    End Get
  End Property

  Public ReadOnly Property IdTiers As String
    Get
      Return _IDTIGR
    End Get
  End Property

  Public ReadOnly Property RaisonSociale As String
    Get
      Return _RASOCI
    End Get
  End Property

  Public ReadOnly Property Adresse1 As String
    Get
      Return _ADRES1
    End Get
  End Property

  Public ReadOnly Property Adresse2 As String
    Get
      Return _ADRES2
    End Get
  End Property

  Public ReadOnly Property Adresse3 As String
    Get
      Return _ADRES3
    End Get
  End Property

  Public ReadOnly Property Adresse4 As String
    Get
      Return _ADRES4
    End Get
  End Property

  Public ReadOnly Property Adresse5 As String
    Get
      Return _ADRES5
    End Get
  End Property

  Public ReadOnly Property CodePostal As String
    Get
      Return _COPOST
    End Get
  End Property

  Public ReadOnly Property Commune As String
    Get
      Return _VITIER
    End Get
  End Property

  Public ReadOnly Property Pays As String
    Get
      Return _PATIER
    End Get
  End Property

  Public ReadOnly Property Telephone As String
    Get
      Return _TELEPH
    End Get
  End Property

  Public ReadOnly Property Telecopie As String
    Get
      Return _TELECO
    End Get
  End Property

  Public ReadOnly Property NumeroSiren As String
    Get
      Return _NUSIRE
    End Get
  End Property

  Public ReadOnly Property NumeroNic As String
    Get
      Return _NUMNIC
    End Get
  End Property

  Public ReadOnly Property CodeNaf As String
    Get
      Return _NUMNAF
    End Get
  End Property

  Public ReadOnly Property NumeroTvaIntracommunautaire As String
    Get
      Return _NTVINT
    End Get
  End Property

  ''' <summary>
  ''' The integer held in _DADESA is converted with ToOracleDate on every read, so no DateTime is
  ''' stored.
  ''' </summary>
  Public ReadOnly Property DateSaisie As DateTime
    Get
      Return _DADESA.ToOracleDate(True)
    End Get
  End Property

  Public ReadOnly Property NumeroDetenteur As String
    Get
      Return _NUDETE
    End Get
  End Property

  Public ReadOnly Property Mail As String
    Get
      Return _TIMAIL
    End Get
  End Property
#End Region

#Region " Shared Factory Methods "
  Private Shared Function ReadData(codeCompta As String, _
                                   codeTiers As String) As DataRow
    Dim intWorker = Lordaren.Data.NewInterServicesDataWorker.NewInstance
    Return intWorker.GetDataRow(CommandType.StoredProcedure, _
                                "muse.sp_get_MS_TRG_Pk", _
                                New Microsoft.Data.SqlClient.SqlParameter("@CdComptabilite", codeCompta), _
                                New Microsoft.Data.SqlClient.SqlParameter("@IDTIGR", codeTiers))
  End Function

  ''' <summary>
  ''' A null compta throws ArgumentNullException before any query runs. An unknown party returns
  ''' Nothing rather than throwing, and a found row is built with position 1.
  ''' </summary>
  Public Shared Function Load(compta As Lordaren.InterServices.Objets.Comptabilite, codeTiers As String) As TiersExterneMuse
    ArgumentNullException.ThrowIfNull(compta, NameOf(compta))

    Dim dr = ReadData(compta.IdComptabilite, codeTiers)

    If dr Is Nothing Then
      Return Nothing
    End If

    Return New TiersExterneMuse(dr, 1)
  End Function
#End Region

End Class
End Namespace
