' Maps one database record, fetched by stored procedure either by its identifier or by its
' OppCleRdo key, into a read-only order entity, and loads the orders linked to an invoice code
' into a typed collection. FillEntityFromDataRow copies every column into private fields once,
' trimming text and turning nullable text columns into String.Empty. Public properties then return
' those fields or values derived from them, such as actor names, a Cheptel identifier or a link.
' Related billing items are queried lazily on first access to BonsAFacturer and cached behind a
' flag. A custom binary serialization writes and reads every field, including that cache and its
' flag, in one fixed order.
Option Explicit On
Option Infer Off
Option Strict On


Imports System.Runtime.Serialization

Imports Microsoft.Data.SqlClient

Imports GallaTor.Data
Imports GallaTor.FastSerializer
Imports GallaTor.Objets.Core
Imports GallaTor.TimeDateHelpers

Imports Lordaren.Core.Data
Imports Lordaren.Data


Namespace Octagri.Objets

''' <summary>
''' Sealed entity with read-only properties only; fields are written by FillEntityFromDataRow and
''' InternalDeserializeOwnedData, apart from the lazy billing-item cache that LoadBafs fills.
''' </summary>
<Serializable()>
Public NotInheritable Class CommandeOctagri
    Inherits DataEntity
    Implements IOctagriUpdateInfo


    ''' <summary>
    ''' Raw column values, one field per column of the matching name; after a fill, nullable text
    ''' columns hold String.Empty rather than Nothing.
    ''' </summary>
    Private _OppTitle As String
    Private _OppActId As String
    Private _OppDate As DateOnly
    Private _OppDateDevis As DateOnly
    Private _OppCreId As String
    Private _OppModId As String
    ''' <summary>
    ''' Creation and last-update timestamps, exposed through the IOctagriUpdateInfo members below.
    ''' </summary>
    Private _OppCrDt As DateTime
    Private _OppUpd As DateTime
    Private _OppNumRefCmd As String
    Private _OppTechAdrFactTiersId As String
    Private _OppEntPay As String
    Private _OppPerPay As String
    Private _OppPerPayeurId As String
    Private _OppTiersPay As String
    Private _OppEtabPay As String
    Private _OppEntId As String
    Private _OppEntFact As String
    Private _OppPerId As String
    Private _OppEtabBeneficiaireId As String
    Private _OppLieuGeoBeneficiaireId As String
    Private _OppEde As String
    Private _OppLgNumEde As String
    Private _OppStatut As String
    Private _StatutLibelle As String
    Private _OppPrelevement As Boolean
    Private _OppEnCours As Decimal
    Private _OppValideurId As String
    Private _OppCleRdo As String
    ''' <summary>
    ''' Amounts are kept exactly as read and never recomputed, so nothing here checks that HT plus
    ''' TVA equals TTC.
    ''' </summary>
    Private _OppMontantHT As Decimal
    Private _OppMontantTVA As Decimal
    Private _OppMontantTTC As Decimal
    Private _OppAvoirCommande As String
    Private _AvoirCommandeLibelle As String

    ''' <summary>
    ''' _Bafs is meaningful only once _Loaded_Bafs is True, which LoadBafs sets right after
    ''' querying.
    ''' </summary>
    Private _Loaded_Bafs As Boolean
    Private _Bafs As BafOctagriCollection


    ''' <summary>
    ''' Private: the shared loaders in this class pass a single fetched row with position 1.
    ''' </summary>
    Private Sub New(dRow As DataRow, rowPosition As Integer)
        MyBase.New(dRow, rowPosition)
    End Sub


#Region " SERIALIZATION: métdes dans l'ordre MS "

    ''' <summary>
    ''' Deserialization constructor; it delegates entirely to the base constructor.
    ''' </summary>
    Private Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Adds no fields of its own beyond what MyBase.GetObjectData writes.
    ''' </summary>
    <System.Security.SecurityCritical()>
    Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

#End Region


