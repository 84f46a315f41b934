' Holds a third party's identification number as a type, a prefix, a bare number, a holder number
' and an activity start date. Init is shared by all constructors. It picks the type's default
' prefix and strips that prefix from an incoming number, then applies any explicit prefix. Numero
' puts the prefix back only for Exploitant. Equality, hashing and ordering work from Numero, the
' type and the holder number, and ordering adds the start date. IsValid applies per-type format
' rules, which the display properties rely on to choose a layout.
Imports GallaTor.Domain
Imports GallaTor.Extensions
Imports GallaTor.Objets.Core
Imports GallaTor.Objets.References
Imports Lordaren.Core.Entities

Namespace InterServices.Objets

    ''' <summary>
    ''' Classe encapsulant le num�ro d'identification d'un tiers
    ''' </summary>
    <Serializable()> Public Class IdentifiantTiers : Inherits SerializableObject
        Implements ICopyable(Of IdentifiantTiers) _
                 , IComparable(Of IdentifiantTiers)

#Region " Constructeurs "

        Public Sub New(ByVal numeroTiers As IdentifiantTiers)
            ArgumentNullException.ThrowIfNull(numeroTiers)

            ' The number is passed without its prefix, so that any prefix, the type's default or
            ' an explicit one, is kept once. For example, "E" + "123456789" stays "123456789".
            Me.Init(numeroTiers.EnteteNumero, numeroTiers.NumeroSansEntete, numeroTiers.TypeTiers, numeroTiers.NumeroDetenteur)
            ' Init resets the start date, so it is copied only after Init has run.
            _DtDebutActivite = numeroTiers.DateDebutActivite
        End Sub

        ''' <summary>
        ''' An empty identifier carrying the type's default prefix, for which IsEmpty is True.
        ''' </summary>
        Public Sub New(ByVal type As TypeTiersEnum)
            Me.Init(String.Empty, String.Empty, type, String.Empty)
        End Sub

        Public Sub New(ByVal numeroTiers As String, ByVal type As TypeTiersEnum)
            Me.Init(String.Empty, numeroTiers, type, String.Empty)
        End Sub

        Public Sub New(ByVal numeroTiers As String, ByVal type As TypeTiersEnum, ByVal numeroDetenteur As String)
            Me.Init(String.Empty, numeroTiers, type, numeroDetenteur)
        End Sub

        ''' <summary>
        ''' The only overload that lets a caller or subclass set an explicit prefix.
        ''' </summary>
        Protected Sub New(ByVal enteteNum As String, ByVal numeroTiers As String, ByVal type As TypeTiersEnum, ByVal numeroDetenteur As String)
            MyBase.New()
            Me.Init(enteteNum, numeroTiers, type, numeroDetenteur)
        End Sub

        Private Sub Init(ByVal enteteNum As String, ByVal numeroTiers As String, ByVal type As TypeTiersEnum, ByVal numeroDetenteur As String)
            _Type = type

            _Numero = String.Empty
            _NumeroDetenteur = String.Empty

            ' The default prefix is set before stripping, so a number typed with that prefix is
            ' stored bare. The match ignores case, so "e123456789" also becomes "123456789" for
            ' Exploitant.
            _EnteteNumero = GiveEnteteDefaut(type)

            ' Le num�ro de tiers peut d�j� �tre pr�fix�
            If Not String.IsNullOrEmpty(numeroTiers) Then _Numero = numeroTiers.Trim()

            ' On ne retient que le num�ro sans �ntete 
            If Not String.IsNullOrEmpty(_Numero) And Not String.IsNullOrEmpty(_EnteteNumero) Then
                If _Numero.StartsWith(_EnteteNumero, StringComparison.OrdinalIgnoreCase) Then _Numero = _Numero.Substring(_EnteteNumero.Length)
            End If

            If Not String.IsNullOrEmpty(numeroDetenteur) Then _NumeroDetenteur = numeroDetenteur.Trim()

            ' An explicit prefix replaces the default only after stripping. Example: Init("X",
            ' "FR12345678", Proprietaire, "") strips the default "FR" to store "12345678", then
            ' sets the prefix to "X".
            If Not String.IsNullOrEmpty(enteteNum) Then
                _EnteteNumero = enteteNum
            End If
            _DtDebutActivite = Nothing
        End Sub

        Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " M�thodes '.' "

        ''' <summary>
        ''' Hashing and Equals both rest on InternalUniqueStringValue, so equal identifiers hash
        ''' alike.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return Me.InternalUniqueStringValue.GetHashCode()
        End Function

        ''' <summary>
        ''' Joins Numero (prefixed for Exploitant), the type name and the holder number with no
        ''' separator. The start date and, for other types, the prefix are not part of it.
        ''' </summary>
        Protected ReadOnly Property InternalUniqueStringValue() As String
            Get
                Return "{0}{1}{2}".ToFormatInvariant(Me.Numero, _Type, _NumeroDetenteur)
            End Get
        End Property

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If obj Is Nothing Then Return False
            ' Requires an exact type match, so a derived-class instance never equals a base
            ' instance, even with the same values.
            If obj.GetType IsNot Me.GetType Then Return False

            Return Me.InternalUniqueStringValue = DirectCast(obj, IdentifiantTiers).InternalUniqueStringValue
        End Function

        Public Overrides Function ToString() As String
            Return Me.EnteteNumero.Trim() & Me.NumeroSansEntete.Trim()
        End Function

