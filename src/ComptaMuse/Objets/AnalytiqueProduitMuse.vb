Imports Lordaren.ComptaMuse.Data
Imports Lordaren.Core.Data
Imports Lordaren.Data
Imports Lordaren.InterServices.Objets
Imports GallaTor.Data
Imports GallaTor.Extensions
Imports GallaTor.FastSerializer
Imports GallaTor.Objets.Core
Imports Microsoft.Data.SqlClient
Imports System.Data
Imports System.Runtime.Serialization
Imports System.Security

Namespace ComptaMuse.Objets

	''' <summary>
	''' Objet de r�ception des donn�es li�es � l'analytique produit de MUSE respectant les interface <see cref="ICopyable(Of T)" />.
	''' </summary>
	<Serializable()>
	Public NotInheritable Class AnalytiqueProduitMuse
		Inherits DataEntity
		Implements ICopyable(Of AnalytiqueProduitMuse)

#Region " Champs membres "

		''' <summary>
		''' Filled from the row columns of the same names: CdComptabilite, COETAB, COPROD, SEANAL,
		''' PRANAL and DEANAL.
		''' </summary>
		Private _CdComptabilite As String
		Private _COETAB As String
		Private _COPROD As String
		Private _SEANAL As String
		Private _PRANAL As String
		Private _DEANAL As String

#End Region

#Region " Constructeurs "

		''' <summary>
		''' Instancie un objet de type <see cref="AnalytiqueProduitMuse" />.
		''' </summary>
		''' <param name="dRow">Un objet <see cref="DataRow" /> contenant les informations de l'entit�.</param>
		''' <param name="rowPosition">La position de l'entit� dans le UP.</param>
		Private Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer)

			MyBase.New(dRow, rowPosition)
		End Sub

		''' <summary>
		'''     Cette ne surcharge que le constructeur de l'objet. Elle n'est g�n�r�e que pour les versions fichier de cet objet.
		'''     Normalement, celles-ci ne peuvent les objets metier dataentity
		'''     que partir de la classe m�re DataEntity (MyBase.New).
		''' </summary>
		''' <remarks>
		'''     Mettre toutes modif effectu�es sur le constructeur principal
		'''     sur cette sub �galement.
		'''     Cette sub n'est g�n�r�e que dans les version fichier de cet objet.
		'''     Normalement, celles-ci ne peuvent les objets metier dataentity
		'''     que partir de la classe m�re DataEntity (MyBase.New).
		''' </remarks>
		''' <param name="info">Si serialisation</param>
		''' <param name="context">Si serialisation</param>
		Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)

			' Serialization constructor. It must stay so the base can rebuild the entity from
			' SerializationInfo.
			MyBase.New(info, context)

		End Sub

		''' <summary>
		''' M�thode requise par l'interface <see cref="ISerializable" />.
		''' </summary>
		<SecurityCritical()>
		Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)

			MyBase.GetObjectData(info, context)

		End Sub

		''' <summary>
		''' The write order here must match the read order in InternalDeserializeOwnedData field for
		''' field: base data first, then the six fields. A new field has to be added at the same
		''' position in both methods.
		''' </summary>
		Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As SerializationWriter, ByVal context As Object)

			ArgumentNullException.ThrowIfNull(writer, NameOf(writer))


			' Base data is written first because the reader also restores the base before reading
			' these fields.
			MyBase.InternalSerializeOwnedData(writer, context)

			writer.WriteOptimized(Me._CdComptabilite)
			writer.WriteOptimized(Me._COETAB)
			writer.WriteOptimized(Me._COPROD)
			writer.WriteOptimized(Me._SEANAL)
			writer.WriteOptimized(Me._PRANAL)
			writer.WriteOptimized(Me._DEANAL)

		End Sub

		Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As SerializationReader, ByVal context As Object)

			ArgumentNullException.ThrowIfNull(reader, NameOf(reader))

			MyBase.InternalDeserializeOwnedData(reader, context)

			With reader
				' These reads follow the same order as the writes. Because all six fields are
				' strings, swapping two lines would silently exchange values without any error.
				_CdComptabilite = .ReadOptimizedString()
				_COETAB = .ReadOptimizedString()
				_COPROD = .ReadOptimizedString()
				_SEANAL = .ReadOptimizedString()
				_PRANAL = .ReadOptimizedString()
				_DEANAL = .ReadOptimizedString()
			End With
		End Sub

		''' <summary>
		''' M�thode de clonage de cet objet.
		''' </summary>
		''' <returns>Une instance distincte de type <see cref="AnalytiqueProduitMuse" /></returns>
		Public Function Copy() As AnalytiqueProduitMuse Implements ICopyable(Of AnalytiqueProduitMuse).Copy
			' The cast assumes CopyCore returns an instance of this type.
			Return CType(CopyCore(), AnalytiqueProduitMuse)
		End Function

