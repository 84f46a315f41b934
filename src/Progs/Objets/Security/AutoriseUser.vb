' Represents a registered application user as a persistent data entity, filled from a database row
' or restored by the fast serializer, with property-grid properties that raise change
' notifications. The user's own organisme is kept as a code and resolved on every read. The
' allowed organismes are held as a collection built during the fill. Profile assignments are
' loaded from the database on first access. Shared lookups by Windows identity or by id go through
' two dictionaries of all users, each loaded once on first use and then reused;
' RegisteredUserCollection runs the stored procedures that return user lists, and both
' dictionaries are built from its full load.
Imports GallaTor.Objets.Core
Imports GallaTor.FastSerializer
Imports System.Text
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports GallaTor.Extensions.StringExtensions
Imports GallaTor.Data
Imports Lordaren.InterServices.Objets
Imports Lordaren.Data
Imports Lordaren.Core.Data
Imports Microsoft.Data.SqlClient

Namespace Progs.Objets.Security

<Serializable()>
Public NotInheritable Class RegisteredUser
	Inherits DataEntity

#Region "Constructeur"

	''' <summary>
	''' A new non-persistent user starts with an empty allowed-organismes collection, so
	''' AllowedOrganismesText can iterate it before any fill.
	''' </summary>
	Public Sub New()
		_AllowedOrganismes = OrganismeCollection.NewInstance()
	End Sub

	''' <summary>
	''' Creation d'un objet ayant le status d'Objet Persistant
	''' </summary>
	''' <param name="dRow"></param>
	''' <param name="rowPosition"></param>
	''' <remarks></remarks>
	Private Sub New(ByVal dRow As System.Data.DataRow, ByVal rowPosition As Integer)
		' _AllowedOrganismes is not created here; FillEntityFromDataRow creates it when it fills
		' the entity from a row.
		MyBase.New(dRow, rowPosition)
	End Sub

#End Region

#Region "FastSerializer support"

	Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
		MyBase.New(info, context)
	End Sub

	<System.Security.SecurityCritical()>
	Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
		MyBase.GetObjectData(info, context)
	End Sub

	''' <summary>
	''' Serialisation des données de l'objet pour le remoting
	''' </summary>
	''' <param name="writer"></param>
	''' <remarks></remarks>
	Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As SerializationWriter, ByVal context As Object)

		ArgumentNullException.ThrowIfNull(writer, NameOf(writer))

		' Base entity data is written first, and InternalDeserializeOwnedData reads it back first
		' in the same way.
		MyBase.InternalSerializeOwnedData(writer, context)

		' Fields are written in a fixed order that InternalDeserializeOwnedData reads back one for
		' one; adding, removing or reordering a field here needs the same change there, or every
		' following value lands in the wrong field.
		writer.Write(_Active)
		writer.WriteOptimized(_WindowsIdentity)
		writer.WriteOptimized(_Domaine)
		writer.WriteOptimized(_NomCourt)
		writer.WriteOptimized(_Nom)
		writer.WriteOptimized(_Prenom)
		writer.WriteOptimized(_CdOrganisme)
		writer.WriteObject(_AllowedOrganismes)
		writer.WriteOptimized(_Courriel)
		writer.WriteOptimized(_IdentifiantOctagri)
		' The profile-loaded flag travels with the collection, so a copy whose profiles were
		' already loaded does not query the database again on its first Profils read.
		writer.Write(_Loaded_Profils)
		writer.WriteObject(_Profils)

	End Sub

	''' <summary>
	''' Deserialisation des données de l'objet
	''' </summary>
	''' <param name="reader"></param>
	''' <remarks></remarks>
	Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As SerializationReader, ByVal context As Object)

		ArgumentNullException.ThrowIfNull(reader, NameOf(reader))

		MyBase.InternalDeserializeOwnedData(reader, context)

		With reader
			' Read order mirrors the writer: a boolean, six strings, the organisme collection, two
			' strings, the flag and the profile collection.
			_Active = .ReadBoolean
			_WindowsIdentity = .ReadOptimizedString
			_Domaine = .ReadOptimizedString
			_NomCourt = .ReadOptimizedString
			_Nom = .ReadOptimizedString
			_Prenom = .ReadOptimizedString
			_CdOrganisme = .ReadOptimizedString
			' ReadObject returns Object, so these casts need the writer to have stored exactly
			' these collection types; another type makes CType throw InvalidCastException.
			_AllowedOrganismes = CType(.ReadObject, OrganismeCollection)
			_Courriel = .ReadOptimizedString
			_IdentifiantOctagri = .ReadOptimizedString
			_Loaded_Profils = .ReadBoolean
			_Profils = CType(.ReadObject, AffectationUsersCollection)
		End With

	End Sub

