Namespace ComptaMuse.Objets
''' <summary>
''' MUSE third party with its discount rate, read from one row of muse.sp_getcol_MS_TIE_AvecRemise.
''' All fields are read-only after loading.
''' </summary>
<Serializable()> _
Public NotInheritable Class TiersMuse
  Inherits GallaTor.Objets.Core.DataEntity

#Region " Constructors "
  ''' <summary>
  ''' Private, so instances are created only inside this class. Each one is built from a result row
  ''' and its position.
  ''' </summary>
  Private Sub New(dRow As DataRow, rowPosition As Integer)
    MyBase.New(dRow, rowPosition)
  End Sub
#End Region

#Region " Serialization "
  ''' <summary>
  ''' Deserialization constructor. The owned fields are restored afterwards by
  ''' InternalDeserializeOwnedData.
  ''' </summary>
  Private Sub New(info As System.Runtime.Serialization.SerializationInfo, _
                  context As System.Runtime.Serialization.StreamingContext)
    MyBase.New(info, context)
  End Sub

  ''' <summary>
  ''' Only delegates to the base. The four owned fields travel through InternalSerializeOwnedData,
  ''' not through info.
  ''' </summary>
  <System.Security.SecurityCritical()> _
  Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, _
                                     ByVal context As System.Runtime.Serialization.StreamingContext)
    MyBase.GetObjectData(info, context)
  End Sub

  Protected Overrides Sub InternalSerializeOwnedData( _
                              ByVal writer As GallaTor.FastSerializer.SerializationWriter, _
                              ByVal context As Object)
    ArgumentNullException.ThrowIfNull(writer, NameOf(writer))
    ' The base data is written first, matching the base-first read in
    ' InternalDeserializeOwnedData.
    MyBase.InternalSerializeOwnedData(writer, context)
    ' The write order must match the reads in InternalDeserializeOwnedData.
    writer.WriteOptimized(_CdComptabilite)
    writer.WriteOptimized(_IDTIER)
    writer.WriteOptimized(_RASOCI)
    ' The rate is written as a Decimal and read back with ReadOptimizedDecimal. Changing the type
    ' on one side alone would misread every later value in the stream.
    writer.WriteOptimized(_TXREMI)
  End Sub

  Protected Overrides Sub InternalDeserializeOwnedData( _
                              ByVal reader As GallaTor.FastSerializer.SerializationReader, _
                              ByVal context As Object)
    ArgumentNullException.ThrowIfNull(reader, NameOf(reader))
    MyBase.InternalDeserializeOwnedData(reader, context)
    With reader
      _CdComptabilite = .ReadOptimizedString
      _IDTIER = .ReadOptimizedString
      _RASOCI = .ReadOptimizedString
      _TXREMI = .ReadOptimizedDecimal
    End With
  End Sub
#End Region

#Region " Generic object management "
  ''' <summary>
  ''' The identity is the MUSE third-party id as read, not a database key of this entity.
  ''' </summary>
  Public Overrides ReadOnly Property IdentiteEntiteMetier As String
    Get
      Return _IDTIER
    End Get
  End Property

  Public Overrides ReadOnly Property TypeEntiteMetier As String
    Get
      Return "Tiers Muse"
    End Get
  End Property
#End Region

#Region " Member data "
  Private _CdComptabilite As String
  Private _IDTIER As String
  Private _RASOCI As String
  Private _TXREMI As Decimal
#End Region

#Region " Properties "
  Protected Overrides Sub FillEntityFromDataRow(dRow As System.Data.DataRow, rowPosition As Integer)
    ArgumentNullException.ThrowIfNull(dRow, NameOf(dRow))

    ' ToString turns a DBNull column into an empty string. Because of this, the three string
    ' fields are never Nothing after filling.
    _CdComptabilite = dRow.Item("CdComptabilite").ToString
    _IDTIER = dRow.Item("IDTIER").ToString
    _RASOCI = dRow.Item("RASOCI").ToString
    ' Unlike the string columns, a DBNull TXREMI makes CDec throw an InvalidCastException.
    _TXREMI = CDec(dRow.Item("TXREMI"))
  End Sub

  ''' <summary>
  ''' The third parties are only read as a list, so a single one cannot be reloaded.
  ''' </summary>
  Protected Overrides ReadOnly Property ReloadDataRow As System.Data.DataRow
    Get
      ' The Return below is reached only if this call returns normally.
      ThrowNoReloadSupportException()
      Return Nothing
    End Get
  End Property

  Public ReadOnly Property CodeComptabilite As String
    Get
      Return _CdComptabilite
    End Get
  End Property

  Public ReadOnly Property IdTiers As String
    Get
      Return _IDTIER
    End Get
  End Property

  Public ReadOnly Property RaisonSociale As String
    Get
      Return _RASOCI
    End Get
  End Property

  Public ReadOnly Property TauxRemise As Decimal
    Get
      Return _TXREMI
    End Get
  End Property
#End Region

End Class
End Namespace