#End Region

#Region " Impl�mentation des membres de la classe <DataEntity> "

		Public Overrides ReadOnly Property IdentiteEntiteMetier As String
			Get
				' Only the product and section appear, for example "P : 12345". Records that
				' differ only by accounting or establishment code therefore show the same
				' identity.
				Return "{0} : {1}".ToFormatInvariant(
					Me._COPROD,
					Me._SEANAL)
			End Get
		End Property

		Public Overrides ReadOnly Property TypeEntiteMetier As String
			Get
				Return "Analytique Produit Muse"
			End Get
		End Property

		''' <summary>
		''' M�thode de remplissage des propri�t�s de l'objet <see cref="AnalytiqueProduitMuse" />.
		''' </summary>
		''' <param name="dRow">L'objet <see cref="DataRow" /> contenant les donn�es de l'entit�.</param>
		''' <param name="rowPosition">La position de l'entit� dans le UP.</param>
		Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As DataRow, ByVal rowPosition As Integer)

			ArgumentNullException.ThrowIfNull(dRow, NameOf(dRow))

			' A DBNull column becomes "" through ToString, so null values are held as empty
			' strings rather than Nothing. A missing column throws.
			_CdComptabilite = dRow("CdComptabilite").ToString()
			_COETAB = dRow("COETAB").ToString()
			_COPROD = dRow("COPROD").ToString()
			_SEANAL = dRow("SEANAL").ToString()
			_PRANAL = dRow("PRANAL").ToString()
			_DEANAL = dRow("DEANAL").ToString()

		End Sub

		Protected Overrides ReadOnly Property ReloadDataRow As DataRow
			Get
				' Reloads with the same four key values that ReadData takes. PRANAL and DEANAL are
				' not part of the lookup.
				Return ReadData(Me._CdComptabilite, Me._COETAB, Me._COPROD, Me._SEANAL)
			End Get
		End Property

#End Region

#Region " Propri�t�s "

		''' <summary>
		''' R�cup�re le code de comptabilit�.
		''' </summary>
		''' <value>Une valeur de type <see cref="String" />.</value>
		''' <remarks>Cette d�finition technique indique le type de comptabilit� pris en charge par MUSE (CARA, CA67, CRA).</remarks>
		Public ReadOnly Property CodeComptabilite As String
			Get
				Return _CdComptabilite
			End Get
		End Property

		''' <summary>
		''' R�cup�re une instance de type <see cref="Comptabilite" /> embarquant des informations sur la comptabilit�.
		''' </summary>
		''' <value>Une instance de <see cref="Comptabilite" /></value>
		Public ReadOnly Property Comptabilite As Comptabilite
			Get
				' Checked first so that an unknown code gives Nothing instead of reaching
				' GetComptabilite.
				If (Comptabilite.ComptabiliteExists(Me._CdComptabilite) = False) Then
					Return Nothing
				Else
					Return Comptabilite.GetComptabilite(Me._CdComptabilite)
				End If
			End Get
		End Property

		''' <summary>
		''' R�cup�re le code de l'�tablissement.
		''' </summary>
		''' <value>Une valeur de type <see cref="String" />.</value>
		''' <remarks>Ce code est � 3 caract�res.</remarks>
		Public ReadOnly Property CodeEtablissement As String
			Get
				Return _COETAB
			End Get
		End Property

		''' <summary>
		''' R�cup�re le code du produit.
		''' </summary>
		''' <value>Une valeur de type <see cref="String" />.</value>
		''' <remarks>Ce code est � 1 caract�re.</remarks>
		Public ReadOnly Property CodeProduit As String
			Get
				Return _COPROD
			End Get
		End Property

		''' <summary>
		''' R�cup�re la section analytique.
		''' </summary>
		''' <value>Une valeur de type <see cref="String" />.</value>
		''' <remarks>Ce code est � 5 caract�res.</remarks>
		Public ReadOnly Property SectionAnalytique As String
			Get
				Return _SEANAL
			End Get
		End Property

		''' <summary>
		''' R�cup�re le projet analytique.
		''' </summary>
		''' <value>Une valeur de type <see cref="String" />.</value>
		''' <remarks>Ce code est � 10 caract�res.</remarks>
		Public ReadOnly Property ProjetAnalytique As String
			Get
				Return _PRANAL
			End Get
		End Property

		''' <summary>
		''' R�cup�re le d�partement analytique.
		''' </summary>
		''' <value>Une valeur de type <see cref="String" />.</value>
		''' <remarks>Ce code est � 10 caract�res.</remarks>
		Public ReadOnly Property DepartementAnalytique As String
			Get
				Return _DEANAL
			End Get
		End Property

#End Region

#Region " M�thodes "

		''' <summary>
		''' Lect et retourne les donn�es contenues sous la forme d'un objet <see cref="DataRow" />.
		''' </summary>
		''' <param name="codeCompta">Le code de comptabilit�.</param>
		''' <param name="codeEtablissement">Le code de l'�tablissement (3 caract�res).</param>
		''' <param name="codeProduit">Le code du produit (1 caract�re).</param>
		''' <param name="sectionAnalytique">la section analytique (5 caract�res).</param>
		''' <returns>Un objet <see cref="DataRow" />, ou <b>Nothing</b> si auncune donn�es n'est trouv�e ou en cas d'erreur.</returns>
		Private Shared Function ReadData(ByVal codeCompta As String, ByVal codeEtablissement As String, ByVal codeProduit As String, ByVal sectionAnalytique As String) As DataRow

			' The four parameters form the key also used by ReloadDataRow. This call goes through
			' the InterServices worker with SqlClient parameters, not through the Oracle worker.
			Return NewInterServicesDataWorker.NewInstance().GetDataRow(
				  CommandType.StoredProcedure,
				  "muse.sp_get_MS_VAP_Pk",
				  New SqlParameter("@CdComptabilite", codeCompta),
				  New SqlParameter("@COETAB", codeEtablissement),
				  New SqlParameter("@COPROD", codeProduit),
				  New SqlParameter("@SEANAL", sectionAnalytique))

		End Function

		''' <summary>
		''' Charge un objet de type <see cref="AnalytiqueProduitMuse" />.
		''' </summary>
		''' <param name="compta">L'instance de l'objet <see cref="Comptabilite" />.</param>
		''' <param name="identifiantTechnique">L'identifiant technique MUSE.</param>
		''' <param name="sectionAnalytique">La section analytique.</param>
		''' <returns>Une instance de type <see cref="AnalytiqueProduitMuse" />, <b>Nothing</b> si n'est pas trouv�.</returns>
		Public Shared Function Load(ByVal compta As Comptabilite, ByVal identifiantTechnique As String, ByVal sectionAnalytique As String) As AnalytiqueProduitMuse
			ArgumentNullException.ThrowIfNull(compta, NameOf(compta))

			' If DT_MUSE_ARRET has no date, .Value below throws InvalidOperationException before
			' any query runs.
			Dim dtMuseArret As Date? = RefParamDivers.GetDateParam("DT_MUSE_ARRET")

			' The options in force at that date supply the establishment code sent as COETAB.
			Dim options As OptionsComptabilite = compta.GetOptions(dtMuseArret.Value)

			' identifiantTechnique is sent as the product code, COPROD.
			Dim resultSet As DataRow = ReadData(compta.IdComptabilite, options.MuseCodeEtablissement, identifiantTechnique, sectionAnalytique)

			If (Not resultSet Is Nothing) Then
				' A single row is read, so its position is 1.
				Return New AnalytiqueProduitMuse(resultSet, 1)
			Else
				Return Nothing
			End If

		End Function