#End Region

#Region " ToString "

	Public Overrides Function ToString() As String

		' Trim removes the leading or trailing space the format leaves when the name or the first
		' name is empty.
		Return "{0} {1}".ToFormatInvariant(_Nom, _Prenom).Trim

	End Function

#End Region

#Region "Implements MyBase"

	''' <summary>Propriété statique et globale à l'application de suivi de l'objet métier</summary>
	<Browsable(False)>
	Public Overrides ReadOnly Property IdentiteEntiteMetier() As String
		Get
			' Falls back to N/A when no primary key value has been set on the entity.
			If DatabasePrimaryKeyValue IsNot Nothing Then
				Return DatabasePrimaryKeyValue.ToString
			Else
				Return "N/A"
			End If
		End Get
	End Property

	<Browsable(False)>
	Public Overrides ReadOnly Property TypeEntiteMetier As String
		Get
			Return "Utilisateur enregistré"
		End Get
	End Property

	''' <summary>
	''' Rempli les propriétés de l'objet concerné par la valeur de la drow
	''' </summary>
	''' <param name="dRow"></param>
	''' <remarks>A l'usage des objets persistants uniquement</remarks>
	Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)

		ArgumentNullException.ThrowIfNull(dRow, NameOf(dRow))

		' Column names are collected so that optional columns can be tested before reading; only
		' IdentifiantOctagri is read this way, and every other column must be present or the
		' DataRow indexer throws.
		Dim columnList As New HashSet(Of String)
		For Each col As DataColumn In dRow.Table.Columns
			columnList.Add(col.ColumnName)
		Next

		' The collection is recreated on each fill, so a refill from another row does not append
		' to organismes from an earlier one.
		_AllowedOrganismes = OrganismeCollection.NewInstance()

		' CInt needs a value convertible to Integer; a DBNull in IdUser or Active makes the
		' conversion throw.
		Me.SetObjectDatabasePrimaryKeyValue(CInt(dRow("IdUser")))
		Me._Active = CBool(dRow("Active"))
		' Identity, domain, short name and name are stored uppercased, matching what their getters
		' return. DBNull.ToString yields an empty string, so a null in these text columns also
		' ends up empty.
		Me._WindowsIdentity = dRow("WindowsIdentity").ToString.ToUpperInvariant
		Me._Domaine = If(dRow.IsNull("Domaine"), String.Empty, dRow("Domaine").ToString.ToUpperInvariant)
		Me._NomCourt = dRow("NomCourt").ToString.ToUpperInvariant
		Me._Nom = dRow("Nom").ToString.ToUpperInvariant
		Me._Prenom = dRow("Prenom").ToString
		Me._CdOrganisme = dRow("CdOrganisme").ToString

		'Organismes autorisés
		Dim dOrg As String() = dRow("AllowedOrganismes").ToString.Split(";"c)
		' The column holds organisme codes separated by semicolons; for example "A;B" gives two
		' lookups through Organisme.GetOrganisme. An empty value still splits into one empty code,
		' which is looked up like any other, and the result is added as returned.
		For Each org As String In dOrg
			_AllowedOrganismes.Add(Lordaren.InterServices.Objets.Organisme.GetOrganisme(org))
		Next

		Me._Courriel = dRow("Courriel").ToString

		' Rows from procedures that do not return IdentifiantOctagri leave it empty instead of
		' failing on the missing column.
		If columnList.Contains("IdentifiantOctagri") Then
			_IdentifiantOctagri = If(dRow.IsNull("IdentifiantOctagri"), String.Empty, dRow("IdentifiantOctagri").ToString())
		Else
			_IdentifiantOctagri = String.Empty
		End If

		' Profiles are not read here; clearing the flag makes the first Profils access load them
		' from the database.
		_Loaded_Profils = False
	End Sub

	''' <summary>
	''' Retourne la ligne de données de l'objet persistant
	''' </summary>
	Protected Overrides ReadOnly Property ReloadDataRow() As DataRow
		Get
			' Re-reads the current row by primary key through ReadData and its single-user stored
			' procedure.
			Return RegisteredUser.ReadData(IdUser)
		End Get
	End Property

#End Region

#Region " Structure de l'enregistrement en base"

	''' <summary>Clé primaire de l'enregistrement en base</summary>
	<EditorBrowsable()>
	Public ReadOnly Property IdUser() As Integer
		Get
			Return CType(DatabasePrimaryKeyValue, Integer)
		End Get
	End Property

	''' <summary>Active</summary>
	<Category("Structure données"), DisplayName("Compte actif"),
	 [ReadOnly](True), Browsable(True)>
	Public Property Active() As Boolean
		Get
			Return _Active
		End Get
		Set(value As Boolean)
			' Change notifications are raised only when the value differs.
			If Not Equals(_Active, value) Then
				OnPropertyChanging(NameOf(Active))
				_Active = value
				OnPropertyChanged(NameOf(Active))
			End If
		End Set
	End Property
	Private _Active As Boolean

	''' <summary>Identité Windows (via le netbios)</summary>
	<Category("Structure données"), DisplayName("Identité Windows"),
	 [ReadOnly](True), Browsable(True)>
	Public Property WindowsIdentity() As String
		Get
			' The getter returns uppercase text and an empty string for Nothing, while the setter
			' stores and compares the raw value. Assigning "abc" over a stored "ABC" therefore
			' raises change notifications although the getter result does not change.
			If _WindowsIdentity IsNot Nothing Then
				Return _WindowsIdentity.ToUpperInvariant
			End If
			Return String.Empty
		End Get
		Set(value As String)
			If Not Equals(_WindowsIdentity, value) Then
				OnPropertyChanging(NameOf(WindowsIdentity))
				_WindowsIdentity = value
				OnPropertyChanged(NameOf(WindowsIdentity))
			End If
		End Set
	End Property
	Private _WindowsIdentity As String

	''' <summary>Domaine</summary>
	<Category("Structure données"), DisplayName("Domaine"),
	 [ReadOnly](True), Browsable(True)>
	Public Property Domaine() As String
		Get
			' Same read rule as WindowsIdentity, as are NomCourt and Nom below: uppercase on read,
			' empty for Nothing.
			If _Domaine IsNot Nothing Then
				Return _Domaine.ToUpperInvariant
			End If
			Return String.Empty
		End Get
		Set(value As String)
			If Not Equals(_Domaine, value) Then
				OnPropertyChanging(NameOf(Domaine))
				_Domaine = value
				OnPropertyChanged(NameOf(Domaine))
			End If
		End Set
	End Property
	Private _Domaine As String

	''' <summary>NomCourt</summary>
	<Category("Structure données"), DisplayName("Identité Chambre"),
	 [ReadOnly](True), Browsable(True)>
	Public Property NomCourt() As String
		Get
			If _NomCourt IsNot Nothing Then
				Return _NomCourt.ToUpperInvariant
			End If
			Return String.Empty
		End Get
		Set(value As String)
			If Not Equals(_NomCourt, value) Then
				OnPropertyChanging(NameOf(NomCourt))
				_NomCourt = value
				OnPropertyChanged(NameOf(NomCourt))
			End If
		End Set
	End Property
	Private _NomCourt As String

	''' <summary>Nom</summary>
	<Category("Structure données"), DisplayName("Nom"),
	 [ReadOnly](True), Browsable(True)>
	Public Property Nom() As String
		Get
			If _Nom IsNot Nothing Then
				Return _Nom.ToUpperInvariant
			End If
			Return String.Empty
		End Get
		Set(value As String)
			If Not Equals(_Nom, value) Then
				OnPropertyChanging(NameOf(Nom))
				_Nom = value
				OnPropertyChanged(NameOf(Nom))
			End If
		End Set
	End Property
	Private _Nom As String

	''' <summary>Prenom</summary>
	<Category("Structure données"), DisplayName("Prénom"),
	 [ReadOnly](True), Browsable(True)>
	Public Property Prenom() As String
		Get
			' Unlike the fields above, the first name is returned exactly as stored, with its case
			' kept and possibly Nothing.
			Return _Prenom
		End Get
		Set(value As String)
			If Not Equals(_Prenom, value) Then
				OnPropertyChanging(NameOf(Prenom))
				_Prenom = value
				OnPropertyChanged(NameOf(Prenom))
			End If
		End Set
	End Property
	Private _Prenom As String

	<Browsable(False)>
	Public Property Organisme() As Organisme
		Get
			' Only the code is stored; each read resolves it again through Organisme.GetOrganisme,
			' so the result always follows that lookup rather than a cached object.
			Return Lordaren.InterServices.Objets.Organisme.GetOrganisme(_CdOrganisme)
		End Get
		Set(value As Organisme)
			' Nothing is stored as an empty code. The four named properties all derive from
			' _CdOrganisme, so one change notifies each of them. A new object with the same
			' IdOrganisme raises nothing.
			Dim newValue As String = If(value Is Nothing, String.Empty, value.IdOrganisme)
			If Not Equals(_CdOrganisme, newValue) Then
				OnPropertyChanging(NameOf(CodeOrganisme), NameOf(Organisme), NameOf(LibelleOrganismeNomCourt), NameOf(LibelleOrganismeNomLong))
				_CdOrganisme = newValue
				OnPropertyChanged(NameOf(CodeOrganisme), NameOf(Organisme), NameOf(LibelleOrganismeNomCourt), NameOf(LibelleOrganismeNomLong))
			End If
		End Set
	End Property
	Public ReadOnly Property CodeOrganisme() As String
		Get
			Return _CdOrganisme
		End Get
	End Property
	<Category("Structure données"), DisplayName("Organisme (nom court)"),
	 [ReadOnly](True), Browsable(True)>
	Public ReadOnly Property LibelleOrganismeNomCourt() As String
		Get
			' Organisme is read twice here, which means two lookups of the code on each call.
			If Organisme IsNot Nothing Then
				Return Organisme.LibelleCourt
			End If
			Return String.Empty
		End Get
	End Property
	<Category("Structure données"), DisplayName("Organisme (nom long)"),
	 [ReadOnly](True), Browsable(True)>
	Public ReadOnly Property LibelleOrganismeNomLong() As String
		Get
			If Organisme IsNot Nothing Then
				Return Organisme.LibelleLong
			End If
			Return String.Empty
		End Get
	End Property
	''' <summary>Code de l'organisme d'appartenance</summary>
	Private _CdOrganisme As String

	''' <summary>Organismes autorisés</summary>
	<Category("Structure données"), DisplayName("Liste organismes auxquels il a droit d'accès"),
	 [ReadOnly](True), Browsable(True)>
	Public ReadOnly Property AllowedOrganismes() As OrganismeCollection
		Get
			Return _AllowedOrganismes
		End Get
	End Property
	<Category("Structure données"), DisplayName("Organismes d'accès (affichage)"),
	 [ReadOnly](True), Browsable(True)>
	Public ReadOnly Property AllowedOrganismesText() As String
		Get
			' Joins the codes with semicolons: each code gets a trailing ";", then a "§" is
			' appended and ";§" removed to drop the last separator. For codes A and B, "A;B;"
			' becomes "A;B;§" and then "A;B". An empty collection gives an empty string.
			Dim strOrg As New StringBuilder
			For Each org As Organisme In _AllowedOrganismes
				strOrg.Append(org.IdOrganisme & ";")
			Next
			If strOrg.Length > 0 Then
				strOrg.Append("§"c)
				strOrg = strOrg.Replace(";§", "")
			End If
			Return strOrg.ToString
		End Get
	End Property
	Private _AllowedOrganismes As OrganismeCollection

	''' <summary>Courriel</summary>
	<Category("Structure données"), DisplayName("Courriel"),
	 [ReadOnly](True), Browsable(True)>
	Public Property Courriel() As String
		Get
			Return _Courriel
		End Get
		Set(value As String)
			If Not Equals(_Courriel, value) Then
				OnPropertyChanging(NameOf(Courriel))
				_Courriel = value
				OnPropertyChanged(NameOf(Courriel))
			End If
		End Set
	End Property
	Private _Courriel As String

	''' <summary>Identifiant Octagri</summary>
	<Category("Structure données"), DisplayName("Identifiant Octagri"),
	 [ReadOnly](True), Browsable(True)>
	Public Property IdentifiantOctagri() As String
		Get
			Return _IdentifiantOctagri
		End Get
		Set(value As String)
			If Not Equals(_IdentifiantOctagri, value) Then
				OnPropertyChanging(NameOf(IdentifiantOctagri))
				_IdentifiantOctagri = value
				OnPropertyChanged(NameOf(IdentifiantOctagri))
			End If
		End Set
	End Property
	Private _IdentifiantOctagri As String