#End Region

#Region " M�thodes de s�rialisation "

        <System.Security.SecurityCritical()>
        Public Overrides Sub GetObjectData(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

        ''' <summary>
        ''' Fields are written in this order, with the type as its Int32 value, and
        ''' InternalDeserializeOwnedData reads them back in exactly the same order.
        ''' </summary>
        Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As GallaTor.FastSerializer.SerializationWriter, ByVal context As Object)
            ArgumentNullException.ThrowIfNull(writer)

            MyBase.InternalSerializeOwnedData(writer, context)

            With writer
                .WriteOptimized(_Numero)
                .WriteOptimized(CInt(_Type))
                .WriteOptimized(_NumeroDetenteur)
                .WriteOptimized(_DtDebutActivite)
                .WriteOptimized(_EnteteNumero)
            End With
        End Sub

        ''' <summary>
        ''' Mirror of InternalSerializeOwnedData: number, type, holder, start date, prefix.
        ''' </summary>
        Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As GallaTor.FastSerializer.SerializationReader, ByVal context As Object)
            ArgumentNullException.ThrowIfNull(reader)

            MyBase.InternalDeserializeOwnedData(reader, context)

            With reader
                _Numero = .ReadOptimizedString()
                _Type = CType(.ReadOptimizedInt32(), TypeTiersEnum)
                _NumeroDetenteur = .ReadOptimizedString()
                _DtDebutActivite = .ReadOptimizedDateOnly()
                _EnteteNumero = .ReadOptimizedString()
            End With
        End Sub

#End Region

#Region " Copie de l'objet "

        ''' <summary>
        ''' Goes through the copy constructor, so the prefix, number, type, holder and start date
        ''' are all carried over.
        ''' </summary>
        Public Function Copy() As IdentifiantTiers Implements ICopyable(Of IdentifiantTiers).Copy
            Return New IdentifiantTiers(Me)
        End Function

#End Region

#Region " Ajout du support de Équals "

        ''' <summary>
        ''' With these operators, Nothing equals only Nothing.
        ''' </summary>
        Public Shared Operator =(ByVal an1 As IdentifiantTiers, ByVal an2 As IdentifiantTiers) As Boolean
            If an1 Is Nothing Then Return an2 Is Nothing
            If an2 Is Nothing Then Return False
            Return Object.Equals(an1, an2)
        End Operator

        ''' <summary>
        ''' Exact negation of the = operator, including the Nothing cases.
        ''' </summary>
        Public Shared Operator <>(ByVal an1 As IdentifiantTiers, ByVal an2 As IdentifiantTiers) As Boolean
            If an1 Is Nothing Then Return an2 IsNot Nothing
            If an2 Is Nothing Then Return True
            Return Not (Object.Equals(an1, an2))
        End Operator

#End Region

#Region " Ajout du support de '<' et CompareTo "

        ''' <summary>
        ''' Nothing sorts before every identifier, so Nothing &lt; x holds only for a non-Nothing x.
        ''' A non-Nothing left side defers to CompareTo, which returns 1 against Nothing.
        ''' </summary>
        Public Shared Operator <(ByVal an1 As IdentifiantTiers, ByVal an2 As IdentifiantTiers) As Boolean
            If an1 Is Nothing Then Return an2 IsNot Nothing
            Return (an1.CompareTo(an2) < 0)
        End Operator

        Public Shared Operator <=(ByVal an1 As IdentifiantTiers, ByVal an2 As IdentifiantTiers) As Boolean
            ' Nothing is less than or equal to anything, Nothing included.
            If an1 Is Nothing Then Return True
            Return (an1.CompareTo(an2) <= 0)
        End Operator

        Public Shared Operator >(ByVal an1 As IdentifiantTiers, ByVal an2 As IdentifiantTiers) As Boolean
            If an1 Is Nothing Then Return False
            Return (an1.CompareTo(an2) > 0)
        End Operator

        Public Shared Operator >=(ByVal an1 As IdentifiantTiers, ByVal an2 As IdentifiantTiers) As Boolean
            ' Nothing is greater than or equal only to Nothing.
            If an1 Is Nothing Then Return an2 Is Nothing
            Return (an1.CompareTo(an2) >= 0)
        End Operator

        ''' <summary>
        ''' Couvre le cas o� le type de tiers est diff�rent
        ''' </summary>
        Public Function CompareTo(ByVal other As IdentifiantTiers) As Integer Implements System.IComparable(Of IdentifiantTiers).CompareTo
            ' Keys in priority order: the type by enum value, Numero (prefixed for Exploitant),
            ' the holder number, then the start date. The text keys compare ordinally, ignoring
            ' case.
            If other Is Nothing Then Return 1

            If Not (Me.TypeTiers = other.TypeTiers) Then
                Return Me.TypeTiers.CompareTo(other.TypeTiers)
            ElseIf Me.Numero <> other.Numero Then
                Return String.Compare(Me.Numero, other.Numero, StringComparison.OrdinalIgnoreCase)
            ElseIf Me.NumeroDetenteur <> other.NumeroDetenteur Then
                Return String.Compare(Me.NumeroDetenteur, other.NumeroDetenteur, StringComparison.OrdinalIgnoreCase)
            ElseIf Me.DateDebutActivite <> other.DateDebutActivite Then
                Return Me.DateDebutActivite.CompareTo(other.DateDebutActivite)
            Else
                Return 0
            End If
        End Function

