' Abstract base for updatable SQL Server entities tied to an organisme and its accounting code,
' with separate rules for display, add, change and delete. Only the two codes are stored.
' Organisme, Comptabilite and the labels look them up on every read. Either organisme setter
' updates both codes together and then calls MajOrganisme. MajOrganisme resolves the current user
' and sets the four permission flags through AutorisationHelper. The row constructor that takes
' rules also calls MajOrganisme, but the constructors without rules do not. Two codes and four
' rules are serialized in a fixed order.
Imports System.Runtime.Serialization
Imports GallaTor.Objets
Imports GallaTor.Objets.Core
Imports GallaTor.Objets.Core.SqlServer
Imports GallaTor.Objets.Editions
Imports GallaTor.Data
Imports GallaTor.FastSerializer
Imports Lordaren.Authentication.Entities
Imports Lordaren.Apps.GestIpg
Imports Lordaren.Core.Data
Imports Lordaren.InterServices.Objets
Imports Lordaren.Progs.Objets.Security
Imports Microsoft.Extensions.DependencyInjection

Namespace Core.Objets
    <Serializable()>
    Public MustInherit Class BaseLordarenUpdatableDataEntity
        Inherits SqlServerUpdatableDataEntity


        ''' <summary>
        ''' The accounting code is always copied from the same organisme as the organisme code, and
        ''' both are cleared together.
        ''' </summary>
        Private _CdOrganisme As String
        Private _CdComptabilite As String
        ''' <summary>
        ''' Constructors that take no rules leave these at the enum's default value.
        ''' </summary>
        Private _RegleAffichage As RegleAutorisationEntite
        Private _RegleAjout As RegleAutorisationEntite
        Private _RegleModification As RegleAutorisationEntite
        Private _RegleSuppression As RegleAutorisationEntite


#Region " Constructeurs "

        ''' <summary>
        ''' Sets no rules, and leaves the codes at Nothing rather than empty; no permissions are
        ''' computed.
        ''' </summary>
        Protected Sub New()
            MyBase.New()
        End Sub


        ''' <summary>
        ''' Starts with no organisme and empty codes, without calling MajOrganisme.
        ''' </summary>
        Protected Sub New(ByVal regleAffichage As RegleAutorisationEntite, ByVal regleAjout As RegleAutorisationEntite, ByVal regleModification As RegleAutorisationEntite, ByVal regleSuppression As RegleAutorisationEntite)
            Me._RegleAffichage = regleAffichage
            Me._RegleAjout = regleAjout
            Me._RegleModification = regleModification
            Me._RegleSuppression = regleSuppression
            _CdOrganisme = String.Empty
            _CdComptabilite = String.Empty
        End Sub


        ''' <summary>
        ''' Rules are stored before MajOrganisme because it reads them.
        ''' </summary>
        Protected Sub New(ByVal regleAffichage As RegleAutorisationEntite, ByVal regleAjout As RegleAutorisationEntite, ByVal regleModification As RegleAutorisationEntite, ByVal regleSuppression As RegleAutorisationEntite, ByVal dRow As DataRow, ByVal rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
            Me._RegleAffichage = regleAffichage
            Me._RegleAjout = regleAjout
            Me._RegleModification = regleModification
            Me._RegleSuppression = regleSuppression
            MajOrganisme()
        End Sub

        ''' <summary>
        ''' Loads from a row without rules and without calling MajOrganisme, so the permission flags
        ''' are not computed here.
        ''' </summary>
        Protected Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

        ''' <summary>
        ''' Same as the previous constructor, but forwards bNoDatastateChangeToPersistant to the
        ''' base.
        ''' </summary>
        Protected Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer, ByVal bNoDatastateChangeToPersistant As Boolean)
            MyBase.New(dRow, rowPosition, bNoDatastateChangeToPersistant)
        End Sub


#Region "DESERIALISATION"

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        <System.Security.SecurityCritical()>
        Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

#End Region


#End Region


#Region "IFAStateExWithCustomSerialization"

        ''' <summary>
        ''' After the base data it writes the organisme code, the accounting code and the four
        ''' rules, in that order.
        ''' </summary>
        Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As GallaTor.FastSerializer.SerializationWriter, ByVal context As Object)
            If writer Is Nothing Then Throw New ArgumentNullException("writer")
            MyBase.InternalSerializeOwnedData(writer, context)

            'serialisation des propri�t�s propres de cette classe
            writer.WriteOptimized(_CdOrganisme)
            writer.WriteOptimized(_CdComptabilite)
            writer.WriteOptimized(CInt(_RegleAffichage))
            writer.WriteOptimized(CInt(_RegleAjout))
            writer.WriteOptimized(CInt(_RegleModification))
            writer.WriteOptimized(CInt(_RegleSuppression))
        End Sub

        Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As GallaTor.FastSerializer.SerializationReader, ByVal context As Object)
            If reader Is Nothing Then Throw New ArgumentNullException("reader")
            MyBase.InternalDeserializeOwnedData(reader, context)

            'deserialisation des propri�t�s propres de cette classe
            With reader
                ' Must read in the exact write order, or the codes and rules would be swapped.
                _CdOrganisme = .ReadOptimizedString()
                _CdComptabilite = .ReadOptimizedString()
                _RegleAffichage = CType(.ReadOptimizedUInt32(), RegleAutorisationEntite)
                _RegleAjout = CType(.ReadOptimizedUInt32(), RegleAutorisationEntite)
                _RegleModification = CType(.ReadOptimizedUInt32(), RegleAutorisationEntite)
                _RegleSuppression = CType(.ReadOptimizedUInt32(), RegleAutorisationEntite)
            End With
        End Sub

#End Region


#Region "PROPERTIES"

        ''' <summary>
        ''' Resolved from Services on each call; GetRequiredService throws if GestIpgRuntimeSettings
        ''' is not registered.
        ''' </summary>
        Protected ReadOnly Property CurrentUser As User
            Get
                Return Services.GetRequiredService(Of GestIpgRuntimeSettings)().User
            End Get
        End Property

        ''' <summary>
        ''' The getter looks the organisme up each time, so it is never stale.
        ''' </summary>
        Protected Property Organisme As Organisme
            Get
                Return Organisme.GetOrganisme(Me._CdOrganisme)
            End Get
            Set(ByVal value As Organisme)
                Dim cdOrganisme As String = If(value Is Nothing, String.Empty, value.IdOrganisme)
                ' Compares ids, so assigning an organisme with the same id raises no events and
                ' leaves the permissions as they are.
                If Object.Equals(Me._CdOrganisme, cdOrganisme) Then Return

                ' Both accounting properties are listed because this setter also replaces the
                ' accounting code.
                OnPropertyChanging(New String() {NameOf(CodeOrganisme), NameOf(Organisme), NameOf(LibelleOrganismeNomCourt), NameOf(LibelleOrganismeNomLong), NameOf(CodeComptabilite), NameOf(Comptabilite)})
                If value Is Nothing Then
                    Me._CdOrganisme = String.Empty
                    Me._CdComptabilite = String.Empty
                Else
                    Me._CdOrganisme = value.IdOrganisme
                    Me._CdComptabilite = value.CodeComptabilite
                End If
                OnPropertyChanged(New String() {NameOf(CodeOrganisme), NameOf(Organisme), NameOf(LibelleOrganismeNomCourt), NameOf(LibelleOrganismeNomLong), NameOf(CodeComptabilite), NameOf(Comptabilite)})

                ' Runs after both codes are updated so the rules see the new organisme.
                MajOrganisme()
            End Set
        End Property

        Protected Property CodeOrganisme As String
            Get
                Return Me._CdOrganisme
            End Get
            Set(ByVal value As String)
                ' Compares the raw value before the lookup, so an unknown code still raises events
                ' and then clears both codes.
                If Object.Equals(Me._CdOrganisme, value) Then Return

                OnPropertyChanging(New String() {NameOf(CodeOrganisme), NameOf(Organisme), NameOf(LibelleOrganismeNomCourt), NameOf(LibelleOrganismeNomLong), NameOf(CodeComptabilite), NameOf(Comptabilite)})
                ' The stored code comes from the organisme found, not from value, so only a known
                ' code is kept.
                Dim org As Organisme = Organisme.GetOrganisme(value)
                If org Is Nothing Then
                    Me._CdOrganisme = String.Empty
                    Me._CdComptabilite = String.Empty
                Else
                    Me._CdOrganisme = org.IdOrganisme
                    Me._CdComptabilite = org.CodeComptabilite
                End If
                OnPropertyChanged(New String() {NameOf(CodeOrganisme), NameOf(Organisme), NameOf(LibelleOrganismeNomCourt), NameOf(LibelleOrganismeNomLong), NameOf(CodeComptabilite), NameOf(Comptabilite)})

                MajOrganisme()
            End Set
        End Property


        ''' <summary>
        ''' Two lookups per read; the result is empty when no organisme matches.
        ''' </summary>
        Public ReadOnly Property LibelleOrganismeNomCourt As String
            Get
                If Organisme IsNot Nothing Then Return Organisme.LibelleCourt
                Return String.Empty
            End Get
        End Property


        Public ReadOnly Property LibelleOrganismeNomLong As String
            Get
                If Organisme IsNot Nothing Then Return Organisme.LibelleLong
                Return String.Empty
            End Get
        End Property

        ''' <summary>
        ''' Set only together with the organisme; it has no setter of its own.
        ''' </summary>
        Public ReadOnly Property CodeComptabilite As String
            Get
                Return Me._CdComptabilite
            End Get
        End Property

        ''' <summary>
        ''' Looked up from the stored code on every read.
        ''' </summary>
        Public ReadOnly Property Comptabilite As Comptabilite
            Get
                Return Comptabilite.GetComptabilite(Me._CdComptabilite)
            End Get
        End Property


#End Region


        ''' <summary>
        ''' Called only from the rule-taking row constructor and the two organisme setters, so
        ''' entities built otherwise keep whatever flags the base sets.
        ''' </summary>
        Private Sub MajOrganisme()
            Dim user = Me.CurrentUser
            Dim org = Me.Organisme
            ' A Nothing organisme makes both organisme-based rules deny.
            SetIsAllowedAffichage(GiveAutorisation(_RegleAffichage, user, org))
            SetIsAllowedAjout(GiveAutorisation(_RegleAjout, user, org))
            SetIsAllowedModification(GiveAutorisation(_RegleModification, user, org))
            SetIsAllowedSuppression(GiveAutorisation(_RegleSuppression, user, org))
        End Sub
    End Class
End Namespace
