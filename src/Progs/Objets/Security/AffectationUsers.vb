Imports GallaTor.Objets.Core
Imports GallaTor.FastSerializer
Imports GallaTor.Extensions.StringExtensions
Imports System.Runtime.Serialization
Imports Lordaren.Data
Imports Microsoft.Data.SqlClient

Namespace Progs.Objets.Security

''' <summary>
''' Affectation d'un utilisateur enregistré à un profil
''' </summary>
<Serializable()>
Public NotInheritable Class AffectationUsers
	Inherits DataEntity

	''' <summary>
	''' Profile code, read from column CdProfil.
	''' </summary>
	Private _IdProfil As Integer
	''' <summary>
	''' Registered user code, read from column CdUser.
	''' </summary>
	Private _IdUser As Integer

#Region "Constructeur"

	''' <summary>
	''' Private, so assignments are obtained through AffectationUsersCollection rather than built by
	''' callers.
	''' </summary>
	Private Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer)
		MyBase.New(dRow, rowPosition)
	End Sub

	Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
		MyBase.New(info, context)
	End Sub

	''' <summary>
	''' Only delegates; both codes are carried by the fast serializer overrides below.
	''' </summary>
	<System.Security.SecurityCritical()>
	Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
		MyBase.GetObjectData(info, context)
	End Sub

	''' <summary>
	''' Base data first, then profile, then user; InternalDeserializeOwnedData must read them in the
	''' same order.
	''' </summary>
	Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As SerializationWriter, ByVal context As Object)
		ArgumentNullException.ThrowIfNull(writer, NameOf(writer))
		MyBase.InternalSerializeOwnedData(writer, context)
		writer.WriteOptimized(_IdProfil)
		writer.WriteOptimized(_IdUser)
	End Sub

	''' <summary>
	''' Reads must mirror the write: both fields are Int32, so a swap would not fail but would
	''' silently exchange profile and user.
	''' </summary>
	Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As SerializationReader, ByVal context As Object)
		ArgumentNullException.ThrowIfNull(reader, NameOf(reader))
		MyBase.InternalDeserializeOwnedData(reader, context)
		_IdProfil = reader.ReadOptimizedInt32
		_IdUser = reader.ReadOptimizedInt32
	End Sub

#End Region

#Region "Implements MyBase"

	Public Overrides ReadOnly Property IdentiteEntiteMetier() As String
		Get
			' Profile first, then user: profile 12 and user 40 give "12/40".
			Return "{0}/{1}".ToFormatInvariant(_IdProfil, _IdUser)
		End Get
	End Property

	Public Overrides ReadOnly Property TypeEntiteMetier As String
		Get
			Return "Affectation d'un utilisateur"
		End Get
	End Property

	Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)
		ArgumentNullException.ThrowIfNull(dRow, NameOf(dRow))
		' CInt fails on DBNull, so both codes must come back filled from the procedures.
		_IdProfil = CInt(dRow("CdProfil"))
		_IdUser = CInt(dRow("CdUser"))
	End Sub

	''' <summary>
	''' Une affectation n'a pas de lecture propre : elle est relue avec la collection.
	''' </summary>
	Protected Overrides ReadOnly Property ReloadDataRow() As DataRow
		Get
			Me.ThrowNoReloadSupportException()
			Return Nothing
		End Get
	End Property

#End Region

	Public ReadOnly Property IdProfil() As Integer
		Get
			Return _IdProfil
		End Get
	End Property

	Public ReadOnly Property IdUser() As Integer
		Get
			Return _IdUser
		End Get
	End Property

End Class

''' <summary>
''' Affectations utilisateurs / profils : les utilisateurs d'un profil ou les profils d'un utilisateur
''' </summary>
<Serializable()>
Public NotInheritable Class AffectationUsersCollection
	Inherits BaseDataEntityCollection(Of AffectationUsers)

	Private Sub New()
		MyBase.New()
	End Sub

	Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
		MyBase.New(info, context)
	End Sub

	<System.Security.SecurityCritical()>
	Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
		MyBase.GetObjectData(info, context)
	End Sub

	Public Shared Function NewInstance() As AffectationUsersCollection
		Return New AffectationUsersCollection
	End Function

	''' <summary>Profils de l'utilisateur ; Nothing quand la requête ne rend pas de table</summary>
	Public Shared Function Load(ByVal user As RegisteredUser) As AffectationUsersCollection
		ArgumentNullException.ThrowIfNull(user, NameOf(user))
		' A null user fails before any query; only the user code filters the rows.
		Return InternalLoad("progs.sp_getcol_AUTH_PROFILS_USERS_User", New SqlParameter("@CdUser", user.IdUser))
	End Function

	''' <summary>Utilisateurs du profil ; Nothing quand la requête ne rend pas de table</summary>
	Public Shared Function Load(ByVal prof As Profil) As AffectationUsersCollection
		ArgumentNullException.ThrowIfNull(prof, NameOf(prof))
		' Same procedure family as above, filtered by the profile code instead.
		Return InternalLoad("progs.sp_getcol_AUTH_PROFILS_USERS_Profil", New SqlParameter("@CdProfil", prof.IdProfil))
	End Function

	''' <summary>
	''' Takes exactly one SqlParameter, unlike the ParamArray form in AffectationDroitCollection, so
	''' a second filter means changing this signature.
	''' </summary>
	Private Shared Function InternalLoad(ByVal cmdText As String, ByVal param As SqlParameter) As AffectationUsersCollection
		Dim dt As DataTable = NewEdeDataWorker.NewInstance().GetDataTable(Nothing, CommandType.StoredProcedure, cmdText, param)
		' No table gives Nothing rather than an empty collection, which keeps a failed read apart
		' from a user or profile with no assignment.
		If dt Is Nothing Then Return Nothing
		Dim rtn As AffectationUsersCollection = NewInstance()
		' The collection is returned even when the table has no rows.
		rtn.Fill(True, dt)
		Return rtn
	End Function

End Class

End Namespace
