' Represents one rights type of an application, keyed by the pair of application code and id, and
' filled from a row read by stored procedure. The fast serializer writes and reads its fields in
' one fixed order, while standard serialization goes through the base class. Profile assignments
' load lazily on the first read of Profils or NombreProfils. Shared lookups use a dictionary keyed
' by UniqueId, built from TypeDroitCollection.Load on first use and dropped by ResetDictionary.
Imports Lordaren.Core.Data
Imports Lordaren.Data
Imports GallaTor.Data
Imports GallaTor.Objets.Core
Imports System.Runtime.Serialization
Imports GallaTor.Objets.Security
Imports Microsoft.Data.SqlClient
Imports System.Data

Namespace Progs.Objets.Security
<Serializable> _
Public NotInheritable Class TypeDroit
    Inherits DataEntity

    Private _IdTypeDroit, _Libelle As String
    ''' <summary>
    ''' Kept in step with _Application by both setters; it becomes 0 when Application is set to
    ''' Nothing.
    ''' </summary>
    Private _CdApplication As Integer
    Private _Application As LordarenApplication
    ''' <summary>
    ''' False until LoadRelatedProfils has run; it is reset on each refill from a row, so profiles
    ''' are then queried again.
    ''' </summary>
    Private _Loaded_Profils As Boolean
    Private _Profils As AffectationDroitCollection

#Region " Constructors "

    ''' <summary>
    ''' Default constuctor used by serialization
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Constuctor used by mapping
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer)
        MyBase.New(dRow, rowPosition)
    End Sub

    ''' <summary>
    ''' Name of constuctor is important
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Name of this sub is important
    ''' </summary>
    ''' <remarks></remarks>
    <System.Security.SecurityCritical> _
    Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

    ''' <summary>
    ''' The write order must match InternalDeserializeOwnedData exactly, after the base data.
    ''' Changing the order or adding a field on one side only misreads every later value.
    ''' </summary>
    Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As GallaTor.FastSerializer.SerializationWriter, ByVal context As Object)
        If writer Is Nothing Then Throw New ArgumentNullException("writer")
        MyBase.InternalSerializeOwnedData(writer, context)
        writer.WriteOptimized(_IdTypeDroit)
        writer.WriteOptimized(_CdApplication)
        ' The application object is written alongside its code, so deserializing does not call
        ' LordarenApplication.GetApplication.
        writer.WriteObject(_Application)
        writer.WriteOptimized(_Libelle)
        writer.Write(_Loaded_Profils)
        ' _Profils may be Nothing here if the profiles were never loaded. The loaded flag is
        ' written with it, so the lazy state survives the round trip.
        writer.WriteObject(_Profils)
    End Sub

    Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As GallaTor.FastSerializer.SerializationReader, ByVal context As Object)
        If reader Is Nothing Then Throw New ArgumentNullException("reader")
        MyBase.InternalDeserializeOwnedData(reader, context)
        With reader
            _IdTypeDroit = .ReadOptimizedString
            _CdApplication = .ReadOptimizedInt32
            _Application = DirectCast(.ReadObject, LordarenApplication)
            _Libelle = .ReadOptimizedString
            _Loaded_Profils = .ReadBoolean
            _Profils = DirectCast(.ReadObject, AffectationDroitCollection)
        End With
    End Sub

#End Region

#Region " Public Overrides "

    Public Overrides Function ToString() As String
        ' For example, id ADM and label Administration give "ADM - Administration". A Nothing
        ' field contributes an empty string.
        Return _IdTypeDroit & " - " & _Libelle
    End Function

    Public Overrides ReadOnly Property IdentiteEntiteMetier() As String
        Get
            ' The business identity is the combined application-and-id key, the same key the
            ' shared dictionary uses.
            Return UniqueId
        End Get
    End Property

    Public Overrides ReadOnly Property TypeEntiteMetier() As String
        Get
            Return "Type de droit"
        End Get
    End Property

    Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As System.Data.DataRow, ByVal rowPosition As Integer)

        If dRow Is Nothing Then Throw New ArgumentNullException("dRow")
        _IdTypeDroit = dRow.Item("IdTypeDroit").ToString()
        ' DirectCast needs the value boxed as Int32 exactly; DBNull or another numeric type throws
        ' InvalidCastException.
        _CdApplication = DirectCast(dRow.Item("CdApplication"), Int32)
        ' The application is resolved from its code at fill time, not read from the row.
        _Application = LordarenApplication.GetApplication(_CdApplication)
        _Libelle = dRow.Item("Libelle").ToString()

        _Loaded_Profils = False

    End Sub

    Protected Overrides ReadOnly Property ReloadDataRow() As System.Data.DataRow
        Get
            ' Re-reads the row by the current id and code, so after a CodeApplication change it
            ' reads the row for the new code.
            Return ReadData(_IdTypeDroit, _CdApplication)
        End Get
    End Property

