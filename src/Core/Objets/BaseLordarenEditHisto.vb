' Abstract base for editable, history-tracked SQL Server entities tied to an organisme, with
' separate rules for display, add, change and delete. Only the organisme code is stored; Organisme
' and the label properties look it up on each read. The row constructor and both organisme setters
' call MajOrganisme, which resolves the current user once and sets all four permission flags
' through AutorisationHelper. The code and the four rules are serialized in a fixed order that
' reading must follow. No accounting code is kept.
Imports System.Runtime.Serialization
Imports GallaTor.Objets
Imports GallaTor.Objets.Editions
Imports GallaTor.FastSerializer
Imports Lordaren.Authentication.Entities
Imports Lordaren.Apps.GestIpg
Imports Lordaren.Core.Data
Imports Lordaren.InterServices.Objets
Imports Microsoft.Extensions.DependencyInjection

Namespace Core.Objets
    <Serializable()>
    Public MustInherit Class BaseLordarenEditHisto
        Inherits GallaTor.Objets.Editions.SqlServer.SqlServerBaseEditHisto


        ''' <summary>
        ''' Empty when no organisme is assigned or the assigned code is unknown.
        ''' </summary>
        Private _CdOrganisme As String
        Private _RegleAffichage As RegleAutorisationEntite
        ''' <summary>
        ''' Each rule feeds one permission flag in MajOrganisme; they are fixed at construction or
        ''' restored by deserialization.
        ''' </summary>
        Private _RegleAjout As RegleAutorisationEntite
        Private _RegleModification As RegleAutorisationEntite
        Private _RegleSuppression As RegleAutorisationEntite


#Region "CONSTRUCTION"

        ''' <summary>
        ''' Starts with no organisme and does not call MajOrganisme, so the flags are set once an
        ''' organisme is assigned.
        ''' </summary>
        Protected Sub New(ByVal regleAffichage As RegleAutorisationEntite, ByVal regleAjout As RegleAutorisationEntite, ByVal regleModification As RegleAutorisationEntite, ByVal regleSuppression As RegleAutorisationEntite)
            Me._RegleAffichage = regleAffichage
            Me._RegleAjout = regleAjout
            Me._RegleModification = regleModification
            Me._RegleSuppression = regleSuppression
            _CdOrganisme = String.Empty
        End Sub

        ''' <summary>
        ''' All four rules are stored before MajOrganisme because it reads them.
        ''' </summary>
        Protected Sub New(ByVal regleAffichage As RegleAutorisationEntite, ByVal regleAjout As RegleAutorisationEntite, ByVal regleModification As RegleAutorisationEntite, ByVal regleSuppression As RegleAutorisationEntite, ByVal dRow As DataRow, ByVal rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
            Me._RegleAffichage = regleAffichage
            Me._RegleAjout = regleAjout
            Me._RegleModification = regleModification
            Me._RegleSuppression = regleSuppression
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
        ''' Writes the base data, then the organisme code, then the rules in the order display, add,
        ''' change, delete.
        ''' </summary>
        Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As SerializationWriter, ByVal context As Object)
            If writer Is Nothing Then Throw New ArgumentNullException("writer")
            MyBase.InternalSerializeOwnedData(writer, context)

            'serialisation des propri�t�s propres de cette classe
            writer.WriteOptimized(_CdOrganisme)
            writer.WriteOptimized(CInt(_RegleAffichage))
            writer.WriteOptimized(CInt(_RegleAjout))
            writer.WriteOptimized(CInt(_RegleModification))
            writer.WriteOptimized(CInt(_RegleSuppression))
        End Sub

        Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As SerializationReader, ByVal context As Object)
            If reader Is Nothing Then Throw New ArgumentNullException("reader")
            MyBase.InternalDeserializeOwnedData(reader, context)

            'deserialisation des propri�t�s propres de cette classe
            With reader
                ' Reads in exactly the write order; moving any line would assign the rules to the
                ' wrong permissions.
                _CdOrganisme = .ReadOptimizedString()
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
        ''' The getter looks the organisme up on every read. The setter compares ids, so assigning
        ''' an organisme with the same id raises no events and skips the recheck.
        ''' </summary>
        Protected Property Organisme As Organisme
            Get
                Return Organisme.GetOrganisme(Me._CdOrganisme)
            End Get
            Set(ByVal value As Organisme)
                Dim cdOrganisme As String = If(value Is Nothing, String.Empty, value.IdOrganisme)
                If Object.Equals(Me._CdOrganisme, cdOrganisme) Then Return

                ' The two label properties are listed because they are derived from the code.
                OnPropertyChanging(New String() {NameOf(CodeOrganisme), NameOf(Organisme), NameOf(LibelleOrganismeNomCourt), NameOf(LibelleOrganismeNomLong)})
                Me._CdOrganisme = If(value Is Nothing, String.Empty, value.IdOrganisme)
                OnPropertyChanged(New String() {NameOf(CodeOrganisme), NameOf(Organisme), NameOf(LibelleOrganismeNomCourt), NameOf(LibelleOrganismeNomLong)})

                MajOrganisme()
            End Set
        End Property

        Protected Property CodeOrganisme As String
            Get
                Return Me._CdOrganisme
            End Get
            Set(ByVal value As String)
                If Object.Equals(Me._CdOrganisme, value) Then Return

                OnPropertyChanging(New String() {NameOf(CodeOrganisme), NameOf(Organisme), NameOf(LibelleOrganismeNomCourt), NameOf(LibelleOrganismeNomLong)})
                ' An unknown code leaves GetOrganisme returning Nothing, which stores an empty
                ' code.
                Dim org As Organisme = Organisme.GetOrganisme(value)
                Me._CdOrganisme = If(org Is Nothing, String.Empty, org.IdOrganisme)
                OnPropertyChanged(New String() {NameOf(CodeOrganisme), NameOf(Organisme), NameOf(LibelleOrganismeNomCourt), NameOf(LibelleOrganismeNomLong)})

                ' Recomputes all four permissions for the newly resolved organisme.
                MajOrganisme()
            End Set
        End Property


        ''' <summary>
        ''' Each read does two organisme lookups.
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

#End Region


        ''' <summary>
        ''' The user and the organisme are each resolved once and shared by the four checks, so all
        ''' four flags come from the same state.
        ''' </summary>
        Private Sub MajOrganisme()
            Dim user = Me.CurrentUser
            Dim org = Me.Organisme
            ' With no organisme, the organisme-based rules deny every flag, while ToujoursAutorise
            ' still allows.
            SetIsAllowedAffichage(GiveAutorisation(_RegleAffichage, user, org))
            SetIsAllowedAjout(GiveAutorisation(_RegleAjout, user, org))
            SetIsAllowedModification(GiveAutorisation(_RegleModification, user, org))
            SetIsAllowedSuppression(GiveAutorisation(_RegleSuppression, user, org))
        End Sub
    End Class
End Namespace