#End Region

#Region "Palette TreeView"

	<Browsable(False)>
	Public ReadOnly Property EstUtilise As Boolean
		Get
			' Each read runs the IsUsed stored procedure, so evaluating this property costs a
			' database round trip every time.
			Return IsUsed(Me)
		End Get
	End Property

#End Region

#Region "Profils"

	''' <summary>Profils associés à l'utilisateur</summary>
	<Category("Profils"), DisplayName("Liste des profils"),
	[ReadOnly](True), Browsable(True)>
	Public ReadOnly Property Profils As AffectationUsersCollection
		Get
			' Loads the assignments on first access only; later reads return the same collection
			' until ReloadProfils clears the flag.
			Me.LoadRelatedProfils()
			Return _Profils
		End Get
	End Property
	Private _Loaded_Profils As Boolean
	Private _Profils As AffectationUsersCollection
	''' <summary>Nombre de profils associés</summary>
	<Browsable(False)>
	Public ReadOnly Property NombreProfils As Integer
		Get
			' Reading Profils triggers the lazy load, so the first count may query the database; a
			' held Nothing collection counts as 0.
			Return If(Profils Is Nothing, 0, Profils.Count)
		End Get
	End Property

	Public Sub ReloadProfils()
		' Clearing the flag first forces LoadRelatedProfils to replace the current collection with
		' a fresh load.
		_Loaded_Profils = False
		LoadRelatedProfils()
	End Sub
	Private Sub LoadRelatedProfils()
		If Not _Loaded_Profils Then
			' Notifications bracket the load for both Profils and NombreProfils, since the count
			' derives from the collection. A Nothing result becomes an empty collection. If Load
			' throws, the flag stays False and the next access tries again.
			OnPropertyChanging(NameOf(Profils), NameOf(NombreProfils))
			_Profils = AffectationUsersCollection.Load(Me)
			If _Profils Is Nothing Then _Profils = AffectationUsersCollection.NewInstance()
			_Loaded_Profils = True
			OnPropertyChanged(NameOf(Profils), NameOf(NombreProfils))
		End If
	End Sub