#End Region

#Region " Public Properties "

    Public ReadOnly Property IdTypeDroit() As String
        Get
            Return _IdTypeDroit
        End Get
    End Property

    Public ReadOnly Property UniqueId() As String
        Get
            ' The application code comes first and the id second, the reverse of GetTypeDroit's
            ' parameter order.
            Return BaseUser.BuildUniqueId(_CdApplication, _IdTypeDroit)
        End Get
    End Property

    Public Property Application() As LordarenApplication
        Get
            Return _Application
        End Get
        Set(ByVal value As LordarenApplication)
            ' Equal values raise no events. All three names are notified because the code and the
            ' name derive from Application.
            If Not Object.Equals(_Application, value) Then
                OnPropertyChanging("Application", "CodeApplication", "NomApplication")
                _Application = value
                _CdApplication = If(value Is Nothing, 0, value.IdApplication)
                OnPropertyChanged("Application", "CodeApplication", "NomApplication")
            End If
        End Set
    End Property

    Public Property CodeApplication() As Integer
        Get
            Return _CdApplication
        End Get
        Set(ByVal value As Integer)
            If Not Object.Equals(_CdApplication, value) Then
                OnPropertyChanging("Application", "CodeApplication", "NomApplication")
                ' Resolving from the new code keeps Application and NomApplication consistent with
                ' the code.
                _Application = LordarenApplication.GetApplication(value)
                _CdApplication = value
                OnPropertyChanged("Application", "CodeApplication", "NomApplication")
            End If
        End Set
    End Property

    Public ReadOnly Property NomApplication() As String
        Get
            ' Returns an empty string, not Nothing, when no application is attached.
            Return If(_Application Is Nothing, String.Empty, _Application.Nom)
        End Get
    End Property

    Public Property Libelle() As String
        Get
            Return _Libelle
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(_Libelle, value) Then
                OnPropertyChanging("Libelle")
                _Libelle = value
                OnPropertyChanged("Libelle")
            End If
        End Set
    End Property

    Public ReadOnly Property EstUtilise() As Boolean
        Get
            ' Queries the database on every read, and throws ArgumentNullException through IsUsed
            ' when Application is Nothing.
            Return IsUsed(Application, Me)
        End Get
    End Property

    Public ReadOnly Property Profils() As AffectationDroitCollection
        Get
            ' The first read runs the database load; later reads return the cached collection.
            LoadRelatedProfils()
            Return _Profils
        End Get
    End Property

    Public ReadOnly Property NombreProfils() As Integer
        Get
            ' Reading the count also forces the lazy load.
            Return Profils.Count
        End Get
    End Property

    Private Sub LoadRelatedProfils()
        ' A deserialized instance keeps its serialized flag, so it skips the load when the
        ' profiles came with it.
        If _Loaded_Profils Then
            Return
        Else
            OnPropertyChanging("Profils", "NombreProfils")
            _Profils = AffectationDroitCollection.Load(Me)
            ' A Nothing result from Load is replaced by AffectationDroitCollection.NewInstance()
            ' before the flag is set.
            If _Profils Is Nothing Then _Profils = AffectationDroitCollection.NewInstance()
            _Loaded_Profils = True
            OnPropertyChanged("Profils", "NombreProfils")
        End If
    End Sub

#End Region

