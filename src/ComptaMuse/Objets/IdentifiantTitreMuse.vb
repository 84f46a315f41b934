' Defines an immutable key for a Muse title, built from a comptabilité code, an establishment, a
' liquidation type, a fiscal year, a Muse comptabilité code, a liquidation journal and number, and
' a mandate number. All three constructors go through Init, which throws ArgumentNullException for
' a Nothing string or year argument but stores an empty comptabilité code when no Comptabilite is
' given. Equality, hashing, ordering, ToString and every comparison operator are derived from the
' Libelle string, so the journal and the liquidation number never take part in identity. The
' Lettrage properties build alternate text keys, and some of them shift the mandate number by an
' offset that depends on the comptabilité. The fast serializer writes and reads the eight fields
' in one fixed order.
Imports GallaTor.Extensions
Imports GallaTor.FastSerializer
Imports GallaTor.Objets
Imports GallaTor.Objets.Core
Imports GallaTor.Objets.References
Imports Lordaren.Data
Imports Lordaren.InterServices.Objets
Imports System.Runtime.Serialization

Namespace ComptaMuse.Objets

    ''' <summary>
    ''' Nothing outside the class can change the fields after construction, because every property
    ''' is read-only; the fields are assigned only in Init and InternalDeserializeOwnedData.
    ''' </summary>
    <Serializable>
    Public NotInheritable Class IdentifiantTitreMuse
        Inherits SerializableObject
        Implements ICopyable(Of IdentifiantTitreMuse), IComparable(Of IdentifiantTitreMuse)

        ''' <summary>
        ''' Copies every part from idTitre except the comptabilité, which comes from compta, so an
        ''' existing title can be re-keyed under another comptabilité.
        ''' </summary>
        Public Sub New(compta As InterServices.Objets.Comptabilite, idTitre As IdentifiantTitreMuse)

            If idTitre Is Nothing Then Throw New ArgumentNullException(NameOf(idTitre))

            Init(compta, idTitre.CodeEtablissement, idTitre.TypeLiquidation, idTitre.Exercice,
                 idTitre.CodeComptabiliteMuse, idTitre.JournalLiquidation, idTitre.NumeroLiquidation, idTitre.NumeroMandat)

        End Sub

        ''' <summary>
        ''' For callers that only know the mandate, the journal is set to "XX" and the liquidation
        ''' number to -1. Libelle ignores both, so such an identifier still equals a fully specified
        ''' one whose other parts match.
        ''' </summary>
        Public Sub New(compta As InterServices.Objets.Comptabilite,
                       codeEtablissement As String,
                       typeLiquidation As String,
                       exercice As Annee,
                       codeComptabilite As String,
                       numMandat As Integer)

            Init(compta, codeEtablissement, typeLiquidation, exercice, codeComptabilite, "XX", -1, numMandat)

        End Sub

        Public Sub New(compta As InterServices.Objets.Comptabilite,
                       codeEtablissement As String,
                       typeLiquidation As String,
                       exercice As Annee,
                       codeComptabilite As String,
                       journLiquidation As String,
                       numLiquidation As Integer,
                       numMandat As Integer)

            Init(compta, codeEtablissement, typeLiquidation, exercice, codeComptabilite, journLiquidation, numLiquidation, numMandat)

        End Sub

        ''' <summary>
        ''' numLiquidation and numMandat are not range-checked, so zero or negative values are kept
        ''' as given. The comptabilité is reduced to its IdComptabilite string, and the object is
        ''' looked up again on each read of Comptabilite.
        ''' </summary>
        Private Sub Init(compta As InterServices.Objets.Comptabilite,
                         codeEtablissement As String,
                         typeLiquidation As String,
                         exercice As Annee,
                         codeComptabilite As String,
                         journLiquidation As String,
                         numLiquidation As Integer,
                         numMandat As Integer)

            If codeEtablissement Is Nothing Then
                Throw New ArgumentNullException(NameOf(codeEtablissement))
            End If

            If typeLiquidation Is Nothing Then
                Throw New ArgumentNullException(NameOf(typeLiquidation))
            End If

            If exercice Is Nothing Then
                Throw New ArgumentNullException(NameOf(exercice))
            End If

            If codeComptabilite Is Nothing Then
                Throw New ArgumentNullException(NameOf(codeComptabilite))
            End If

            If journLiquidation Is Nothing Then
                Throw New ArgumentNullException(NameOf(journLiquidation))
            End If

            ' Only the code is kept, not the Comptabilite object; without a compta the code is
            ' String.Empty.
            _CdCompta = If(compta Is Nothing, String.Empty, compta.IdComptabilite)
            _CodeEtablissement = codeEtablissement
            _TypeLiquidation = typeLiquidation
            _Exercice = exercice
            _CodeComptabiliteMuse = codeComptabilite
            _JournalLiquidation = journLiquidation
            _NumeroLiquidation = numLiquidation
            _NumeroMandat = numMandat

        End Sub

        Private Sub New(info As SerializationInfo, context As StreamingContext)

            MyBase.New(info, context)

        End Sub

        <System.Security.SecurityCritical>
        Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)

            MyBase.GetObjectData(info, context)

        End Sub

        ''' <summary>
        ''' The order of these writes is the stream format. InternalDeserializeOwnedData reads the
        ''' same eight values in the same sequence, so adding, removing or reordering a field must
        ''' be done in both methods together, or existing streams will be read into the wrong
        ''' fields.
        ''' </summary>
        Protected Overrides Sub InternalSerializeOwnedData(writer As SerializationWriter, context As Object)

            If writer Is Nothing Then Throw New ArgumentNullException(NameOf(writer))

            MyBase.InternalSerializeOwnedData(writer, context)

            writer.WriteOptimized(_CdCompta)

            writer.WriteOptimized(_TypeLiquidation)

            ' The year goes through WriteObject rather than WriteOptimized, which matches the
            ' ReadObject call and the DirectCast to Annee on the read side.
            writer.WriteObject(_Exercice)

            writer.WriteOptimized(_CodeComptabiliteMuse)
            writer.WriteOptimized(_NumeroMandat)

            writer.WriteOptimized(_CodeEtablissement)
            writer.WriteOptimized(_JournalLiquidation)
            writer.WriteOptimized(_NumeroLiquidation)

        End Sub

        ''' <summary>
        ''' Restores the fields in exactly the write order. If the third value in the stream is an
        ''' object that is not an Annee, the DirectCast throws InvalidCastException.
        ''' </summary>
        Protected Overrides Sub InternalDeserializeOwnedData(reader As SerializationReader, context As Object)

            If reader Is Nothing Then Throw New ArgumentNullException(NameOf(reader))

            MyBase.InternalDeserializeOwnedData(reader, context)

            With reader
                _CdCompta = .ReadOptimizedString()
                _TypeLiquidation = .ReadOptimizedString()
                _Exercice = DirectCast(.ReadObject(), Annee)
                _CodeComptabiliteMuse = .ReadOptimizedString()
                _NumeroMandat = .ReadOptimizedInt32()
                _CodeEtablissement = .ReadOptimizedString()
                _JournalLiquidation = .ReadOptimizedString()
                _NumeroLiquidation = .ReadOptimizedInt32()
            End With

        End Sub

        ''' <summary>
        ''' Hashes Libelle, so two identifiers that Equals treats as equal always hash alike. The
        ''' string is rebuilt, and the comptabilité looked up again, on every call.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return Libelle.GetHashCode()
        End Function

        ''' <summary>
        ''' Requires the exact same runtime type and then compares the two Libelle strings.
        ''' JournalLiquidation and NumeroLiquidation do not appear in Libelle, so two identifiers
        ''' that differ only in those are equal.
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean

            If (obj Is Nothing) OrElse (obj.GetType() IsNot Me.GetType()) Then
                Return False
            End If

            Dim o As IdentifiantTitreMuse = DirectCast(obj, IdentifiantTitreMuse)
            Return (Libelle = o.Libelle)

        End Function

        Public Overrides Function ToString() As String
            Return Libelle
        End Function

        ''' <summary>
        ''' CopyCore is inherited; the cast assumes it returns an instance of this same class.
        ''' </summary>
        Public Function Copy() As IdentifiantTitreMuse Implements ICopyable(Of IdentifiantTitreMuse).Copy
            Return DirectCast(CopyCore(), IdentifiantTitreMuse)
        End Function

        ''' <summary>
        ''' Orders identifiers by Libelle with an ordinal, case-insensitive comparison, so "cab-..."
        ''' and "CAB-..." compare as 0. Nothing is rejected here; the comparison operators deal with
        ''' Nothing before they call this method.
        ''' </summary>
        Public Function CompareTo(other As IdentifiantTitreMuse) As Integer Implements IComparable(Of IdentifiantTitreMuse).CompareTo
            If other Is Nothing Then Throw New ArgumentNullException(NameOf(other))
            Return String.Compare(Libelle, other.Libelle, StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>
        ''' Builds the six-part key comptabilité-establishment-Muse comptabilité-type-year-mandate
        ''' with invariant formatting. The first part comes from a fresh lookup of the stored code
        ''' and reads [N/A] when that lookup returns Nothing. Notation4Chiffres is read without a
        ''' null check, which relies on Init having rejected a Nothing year.
        ''' </summary>
        Public ReadOnly Property Libelle As String
            Get

                Dim cpta = Me.Comptabilite

                If cpta IsNot Nothing Then
                    Return "{0}-{1}-{2}-{3}-{4}-{5}".ToFormatInvariant(cpta.IdComptabilite,
                                                                       _CodeEtablissement,
                                                                       _CodeComptabiliteMuse,
                                                                       _TypeLiquidation,
                                                                       _Exercice.Notation4Chiffres,
                                                                       _NumeroMandat.ToNumberFixedString(7))
                Else
                    Return "{0}-{1}-{2}-{3}-{4}-{5}".ToFormatInvariant("[N/A]",
                                                                       _CodeEtablissement,
                                                                       _CodeComptabiliteMuse,
                                                                       _TypeLiquidation,
                                                                       _Exercice.Notation4Chiffres,
                                                                       _NumeroMandat.ToNumberFixedString(7))
                End If
            End Get
        End Property

        ''' <summary>
        ''' Four-part key type-year-Muse comptabilité-mandate. It leaves out the comptabilité and
        ''' the establishment, so titles from different comptabilités whose other parts match get
        ''' the same Lettrage. Both LettrageCARA and LettrageCAIA fall back to it.
        ''' </summary>
        Public ReadOnly Property Lettrage As String
            Get
                Return "{0}-{1}-{2}-{3}".ToFormatInvariant(_TypeLiquidation,
                                                           _Exercice.Notation4Chiffres,
                                                           _CodeComptabiliteMuse,
                                                           _NumeroMandat.ToNumberFixedString(7))
            End Get
        End Property

        ''' <summary>
        ''' Same layout as Lettrage, but the mandate number is shifted by an offset chosen from the
        ''' comptabilité code: CAB adds 6700000, CAH adds 6800000 and CRA adds 9900000. Any other
        ''' code, or no comptabilité, returns Lettrage unchanged. For example, CAH with mandate 123
        ''' formats 6800123 with ToNumberFixedString(7).
        ''' </summary>
        Public ReadOnly Property LettrageCARA As String
            Get

                Dim cpta = Me.Comptabilite
                If cpta Is Nothing Then Return Lettrage

                Select Case cpta.IdComptabilite
                    Case "CAB"
                        Return "{0}-{1}-{2}-{3}".ToFormatInvariant(_TypeLiquidation,
                                                                   _Exercice.Notation4Chiffres,
                                                                   _CodeComptabiliteMuse,
                                                                   (_NumeroMandat + 6700000).ToNumberFixedString(7))
                    Case "CAH"
                        Return "{0}-{1}-{2}-{3}".ToFormatInvariant(_TypeLiquidation,
                                                                   _Exercice.Notation4Chiffres,
                                                                   _CodeComptabiliteMuse,
                                                                   (_NumeroMandat + 6800000).ToNumberFixedString(7))
                    Case "CRA"
                        Return "{0}-{1}-{2}-{3}".ToFormatInvariant(_TypeLiquidation,
                                                                   _Exercice.Notation4Chiffres,
                                                                   _CodeComptabiliteMuse,
                                                                   (_NumeroMandat + 9900000).ToNumberFixedString(7))
                    Case Else
                        Return Lettrage
                End Select

            End Get
        End Property

        ''' <summary>
        ''' Differs from LettrageCARA only in also giving CAR the 6700000 offset used for CAB. For
        ''' CAR with mandate 45, this property formats 6700045, while LettrageCARA returns plain
        ''' Lettrage with 45.
        ''' </summary>
        Public ReadOnly Property LettrageCAIA As String
            Get

                Dim cpta = Me.Comptabilite
                If cpta Is Nothing Then Return Lettrage

                Select Case cpta.IdComptabilite
                    Case "CAB", "CAR"
                        Return "{0}-{1}-{2}-{3}".ToFormatInvariant(_TypeLiquidation,
                                                                   _Exercice.Notation4Chiffres,
                                                                   _CodeComptabiliteMuse,
                                                                   (_NumeroMandat + 6700000).ToNumberFixedString(7))
                    Case "CAH"
                        Return "{0}-{1}-{2}-{3}".ToFormatInvariant(_TypeLiquidation,
                                                                   _Exercice.Notation4Chiffres,
                                                                   _CodeComptabiliteMuse,
                                                                   (_NumeroMandat + 6800000).ToNumberFixedString(7))
                    Case "CRA"
                        Return "{0}-{1}-{2}-{3}".ToFormatInvariant(_TypeLiquidation,
                                                                   _Exercice.Notation4Chiffres,
                                                                   _CodeComptabiliteMuse,
                                                                   (_NumeroMandat + 9900000).ToNumberFixedString(7))
                    Case Else
                        Return Lettrage
                End Select

            End Get
        End Property

        Public ReadOnly Property CodeEtablissement As String
            Get
                Return _CodeEtablissement
            End Get
        End Property

        ''' <summary>
        ''' Resolves the stored code through GetComptabilite on every read instead of caching the
        ''' object.
        ''' </summary>
        Public ReadOnly Property Comptabilite As InterServices.Objets.Comptabilite
            Get
                Return InterServices.Objets.Comptabilite.GetComptabilite(_CdCompta)
            End Get
        End Property

        ''' <summary>
        ''' Returns the raw stored code, which is String.Empty when the identifier was built without
        ''' a comptabilité.
        ''' </summary>
        Public ReadOnly Property CodeComptabilite As String
            Get
                Return _CdCompta
            End Get
        End Property

        Public ReadOnly Property TypeLiquidation As String
            Get
                Return _TypeLiquidation
            End Get
        End Property

        Public ReadOnly Property Exercice As Annee
            Get
                Return _Exercice
            End Get
        End Property

        Public ReadOnly Property CodeComptabiliteMuse As String
            Get
                Return _CodeComptabiliteMuse
            End Get
        End Property

        Public ReadOnly Property JournalLiquidation As String
            Get
                Return _JournalLiquidation
            End Get
        End Property

        Public ReadOnly Property NumeroLiquidation As Integer
            Get
                Return _NumeroLiquidation
            End Get
        End Property

        Public ReadOnly Property NumeroMandat As Integer
            Get
                Return _NumeroMandat
            End Get
        End Property

        ''' <summary>
        ''' Handles Nothing on either side before it calls Equals: two Nothing references are equal,
        ''' and Nothing never equals an instance.
        ''' </summary>
        Public Shared Operator =(id1 As IdentifiantTitreMuse, id2 As IdentifiantTitreMuse) As Boolean

            If id1 Is Nothing And id2 Is Nothing Then
                Return True
            ElseIf id1 Is Nothing Or id2 Is Nothing Then
                Return False
            Else
                Return id1.Equals(id2)
            End If

        End Operator

        ''' <summary>
        ''' Exact negation of the = operator, with the same handling of Nothing.
        ''' </summary>
        Public Shared Operator <>(id1 As IdentifiantTitreMuse, id2 As IdentifiantTitreMuse) As Boolean

            If id1 Is Nothing And id2 Is Nothing Then
                Return False
            ElseIf id1 Is Nothing Or id2 Is Nothing Then
                Return True
            Else
                Return (Not id1.Equals(id2))
            End If

        End Operator

        ''' <summary>
        ''' Nothing sorts before every instance. Nothing &lt; x is True, while x &lt; Nothing and
        ''' Nothing &lt; Nothing are both False; when both sides are instances, CompareTo decides.
        ''' </summary>
        Public Shared Operator <(id1 As IdentifiantTitreMuse, id2 As IdentifiantTitreMuse) As Boolean
            If id1 IsNot Nothing Then
                Return id2 IsNot Nothing AndAlso id1.CompareTo(id2) < 0
            Else
                Return id2 IsNot Nothing
            End If
        End Operator

        Public Shared Operator <=(id1 As IdentifiantTitreMuse, id2 As IdentifiantTitreMuse) As Boolean
            ' A Nothing left operand is always less or equal; a non-Nothing left with a Nothing
            ' right is not, and is greater in the > operator below.
            Return id1 Is Nothing OrElse (id2 IsNot Nothing AndAlso id1.CompareTo(id2) <= 0)
        End Operator

        ''' <summary>
        ''' Mirror of the &lt; operator: an instance is greater than Nothing, and Nothing is never
        ''' greater than anything.
        ''' </summary>
        Public Shared Operator >(id1 As IdentifiantTitreMuse, id2 As IdentifiantTitreMuse) As Boolean
            Return id1 IsNot Nothing AndAlso (id2 Is Nothing OrElse id1.CompareTo(id2) > 0)
        End Operator

        ''' <summary>
        ''' Nothing is greater or equal only to Nothing, and every identifier is greater or equal
        ''' to Nothing.
        ''' </summary>
        Public Shared Operator >=(id1 As IdentifiantTitreMuse, id2 As IdentifiantTitreMuse) As Boolean
            If id1 IsNot Nothing Then
                Return id2 Is Nothing OrElse id1.CompareTo(id2) >= 0
            Else
                Return id2 Is Nothing
            End If
        End Operator

        ''' <summary>
        ''' The parts of the key. Init and InternalDeserializeOwnedData are the only code that
        ''' writes them.
        ''' </summary>
        Private _CdCompta As String,
                _TypeLiquidation As String,
                _Exercice As Annee,
                _CodeComptabiliteMuse As String,
                _NumeroMandat As Integer,
                _CodeEtablissement As String,
                _JournalLiquidation As String,
                _NumeroLiquidation As Integer

    End Class

End Namespace
