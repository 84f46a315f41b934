' Represents one BAF record read from the database as a read-only entity. It is filled from a
' DataRow returned by a stored procedure and exposes the columns through properties. It can also
' be written to and read back from a compact binary stream. LoadId and LoadTechIdQualiac each
' fetch a row and pass it to the private row constructor, while FillEntityFromDataRow maps a row
' onto the private fields. The audit properties resolve user codes to actors on demand. The two
' serialization methods must keep exactly the same field order so that a stream written by one can
' be read by the other.
#Region " Options "

Option Explicit On
Option Infer Off
Option Strict On

#End Region

#Region " Imports "

Imports Microsoft.Data.SqlClient
Imports System.Runtime.Serialization

Imports GallaTor.FastSerializer
Imports GallaTor.Objets.Core
Imports GallaTor.TimeDateHelpers

#End Region

Namespace Octagri.Objets

    ''' <summary>
    ''' The class is sealed and serializable. Its constructors are private, so outside code cannot
    ''' call New and instead gets instances from the Shared load functions or from deserialization.
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class BafOctagri
        Inherits DataEntity
        Implements IOctagriUpdateInfo

#Region " Champs "

        'BfId() As [char](32) 
        Private _BfCreId As String 'varchar(20) 
        ''' <summary>
        ''' Each field mirrors one column of the row, and its trailing comment gives the SQL type.
        ''' After a fill from a row, string fields hold trimmed text and are never Nothing, because
        ''' DBNull.ToString and the IsNull fallbacks both give an empty string.
        ''' </summary>
        Private _BfModId As String 'varchar(20) 
        Private _BfCrDt As Date 'datetime 
        Private _BfUpd As Date 'datetime 
        Private _BfCodeId As String 'varchar(31) 
        Private _BfNumCde As String 'varchar(31) 
        Private _BfDateCrBl As DateOnly 'date 
        Private _BfStatutId As String 'varchar(51) 
        ''' <summary>
        ''' This field has no SQL type comment because it is not a table column. The status label is
        ''' read from a StatutLibelle column that the procedure returns with the row, and null
        ''' becomes an empty string.
        ''' </summary>
        Private _StatutLibelle As String
        Private _BfMontantHT As Decimal 'decimal(18,2) 
        Private _BfMontantTTC As Decimal 'decimal(18,2) 
        Private _BfDateSaisie As DateOnly 'date 
        Private _BfDateMaj As DateOnly 'date 
        Private _BfMontantRecette As Decimal 'decimal(18,2) 
        Private _BfMontantEncaissement As Decimal 'decimal(18,2) 
        Private _BfEnCours As Decimal 'decimal(18,2) 
        ''' <summary>
        ''' A numeric(7) value fits in Integer, because it is at most 9,999,999, far below
        ''' Int32.MaxValue.
        ''' </summary>
        Private _BfNumBaf As Integer 'numeric(7) 
        Private _BfEdeP As String 'varchar(31) 
        Private _BfNumRef As String 'varchar(31) 
        Private _BfModePmt As String 'varchar(51) 
        Private _ModePmtLibelle As String
        Private _BfCodeTpEnt As String 'varchar(31) 
        Private _BfCodeTpPer As String 'varchar(31) 
        Private _BfTechIdQualiac As String 'varchar(31) 
        Private _BfMontantAvoir As Decimal 'decimal(18,2) 

#End Region

#Region " Constructeurs "

        ''' <summary>
        ''' LoadId and LoadTechIdQualiac call this constructor with rowPosition 1. Both arguments go
        ''' straight to the base constructor.
        ''' </summary>
        Private Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

        ''' <summary>
        ''' This is the deserialization constructor that ISerializable expects, so its signature
        ''' must stay as it is.
        ''' </summary>
        Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " Implémentation de ISerializable "

        ''' <summary>
        ''' The override only delegates to the base implementation and keeps the SecurityCritical
        ''' attribute on it.
        ''' </summary>
        <System.Security.SecurityCritical()>
        Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

        ''' <summary>
        ''' The base data is written first, then each field in declaration order.
        ''' InternalDeserializeOwnedData reads them back in the same order and with matching types.
        ''' Adding, removing or moving a field therefore means changing both methods at the same
        ''' position; otherwise every later field is read from the wrong bytes.
        ''' </summary>
        Protected Overrides Sub InternalSerializeOwnedData(writer As SerializationWriter, context As Object)
            If (writer Is Nothing) Then Throw New ArgumentNullException(NameOf(writer))
            MyBase.InternalSerializeOwnedData(writer, context)

            ' From here on, a value's position in this list is the only thing that links it to its
            ' field when the stream is read back.
            writer.WriteOptimized(_BfCreId)
            writer.WriteOptimized(_BfModId)
            writer.WriteOptimized(_BfCrDt)
            writer.WriteOptimized(_BfUpd)
            writer.WriteOptimized(_BfCodeId)
            writer.WriteOptimized(_BfNumCde)
            writer.WriteOptimized(_BfDateCrBl)
            writer.WriteOptimized(_BfStatutId)
            writer.WriteOptimized(_StatutLibelle)
            writer.WriteOptimized(_BfMontantHT)
            writer.WriteOptimized(_BfMontantTTC)
            writer.WriteOptimized(_BfDateSaisie)
            writer.WriteOptimized(_BfDateMaj)
            writer.WriteOptimized(_BfMontantRecette)
            writer.WriteOptimized(_BfMontantEncaissement)
            writer.WriteOptimized(_BfEnCours)
            writer.WriteOptimized(_BfNumBaf)
            writer.WriteOptimized(_BfEdeP)
            writer.WriteOptimized(_BfNumRef)
            writer.WriteOptimized(_BfModePmt)
            writer.WriteOptimized(_ModePmtLibelle)
            writer.WriteOptimized(_BfCodeTpEnt)
            writer.WriteOptimized(_BfCodeTpPer)
            writer.WriteOptimized(_BfTechIdQualiac)
            writer.WriteOptimized(_BfMontantAvoir)
        End Sub

        ''' <summary>
        ''' This method mirrors InternalSerializeOwnedData: it reads the base data first, then the
        ''' fields in the same sequence. Each field uses the typed reader call that matches its
        ''' declared type, for instance Int32 for _BfNumBaf and DateOnly for the date-only columns.
        ''' </summary>
        Protected Overrides Sub InternalDeserializeOwnedData(reader As SerializationReader, context As Object)
            If (reader Is Nothing) Then Throw New ArgumentNullException(NameOf(reader))
            MyBase.InternalDeserializeOwnedData(reader, context)

            With reader
                _BfCreId = .ReadOptimizedString()
                _BfModId = .ReadOptimizedString()
                _BfCrDt = .ReadOptimizedDateTime()
                _BfUpd = .ReadOptimizedDateTime()
                _BfCodeId = .ReadOptimizedString()
                _BfNumCde = .ReadOptimizedString()
                _BfDateCrBl = .ReadOptimizedDateOnly()
                _BfStatutId = .ReadOptimizedString()
                _StatutLibelle = .ReadOptimizedString()
                _BfMontantHT = .ReadOptimizedDecimal()
                _BfMontantTTC = .ReadOptimizedDecimal()
                _BfDateSaisie = .ReadOptimizedDateOnly()
                _BfDateMaj = .ReadOptimizedDateOnly()
                _BfMontantRecette = .ReadOptimizedDecimal()
                _BfMontantEncaissement = .ReadOptimizedDecimal()
                _BfEnCours = .ReadOptimizedDecimal()
                ' _BfNumBaf was written as an Integer, so it must be read with ReadOptimizedInt32.
                ' Reading a different width would shift every value after it.
                _BfNumBaf = .ReadOptimizedInt32()
                _BfEdeP = .ReadOptimizedString()
                _BfNumRef = .ReadOptimizedString()
                _BfModePmt = .ReadOptimizedString()
                _ModePmtLibelle = .ReadOptimizedString()
                _BfCodeTpEnt = .ReadOptimizedString()
                _BfCodeTpPer = .ReadOptimizedString()
                _BfTechIdQualiac = .ReadOptimizedString()
                _BfMontantAvoir = .ReadOptimizedDecimal()
            End With
        End Sub