#Region " Data Access "

    Private Shared Function ReadData(ByVal idTypeDroit As String, ByVal cdApplication As Integer) As DataRow
        Return NewEdeDataWorker.NewInstance.GetDataRow(CommandType.StoredProcedure, "progs.sp_get_AUTH_TYPEDROITS", _
              New SqlParameter("@IdTypeDroit", idTypeDroit), _
              New SqlParameter("@CdApplication", cdApplication))
    End Function

    Public Shared Function IsUsed(ByVal app As LordarenApplication, ByVal tyDroit As TypeDroit) As Boolean
        If app Is Nothing Then Throw New ArgumentNullException("app")
        If tyDroit Is Nothing Then Throw New ArgumentNullException("tyDroit")
        ' A count above zero means used. If the scalar is Nothing, CInt gives 0 and the result is
        ' False.
        Return CInt(NewEdeDataWorker.NewInstance.
            ExecuteScalar(CommandType.StoredProcedure, "progs.sp_getused_AUTH_TYPEDROITS",
            New SqlParameter("@CdTypeDroit", tyDroit.IdTypeDroit),
            New SqlParameter("@CdApplication", app.IdApplication))) > 0
    End Function

    Private Shared Function IdExists(ByVal app As LordarenApplication, ByVal tyDroit As TypeDroit) As Boolean
        If app Is Nothing Then Throw New ArgumentNullException("app")
        If tyDroit Is Nothing Then Throw New ArgumentNullException("tyDroit")
        ' Uses the same count-above-zero test as IsUsed, against the existence procedure.
        Return CInt(NewEdeDataWorker.NewInstance.
            ExecuteScalar(CommandType.StoredProcedure, "progs.sp_getexists_AUTH_TYPEDROITS",
            New SqlParameter("@IdTypeDroit", tyDroit.IdTypeDroit),
            New SqlParameter("@CdApplication", app.IdApplication))) > 0
    End Function

#End Region

#Region " Reference methods "

    ''' <summary>
    ''' Shared by all instances; it is Nothing until first use and again after ResetDictionary.
    ''' </summary>
    Private Shared _DicRefTypeDroit As TypeDroitDictionary

    <Serializable> _
    Private NotInheritable Class TypeDroitDictionary
        Inherits Dictionary(Of String, TypeDroit)

        Private Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Keys each entry by UniqueId; two entries with equal UniqueId make Dictionary.Add throw
        ''' ArgumentException.
        ''' </summary>
        Public Sub New(ByVal queryResult As IEnumerable(Of TypeDroit))
            MyBase.New()
            For Each item As TypeDroit In queryResult
                MyBase.Add(item.UniqueId, item)
            Next
        End Sub

        Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        <System.Security.SecurityCritical> _
        Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

        Public Shared Function Load() As TypeDroitDictionary
            ' Reads every row through the parameterless TypeDroitCollection.Load, which calls the
            ' _All procedure.
            Return New TypeDroitDictionary(TypeDroitCollection.Load())
        End Function

    End Class

    Private Shared ReadOnly Property Dictionary() As TypeDroitDictionary
        Get
            ' The first lookup pays for reading all rights types; later lookups stay in memory
            ' until ResetDictionary.
            If _DicRefTypeDroit Is Nothing Then
                _DicRefTypeDroit = TypeDroitDictionary.Load()
            End If
            Return _DicRefTypeDroit
        End Get
    End Property

    Public Shared Function GetTypeDroit(ByVal idTypeDroit As String, ByVal cdApplication As Integer) As TypeDroit
        ' Returns Nothing for an unknown pair instead of throwing. The key is built twice, once
        ' for the check and once for the read.
        If Not Dictionary.ContainsKey(BaseUser.BuildUniqueId(cdApplication, idTypeDroit)) Then Return Nothing
        Return Dictionary(BaseUser.BuildUniqueId(cdApplication, idTypeDroit))
    End Function

    Public Shared Function TypeDroitExists(ByVal idTypeDroit As String, ByVal cdApplication As Integer) As Boolean
        ' Answers from the cached dictionary, so rows added after it was built are not seen until
        ' ResetDictionary.
        Return Dictionary.ContainsKey(BaseUser.BuildUniqueId(cdApplication, idTypeDroit))
    End Function

    Private Shared Sub ResetDictionary()
        ' The next Dictionary access reloads every rights type from the database.
        _DicRefTypeDroit = Nothing
    End Sub

#End Region

End Class
End Namespace