#End Region

#Region " Shared methods "

	''' <summary>
	''' Lit les données concernant l'utilisateur
	''' </summary>
	''' <param name="idUser"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Shared Function ReadData(
	 ByVal idUser As Integer) As DataRow

		Dim cmdText = "progs.sp_get_AUTH_USERS"
		Dim params = New SqlParameter() _
					{New SqlParameter("@IdUser", idUser)}
		Return NewEdeDataWorker.NewInstance.GetDataRow(CommandType.StoredProcedure, cmdText, params)

	End Function

	''' <summary>
	''' Vérifie si l'utilisateur est utilisé dans la gestion interne des profils
	''' </summary>
	''' <param name="util"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Shared Function IsUsed(ByVal util As RegisteredUser) As Boolean
		ArgumentNullException.ThrowIfNull(util, NameOf(util))
		Dim params = New SqlParameter() _
				{New SqlParameter("@CdUser", util.IdUser)}

		Dim cmdText = "progs.sp_getused_AUTH_USERS"
		' The procedure returns a count of references to the user; any positive value means the
		' user is in use.
		Dim used As Integer = CInt(NewEdeDataWorker.NewInstance.ExecuteScalar(CommandType.StoredProcedure, cmdText, params))

		Return (used > 0)
	End Function

	''' <summary>
	''' Vérifie si l'identifiant Windows existe en base de données
	''' </summary>
	''' <param name="util"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Shared Function IdExists(ByVal util As RegisteredUser) As Boolean
		ArgumentNullException.ThrowIfNull(util, NameOf(util))
		' Values come from the getters, so identity and short name are sent uppercased and as
		' empty strings rather than Nothing.
		Dim params = New SqlParameter() _
				{New SqlParameter("@WindowsIdentity", util.WindowsIdentity),
				 New SqlParameter("@NomCourt", util.NomCourt)}

		Dim cmdText = "progs.sp_getexists_AUTH_USERS"
		Dim Count As Integer = CInt(NewEdeDataWorker.NewInstance.ExecuteScalar(CommandType.StoredProcedure, cmdText, params))

		Return (Count > 0)
	End Function

	''' <summary>
	''' Vérifie si l'identifiant existe en base de données
	''' </summary>
	''' <param name="idUser"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Shared Function IdExists(ByVal idUser As Integer) As Boolean
		Dim params = New SqlParameter() _
				{New SqlParameter("@IdUser", idUser)}

		Dim cmdText = "progs.sp_getexists_AUTH_USERS_From_ID"
		Dim Count As Integer = CInt(NewEdeDataWorker.NewInstance.ExecuteScalar(CommandType.StoredProcedure, cmdText, params))

		Return (Count > 0)
	End Function

	''' <summary>
	''' Dictionnaire des utilisateurs par identité Windows, chargé à la première demande
	''' </summary>
	Private Shared ReadOnly Property DictionaryWinUser As RegisteredUserDictionaryWinUser
		Get
			' Built on first access from a full user load and then shared by every caller;
			' ResetDictionary is what clears it.
			If _DicRefUsers Is Nothing Then
				_DicRefUsers = RegisteredUserDictionaryWinUser.Load()
			End If
			Return _DicRefUsers
		End Get
	End Property
	Private Shared ReadOnly Property DictionaryID As RegisteredUser.RegisteredUserDictionaryID
		Get
			' The id dictionary runs its own full user load, separate from the identity
			' dictionary, and ResetDictionary does not clear it.
			If _DicRefUsersID Is Nothing Then
				_DicRefUsersID = RegisteredUser.RegisteredUserDictionaryID.Load()
			End If
			Return _DicRefUsersID
		End Get
	End Property
	Private Shared _DicRefUsers As RegisteredUserDictionaryWinUser
	Private Shared _DicRefUsersID As RegisteredUserDictionaryID
	''' <summary>
	''' Retourne un utilisateur référencé dans la base de données à partir de son nom de session
	''' </summary>
	'''<param name="windowsIdentity">Nom de session</param>
	'''<returns>L'utilisateur trouvé ou Nothing en cas d'échec</returns>
	''' <remarks>Permet de retrouver l'utilisateur pointé en base depuis son identifiant Windows</remarks>
	Public Shared Function GetUser(ByVal windowsIdentity As String) As RegisteredUser
		' The argument is normalised like the dictionary keys, trimmed and uppercased; for example
		' "  abc " becomes "ABC". A Nothing or empty name is left as is.
		If Not String.IsNullOrEmpty(windowsIdentity) Then windowsIdentity = windowsIdentity.Trim.ToUpperInvariant
		' Scans every cached user instead of looking up the key, so each call is one pass over the
		' dictionary.
		For Each util As RegisteredUser In DictionaryWinUser.Values
			' Matching is by the whole identity, trimmed as the cache keys are, as UserExists below
			' does; a Nothing name counts as empty.
			If util.WindowsIdentity.Trim() = windowsIdentity Then
				Return util
			End If
		Next
		Return Nothing
	End Function
	Public Shared Function GetUser(ByVal idUser As Integer) As RegisteredUser
		' Returns Nothing for an id missing from the cache, including users added to the database
		' after it was loaded.
		If Not DictionaryID.ContainsKey(idUser) Then
			Return Nothing
		End If
		Return DictionaryID.Item(idUser)
	End Function
	''' <summary>
	''' Vérifie si l'utilisateur est défini dans le système
	''' </summary>
	'''<param name="windowsIdentity">Nom de session</param>
	'''<returns>True si existe; False sinon</returns>
	Public Shared Function UserExists(ByVal windowsIdentity As String) As Boolean
		If Not String.IsNullOrEmpty(windowsIdentity) Then windowsIdentity = windowsIdentity.Trim.ToUpperInvariant
		' Looks up the normalised key directly; a Nothing name stays Nothing, and
		' Dictionary.ContainsKey throws ArgumentNullException for a Nothing key.
		Return DictionaryWinUser.ContainsKey(windowsIdentity)
	End Function
	Public Shared Function UserExists(ByVal idUser As Integer) As Boolean
		' Unlike the name overload, this asks the database, so it sees users created after the
		' cache was loaded.
		Return RegisteredUser.IdExists(idUser)
	End Function

	Private Shared Sub ResetDictionary()
		' Only the identity dictionary is cleared; the next DictionaryWinUser access reloads it,
		' while DictionaryID keeps its content.
		_DicRefUsers = Nothing
	End Sub

	<Serializable()>
	Private NotInheritable Class RegisteredUserDictionaryWinUser

		Inherits Dictionary(Of String, RegisteredUser)