#End Region

#Region " Propri�t�s "

        Private _EnteteNumero As String

        Protected ReadOnly Property EnteteNumero() As String
            Get
                Return _EnteteNumero
            End Get
        End Property

        Private _Numero As String

        Public ReadOnly Property NumeroSansEntete() As String
            Get
                Return _Numero
            End Get
        End Property

        ''' <summary>
        ''' Only Exploitant numbers carry their prefix here. Example: prefix "E" with bare number
        ''' "123456789" gives "E123456789", while a Proprietaire with prefix "FR" returns only its
        ''' bare number.
        ''' </summary>
        Public ReadOnly Property Numero() As String
            Get
                Select Case Me.TypeTiers
                    Case TypeTiersEnum.Exploitant
                        Return String.Concat(_EnteteNumero.Trim(), _Numero)
                    Case TypeTiersEnum.Proprietaire
                        Return _Numero
                    Case TypeTiersEnum.SCI
                        Return _Numero
                    Case TypeTiersEnum.Aucun
                        Return _Numero
                    Case Else
                        Return _Numero
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Cette propri�t� renvoie le num�ro de tiers tel qu'il est attendu par la base de donn�es
        ''' </summary>
        Public ReadOnly Property DBQueryNumber() As String
            Get
                Select Case Me.TypeTiers
                    Case TypeTiersEnum.Exploitant
                        Return String.Concat(_EnteteNumero.Trim(), _Numero)
                    Case TypeTiersEnum.Proprietaire
                        Return _Numero
                    Case TypeTiersEnum.SCI
                        Return _Numero
                    Case TypeTiersEnum.Aucun
                        Return _Numero
                    Case Else
                        ' On laisse trancher l'appelant
                        Return _Numero
                End Select
            End Get
        End Property

        Private _Type As TypeTiersEnum

        Public ReadOnly Property TypeTiers() As TypeTiersEnum
            Get
                Return _Type
            End Get
        End Property

        Private _NumeroDetenteur As String

        ''' <summary>
        ''' Num�ro auquel sont associ�es les informations donn�es par le num�ro de compte
        ''' </summary>
        Public ReadOnly Property NumeroDetenteur() As String
            Get
                Return _NumeroDetenteur
            End Get
        End Property

        Private _DtDebutActivite As DateOnly

        ''' <summary>
        ''' La date de d�but d'activit� de ce num�ro de tiers
        ''' </summary>
        Public ReadOnly Property DateDebutActivite() As DateOnly
            Get
                Return _DtDebutActivite
            End Get
        End Property

        ''' <summary>
        ''' Cette propri�t� renvoie la valeur unique permettant de distinguer un num�ro de compte parmi la collection
        ''' </summary>
        Public ReadOnly Property UniqueId() As String
            Get
                ' Example: Numero "E123456789" with holder "42" gives "E123456789[42]-(...)", with
                ' the start date in the current culture's short form.
                Return "{0}[{1}]-({2})".ToFormatInvariant(Numero, _NumeroDetenteur, _DtDebutActivite.ToShortDateString())
            End Get
        End Property

        ''' <summary>
        ''' Cette propri�t� renvoie la clef unique de cet objet
        ''' </summary>
        Public ReadOnly Property GlobalId() As String
            Get
                ' The enum is formatted by name, for example "Exploitant-E123456789". Holder and
                ' date are left out, so several UniqueId values can share one GlobalId.
                Return "{0}-{1}".ToFormatInvariant(_Type, Numero)
            End Get
        End Property

        ''' <summary>
        ''' Cette propri�t� indique si l'objet est vide ou non
        ''' </summary>
        Public ReadOnly Property IsEmpty() As Boolean
            Get
                ' Aucun counts as empty whatever number it holds.
                If _Type = TypeTiersEnum.Aucun Then Return True
                If String.IsNullOrEmpty(_Numero) Then Return True
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Cette propri�t� indique si les informations contenues dans l'objet sont valides ou non
        ''' </summary>
        Public ReadOnly Property IsValid() As Boolean
            Get
                ' IsEmpty has already ruled out Aucun and an empty number, so the branches below
                ' only check the format.
                If Me.IsEmpty Then Return False

                ' Si on arrive l� on peut n'avoir que des types de tiers Exploitant, Soci�t� ou Inconnu
                Select Case _Type
                    Case TypeTiersEnum.Exploitant
                        Dim valeurNumero As Long
                        ' An Exploitant needs the prefix exactly "E", a numeric value other than
                        ' zero and exactly nine characters after trimming. For example,
                        ' "000000000" parses to zero and fails, and "12345678" fails on length.
                        If Not Long.TryParse(_Numero, valeurNumero) Then
                            Return False
                        End If

                        ' Seul le label "E" est support� en tant qu'ent�te va�e
                        If _EnteteNumero <> "E" Or String.IsNullOrEmpty(_Numero) Or valeurNumero = 0 Or _Numero.Trim.Length <> 9 Then
                            Return False
                        Else
                            Return True
                        End If

                    Case TypeTiersEnum.SCI, TypeTiersEnum.Proprietaire
                        Dim dummyNumber As Long
                        ' SCI and Proprietaire numbers must be numeric. With the "FR" prefix they
                        ' must also be exactly eight characters, untrimmed, while any other prefix
                        ' accepts any length.
                        If Not Long.TryParse(_Numero, dummyNumber) Then
                            Return False
                        End If

                        ' Seul le label "FR" est support� en tant qu'ent�te va�e
                        If _EnteteNumero = "FR" Then
                            If Not String.IsNullOrEmpty(_Numero) AndAlso _Numero.Length = 8 Then
                                Return True
                            Else
                                Return False
                            End If

                        Else
                            If Not String.IsNullOrEmpty(_Numero) Then
                                Return True
                            Else
                                Return False
                            End If

                        End If


                    Case Else
                        ' Reached only for types not handled above, and IsEmpty already required a
                        ' number, so this returns True.
                        If String.IsNullOrEmpty(_Numero) Then Return False
                        Return True

                End Select
            End Get
        End Property

        ''' <summary>
        ''' Cette propri�t� sert pour l'affichage
        ''' </summary>
        Public ReadOnly Property IdentifiantTiersFormatted() As String
            Get
                ' FR-prefixed SCI and Proprietaire numbers show the prefix, a space, then the
                ' number laid out with the pattern "00 000 000". An Exploitant with "E" shows
                ' prefix and number joined. Every other valid case shows only the trimmed number.
                If Me.IsValid Then
                    If _EnteteNumero = "FR" And (_Type = TypeTiersEnum.SCI Or _Type = TypeTiersEnum.Proprietaire) Then
                        Dim valeurNumero As Integer
                        If Integer.TryParse(_Numero, valeurNumero) Then
                            Return "{0} {1}".ToFormatInvariant(_EnteteNumero, valeurNumero.ToCustomString("00 000 000").Trim())
                        Else
                            Return "{0} {1}".ToFormatInvariant(_EnteteNumero, _Numero.Substring(2).Trim())
                        End If
                    ElseIf _EnteteNumero = "E" And _Type = TypeTiersEnum.Exploitant Then
                        Return String.Concat(_EnteteNumero, _Numero.Trim())
                    Else
                        Return _Numero.Trim()
                    End If
                Else
                    ' Invalid or empty identifiers display this fixed marker instead of throwing.
                    Return "# NON VALIDE #"
                End If
            End Get
        End Property

        Public ReadOnly Property IdentifiantTiersFormattedInsecable() As String
            Get
                ' U+00A0 is the no-break space, so the formatted identifier is not split across
                ' lines. The invalid marker gets the same treatment.
                Dim largeSpace As String = Char.ConvertFromUtf32(&HA0)

                Dim workString As String
                workString = Me.IdentifiantTiersFormatted()

                ' Nothing or blank text is returned unchanged.
                If String.IsNullOrWhiteSpace(workString) Then
                    Return workString
                Else
                    Return workString.Replace(" ", largeSpace)
                End If
            End Get
        End Property

#End Region

#Region " M�thodes publiques "

        ''' <summary>
        ''' Besides the copy constructor, this is the only way to set the start date, because Init
        ''' always clears it.
        ''' </summary>
        Protected Overloads Friend Sub SetDateDebutActivite(ByVal dt As DateOnly)
            _DtDebutActivite = dt
        End Sub

        ''' <summary>
        ''' The type, prefix and start date are kept, so afterwards IsEmpty is True and IsValid is
        ''' False.
        ''' </summary>
        Public Overloads Sub Clear()
            _Numero = String.Empty
            _NumeroDetenteur = String.Empty
        End Sub

        ''' <summary>
        ''' Only an eight-character Proprietaire number maps to a Departement, through its first two
        ''' characters. Example: "75123456" gives 75, cast to Departement. Other types, other
        ''' lengths, a non-numeric start or a value above 95 give Departement.Aucun.
        ''' </summary>
        Public Overloads Function ToDepartement() As Departement
            If _Type <> TypeTiersEnum.Proprietaire Then Return Departement.Aucun
            If String.IsNullOrEmpty(_Numero) Then Return Departement.Aucun

            Dim numeroDepartement As Integer
            Dim numeroTrimmed As String
            numeroTrimmed = _Numero.Trim()
            If numeroTrimmed.Length = 8 Then
                If Not Integer.TryParse(numeroTrimmed.Substring(0, 2), numeroDepartement) Then Return Departement.Aucun
                If numeroDepartement <= 95 Then
                    Return CType(numeroDepartement, Departement)
                Else
                    Return Departement.Aucun
                End If
            Else
                Return Departement.Aucun
            End If
        End Function

