' Represents one geographic site record read from the database through stored procedures, with its
' identifiers, opening and cessation dates, cessation reason, activity type, record status and
' audit stamps, all exposed read-only. Shared loaders fetch a single DataRow by id, by an
' "FR"-prefixed number or by identification code, and wrap it in a new instance.
' FillEntityFromDataRow copies that row's columns into the private fields. The legal address is
' fetched lazily on first access and cached with a loaded flag. Fields, address and flag all
' travel through the fast serializer, whose write and read sequences must stay in step.
Option Explicit On
Option Infer Off
Option Strict On

Imports Lordaren.Octagri.Tools
Imports Lordaren.InterServices.Objets
Imports Lordaren.Core.Entities
Imports Lordaren.Core.Data
Imports Lordaren.Data
Imports GallaTor.Objets.Core
Imports GallaTor.FastSerializer
Imports GallaTor.Data
Imports GallaTor.TimeDateHelpers
Imports Microsoft.Data.SqlClient

Namespace Octagri.Objets
    ''' <summary>
    ''' Sealed entity with no public constructor, so instances come only from the shared loaders or
    ''' from deserialization; every public property is read-only.
    ''' </summary>
    <System.Serializable()>
    Public NotInheritable Class LieuGeographique
        Inherits GallaTor.Objets.Core.DataEntity
        Implements IOctagriUpdateInfo

#Region "Membres"
        ''' <summary>
        ''' Each field takes its name, minus the underscore, from the row column it is filled from;
        ''' after a fill every string field holds a trimmed string, empty when its column is null.
        ''' </summary>
        Private _LgEntId As String
        Private _LgEtaId As String
        Private _LgNumId As String
        Private _LgCodeIdentification As String
        Private _LgCleRDO As String
        Private _LgCodeInterne As String
        ''' <summary>
        ''' Opening and cessation dates go through DateOnlyHelper.FromDB, unlike the two audit dates
        ''' below, which are converted directly with CDate.
        ''' </summary>
        Private _LgDateCreat As DateOnly
        Private _LgDateCess As DateOnly
        Private _LgMotCess As String
        Private _MotCessLibelle As String
        Private _LgNote As String
        Private _LgNotesVal As String
        Private _LgTypAct As String
        Private _TypActLibelle As String
        Private _LgStatut As String
        Private _StatutLibelle As String
        Private _Actif As Boolean
        Private _LgCrDt As Date
        Private _LgCreId As String
        Private _LgUpD As Date
        Private _LgModId As String
#End Region