#Region " Constructeurs "

		Private Sub New()
			MyBase.New()
		End Sub

		Public Sub New(ByVal queryResult As IEnumerable(Of RegisteredUser))
			MyBase.New()

			For Each curObject As RegisteredUser In queryResult
				' Keys are the trimmed, uppercased identity. If two users share one, for example
				' "ABC" and " abc", Dictionary.Add throws ArgumentException and the whole load
				' fails.
				Add(curObject.WindowsIdentity.Trim.ToUpperInvariant, curObject)
			Next
		End Sub

#End Region

#Region " Chargement des données "

		''' <summary>
		''' Récupère tous enregistrement sans utiliser de critères
		''' </summary>
		''' <returns></returns>
		''' <remarks>Ce dictionnaire est toujours chargé en intégralité puisqu'il est peu volumineux</remarks>
		Public Shared Function Load() As RegisteredUserDictionaryWinUser
			' Built from the complete user list returned by RegisteredUserCollection.Load.
			Return New RegisteredUserDictionaryWinUser(RegisteredUserCollection.Load())
		End Function

#End Region

#Region " FastSerializer support "

		Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)
		End Sub

		<System.Security.SecurityCritical()>
		Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.GetObjectData(info, context)
		End Sub

#End Region

	End Class
	<Serializable()>
	Private NotInheritable Class RegisteredUserDictionaryID

		Inherits Dictionary(Of Integer, RegisteredUser)

#Region " Constructeurs "

		Private Sub New()
			MyBase.New()
		End Sub

		Public Sub New(ByVal queryResult As IEnumerable(Of RegisteredUser))
			MyBase.New()

			For Each curObject As RegisteredUser In queryResult
				' Keyed by primary key; a repeated id makes Add throw and aborts the load.
				Add(curObject.IdUser, curObject)
			Next
		End Sub

#End Region

#Region " Chargement des données "

		''' <summary>
		''' Récupère tous enregistrement sans utiliser de critères
		''' </summary>
		''' <returns></returns>
		''' <remarks>Ce dictionnaire est toujours chargé en intégralité puisqu'il est peu volumineux</remarks>
		Public Shared Function Load() As RegisteredUserDictionaryID
			Return New RegisteredUserDictionaryID(RegisteredUserCollection.Load())
		End Function