#End Region

#Region " Propri�t�s statiques "

        ''' <summary>
        ''' The prefix Init uses when none is given, also stripped from incoming numbers: "FR" for
        ''' Proprietaire and SCI, "E" for Exploitant, empty otherwise.
        ''' </summary>
        Public Shared Function GiveEnteteDefaut(ByVal ty As TypeTiersEnum) As String
            Select Case ty
                Case TypeTiersEnum.Proprietaire
                    Return "FR"
                Case TypeTiersEnum.Exploitant
                    Return "E"
                Case TypeTiersEnum.Aucun
                    Return String.Empty
                Case TypeTiersEnum.SCI
                    Return "FR"
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' Expected number length per type. The Proprietaire and SCI value matches the
        ''' eight-character check IsValid applies under "FR", and the Exploitant value matches its
        ''' nine-character check.
        ''' </summary>
        Public Shared Function GiveLongueurNumeroDefaut(ByVal ty As TypeTiersEnum) As Integer
            Select Case ty
                Case TypeTiersEnum.Proprietaire
                    Return 8
                Case TypeTiersEnum.Exploitant
                    Return 9
                Case TypeTiersEnum.Aucun
                    Return 16
                Case TypeTiersEnum.SCI
                    Return 8
                Case Else
                    Return 16
            End Select
        End Function

#End Region

    End Class

End Namespace