#End Region

#Region " Implémentation de la classe abstraite InterServicesEntity "

        ''' <summary>Type de cet objet métier.</summary>
        Public Overrides ReadOnly Property TypeEntiteMetier As String
            Get
                ' Every instance returns this same fixed type label.
                Return "BAF OCTAGRI"
            End Get
        End Property

        ''' <summary>Identité de cet objet métier.</summary>
        Public Overrides ReadOnly Property IdentiteEntiteMetier As String
            Get
                ' The identity is the primary key text, so two objects loaded from the same row
                ' report the same identity.
                Return Me.Id
            End Get
        End Property

        ''' <summary>
        ''' Maps one row onto the fields. BfCrDt, BfUpd, BfMontantHT, BfMontantTTC, BfEnCours and
        ''' BfNumBaf are read with plain CDate, CDec or CInt, which throw on DBNull, so these
        ''' columns must not be null. Columns tested with IsNull fall back to an empty string or 0D.
        ''' The row must contain every named column, including the two label columns.
        ''' </summary>
        Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As DataRow, ByVal rowPosition As Integer)

            ' Vérification des paramètres
            If dRow Is Nothing Then Throw New NullReferenceException(NameOf(dRow))

            ' BfId is char(32), which pads shorter values with spaces. Without Trim, Id and every
            ' later ReadData call would carry the trailing blanks.
            Me.SetObjectDatabasePrimaryKeyValue(dRow.Item("BfId").ToString.Trim)
            _BfCreId = dRow.Item("BfCreId").ToString.Trim
            _BfModId = dRow.Item("BfModId").ToString.Trim
            ' CDate on DBNull throws InvalidCastException, so a null creation or update date makes
            ' the whole fill fail.
            _BfCrDt = CDate(dRow.Item("BfCrDt"))
            _BfUpd = CDate(dRow.Item("BfUpd"))
            _BfCodeId = dRow.Item("BfCodeId").ToString.Trim
            _BfNumCde = dRow.Item("BfNumCde").ToString.Trim
            ' Date-only columns go through DateOnlyHelper.FromDB, which takes the row and the
            ' column name rather than the value. Null handling for these columns is therefore
            ' decided in that helper.
            _BfDateCrBl = DateOnlyHelper.FromDB(dRow, "BfDateCrBl")
            _BfStatutId = dRow.Item("BfStatutId").ToString.Trim
            _StatutLibelle = If(dRow.IsNull("StatutLibelle"), String.Empty, dRow.Item("StatutLibelle").ToString.Trim)
            _BfMontantHT = CDec(dRow.Item("BfMontantHT"))
            _BfMontantTTC = CDec(dRow.Item("BfMontantTTC"))
            _BfDateSaisie = DateOnlyHelper.FromDB(dRow, "BfDateSaisie")
            _BfDateMaj = DateOnlyHelper.FromDB(dRow, "BfDateMaj")
            ' A null amount becomes 0D, so afterwards a stored zero cannot be told apart from a
            ' missing value.
            _BfMontantRecette = If(dRow.IsNull("BfMontantRecette"), 0D, CDec(dRow.Item("BfMontantRecette")))
            _BfMontantEncaissement = If(dRow.IsNull("BfMontantEncaissement"), 0D, CDec(dRow.Item("BfMontantEncaissement")))
            ' Unlike the amounts around it, BfEnCours has no IsNull fallback, so a null there
            ' throws.
            _BfEnCours = CDec(dRow.Item("BfEnCours"))
            _BfNumBaf = CInt(dRow.Item("BfNumBaf"))
            ' Optional text columns turn null into an empty string rather than Nothing, so callers
            ' can test them with String.IsNullOrEmpty.
            _BfEdeP = If(dRow.IsNull("BfEdeP"), String.Empty, dRow.Item("BfEdeP").ToString.Trim)
            _BfNumRef = dRow.Item("BfNumRef").ToString.Trim
            _BfModePmt = If(dRow.IsNull("BfModePmt"), String.Empty, dRow.Item("BfModePmt").ToString.Trim)
            _ModePmtLibelle = If(dRow.IsNull("ModePmtLibelle"), String.Empty, dRow.Item("ModePmtLibelle").ToString.Trim)
            _BfCodeTpEnt = If(dRow.IsNull("BfCodeTpEnt"), String.Empty, dRow.Item("BfCodeTpEnt").ToString.Trim)
            _BfCodeTpPer = If(dRow.IsNull("BfCodeTpPer"), String.Empty, dRow.Item("BfCodeTpPer").ToString.Trim)
            _BfTechIdQualiac = If(dRow.IsNull("BfTechIdQualiac"), String.Empty, dRow.Item("BfTechIdQualiac").ToString.Trim)
            _BfMontantAvoir = If(dRow.IsNull("BfMontantAvoir"), 0D, CDec(dRow.Item("BfMontantAvoir")))

        End Sub

        ''' <summary>Recharge les données depuis la source.</summary>
        Protected Overrides ReadOnly Property ReloadDataRow As DataRow
            Get
                ' Re-reads the row for the current Id through the same procedure as LoadId. If Id
                ' is empty, ReadData returns Nothing without querying.
                Return ReadData(Me.Id)
            End Get
        End Property

#End Region

#Region " Informations de traçabilité (IOctagriUpdateInfo) "

        ''' <summary>Date de création.</summary>
        Public ReadOnly Property DateCreation As Date Implements IOctagriUpdateInfo.DateCreation
            Get
                Return _BfCrDt
            End Get
        End Property

        ''' <summary>Code utilisateur dans OCTAGRI ayant créé l'entrée.</summary>
        Public ReadOnly Property CodeUserCreation As String Implements IOctagriUpdateInfo.CodeUserCreation
            Get
                Return _BfCreId
            End Get
        End Property

        ''' <summary>Acteur ayant créé l'entrée.</summary>
        Public ReadOnly Property ActeurCreation As Acteur Implements IOctagriUpdateInfo.ActeurCreation
            Get
                ' The actor is looked up again on every access. Nothing is cached here, so
                ' repeated reads repeat the GetActeur call.
                Return Acteur.GetActeur(_BfCreId)
            End Get
        End Property

        ''' <summary>Utilisateur dans OCTAGRI ayant créé l'entrée.</summary>
        Public ReadOnly Property UserCreation As String Implements IOctagriUpdateInfo.UserCreation
            Get
                ' Returns an empty string rather than Nothing when GetActeur finds no actor for
                ' the creator code.
                Dim createur As Acteur = Acteur.GetActeur(_BfCreId)
                Return If(createur IsNot Nothing, createur.NomPrenom, String.Empty)
            End Get
        End Property

        ''' <summary>Date de dernière modification.</summary>
        Public ReadOnly Property DateModification As Date Implements IOctagriUpdateInfo.DateModification
            Get
                Return _BfUpd
            End Get
        End Property

        ''' <summary>Code utilisateur dans OCTAGRI ayant créé ou modifié l'entrée.</summary>
        Public ReadOnly Property CodeUserModification As String Implements IOctagriUpdateInfo.CodeUserModification
            Get
                Return _BfModId
            End Get
        End Property

        ''' <summary>Acteur ayant créé ou modifié l'entrée.</summary>
        Public ReadOnly Property ActeurModification As Acteur Implements IOctagriUpdateInfo.ActeurModification
            Get
                ' Same on-demand lookup as ActeurCreation, but using the modifier code.
                Return Acteur.GetActeur(_BfModId)
            End Get
        End Property

        ''' <summary>Utilisateur dans OCTAGRI ayant créé ou modifié l'entrée.</summary>
        Public ReadOnly Property UserModification As String Implements IOctagriUpdateInfo.UserModification
            Get
                ' Uses the same pattern as UserCreation, applied to the modifier code; an
                ' unresolved code gives an empty string.
                Dim modificateur As Acteur = Acteur.GetActeur(_BfModId)
                Return If(modificateur IsNot Nothing, modificateur.NomPrenom, String.Empty)
            End Get
        End Property

#End Region

#Region " Propriétés "

        ''' <summary>Identifiant du BAF.</summary>
        ''' <remarks>Clé primaire.</remarks>
        Public ReadOnly Property Id As String
            Get
                ' Returns the text form of the key set in FillEntityFromDataRow, which was already
                ' trimmed there.
                Return Me.DatabasePrimaryKeyValue.ToString
            End Get
        End Property

        ''' <summary>Code numéro.</summary>
        Public ReadOnly Property CodeId As String
            Get
                Return _BfCodeId
            End Get
        End Property

        ''' <summary>Code commande.</summary>
        Public ReadOnly Property CodeCommande As String
            Get
                Return _BfNumCde
            End Get
        End Property

        ''' <summary>Date de création du Bon à livrer.</summary>
        Public ReadOnly Property DateCreationBL As DateOnly
            Get
                Return _BfDateCrBl
            End Get
        End Property

        ''' <summary>Statut.</summary>
        Public ReadOnly Property Statut As String
            Get
                Return _BfStatutId
            End Get
        End Property

        ''' <summary>Libellé du statut.</summary>
        Public ReadOnly Property LibelleStatut As String
            Get
                Return _StatutLibelle
            End Get
        End Property

        ''' <summary>Montant HT.</summary>
        Public ReadOnly Property MontantHT As Decimal
            Get
                Return _BfMontantHT
            End Get
        End Property

        ''' <summary>Montant TTC.</summary>
        Public ReadOnly Property MontantTTC As Decimal
            Get
                Return _BfMontantTTC
            End Get
        End Property

        ''' <summary>Date de création de la facture.</summary>
        Public ReadOnly Property DateSaisieFacture As DateOnly
            Get
                Return _BfDateSaisie
            End Get
        End Property

        ''' <summary>Date de dernière mise à jour.</summary>
        Public ReadOnly Property DateMajFacture As DateOnly
            Get
                Return _BfDateMaj
            End Get
        End Property

        ''' <summary>Montant de diminution de la recette.</summary>
        Public ReadOnly Property MontantDiminutionRecette As Decimal
            Get
                Return _BfMontantRecette
            End Get
        End Property

        ''' <summary>Montant d'encaissement.</summary>
        Public ReadOnly Property MontantEncaissement As Decimal
            Get
                Return _BfMontantEncaissement
            End Get
        End Property

        ''' <summary>Montant en cours.</summary>
        Public ReadOnly Property MontantEnCours As Decimal
            Get
                Return _BfEnCours
            End Get
        End Property

        ''' <summary>Numéro du BAF.</summary>
        Public ReadOnly Property NumeroBaf As Integer
            Get
                Return _BfNumBaf
            End Get
        End Property

        ''' <summary>Numéro EDE.</summary>
        Public ReadOnly Property NumEde As String
            Get
                Return _BfEdeP
            End Get
        End Property

        ''' <summary>Identifiant du cheptel.</summary>
        Public ReadOnly Property NumeroCheptel As InterServices.Objets.IdentifiantTiers
            Get
                ' Exemple : FR19046965
                If String.IsNullOrEmpty(Me.NumEde) Then Return Nothing
                ' Commence par 'FR'.
                If Not Me.NumEde.StartsWith("FR") Then Return Nothing
                ' Longueur 10.
                If Not Me.NumEde.Length = 10 Then Return Nothing
                ' Sous-chaine de 8 caractères numériques en position 2 à 9.
                For i As Integer = 2 To 9
                    ' The earlier checks make indexes 2 to 9 valid, since the text starts with
                    ' "FR" (a culture-sensitive StartsWith) and is exactly 10 characters long.
                    ' Char.IsDigit accepts any Unicode decimal digit, not only ASCII 0 to 9. For
                    ' "FR1904696A", index 9 fails this check and the property returns Nothing.
                    If Not Char.IsDigit(Me.NumEde(i)) Then Return Nothing
                Next i
                ' For "FR19046965", Substring(2, 8) drops the two-letter prefix and keeps
                ' "19046965". A new identifier object is built on every read.
                Return New InterServices.Objets.IdentifiantTiers(Me.NumEde.Substring(2, 8), Core.Entities.TypeTiersEnum.Cheptel)
            End Get
        End Property

        ''' <summary>Numéro de référence.</summary>
        Public ReadOnly Property NumeroReference As String
            Get
                Return _BfNumRef
            End Get
        End Property

        ''' <summary>Mode de paiement.</summary>
        Public ReadOnly Property ModePaiement As String
            Get
                Return _BfModePmt
            End Get
        End Property

        ''' <summary>Libellé mode de paiement.</summary>
        Public ReadOnly Property LibelleModePaiement As String
            Get
                Return _ModePmtLibelle
            End Get
        End Property

        ''' <summary>Tiers payeur entreprise.</summary>
        Public ReadOnly Property CodeTiersPayeurEntreprise As String
            Get
                Return _BfCodeTpEnt
            End Get
        End Property

        ''' <summary>Tiers payeur personne.</summary>
        Public ReadOnly Property CodeTiersPayeurPersonne As String
            Get
                Return _BfCodeTpPer
            End Get
        End Property

        ''' <summary>Identifiant tech. Qualiac.</summary>
        Public ReadOnly Property IdentifiantTechQualiac As String
            Get
                Return _BfTechIdQualiac
            End Get
        End Property

        ''' <summary>Montant avoir.</summary>
        Public ReadOnly Property MontantAvoir As Decimal
            Get
                Return _BfMontantAvoir
            End Get
        End Property

        ''' <summary>Lien HTTP vers OCTAGRI.</summary>
        Public ReadOnly Property LienHttpOctagri As Uri
            Get
                ' The URI is built from Id on every read; none is stored in the object.
                Return OctagriUriBuilder.BuildBafUri(Me.Id)
            End Get
        End Property