#Region "Constructor"

        ''' <summary>
        ''' Used by the shared loaders with row position 1; the constructor assigns no field itself
        ''' and hands the row to the base class.
        ''' </summary>
        Private Sub New(dRow As DataRow, rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

        ' Désérialisation de la classe
        Private Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        <System.Security.SecurityCritical()>
        Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

        ''' <summary>
        ''' Writes the base data first, then every field in a fixed order, ending with the cached
        ''' legal address and its loaded flag so that a deserialized copy keeps an address already
        ''' fetched. InternalDeserializeOwnedData reads the same sequence, so adding, removing or
        ''' reordering a field must change both methods identically.
        ''' </summary>
        Protected Overrides Sub InternalSerializeOwnedData(writer As SerializationWriter, context As Object)
            ArgumentNullException.ThrowIfNull(writer, NameOf(writer))
            MyBase.InternalSerializeOwnedData(writer, context)
            writer.WriteOptimized(_LgEntId)
            writer.WriteOptimized(_LgEtaId)
            writer.WriteOptimized(_LgNumId)
            writer.WriteOptimized(_LgCodeIdentification)
            writer.WriteOptimized(_LgCleRDO)
            writer.WriteOptimized(_LgCodeInterne)
            writer.WriteOptimized(_LgDateCreat)
            writer.WriteOptimized(_LgDateCess)
            writer.WriteOptimized(_LgMotCess)
            writer.WriteOptimized(_MotCessLibelle)
            writer.WriteOptimized(_LgNote)
            writer.WriteOptimized(_LgNotesVal)
            writer.WriteOptimized(_LgTypAct)
            writer.WriteOptimized(_TypActLibelle)
            writer.WriteOptimized(_LgStatut)
            writer.WriteOptimized(_StatutLibelle)
            ' Written with plain Write to match ReadBoolean on the read side, while the other
            ' fields use optimized overloads matched by the ReadOptimized calls.
            writer.Write(_Actif)
            writer.WriteOptimized(_LgCrDt)
            writer.WriteOptimized(_LgCreId)
            writer.WriteOptimized(_LgUpD)
            writer.WriteOptimized(_LgModId)
            writer.WriteObject(_AdrJuridique)
            writer.Write(_Loaded_AdrJuridique)
        End Sub

        Protected Overrides Sub InternalDeserializeOwnedData(reader As SerializationReader, context As Object)
            ArgumentNullException.ThrowIfNull(reader, NameOf(reader))
            MyBase.InternalDeserializeOwnedData(reader, context)
            With reader
                _LgEntId = .ReadOptimizedString
                _LgEtaId = .ReadOptimizedString
                _LgNumId = .ReadOptimizedString
                _LgCodeIdentification = .ReadOptimizedString
                _LgCleRDO = .ReadOptimizedString
                _LgCodeInterne = .ReadOptimizedString
                _LgDateCreat = .ReadOptimizedDateOnly
                _LgDateCess = .ReadOptimizedDateOnly
                _LgMotCess = .ReadOptimizedString
                _MotCessLibelle = .ReadOptimizedString
                _LgNote = .ReadOptimizedString
                _LgNotesVal = .ReadOptimizedString
                _LgTypAct = .ReadOptimizedString
                _TypActLibelle = .ReadOptimizedString
                _LgStatut = .ReadOptimizedString
                _StatutLibelle = .ReadOptimizedString
                _Actif = .ReadBoolean
                _LgCrDt = .ReadOptimizedDateTime
                _LgCreId = .ReadOptimizedString
                _LgUpD = .ReadOptimizedDateTime
                _LgModId = .ReadOptimizedString
                ' The address may be Nothing when it was never loaded or none was found; the cast
                ' accepts Nothing.
                _AdrJuridique = CType(.ReadObject, AdresseOctagri)
                _Loaded_AdrJuridique = .ReadBoolean
            End With
        End Sub

#End Region

#Region "Objets.Interfaces"

        Public Overrides ReadOnly Property TypeEntiteMetier() As String
            Get
                Return "Lieu Géographique OCTAGRI"
            End Get
        End Property

        ''' <summary>
        ''' Business identity is the primary key text, the same value as Id.
        ''' </summary>
        Public Overrides ReadOnly Property IdentiteEntiteMetier() As String
            Get
                Return Me.Id
            End Get
        End Property

        ''' <summary>
        ''' Columns tested with IsNull become String.Empty when null. LgStatut, StatutLibelle,
        ''' LgCreId and LgModId skip that test, and DBNull.ToString still gives an empty string for
        ''' them. Actif, LgCrDt and LgUpD are converted with CBool and CDate, which throw
        ''' InvalidCastException on a null column.
        ''' </summary>
        Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)
            If dRow Is Nothing Then Throw New NullReferenceException(NameOf(dRow))

            ' The trimmed LgId becomes the primary key that Id, and through it ReloadDataRow, read
            ' back later.
            SetObjectDatabasePrimaryKeyValue(dRow("LgId").ToString.Trim)
            _LgEntId = If(dRow.IsNull("LgEntId"), String.Empty, dRow("LgEntId").ToString.Trim)
            _LgEtaId = If(dRow.IsNull("LgEtaId"), String.Empty, dRow("LgEtaId").ToString.Trim)
            _LgNumId = If(dRow.IsNull("LgNumId"), String.Empty, dRow("LgNumId").ToString.Trim)
            _LgCodeIdentification = If(dRow.IsNull("LgCodeIdentification"), String.Empty, dRow("LgCodeIdentification").ToString.Trim)
            _LgCleRDO = If(dRow.IsNull("LgCleRDO"), String.Empty, dRow("LgCleRDO").ToString.Trim)
            _LgCodeInterne = If(dRow.IsNull("LgCodeInterne"), String.Empty, dRow("LgCodeInterne").ToString.Trim)
            _LgDateCreat = DateOnlyHelper.FromDB(dRow, "LgDateCreat")
            _LgDateCess = DateOnlyHelper.FromDB(dRow, "LgDateCess")
            _LgMotCess = If(dRow.IsNull("LgMotCess"), String.Empty, dRow("LgMotCess").ToString.Trim)
            _MotCessLibelle = If(dRow.IsNull("MotCessLibelle"), String.Empty, dRow("MotCessLibelle").ToString.Trim)
            _LgNote = If(dRow.IsNull("LgNote"), String.Empty, dRow("LgNote").ToString.Trim)
            _LgNotesVal = If(dRow.IsNull("LgNotesVal"), String.Empty, dRow("LgNotesVal").ToString.Trim)
            _LgTypAct = If(dRow.IsNull("LgTypAct"), String.Empty, dRow("LgTypAct").ToString.Trim)
            _TypActLibelle = If(dRow.IsNull("TypActLibelle"), String.Empty, dRow("TypActLibelle").ToString.Trim)
            _LgStatut = dRow("LgStatut").ToString.Trim
            _StatutLibelle = dRow("StatutLibelle").ToString.Trim
            _Actif = CBool(dRow("Actif"))
            _LgCrDt = CDate(dRow("LgCrDt"))
            _LgCreId = dRow("LgCreId").ToString.Trim
            _LgUpD = CDate(dRow("LgUpD"))
            _LgModId = dRow("LgModId").ToString.Trim

            ' Clears the cached legal address so that, after any refill, the next AdresseJuridique
            ' access loads it again.
            _AdrJuridique = Nothing
            _Loaded_AdrJuridique = False
        End Sub

        ''' <summary>
        ''' Re-reads the current row by Id through the same stored procedure as LoadId, giving
        ''' Nothing when Id is empty.
        ''' </summary>
        Protected Overrides ReadOnly Property ReloadDataRow() As DataRow
            Get
                Return LieuGeographique.ReadData(Me.Id)
            End Get
        End Property

#End Region

#Region "Properties"
        ''' <summary>
        ''' Accesseur à l'objet IUpdateInfo
        ''' </summary>
        Public ReadOnly Property DateCreation() As DateTime Implements IOctagriUpdateInfo.DateCreation
            Get
                Return _LgCrDt
            End Get
        End Property
        Public ReadOnly Property CodeUserCreation() As String Implements IOctagriUpdateInfo.CodeUserCreation
            Get
                Return _LgCreId
            End Get
        End Property
        ''' <summary>
        ''' Looked up from the creator code on every access, with no caching.
        ''' </summary>
        Public ReadOnly Property ActeurCreation() As Acteur Implements IOctagriUpdateInfo.ActeurCreation
            Get
                Return Acteur.GetActeur(_LgCreId)
            End Get
        End Property
        ''' <summary>
        ''' Display name of the creator, or an empty string when no Acteur is found for the code;
        ''' the modification counterparts below follow the same pattern with LgModId.
        ''' </summary>
        Public ReadOnly Property UserCreation() As String Implements IOctagriUpdateInfo.UserCreation
            Get
                Dim act As Acteur = Acteur.GetActeur(_LgCreId)
                If (act IsNot Nothing) Then
                    Return act.NomPrenom
                Else
                    Return String.Empty
                End If
            End Get
        End Property
        Public ReadOnly Property DateModification() As DateTime Implements IOctagriUpdateInfo.DateModification
            Get
                Return _LgUpD
            End Get
        End Property
        Public ReadOnly Property CodeUserModification() As String Implements IOctagriUpdateInfo.CodeUserModification
            Get
                Return _LgModId
            End Get
        End Property
        Public ReadOnly Property ActeurModification() As Acteur Implements IOctagriUpdateInfo.ActeurModification
            Get
                Return Acteur.GetActeur(_LgModId)
            End Get
        End Property
        Public ReadOnly Property UserModification() As String Implements IOctagriUpdateInfo.UserModification
            Get
                Dim act As Acteur = Acteur.GetActeur(_LgModId)
                If (act IsNot Nothing) Then
                    Return act.NomPrenom
                Else
                    Return String.Empty
                End If
            End Get
        End Property

        Public ReadOnly Property Id() As String
            Get
                ' Text form of the key set from LgId during the fill.
                Return Me.DatabasePrimaryKeyValue.ToString
            End Get
        End Property
        Public ReadOnly Property EntrepriseId() As String
            Get
                Return _LgEntId
            End Get
        End Property
        Public ReadOnly Property EtablissementId() As String
            Get
                Return _LgEtaId
            End Get
        End Property
        Public ReadOnly Property Numero() As String
            Get
                Return _LgNumId
            End Get
        End Property

        ''' <summary>
        ''' Accepts only a 10-character Numero made of "FR" followed by eight digits, and returns
        ''' those eight digits as a tiers identifier of type LieuGeographique. For example,
        ''' "FR12345678" yields an identifier built from "12345678", while "FR1234567X" (non-digit
        ''' at index 9) or "FR123" (length 5) yields Nothing.
        ''' </summary>
        Public ReadOnly Property NumeroCheptel() As IdentifiantTiers
            Get
                If Not String.IsNullOrEmpty(Me.Numero) AndAlso Me.Numero.StartsWith("FR") AndAlso Me.Numero.Length = 10 Then
                    ' Indices 2 to 9 are the eight characters after the prefix; the first
                    ' non-digit ends the check with Nothing.
                    For i As Integer = 2 To 9
                        If Not Char.IsDigit(Me.Numero(i)) Then
                            Return Nothing
                        End If
                    Next
                    Return New IdentifiantTiers(Me.Numero.Substring(2, 8), TypeTiersEnum.LieuGeographique)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public ReadOnly Property CodeIdentification As String
            Get
                Return _LgCodeIdentification
            End Get
        End Property
        Public ReadOnly Property CleRdo As String
            Get
                Return _LgCleRDO
            End Get
        End Property
        Public ReadOnly Property CodeInterne As String
            Get
                Return _LgCodeInterne
            End Get
        End Property
        Public ReadOnly Property DateOuverture() As DateOnly
            Get
                Return _LgDateCreat
            End Get
        End Property
        Public ReadOnly Property DateCessation() As DateOnly
            Get
                Return _LgDateCess
            End Get
        End Property
        Public ReadOnly Property CodeMotifCessation() As String
            Get
                Return _LgMotCess
            End Get
        End Property
        Public ReadOnly Property MotifCessation() As String
            Get
                Return _MotCessLibelle
            End Get
        End Property
        Public ReadOnly Property Note() As String
            Get
                Return _LgNote
            End Get
        End Property
        Public ReadOnly Property NotesValidation() As String
            Get
                Return _LgNotesVal
            End Get
        End Property
        Public ReadOnly Property CodeTypeActivite() As String
            Get
                Return _LgTypAct
            End Get
        End Property
        Public ReadOnly Property TypeActivite() As String
            Get
                Return _TypActLibelle
            End Get
        End Property
        Public ReadOnly Property StatutFiche() As String
            Get
                Return _LgStatut
            End Get
        End Property
        Public ReadOnly Property StatutFicheLibelle() As String
            Get
                Return _StatutLibelle
            End Get
        End Property
        Public ReadOnly Property EstActif() As Boolean
            Get
                Return _Actif
            End Get
        End Property

        ''' <summary>
        ''' Fetches the address of the given type for this site; the lazy AdresseJuridique property
        ''' is its caller.
        ''' </summary>
        Private Function LoadAdresse(ByVal typeAdresse As OctagriAdresseType) As AdresseOctagri
            Return AdresseOctagri.Load(Me, typeAdresse)
        End Function

        Private _AdrJuridique As AdresseOctagri
        Private _Loaded_AdrJuridique As Boolean
        ''' <summary>
        ''' Loads on first access only. The separate flag means a Nothing result is cached too and
        ''' is not requested again until a refill resets the flag.
        ''' </summary>
        Public ReadOnly Property AdresseJuridique() As AdresseOctagri
            Get
                If Not _Loaded_AdrJuridique Then
                    _AdrJuridique = LoadAdresse(OctagriAdresseType.Juridique)
                    _Loaded_AdrJuridique = True
                End If
                Return _AdrJuridique
            End Get
        End Property

        ''' <summary>
        ''' Rebuilt from Id on every call.
        ''' </summary>
        Public ReadOnly Property LienHttpOctagri() As Uri
            Get
                Return OctagriUriBuilder.BuildLieuGeographiqueUri(Me.Id)
            End Get
        End Property
