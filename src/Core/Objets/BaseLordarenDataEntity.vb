' Abstract base for read-only data entities tied to an organisme, whose visibility follows a
' display rule. The entity stores only the organisme and accounting codes. Organisme, Comptabilite
' and the label properties look them up on every read. A change of organisme through either
' Organisme or CodeOrganisme, and construction from a data row, rerun MajOrganisme. MajOrganisme
' asks AutorisationHelper whether the current user, resolved from Services, may see the entity.
' The three fields of this class go through the fast serializer in a fixed order that reading must
' follow.
Imports System.Runtime.Serialization
Imports GallaTor.Objets
Imports GallaTor.Objets.Core
Imports GallaTor.Objets.Editions
Imports GallaTor.Data
Imports GallaTor.FastSerializer
Imports Lordaren.Authentication.Entities
Imports Lordaren.Core.Data
Imports Lordaren.InterServices.Objets
Imports Lordaren.Apps.GestIpg
Imports Lordaren.Progs.Objets.Security
Imports Microsoft.Extensions.DependencyInjection


Namespace Core.Objets
    <Serializable()>
    Public MustInherit Class BaseLordarenDataEntity
        Inherits DataEntity


        ''' <summary>
        ''' Both setters take _CdComptabilite from the same organisme as _CdOrganisme and clear both
        ''' together, so the two codes stay in step.
        ''' </summary>
        Private _CdOrganisme As String
        Private _CdComptabilite As String
        ''' <summary>
        ''' Kept so that MajOrganisme can recompute visibility each time the organisme changes.
        ''' </summary>
        Private _RegleAffichage As RegleAutorisationEntite


#Region "CONSTRUCTION"

        ''' <summary>
        ''' Starts with no organisme. Unlike the row constructors it does not call MajOrganisme, so
        ''' visibility is computed once an organisme is assigned.
        ''' </summary>
        Protected Sub New(ByVal regleAffichage As RegleAutorisationEntite)
            Me._RegleAffichage = regleAffichage
            _CdOrganisme = String.Empty
            _CdComptabilite = String.Empty
        End Sub

        ''' <summary>
        ''' The rule is stored before MajOrganisme because MajOrganisme reads it.
        ''' </summary>
        Protected Sub New(ByVal regleAffichage As RegleAutorisationEntite, ByVal dRow As DataRow, ByVal rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
            Me._RegleAffichage = regleAffichage
            MajOrganisme()
        End Sub


        ''' <summary>
        ''' Same as the previous constructor, but forwards bNoDatastateChangeToPersistant to the
        ''' base.
        ''' </summary>
        Protected Sub New(ByVal regleAffichage As RegleAutorisationEntite, ByVal dRow As DataRow, ByVal rowPosition As Integer, ByVal bNoDatastateChangeToPersistant As Boolean)
            MyBase.New(dRow, rowPosition, bNoDatastateChangeToPersistant)
            Me._RegleAffichage = regleAffichage
            MajOrganisme()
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
        ''' Base data is written first, then the organisme code, the accounting code and the rule;
        ''' InternalDeserializeOwnedData must read in exactly this order.
        ''' </summary>
        Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As SerializationWriter, ByVal context As Object)
            If writer Is Nothing Then Throw New ArgumentNullException("writer")
            MyBase.InternalSerializeOwnedData(writer, context)

            'serialisation des propri�t�s propres de cette classe
            writer.WriteOptimized(_CdOrganisme)
            writer.WriteOptimized(_CdComptabilite)
            writer.WriteOptimized(CInt(_RegleAffichage))
        End Sub

        Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As SerializationReader, ByVal context As Object)
            If reader Is Nothing Then Throw New ArgumentNullException("reader")
            MyBase.InternalDeserializeOwnedData(reader, context)

            'deserialisation des propri�t�s propres de cette classe
            With reader
                ' Order mirrors InternalSerializeOwnedData: organisme, then accounting, then rule.
                _CdOrganisme = .ReadOptimizedString()
                _CdComptabilite = .ReadOptimizedString()
                _RegleAffichage = CType(.ReadOptimizedUInt32(), RegleAutorisationEntite)
            End With
        End Sub

#End Region

#Region "PROPERTIES"

        ''' <summary>
        ''' Resolved from Services on each access; GetRequiredService throws if
        ''' GestIpgRuntimeSettings is not registered.
        ''' </summary>
        Protected ReadOnly Property CurrentUser As User
            Get
                Return Services.GetRequiredService(Of GestIpgRuntimeSettings)().User
            End Get
        End Property

        ''' <summary>
        ''' The getter is not cached, so each read does a fresh GetOrganisme lookup. The setter
        ''' compares by id, so assigning an organisme with the current id raises no events and skips
        ''' the recheck.
        ''' </summary>
        Protected Property Organisme As Organisme
            Get
                Return Organisme.GetOrganisme(Me._CdOrganisme)
            End Get
            Set(ByVal value As Organisme)
                Dim cdOrganisme As String = If(value Is Nothing, String.Empty, value.IdOrganisme)
                If Object.Equals(Me._CdOrganisme, cdOrganisme) Then Return

                ' Every derived property is listed because each one is computed from the two codes
                ' changed below.
                OnPropertyChanging(New String() {NameOf(CodeOrganisme), NameOf(Organisme), NameOf(LibelleOrganismeNomCourt), NameOf(LibelleOrganismeNomLong), NameOf(CodeComptabilite), NameOf(Comptabilite)})
                If value Is Nothing Then
                    Me._CdOrganisme = String.Empty
                    Me._CdComptabilite = String.Empty
                Else
                    Me._CdOrganisme = value.IdOrganisme
                    Me._CdComptabilite = value.CodeComptabilite
                End If
                OnPropertyChanged(New String() {NameOf(CodeOrganisme), NameOf(Organisme), NameOf(LibelleOrganismeNomCourt), NameOf(LibelleOrganismeNomLong), NameOf(CodeComptabilite), NameOf(Comptabilite)})

                ' Rerun after the codes change so that visibility follows the new organisme.
                MajOrganisme()
            End Set
        End Property

        Protected Property CodeOrganisme As String
            Get
                Return Me._CdOrganisme
            End Get
            Set(ByVal value As String)
                ' Compares the raw value before the lookup. For example, with the current code ""
                ' and an unknown value "X", the events still fire but GetOrganisme finds nothing,
                ' so both codes end up "" again.
                If Object.Equals(Me._CdOrganisme, value) Then Return

                OnPropertyChanging(New String() {NameOf(CodeOrganisme), NameOf(Organisme), NameOf(LibelleOrganismeNomCourt), NameOf(LibelleOrganismeNomLong), NameOf(CodeComptabilite), NameOf(Comptabilite)})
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
        ''' Each read calls Organisme twice, and so does two lookups.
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

        Public ReadOnly Property CodeComptabilite As String
            Get
                Return Me._CdComptabilite
            End Get
        End Property

        ''' <summary>
        ''' Looked up by the stored code on every read, so it reflects the current accounting list.
        ''' </summary>
        Public ReadOnly Property Comptabilite As Comptabilite
            Get
                Return Comptabilite.GetComptabilite(Me._CdComptabilite)
            End Get
        End Property

#End Region


        ''' <summary>
        ''' Organisme may be Nothing here; the organisme-based rules then deny and display is
        ''' refused.
        ''' </summary>
        Private Sub MajOrganisme()
            Dim org = Me.Organisme
            SetIsAllowedAffichage(GiveAutorisation(_RegleAffichage, Me.CurrentUser, org))
        End Sub
    End Class
End Namespace