#End Region

#Region " Fonctions d'accès aux données "

        Private Shared Function ReadData(ByVal bafId As String) As DataRow

            ' Vérification des paramètres
            If String.IsNullOrEmpty(bafId) Then Return Nothing

            ' Construction des paramètres de la requête
            Dim parameters As SqlParameter() = {New SqlParameter("@BfId", bafId)}

            ' Renvoi du résultat
            Return Data.NewInterServicesDataWorker.NewInstance.GetDataRow(CommandType.StoredProcedure, "octave.sp_get_BAF_Id", parameters)

        End Function

        ''' <summary>Charge depuis la source de données le BAF correspondant à l'identifiant.</summary>
        ''' <param name="bafId">Identifiant.</param>
        ''' <remarks>Retourne Nothing si l'identifiant est invalide.</remarks>
        Public Shared Function LoadId(ByVal bafId As String) As BafOctagri

            ' ReadData already rejects an empty id, so no separate check is needed here.
            Dim row As DataRow = ReadData(bafId)
            ' A Nothing row, whether from an empty id or from GetDataRow, gives Nothing. Otherwise
            ' one entity is built at row position 1.
            Return If(row IsNot Nothing, New BafOctagri(row, 1), Nothing)

        End Function

        ''' <summary>Charge depuis la source de données le BAF correspondant au numéro tech. Qualiac.</summary>
        ''' <param name="techIdQualiac">Identifiant.</param>
        ''' <remarks>Retourne Nothing si l'identifiant est invalide.</remarks>
        Public Shared Function LoadTechIdQualiac(ByVal techIdQualiac As String) As BafOctagri

            ' Vérification des paramètres
            If String.IsNullOrEmpty(techIdQualiac) Then Return Nothing

            ' Construction des paramètres de la requête
            Dim parameters As SqlParameter() = {New SqlParameter("@BfTechIdQualiac", techIdQualiac)}

            ' Récupération du résultat
            Dim row As DataRow = Data.NewInterServicesDataWorker.NewInstance.GetDataRow(CommandType.StoredProcedure, "octave.sp_get_BAF_TechIdQualiac", parameters)

            ' Renvoi du résultat
            Return If(row Is Nothing, Nothing, New BafOctagri(row, 1))

        End Function

#End Region

    End Class

End Namespace