#End Region


	End Class

	''' <summary>
	''' Objet de type IEnumerable(OF AnalytiqueProduitMuse).
	''' </summary>
	<Serializable()>
	Public NotInheritable Class AnalytiqueProduitMuseCollection
		Inherits BaseDataEntityCollection(Of AnalytiqueProduitMuse)

#Region " Constructeurs "

		''' <summary>
		''' Instancie un objet de type <see cref="AnalytiqueProduitMuseCollection" />.
		''' </summary>
		Private Sub New()

		End Sub

		''' <summary>
		'''     Cette ne surcharge que le constructeur de l'objet. Elle n'est g�n�r�e que pour les versions fichier de cet objet.
		'''     Normalement, celles-ci ne peuvent les objets metier dataentity
		'''     que partir de la classe m�re DataEntity (MyBase.New).
		''' </summary>
		''' <remarks>
		'''     Mettre toutes modif effectu�es sur le constructeur principal
		'''     sur cette sub �galement.
		'''     Cette sub n'est g�n�r�e que dans les version fichier de cet objet.
		'''     Normalement, celles-ci ne peuvent les objets metier dataentity
		'''     que partir de la classe m�re DataEntity (MyBase.New).
		''' </remarks>
		''' <param name="info">Si serialisation</param>
		''' <param name="context">Si serialisation</param>
		Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)

		End Sub

		<SecurityCritical()>
		Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)

			MyBase.GetObjectData(info, context)

		End Sub

		''' <summary>
		''' Instancie un objet <see cref="AnalytiqueProduitMuseCollection" />.
		''' </summary>
		''' <returns>Une instance de type <see cref="AnalytiqueProduitMuseCollection" />.</returns>
		''' <remarks>Cette m�thode peut �tre appel�e dans le cadre de tests unitaires.</remarks>
		Public Shared Function NewInstance() As AnalytiqueProduitMuseCollection
			Return New AnalytiqueProduitMuseCollection()
		End Function

		''' <summary>
		''' Instancie un objet <see cref="AnalytiqueProduitMuseCollection" />.
		''' </summary>
		''' <param name="queryResult">Une collection d'objets de type <see cref="AnalytiqueProduitMuse" /> � appliquer � cette collection, comme valeur initiale.</param>
		''' <returns>Une instance de type <see cref="AnalytiqueProduitMuseCollection" />.</returns>
		''' <remarks>Cette m�thode peut �tre appel�e dans le cadre de tests unitaires.</remarks>
		Public Shared Function NewInstance(ByVal queryResult As IEnumerable(Of AnalytiqueProduitMuse)) As AnalytiqueProduitMuseCollection
			' queryResult goes to InitializeCollection as given.
			Dim newCollection As AnalytiqueProduitMuseCollection = NewInstance()

			newCollection.InitializeCollection(queryResult)

			Return newCollection
		End Function

		''' <summary>
		''' Charge une collection de l'objet <see cref="AnalytiqueProduitMuse" />.
		''' </summary>
		''' <param name="compta">L'objet de type <see cref="Comptabilite" />.</param>
		''' <param name="identifiantTechnique">L'identifiant technique MUSE � utiliser comme filtre.</param>
		''' <returns>L'instance de type <see cref="AnalytiqueProduitMuseCollection" /> de donn�es correspondant aux crit�res.</returns>
		''' <remarks>Aucune entit�e n'est retourn�e dans le cas o� aucune donn�e ne correspond aux crit�res fournis en param�tres.</remarks>
		Public Overloads Shared Function Load(ByVal compta As Comptabilite, ByVal identifiantTechnique As String) As AnalytiqueProduitMuseCollection
			Return InternalLoad(compta, identifiantTechnique, Nothing)
		End Function

		''' <summary>
		''' Charge une collection de l'objet <see cref="AnalytiqueProduitMuse" />.
		''' </summary>
		''' <param name="compta">L'objet de type <see cref="Comptabilite" />.</param>
		''' <param name="identifiantTechnique">L'identifiant technique MUSE � utiliser comme filtre.</param>
		''' <returns>L'instance de type <see cref="AnalytiqueProduitMuseCollection" /> de donn�es correspondant aux crit�res.</returns>
		''' <remarks>Aucune entit�e n'est retourn�e dans le cas o� aucune donn�e ne correspond aux crit�res fournis en param�tres.</remarks>
		Public Overloads Shared Function Load(ByVal compta As Comptabilite, ByVal identifiantTechnique As String, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As AnalytiqueProduitMuseCollection
			Return InternalLoad(compta, identifiantTechnique, handler)
		End Function

		''' <summary>
		''' Charge une collection de l'objet <see cref="AnalytiqueProduitMuse" />.
		''' </summary>
		''' <param name="compta">L'objet de type <see cref="Comptabilite" />.</param>
		''' <param name="identifiantTechnique">L'identifiant technique MUSE � utiliser comme filtre.</param>
		''' <param name="handler">Le gestionnaire d'�v�nements � attacher � la collection.</param>
		''' <returns>L'instance de type <see cref="AnalytiqueProduitMuseCollection" /> de donn�es correspondant aux crit�res.</returns>
		''' <remarks>Aucune entit�e n'est retourn�e dans le cas o� aucune donn�e ne correspond aux crit�res fournis en param�tres.</remarks>
		Private Shared Function InternalLoad(ByVal compta As Comptabilite, ByVal identifiantTechnique As String, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As AnalytiqueProduitMuseCollection
			ArgumentNullException.ThrowIfNull(compta, NameOf(compta))

			' Same requirement as Load: a missing DT_MUSE_ARRET throws on .Value before the query.
			Dim dtMuseArret As Date? = RefParamDivers.GetDateParam("DT_MUSE_ARRET")

			Dim options As OptionsComptabilite = compta.GetOptions(dtMuseArret.Value)

			' One worker instance is used for connecting events, running the query and
			' disconnecting, so all three calls must keep using itemSource.
			Dim itemSource As NewLordarenDataWorker = NewInterServicesDataWorker.NewInstance()

			Dim newCollection As AnalytiqueProduitMuseCollection = NewInstance()

			' This pairs with DisconnectDataProcessingEvents after the fill; any change to the
			' arguments here must be mirrored there.
			ConnectDataProcessingEvents(newCollection, itemSource, handler)

			' Filters by accounting, establishment and product only, so every analytic section of
			' that product is returned.
			Dim resultSet As DataTable = itemSource.GetDataTable(
				  handler,
				  CommandType.StoredProcedure,
				  "muse.sp_getcol_MS_VAP_Produit",
				  New SqlParameter("@CdComptabilite", compta.IdComptabilite),
				  New SqlParameter("@COETAB", options.MuseCodeEtablissement),
				  New SqlParameter("@COPROD", identifiantTechnique))

			' A Nothing table makes the method return Nothing, whereas a table without rows still
			' goes through Fill. Callers must handle both outcomes.
			If (resultSet Is Nothing) Then
				newCollection = Nothing
			Else
				newCollection.Fill(True, resultSet)
			End If

			DisconnectDataProcessingEvents(newCollection, itemSource, handler)

			Return newCollection
		End Function

#End Region

	End Class

End Namespace