#Region " SERIALIZATION: Implémentation FastSerializer "

    ''' <summary>
    ''' Writes the base state first, then each field in declaration order;
    ''' InternalDeserializeOwnedData must read them back in exactly this order and with matching
    ''' types, or every later field is misread. For example, moving _OppPrelevement before
    ''' _StatutLibelle here without the same move below would make the reader take a string's bytes
    ''' as a boolean.
    ''' </summary>
    Protected Overrides Sub InternalSerializeOwnedData(writer As SerializationWriter, context As Object)
        ' Fails before the base class touches the writer.
        ArgumentNullException.ThrowIfNull(writer, NameOf(writer))
        MyBase.InternalSerializeOwnedData(writer, context)
        writer.WriteOptimized(_OppTitle)
        writer.WriteOptimized(_OppActId)
        writer.WriteOptimized(_OppDate)
        writer.WriteOptimized(_OppDateDevis)
        writer.WriteOptimized(_OppCreId)
        writer.WriteOptimized(_OppModId)
        writer.WriteOptimized(_OppCrDt)
        writer.WriteOptimized(_OppUpd)
        writer.WriteOptimized(_OppNumRefCmd)
        writer.WriteOptimized(_OppTechAdrFactTiersId)
        writer.WriteOptimized(_OppEntPay)
        writer.WriteOptimized(_OppPerPay)
        writer.WriteOptimized(_OppPerPayeurId)
        writer.WriteOptimized(_OppTiersPay)
        writer.WriteOptimized(_OppEtabPay)
        writer.WriteOptimized(_OppEntId)
        writer.WriteOptimized(_OppEntFact)
        writer.WriteOptimized(_OppPerId)
        writer.WriteOptimized(_OppEtabBeneficiaireId)
        writer.WriteOptimized(_OppLieuGeoBeneficiaireId)
        writer.WriteOptimized(_OppEde)
        writer.WriteOptimized(_OppLgNumEde)
        writer.WriteOptimized(_OppStatut)
        writer.WriteOptimized(_StatutLibelle)
        ' Booleans use plain Write and are read back with ReadBoolean, not an optimized variant.
        writer.Write(_OppPrelevement)
        writer.WriteOptimized(_OppEnCours)
        writer.WriteOptimized(_OppValideurId)
        writer.WriteOptimized(_OppCleRdo)
        writer.WriteOptimized(_OppMontantHT)
        writer.WriteOptimized(_OppMontantTVA)
        writer.WriteOptimized(_OppMontantTTC)
        writer.WriteOptimized(_OppAvoirCommande)
        writer.WriteOptimized(_AvoirCommandeLibelle)
        ' The flag and the collection travel together, so a deserialized copy keeps billing items
        ' already fetched; if they were never loaded, the copy queries them on first access.
        writer.Write(_Loaded_Bafs)
        writer.WriteObject(_Bafs)
    End Sub

    ''' <summary>
    ''' Mirror of InternalSerializeOwnedData: base state first, then the same fields in the same
    ''' order.
    ''' </summary>
    Protected Overrides Sub InternalDeserializeOwnedData(reader As SerializationReader, context As Object)
        ArgumentNullException.ThrowIfNull(reader, NameOf(reader))
        MyBase.InternalDeserializeOwnedData(reader, context)
        With reader
            _OppTitle = .ReadOptimizedString
            _OppActId = .ReadOptimizedString
            _OppDate = .ReadOptimizedDateOnly
            _OppDateDevis = .ReadOptimizedDateOnly
            _OppCreId = .ReadOptimizedString
            _OppModId = .ReadOptimizedString
            _OppCrDt = .ReadOptimizedDateTime
            _OppUpd = .ReadOptimizedDateTime
            _OppNumRefCmd = .ReadOptimizedString
            _OppTechAdrFactTiersId = .ReadOptimizedString
            _OppEntPay = .ReadOptimizedString
            _OppPerPay = .ReadOptimizedString
            _OppPerPayeurId = .ReadOptimizedString
            _OppTiersPay = .ReadOptimizedString
            _OppEtabPay = .ReadOptimizedString
            _OppEntId = .ReadOptimizedString
            _OppEntFact = .ReadOptimizedString
            _OppPerId = .ReadOptimizedString
            _OppEtabBeneficiaireId = .ReadOptimizedString
            _OppLieuGeoBeneficiaireId = .ReadOptimizedString
            _OppEde = .ReadOptimizedString
            _OppLgNumEde = .ReadOptimizedString
            _OppStatut = .ReadOptimizedString
            _StatutLibelle = .ReadOptimizedString
            _OppPrelevement = .ReadBoolean
            _OppEnCours = .ReadOptimizedDecimal
            _OppValideurId = .ReadOptimizedString
            _OppCleRdo = .ReadOptimizedString
            _OppMontantHT = .ReadOptimizedDecimal
            _OppMontantTVA = .ReadOptimizedDecimal
            _OppMontantTTC = .ReadOptimizedDecimal
            _OppAvoirCommande = .ReadOptimizedString
            _AvoirCommandeLibelle = .ReadOptimizedString
            _Loaded_Bafs = .ReadBoolean
            ' ReadObject returns Object; CType throws InvalidCastException if the stream holds
            ' anything other than a BafOctagriCollection or Nothing at this position.
            _Bafs = CType(.ReadObject, BafOctagriCollection)
        End With
    End Sub

#End Region


#Region " IDataEntity members "

    ''' <summary>
    ''' Fixed label for the kind of business entity, the same for every record.
    ''' </summary>
    Public Overrides ReadOnly Property TypeEntiteMetier As String
        Get
            Return "Commande OCTAGRI"
        End Get
    End Property

    ''' <summary>
    ''' Uses the primary key string, so two instances of the same record report the same identity.
    ''' </summary>
    Public Overrides ReadOnly Property IdentiteEntiteMetier As String
        Get
            Return Id
        End Get
    End Property

#End Region


#Region " Support for FillFromDataReader "

    ''' <summary> Méthode de remplissage ("mapping") des champs de l'objet à partir des données d'un enregistrement DataRow DataTable.
    ''' </summary>
    ''' <param name="dRow">     DataRow contenant l'enregistrement à mapper (Mapping)</param>
    ''' <param name="rowPosition">Position de l'enregistrement dans les données source (en base 1 => premier enregistrement)</param>
    Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)
        ' A missing row is reported by throwing NullReferenceException with the parameter name,
        ' not ArgumentNullException.
        If dRow Is Nothing Then
            Throw New NullReferenceException(NameOf(dRow))
        End If
        ' The trimmed OppId becomes the primary key behind Id, ReloadDataRow, BonsAFacturer and
        ' LienHttpOctagri; a padded value such as "X1  " is stored as "X1".
        SetObjectDatabasePrimaryKeyValue(dRow("OppId").ToString.Trim)
        ' Columns read without IsNull use ToString directly; DBNull.Value.ToString returns an
        ' empty string, so a null here also ends up as String.Empty.
        _OppTitle = dRow("OppTitle").ToString.Trim
        ' Nullable text columns are tested explicitly and mapped to String.Empty, so their
        ' properties never return Nothing.
        _OppActId = If(dRow.IsNull("OppActId"), String.Empty, dRow("OppActId").ToString.Trim)
        ' Date columns go through DateOnlyHelper.FromDB, which receives the row and the column
        ' name and decides how a null is handled.
        _OppDate = DateOnlyHelper.FromDB(dRow, "OppDate")
        _OppDateDevis = DateOnlyHelper.FromDB(dRow, "OppDateDevis")
        _OppCreId = dRow("OppCreId").ToString.Trim
        _OppModId = dRow("OppModId").ToString.Trim
        ' CDate, and CDec below, throw InvalidCastException on DBNull, so these columns must be
        ' non-null in the procedure's result.
        _OppCrDt = CDate(dRow("OppCrDt"))
        _OppUpd = CDate(dRow("OppUpd"))
        _OppNumRefCmd = If(dRow.IsNull("OppNumRefCmd"), String.Empty, dRow("OppNumRefCmd").ToString.Trim)
        _OppTechAdrFactTiersId = If(dRow.IsNull("OppTechAdrFactTiersId"), String.Empty, dRow("OppTechAdrFactTiersId").ToString.Trim)
        _OppEntPay = If(dRow.IsNull("OppEntPay"), String.Empty, dRow("OppEntPay").ToString.Trim)
        _OppPerPay = If(dRow.IsNull("OppPerPay"), String.Empty, dRow("OppPerPay").ToString.Trim)
        _OppPerPayeurId = If(dRow.IsNull("OppPerPayeurId"), String.Empty, dRow("OppPerPayeurId").ToString.Trim)
        _OppTiersPay = If(dRow.IsNull("OppTiersPay"), String.Empty, dRow("OppTiersPay").ToString.Trim)
        _OppEtabPay = If(dRow.IsNull("OppEtabPay"), String.Empty, dRow("OppEtabPay").ToString.Trim)
        _OppEntId = If(dRow.IsNull("OppEntId"), String.Empty, dRow("OppEntId").ToString.Trim)
        _OppEntFact = If(dRow.IsNull("OppEntFact"), String.Empty, dRow("OppEntFact").ToString.Trim)
        _OppPerId = If(dRow.IsNull("OppPerId"), String.Empty, dRow("OppPerId").ToString.Trim)
        _OppEtabBeneficiaireId = If(dRow.IsNull("OppEtabBeneficiaireId"), String.Empty, dRow("OppEtabBeneficiaireId").ToString.Trim)
        _OppLieuGeoBeneficiaireId = If(dRow.IsNull("OppLieuGeoBeneficiaireId"), String.Empty, dRow("OppLieuGeoBeneficiaireId").ToString.Trim)
        _OppEde = If(dRow.IsNull("OppEde"), String.Empty, dRow("OppEde").ToString.Trim)
        _OppLgNumEde = If(dRow.IsNull("OppLgNumEde"), String.Empty, dRow("OppLgNumEde").ToString.Trim)
        _OppStatut = dRow("OppStatut").ToString.Trim
        _StatutLibelle = dRow("StatutLibelle").ToString.Trim
        ' CBool likewise needs a non-null value; for a numeric column, 0 maps to False and any
        ' other number to True.
        _OppPrelevement = CBool(dRow("OppPrelevement"))
        _OppEnCours = CDec(dRow("OppEnCours"))
        _OppValideurId = If(dRow.IsNull("OppValideurId"), String.Empty, dRow("OppValideurId").ToString.Trim)
        _OppCleRdo = If(dRow.IsNull("OppCleRdo"), String.Empty, dRow("OppCleRdo").ToString.Trim)
        _OppMontantHT = CDec(dRow("OppMontantHT"))
        _OppMontantTVA = CDec(dRow("OppMontantTVA"))
        _OppMontantTTC = CDec(dRow("OppMontantTTC"))
        _OppAvoirCommande = dRow("OppAvoirCommande").ToString.Trim
        _AvoirCommandeLibelle = dRow("AvoirCommandeLibelle").ToString.Trim
        ' Resetting the flag means any refill of this instance makes the next BonsAFacturer access
        ' query the billing items again instead of returning the earlier set.
        _Loaded_Bafs = False
    End Sub

    ''' <summary>
    ''' Fetches a fresh copy of the same record by Id; yields Nothing when Id is empty because
    ''' ReadData short-circuits.
    ''' </summary>
    Protected Overrides ReadOnly Property ReloadDataRow As DataRow
        Get
            Return ReadData(Id)
        End Get
    End Property

#End Region


    ''' <summary>
    ''' These members expose the audit columns; the actor properties resolve the stored code through
    ''' Acteur.GetActeur on every access, with no caching in this class.
    ''' </summary>
    Public Overloads ReadOnly Property DateCreation As DateTime Implements IOctagriUpdateInfo.DateCreation
        Get
            Return _OppCrDt
        End Get
    End Property

    Public Overloads ReadOnly Property CodeUserCreation As String Implements IOctagriUpdateInfo.CodeUserCreation
        Get
            Return _OppCreId
        End Get
    End Property

    Public Overloads ReadOnly Property ActeurCreation As Acteur Implements IOctagriUpdateInfo.ActeurCreation
        Get
            Return Acteur.GetActeur(_OppCreId)
        End Get
    End Property

    ''' <summary>
    ''' Returns String.Empty rather than Nothing when GetActeur finds no actor for the creator code.
    ''' </summary>
    Public Overloads ReadOnly Property UserCreation As String Implements IOctagriUpdateInfo.UserCreation
        Get
            Dim actor As Acteur = Acteur.GetActeur(_OppCreId)
            If actor IsNot Nothing Then Return actor.NomPrenom
            Return String.Empty
        End Get
    End Property

    Public Overloads ReadOnly Property DateModification As DateTime Implements IOctagriUpdateInfo.DateModification
        Get
            Return _OppUpd
        End Get
    End Property

    Public Overloads ReadOnly Property CodeUserModification As String Implements IOctagriUpdateInfo.CodeUserModification
        Get
            Return _OppModId
        End Get
    End Property

    Public Overloads ReadOnly Property ActeurModification As Acteur Implements IOctagriUpdateInfo.ActeurModification
        Get
            Return Acteur.GetActeur(_OppModId)
        End Get
    End Property

    Public Overloads ReadOnly Property UserModification As String Implements IOctagriUpdateInfo.UserModification
        Get
            Dim actor As Acteur = Acteur.GetActeur(_OppModId)
            If actor IsNot Nothing Then Return actor.NomPrenom
            Return String.Empty
        End Get
    End Property


    '------ Exposition des Properties

    Public ReadOnly Property Id As String
        Get
            ' DatabasePrimaryKeyValue holds the trimmed OppId set during the fill.
            Return DatabasePrimaryKeyValue.ToString()
        End Get
    End Property

    Public ReadOnly Property Titre As String
        Get
            Return _OppTitle
        End Get
    End Property

    Public ReadOnly Property ActeurCommande As Acteur
        Get
            Return Acteur.GetActeur(_OppActId)
        End Get
    End Property

    ''' <summary>
    ''' Same fallback as UserCreation: String.Empty when no actor is found for OppActId, which is
    ''' itself String.Empty when the column was null.
    ''' </summary>
    Public ReadOnly Property UserCommande As String
        Get
            Dim actor As Acteur = Acteur.GetActeur(_OppActId)
            If actor IsNot Nothing Then Return actor.NomPrenom
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property DateCommande As DateOnly
        Get
            Return _OppDate
        End Get
    End Property

    Public ReadOnly Property DateDevis As DateOnly
        Get
            Return _OppDateDevis
        End Get
    End Property

    Public ReadOnly Property NumeroReferenceCommande As String
        Get
            Return _OppNumRefCmd
        End Get
    End Property

    Public ReadOnly Property IdentifiantTechniqueTiers As String
        Get
            Return _OppTechAdrFactTiersId
        End Get
    End Property

    Public ReadOnly Property EntreprisePayeur As String
        Get
            Return _OppEntPay
        End Get
    End Property


    Public ReadOnly Property PersonnePayeur As String
        Get
            Return _OppPerPay
        End Get
    End Property


    Public ReadOnly Property PersonnePayeurId As String
        Get
            Return _OppPerPayeurId
        End Get
    End Property

    Public ReadOnly Property TiersPayeur As String
        Get
            Return _OppTiersPay
        End Get
    End Property

    Public ReadOnly Property EtablissementPayeur As String
        Get
            Return _OppEtabPay
        End Get
    End Property


    Public ReadOnly Property EntepriseId As String
        Get
            Return _OppEntId
        End Get
    End Property

    Public ReadOnly Property EntrepriseFacture As String
        Get
            Return _OppEntFact
        End Get
    End Property


    Public ReadOnly Property PersonneId As String
        Get
            Return _OppPerId
        End Get
    End Property

    Public ReadOnly Property EtablissementBeneficiareId As String
        Get
            Return _OppEtabBeneficiaireId
        End Get
    End Property

    Public ReadOnly Property LieuGeographiqueBeneficiaireId As String
        Get
            Return _OppLieuGeoBeneficiaireId
        End Get
    End Property

    Public ReadOnly Property Ede As String
        Get
            Return _OppEde
        End Get
    End Property

    Public ReadOnly Property NumEde As String
        Get
            Return _OppLgNumEde
        End Get
    End Property

    ''' <summary>
    ''' Builds a Cheptel-type IdentifiantTiers only from "FR" followed by exactly eight digits, else
    ''' returns Nothing. For example "FR12345678" passes the length check (10) and the digit check
    ''' on positions 2 to 9 and yields "12345678"; "FR1234567" (length 9), "fr12345678" (StartsWith
    ''' is case-sensitive) and "FR1234567A" all return Nothing.
    ''' </summary>
    Public ReadOnly Property NumeroCheptel As Lordaren.InterServices.Objets.IdentifiantTiers
        Get
            If String.IsNullOrEmpty(NumEde) Then Return Nothing
            If Not NumEde.StartsWith("FR") Then Return Nothing
            If NumEde.Length <> 10 Then Return Nothing
            ' Char.IsDigit also accepts non-ASCII Unicode decimal digits, so such characters pass
            ' this loop too.
            For p As Integer = 2 To 9
                If Not Char.IsDigit(NumEde(p)) Then Return Nothing
            Next
            ' Substring(2, 8) drops the two-letter prefix and keeps the eight digits.
            Return New Lordaren.InterServices.Objets.IdentifiantTiers(NumEde.Substring(2, 8), Lordaren.Core.Entities.TypeTiersEnum.Cheptel)
        End Get
    End Property

    Public ReadOnly Property Statut As String
        Get
            Return _OppStatut
        End Get
    End Property

    Public ReadOnly Property LibelleStatut As String
        Get
            Return _StatutLibelle
        End Get
    End Property

    Public ReadOnly Property Prelevement As Boolean
        Get
            Return _OppPrelevement
        End Get
    End Property

    Public ReadOnly Property EnCours As Decimal
        Get
            Return _OppEnCours
        End Get
    End Property

    ''' <summary>
    ''' Resolved on each access like the other actor properties; an empty validator code, from a
    ''' null column, is passed to GetActeur unchanged.
    ''' </summary>
    Public ReadOnly Property ActeurValideur As Acteur
        Get
            Return Acteur.GetActeur(_OppValideurId)
        End Get
    End Property

    Public ReadOnly Property UserValideur As String
        Get
            Dim actor As Acteur = Acteur.GetActeur(_OppValideurId)
            If actor IsNot Nothing Then Return actor.NomPrenom
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property CleRdo As String
        Get
            Return _OppCleRdo
        End Get
    End Property

    Public ReadOnly Property MontantHT As Decimal
        Get
            Return _OppMontantHT
        End Get
    End Property


    Public ReadOnly Property MontantTVA As Decimal
        Get
            Return _OppMontantTVA
        End Get
    End Property

    Public ReadOnly Property MontantTtc As Decimal
        Get
            Return _OppMontantTTC
        End Get
    End Property

    Public ReadOnly Property AvoirCommande As String
        Get
            Return _OppAvoirCommande
        End Get
    End Property

    Public ReadOnly Property LibelleAvoirCommande As String
        Get
            Return _AvoirCommandeLibelle
        End Get
    End Property

    ''' <summary>
    ''' Rebuilt from Id on every access; nothing is cached.
    ''' </summary>
    Public ReadOnly Property LienHttpOctagri As Uri
        Get
            Return OctagriUriBuilder.BuildOpportunityUri(Id)
        End Get
    End Property

    ''' <summary>
    ''' Queries the billing items for this Id at most once per fill: after the first call the flag
    ''' stays True and later calls return the cached value, even when the query returned Nothing.
    ''' </summary>
    Private Sub LoadBafs()
        If Not _Loaded_Bafs Then
            _Bafs = BafOctagriCollection.LoadFromCommande(Id)
            _Loaded_Bafs = True
        End If
    End Sub

    ''' <summary>
    ''' The first access triggers a database query through LoadBafs; later accesses reuse that
    ''' result until the instance is refilled.
    ''' </summary>
    Public ReadOnly Property BonsAFacturer As BafOctagriCollection
        Get
            LoadBafs()
            Return _Bafs
        End Get
    End Property


    ''' <summary> Lit l'enregistrement dont la clé correspond aux données fournies </summary>
    ''' <param name="oppId">CU66813AA204637C</param>
    Private Shared Function ReadData(ByVal oppId As String) As DataRow
        ' An empty or Nothing key returns Nothing without reaching the database, which both LoadId
        ' and ReloadDataRow rely on.
        If String.IsNullOrEmpty(oppId) Then
            Return Nothing
        End If
        ' Single-row fetch through a stored procedure with the key passed as a parameter; LoadId
        ' treats a Nothing row as not found.
        Return NewInterServicesDataWorker.NewInstance().GetDataRow(
            CommandType.StoredProcedure,
            "octave.sp_get_OPPORTUNITY_Id",
            New SqlParameter() {
                New SqlParameter("@OppId", oppId)})
    End Function

    ''' <summary> Lit l'enregistrement dont l'identifiant correspond aux données fournies </summary>
    ''' <param name="oppId">CU66813AA204637C</param>
    Public Shared Function LoadId(oppId As String) As CommandeOctagri
        ' Returns Nothing both for an empty id and for an id with no record, so callers cannot
        ' tell the two apart.
        Dim dr As DataRow = ReadData(oppId)
        If dr Is Nothing Then Return Nothing
        ' Position 1 follows the base-1 convention documented on FillEntityFromDataRow, for a lone
        ' record.
        Return New CommandeOctagri(dr, 1)
    End Function

    ''' <summary> Lit l'enregistrement dont la clé correspond aux données fournies </summary>
    ''' <param name="cleRdo">C0225111730</param>
    Public Shared Function LoadCleRdo(cleRdo As String) As CommandeOctagri
        ' Same empty-key short-circuit as ReadData.
        If String.IsNullOrEmpty(cleRdo) Then
            Return Nothing
        End If
        ' Looks the record up by OppCleRdo instead of OppId; the entity is filled the same way, so
        ' its Id is still the OppId of the row found.
        Dim dr As DataRow = NewInterServicesDataWorker.NewInstance().GetDataRow(
            CommandType.StoredProcedure,
            "octave.sp_get_OPPORTUNITY_CleRdo",
            New SqlParameter() {
                New SqlParameter("@OppCleRdo", cleRdo)})
        If dr Is Nothing Then Return Nothing
        Return New CommandeOctagri(dr, 1)
    End Function


End Class   ' CommandeOctagri



''' <summary>
''' Typed collection of orders; instances come only from the shared NewInstance factories and
''' loaders, since both constructors are private.
''' </summary>
<Serializable()>
Public NotInheritable Class CommandeOctagriCollection
    Inherits BaseDataEntityCollection(Of CommandeOctagri)


#Region " Constructors et implémentation ISerialization "

    Private Sub New()
        MyBase.New()
    End Sub

    Private Sub New(ByVal info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    <System.Security.SecurityCritical()>
    Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

#End Region


#Region " Methodes NewInstance()  "

    ''' <summary>
    ''' Returns an empty collection, ready to be filled.
    ''' </summary>
    Public Shared Function NewInstance() As CommandeOctagriCollection
        Return New CommandeOctagriCollection()
    End Function

    Public Shared Function NewInstance(ByVal queryResult As IEnumerable(Of CommandeOctagri)) _
                        As CommandeOctagriCollection
        ' Builds the collection from entities already in memory rather than from a query.
        Dim newData As CommandeOctagriCollection = NewInstance()
        newData.InitializeCollection(queryResult)
        Return newData
    End Function

#End Region


#Region " Chargement en SqlCollection "

    ''' <summary>
    ''' Overload without progress reporting; it passes Nothing as the handler.
    ''' </summary>
    Public Shared Function LoadFacture(cdFacture As Integer) As CommandeOctagriCollection
        Return InternalLoadFacture(cdFacture, Nothing)
    End Function

    Public Shared Function LoadFacture(cdFacture As Integer, handler As EventHandler(Of DataProcessingEventArgs)) As CommandeOctagriCollection
        Return InternalLoadFacture(cdFacture, handler)
    End Function

    ''' <summary>
    ''' Runs the invoice query with the optional handler wired to the worker's processing events for
    ''' the length of the load. A code of 0 returns Nothing at once; any other value, negative ones
    ''' included, goes to the procedure.
    ''' </summary>
    Private Shared Function InternalLoadFacture(cdFacture As Integer, handler As EventHandler(Of DataProcessingEventArgs)) As CommandeOctagriCollection
        If cdFacture = 0 Then Return Nothing
        Dim dWorker As NewLordarenDataWorker = NewInterServicesDataWorker.NewInstance()
        Dim result As CommandeOctagriCollection = NewInstance()
        ' Events are connected before the query so the handler can follow it, and disconnected
        ' once the fill is done.
        BaseDataEntityCollection(Of CommandeOctagri).ConnectDataProcessingEvents(result, dWorker, handler)
        Dim dt As DataTable = dWorker.GetDataTable(handler,
            CommandType.StoredProcedure,
            "octave.sp_getcol_OPPORTUNITY_CdFacture",
            New SqlParameter() {
                New SqlParameter("@CdFacture", cdFacture)})
        ' A Nothing table makes the method return Nothing rather than an empty collection.
        If dt Is Nothing Then
            result = Nothing
        Else
            result.Fill(True, dt)
        End If
        BaseDataEntityCollection(Of CommandeOctagri).DisconnectDataProcessingEvents(result, dWorker, handler)
        Return result
    End Function

#End Region


End Class   ' CommandeOctagriCollection

End Namespace