#End Region

#Region "Loaders"
        ''' <summary>
        ''' Returns Nothing for an empty or Nothing id without querying; otherwise returns the row
        ''' given back by the stored procedure.
        ''' </summary>
        Private Shared Function ReadData(ByVal lgId As String) As DataRow
            If String.IsNullOrEmpty(lgId) Then
                Return Nothing
            End If

            Return NewInterServicesDataWorker.NewInstance.GetDataRow(CommandType.StoredProcedure, "octave.sp_get_LIEUGEOGRAPHIQUE_Id", New SqlParameter("@LgId", lgId))
        End Function

        ''' <summary>
        ''' Nothing when no row comes back; otherwise a new instance built from that row at position
        ''' 1.
        ''' </summary>
        Public Shared Function LoadId(ByVal lgId As String) As LieuGeographique
            Dim dRow As DataRow = LieuGeographique.ReadData(lgId)
            If Not dRow Is Nothing Then
                Return New LieuGeographique(dRow, 1)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Rejects a missing identifier, or one of another tiers type, before any query. The stored
        ''' number is rebuilt by putting back the "FR" prefix that NumeroCheptel strips.
        ''' </summary>
        Public Shared Function LoadNumTiers(ByVal numTiers As IdentifiantTiers) As LieuGeographique
            If numTiers Is Nothing OrElse numTiers.TypeTiers <> TypeTiersEnum.LieuGeographique Then
                Return Nothing
            End If

            Dim rowData As DataRow = NewInterServicesDataWorker.NewInstance.GetDataRow(CommandType.StoredProcedure, "octave.sp_get_LIEUGEOGRAPHIQUE_NumId", New SqlParameter("@LgNumId", "FR" + numTiers.DBQueryNumber))
            If rowData Is Nothing Then
                Return Nothing
            End If

            Return New LieuGeographique(rowData, 1)
        End Function

        ''' <summary>
        ''' Nothing for an empty code or when no row matches; the code is passed to the query as
        ''' given, untrimmed.
        ''' </summary>
        Public Shared Function LoadCodeIdentification(ByVal codeIdentification As String) As LieuGeographique
            If String.IsNullOrEmpty(codeIdentification) Then
                Return Nothing
            End If

            Dim rowData As DataRow = NewInterServicesDataWorker.NewInstance.GetDataRow(CommandType.StoredProcedure, "octave.sp_get_LIEUGEOGRAPHIQUE_CodeIdentification", New SqlParameter("@LgCodeIdentification", codeIdentification))
            If rowData Is Nothing Then
                Return Nothing
            End If

            Return New LieuGeographique(rowData, 1)
        End Function
#End Region

    End Class
End Namespace
