Imports GallaTor.Objets.Core
Imports GallaTor.FastSerializer
Imports GallaTor.Extensions.StringExtensions
Imports System.Runtime.Serialization
Imports Lordaren.Data
Imports Microsoft.Data.SqlClient

Namespace Progs.Objets.Security

''' <summary>
''' Droit (type de droit d'une application) accordé à un profil
''' </summary>
<Serializable()>
Public NotInheritable Class AffectationDroit
	Inherits DataEntity

	''' <summary>
	''' Profile code, read from column CdProfil.
	''' </summary>
	Private _IdProfil As Integer
	''' <summary>
	''' Right type code, kept as text, unlike the two integer codes.
	''' </summary>
	Private _IdTypeDroit As String
	''' <summary>
	''' Application code; with the right type it forms the pair that Load(TypeDroit) sends as
	''' parameters.
	''' </summary>
	Private _CdApplication As Integer

#Region "Constructeur"

	''' <summary>
	''' Private, so instances are obtained through AffectationDroitCollection rather than built by
	''' callers.
	''' </summary>
	Private Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer)
		MyBase.New(dRow, rowPosition)
	End Sub

	Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
		MyBase.New(info, context)
	End Sub

	''' <summary>
	''' Only delegates: the three fields are not added to info here, they travel through the fast
	''' serializer overrides below.
	''' </summary>
	<System.Security.SecurityCritical()>
	Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
		MyBase.GetObjectData(info, context)
	End Sub

	''' <summary>
	''' The base data is written first, then profile, right type and application;
	''' InternalDeserializeOwnedData reads them back in exactly this order and type, so both methods
	''' must change together.
	''' </summary>
	Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As SerializationWriter, ByVal context As Object)
		ArgumentNullException.ThrowIfNull(writer, NameOf(writer))
		MyBase.InternalSerializeOwnedData(writer, context)
		writer.WriteOptimized(_IdProfil)
		writer.WriteOptimized(_IdTypeDroit)
		writer.WriteOptimized(_CdApplication)
	End Sub

	''' <summary>
	''' Mirror of the write: swapping two reads would take the right type string where an Int32 was
	''' written and misread the rest of the stream.
	''' </summary>
	Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As SerializationReader, ByVal context As Object)
		ArgumentNullException.ThrowIfNull(reader, NameOf(reader))
		MyBase.InternalDeserializeOwnedData(reader, context)
		_IdProfil = reader.ReadOptimizedInt32
		_IdTypeDroit = reader.ReadOptimizedString
		_CdApplication = reader.ReadOptimizedInt32
	End Sub

#End Region

#Region "Implements MyBase"

	Public Overrides ReadOnly Property IdentiteEntiteMetier() As String
		Get
			' The order is profile, application, right type, not the declaration order: profile 5,
			' application 3 and right "LECT" give "5/3/LECT".
			Return "{0}/{1}/{2}".ToFormatInvariant(_IdProfil, _CdApplication, _IdTypeDroit)
		End Get
	End Property

	Public Overrides ReadOnly Property TypeEntiteMetier As String
		Get
			Return "Droit d'un profil"
		End Get
	End Property

	Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)
		ArgumentNullException.ThrowIfNull(dRow, NameOf(dRow))
		' CInt fails on a DBNull or non-numeric value, so the procedures are expected to return
		' filled integer codes.
		_IdProfil = CInt(dRow("CdProfil"))
		' A DBNull right type becomes "" through ToString; the value is not trimmed.
		_IdTypeDroit = dRow("CdTypeDroit").ToString
		_CdApplication = CInt(dRow("CdApplication"))
	End Sub

	''' <summary>
	''' Un droit accordé n'a pas de lecture propre : il est relu avec la collection.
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

	Public ReadOnly Property IdTypeDroit() As String
		Get
			Return _IdTypeDroit
		End Get
	End Property

	Public ReadOnly Property CodeApplication() As Integer
		Get
			Return _CdApplication
		End Get
	End Property

End Class

''' <summary>
''' Droits accordés : les droits d'un profil ou les profils qui ont un type de droit
''' </summary>
<Serializable()>
Public NotInheritable Class AffectationDroitCollection
	Inherits BaseDataEntityCollection(Of AffectationDroit)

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

	Public Shared Function NewInstance() As AffectationDroitCollection
		Return New AffectationDroitCollection
	End Function

	''' <summary>Droits du profil ; Nothing quand la requête ne rend pas de table</summary>
	Public Shared Function Load(ByVal prof As Profil) As AffectationDroitCollection
		ArgumentNullException.ThrowIfNull(prof, NameOf(prof))
		' A null profile fails here, before any data worker is created.
		Return InternalLoad("progs.sp_getcol_AUTH_PROFILS_DROITS_Profil", New SqlParameter("@CdProfil", prof.IdProfil))
	End Function

	''' <summary>Profils ayant le type de droit ; Nothing quand la requête ne rend pas de table</summary>
	Public Shared Function Load(ByVal tyDroit As TypeDroit) As AffectationDroitCollection
		ArgumentNullException.ThrowIfNull(tyDroit, NameOf(tyDroit))
		' The right type is sent with its application code, matching the two-part key each entity
		' keeps.
		Return InternalLoad("progs.sp_getcol_AUTH_PROFILS_DROITS_TypeDroit",
							New SqlParameter("@CdTypeDroit", tyDroit.IdTypeDroit),
							New SqlParameter("@CdApplication", tyDroit.CodeApplication))
	End Function

	Private Shared Function InternalLoad(ByVal cmdText As String, ByVal ParamArray params As SqlParameter()) As AffectationDroitCollection
		' Nothing as handler means no progress callback; the parameters are handed on unchanged as
		' the procedure's parameters.
		Dim dt As DataTable = NewEdeDataWorker.NewInstance().GetDataTable(Nothing, CommandType.StoredProcedure, cmdText, params)
		' No table gives Nothing, not an empty collection, so callers can tell a failed read from
		' a profile with no rights.
		If dt Is Nothing Then Return Nothing
		Dim rtn As AffectationDroitCollection = NewInstance()
		' A collection is created and returned even when the table has no rows.
		rtn.Fill(True, dt)
		Return rtn
	End Function

End Class

End Namespace