#End Region

#Region " FastSerializer support "

		Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)
		End Sub

		<System.Security.SecurityCritical()>
		Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.GetObjectData(info, context)
		End Sub

#End Region

	End Class

#End Region

End Class

#Region " Collection "

<Serializable()>
Public NotInheritable Class RegisteredUserCollection

	Inherits BaseDataEntityCollection(Of RegisteredUser)

#Region "Constructeurs"

	''' <summary>
	''' Constructeur de la collection vide, utilisé en interne lors des clonages ou deserialisations
	''' </summary>
	''' <remarks></remarks>
	Private Sub New()
		MyBase.New()
	End Sub

	Public Shared Function NewInstance() As RegisteredUserCollection
		Return New RegisteredUserCollection
	End Function

	Public Shared Function NewInstance(ByVal queryResult As IEnumerable(Of RegisteredUser)) As RegisteredUserCollection

		Dim list As RegisteredUserCollection = NewInstance()
		list.InitializeCollection(queryResult)

		Return list

	End Function

#End Region

#Region " FastSerializer support "

	Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
		MyBase.New(info, context)
	End Sub

	<System.Security.SecurityCritical()>
	Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
		MyBase.GetObjectData(info, context)
	End Sub

#End Region

#Region " Chargement des données "

	''' <summary>
	''' Every Load overload delegates to a private loader. Each loader creates a data worker,
	''' attaches the optional progress handler, runs a stored procedure, fills the collection and
	''' detaches.
	''' </summary>
	Public Shared Function Load() As RegisteredUserCollection
		Return LoadAll(Nothing)
	End Function
	Public Shared Function Load(ByVal handler As EventHandler(Of DataProcessingEventArgs)) As RegisteredUserCollection
		Return LoadAll(handler)
	End Function

	Public Shared Function Load(ByVal prof As Profil) As RegisteredUserCollection
		Return LoadFromProfil(prof, Nothing)
	End Function
	Public Shared Function Load(ByVal prof As Profil, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As RegisteredUserCollection
		Return LoadFromProfil(prof, handler)
	End Function

	Public Shared Function LoadDispoForProfil(ByVal prof As Profil) As RegisteredUserCollection
		Return InternalLoadDispoForProfil(prof, Nothing)
	End Function
	Public Shared Function LoadDispoForProfil(ByVal prof As Profil, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As RegisteredUserCollection
		Return InternalLoadDispoForProfil(prof, handler)
	End Function

	''' <summary>
	''' Charge tous les utilisateurs enregistrés
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Shared Function LoadAll(handler As EventHandler(Of DataProcessingEventArgs)) As RegisteredUserCollection

		Dim dp As NewLordarenDataWorker = NewEdeDataWorker.NewInstance()
		Dim rtn As RegisteredUserCollection = NewInstance()
		ConnectDataProcessingEvents(rtn, dp, handler)

		Dim cmdText As String = "progs.sp_getcol_AUTH_USERS_All"
		Dim dt As DataTable = dp.GetDataTable(handler, CommandType.StoredProcedure, cmdText)
		' Callers get Nothing, not an empty collection, when the worker returns no table.
		If dt Is Nothing Then
			rtn = Nothing
		Else
			rtn.Fill(True, dt)
		End If

		' Detachment runs on both the table and the no-table paths, after rtn may have been set to
		' Nothing.
		DisconnectDataProcessingEvents(rtn, dp, handler)
		Return rtn

	End Function

	''' <summary>
	''' Charge les utilisateurs du profil concerné
	''' </summary>
	''' <param name="prof"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Shared Function LoadFromProfil(prof As Profil, handler As EventHandler(Of DataProcessingEventArgs)) As RegisteredUserCollection

		ArgumentNullException.ThrowIfNull(prof, NameOf(prof))

		Dim dp As NewLordarenDataWorker = NewEdeDataWorker.NewInstance()
		Dim rtn As RegisteredUserCollection = NewInstance()
		ConnectDataProcessingEvents(rtn, dp, handler)

		' Same flow as LoadAll, with the profile's IdProfil sent as @CdProfil.
		Dim cmdText As String = "progs.sp_getcol_AUTH_USERS_Profil"
		Dim params = New SqlParameter() _
						{New SqlParameter("@CdProfil", prof.IdProfil)}
		Dim dt As DataTable = dp.GetDataTable(handler, CommandType.StoredProcedure, cmdText, params)
		If dt Is Nothing Then
			rtn = Nothing
		Else
			rtn.Fill(True, dt)
		End If

		DisconnectDataProcessingEvents(rtn, dp, handler)
		Return rtn

	End Function

	Private Shared Function InternalLoadDispoForProfil(prof As Profil, handler As EventHandler(Of DataProcessingEventArgs)) As RegisteredUserCollection

		ArgumentNullException.ThrowIfNull(prof, NameOf(prof))

		Dim dp As NewLordarenDataWorker = NewEdeDataWorker.NewInstance()
		Dim rtn As RegisteredUserCollection = NewInstance()
		ConnectDataProcessingEvents(rtn, dp, handler)

		' Same flow and parameter as LoadFromProfil with a different procedure, returning Nothing
		' when no table comes back.
		Dim cmdText As String = "progs.sp_getcol_AUTH_USERS_DisponibleProfil"
		Dim params = New SqlParameter() _
						{New SqlParameter("@CdProfil", prof.IdProfil)}
		Dim dt As DataTable = dp.GetDataTable(handler, CommandType.StoredProcedure, cmdText, params)
		If dt Is Nothing Then
			rtn = Nothing
		Else
			rtn.Fill(True, dt)
		End If

		DisconnectDataProcessingEvents(rtn, dp, handler)
		Return rtn

	End Function
#End Region

End Class

#End Region

End Namespace
