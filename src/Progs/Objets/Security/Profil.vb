' Represents a profile tied to an application code. A Profil is filled from a data row and loads
' its rights and user assignments on first access. A shared dictionary looks up profiles by id; it
' is built on first use from the all-profiles query and kept until ResetDictionary clears it.
' ProfilCollection loads lists of profiles through stored procedures: all profiles, by
' application, by user, by user and application, or for the DispoForUser case. Every one of these
' loads follows the same worker/fill/disconnect pattern. ProfilUpdatedEventArgs carries a profile
' and the action done on it.
Imports Microsoft.Data.SqlClient
Imports GallaTor.FastSerializer
Imports GallaTor.Objets.Core
Imports System.Runtime.Serialization
Imports Lordaren.Data

Namespace Progs.Objets.Security

    <Serializable()> _
    Public NotInheritable Class Profil
        Inherits DataEntity


#Region "Constructeurs"
        ''' <summary>
        ''' Création d'une instance d'un profil pour une application donnée.
        ''' </summary>
        ''' <param name="app">application</param>
        Public Sub New(app As Lordaren.Authentication.Entities.Application)
            ' The app is rejected before app.Id.AppId is read, and only the application code is
            ' kept, not the application object itself.
            If app Is Nothing Then Throw New ArgumentNullException("app")
            _CdApplication = app.Id.AppId
        End Sub

        ''' <summary>
        ''' Being private, only code inside Profil can call this directly; the row and its position
        ''' go to the base constructor unchanged.
        ''' </summary>
        Private Sub New(dRow As DataRow, rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

        ''' <summary>
        ''' The private deserialization constructor is enough, because the formatter locates it by
        ''' reflection.
        ''' </summary>
        Private Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub


        ''' <summary>
        ''' Nothing of this class is added here, so what the standard serialization path stores for
        ''' a Profil is decided by the base class alone.
        ''' </summary>
        <System.Security.SecurityCritical()> _
        Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

        ''' <summary>
        ''' Base data is written first, then the fields in a fixed order that
        ''' InternalDeserializeOwnedData reads back one for one; a new field must be added at the
        ''' same position in both methods.
        ''' </summary>
        Protected Overrides Sub InternalSerializeOwnedData(writer As SerializationWriter, context As Object)
            If writer Is Nothing Then Throw New ArgumentNullException("writer")

            MyBase.InternalSerializeOwnedData(writer, context)

            writer.WriteOptimized(_CdApplication)
            writer.WriteOptimized(_NomProfil)
            writer.WriteOptimized(_Description)
            ' Each loaded flag travels beside its collection, so a deserialized copy knows whether
            ' that collection was already loaded or must be loaded on next access.
            writer.Write(_Loaded_Droits)
            writer.WriteObject(_Droits)
            writer.Write(_Loaded_Users)
            writer.WriteObject(_Users)
        End Sub

        ''' <summary>
        ''' Reads mirror the write order exactly; reading one value out of place shifts every value
        ''' after it.
        ''' </summary>
        Protected Overrides Sub InternalDeserializeOwnedData(reader As SerializationReader, context As Object)
            If reader Is Nothing Then Throw New ArgumentNullException("reader")

            MyBase.InternalDeserializeOwnedData(reader, context)
            With reader
                _CdApplication = .ReadOptimizedInt32()
                _NomProfil = .ReadOptimizedString()
                _Description = .ReadOptimizedString
                _Loaded_Droits = .ReadBoolean()
                ' CType throws InvalidCastException if the stored object is of another type, while
                ' Nothing passes through and leaves the field Nothing.
                _Droits = CType(.ReadObject(), AffectationDroitCollection)
                _Loaded_Users = .ReadBoolean()
                _Users = CType(.ReadObject(), AffectationUsersCollection)
            End With
        End Sub

#End Region

#Region "Propriétés objet"
        ''' <summary>
        ''' For a profile built from an application whose name was never set, this returns Nothing.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return _NomProfil
        End Function

        ''' <summary>
        ''' Identité métier de l'entité.
        ''' </summary>
        Public Overrides ReadOnly Property IdentiteEntiteMetier As String
            Get
                ' When the key value is Nothing, the identity falls back to the text "N/A" rather
                ' than calling ToString on it.
                Dim id = DatabasePrimaryKeyValue
                If id IsNot Nothing Then
                    Return id.ToString
                Else
                    Return "N/A"
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property TypeEntiteMetier As String
            Get
                Return "Profil"
            End Get
        End Property

#End Region

#Region "ChargeEntiteDepuisDataRow"
        ''' <summary>
        ''' Column names must match the stored procedures' result sets. IdProfil goes through CInt,
        ''' so any convertible number works, but CdApplication uses DirectCast and throws unless the
        ''' value is exactly an Integer. A DBNull NomProfil becomes an empty string through
        ''' ToString.
        ''' </summary>
        Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)
            If dRow Is Nothing Then Throw New ArgumentNullException("dRow")

            SetObjectDatabasePrimaryKeyValue(CInt(dRow("IdProfil")))
            _CdApplication = DirectCast(dRow("CdApplication"), Integer)
            _NomProfil = dRow("NomProfil").ToString
            ' Description is optional in the row: when the column is absent the field keeps its
            ' previous value, and when present a DBNull becomes String.Empty.
            If dRow.Table.Columns.Contains("Description") Then
                _Description = If(dRow.IsNull("Description"), String.Empty, dRow("Description").ToString())
            End If
            ' Both flags are cleared so that the next read of Droits or Utilisateurs loads again
            ' instead of reusing collections from an earlier fill.
            _Loaded_Droits = False
            _Loaded_Users = False
        End Sub

        ''' <summary>
        ''' The row is fetched again by IdProfil, so a profile whose key is Nothing asks for id 0.
        ''' </summary>
        Protected Overrides ReadOnly Property ReloadDataRow As DataRow
            Get
                Return ReadData(IdProfil)
            End Get
        End Property
#End Region

#Region "Propriétés spécifiques"

        ''' <summary>
        ''' CInt(Nothing) is 0 in Visual Basic, so a profile with no key value reports IdProfil 0
        ''' instead of throwing.
        ''' </summary>
        Public ReadOnly Property IdProfil As Integer
            Get
                Return CInt(DatabasePrimaryKeyValue)
            End Get
        End Property

        ''' <summary>
        ''' Two shared lookups are made per read, ApplicationExists then GetApplication, so callers
        ''' reading this repeatedly pay for both each time.
        ''' </summary>
        Public ReadOnly Property Application As LordarenApplication
            Get
                If LordarenApplication.ApplicationExists(_CdApplication) Then
                    Return LordarenApplication.GetApplication(_CdApplication)
                Else
                    ' A code that no longer resolves gives Nothing; the stored code is kept.
                    Return Nothing
                End If
            End Get
        End Property
        Public ReadOnly Property CodeApplication As Integer
            Get
                Return _CdApplication
            End Get
        End Property
        ''' <summary>
        ''' Application is read twice here and each read does two lookups, so one call can cost
        ''' four; an unresolved code gives String.Empty rather than Nothing.
        ''' </summary>
        Public ReadOnly Property NomApplication As String
            Get
                ' Each call to Application repeats the lookup.
                If Application IsNot Nothing Then
                    Return Application.Nom
                Else
                    Return String.Empty
                End If
            End Get
        End Property

        ''' <summary>
        ''' Notifications are raised only when Object.Equals says the value changed, so assigning an
        ''' equal string raises nothing, while Nothing and "" count as different.
        ''' </summary>
        Public Property NomProfil As String
            Get
                Return _NomProfil
            End Get
            Set(value As String)
                If Not Object.Equals(_NomProfil, value) Then
                    OnPropertyChanging("NomProfil")
                    _NomProfil = value
                    OnPropertyChanged("NomProfil")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Same change test as NomProfil: both changing and changed events fire around the
        ''' assignment, and only for a different value.
        ''' </summary>
        Public Property Description As String
            Get
                Return _Description
            End Get
            Set(value As String)
                If Not Object.Equals(_Description, value) Then
                    OnPropertyChanging("Description")
                    _Description = value
                    OnPropertyChanged("Description")
                End If
            End Set
        End Property


        ''' <summary>
        ''' The first read can query the database; the result is never Nothing, because the loader
        ''' substitutes an empty collection.
        ''' </summary>
        Public ReadOnly Property Droits As AffectationDroitCollection
            Get
                LoadRelatedDroits()
                Return _Droits
            End Get
        End Property
        ''' <summary>
        ''' Reading only the count still loads the whole rights collection through Droits.
        ''' </summary>
        Public ReadOnly Property NombreDroits As Integer
            Get
                Return Droits.Count
            End Get
        End Property

        ''' <summary>
        ''' Like Droits, this loads on first read and then returns the same collection until the
        ''' loaded flag is cleared.
        ''' </summary>
        Public ReadOnly Property Utilisateurs As AffectationUsersCollection
            Get
                LoadRelatedUsers()
                Return _Users
            End Get
        End Property
        ''' <summary>
        ''' Reading only the count still loads the whole users collection through Utilisateurs.
        ''' </summary>
        Public ReadOnly Property NombreUtilisateurs As Integer
            Get
                Return Utilisateurs.Count
            End Get
        End Property

        ''' <summary>
        ''' A new collection instance replaces the old one, so a reference a caller kept to the
        ''' earlier Droits collection no longer matches the profile's current rights.
        ''' </summary>
        Public Sub ReloadDroits()
            _Loaded_Droits = False
            LoadRelatedDroits()
        End Sub

        ''' <summary>
        ''' Changing and changed are raised for both the collection and its count around the load,
        ''' so bound views refresh both together. The loaded flag is set only after a non-null
        ''' collection is stored; if Load throws, the flag stays false and the next read tries
        ''' again.
        ''' </summary>
        Private Sub LoadRelatedDroits()
            If Not _Loaded_Droits Then
                OnPropertyChanging("Droits", "NombreDroits")
                _Droits = AffectationDroitCollection.Load(Me)
                If _Droits Is Nothing Then
                    _Droits = AffectationDroitCollection.NewInstance
                End If
                _Loaded_Droits = True
                OnPropertyChanged("Droits", "NombreDroits")
            End If
        End Sub
        ''' <summary>
        ''' Mirrors LoadRelatedDroits for user assignments, with its own flag and its own pair of
        ''' notified property names.
        ''' </summary>
        Private Sub LoadRelatedUsers()
            If Not _Loaded_Users Then
                OnPropertyChanging("Utilisateurs", "NombreUtilisateurs")
                _Users = AffectationUsersCollection.Load(Me)
                If _Users Is Nothing Then
                    _Users = AffectationUsersCollection.NewInstance
                End If
                _Loaded_Users = True
                OnPropertyChanged("Utilisateurs", "NombreUtilisateurs")
            End If
        End Sub

        ''' <summary>
        ''' The shared cache is built from ProfilCollection.Load() on first access and then reused
        ''' by every instance and caller until ResetDictionary sets it back to Nothing.
        ''' </summary>
        Private Shared ReadOnly Property Dictionary As ProfilDictionary
            Get
                If _DicRefProfil Is Nothing Then
                    _DicRefProfil = ProfilDictionary.Load()
                End If
                Return _DicRefProfil
            End Get
        End Property
        ''' <summary>
        ''' Unknown ids give Nothing. A found profile is the cached instance itself, so edits made
        ''' to it are seen by every later caller of GetProfil until the cache is reset.
        ''' </summary>
        Public Shared Function GetProfil(idProfil As Integer) As Profil
            If Not Dictionary.ContainsKey(idProfil) Then
                Return Nothing
            Else
                Return Dictionary(idProfil)
            End If
        End Function

        ''' <summary>
        ''' The first call of either lookup triggers the full all-profiles load through Dictionary.
        ''' </summary>
        Public Shared Function ProfilExists(idProfil As Integer) As Boolean
            Return Dictionary.ContainsKey(idProfil)
        End Function

        ''' <summary>
        ''' After this, the next read of Dictionary rebuilds the cache from the database; Friend
        ''' limits who can force that to this assembly.
        ''' </summary>
        Friend Shared Sub ResetDictionary()
            _DicRefProfil = Nothing
        End Sub

        ''' <summary>
        ''' This returns a single row for the given id from the profile stored procedure, which is
        ''' what ReloadDataRow uses.
        ''' </summary>
        Private Shared Function ReadData(idProfil As Integer) As System.Data.DataRow
            Return NewEdeDataWorker.NewInstance.GetDataRow( _
                CommandType.StoredProcedure, "progs.sp_get_AUTH_PROFILS", _
                New SqlParameter() {New SqlParameter("@IdProfil", idProfil)})
        End Function

        ''' <summary>
        ''' The result is true when the returned count is above zero. The profile's own IdProfil is
        ''' sent along with its application code and name, so an unsaved profile sends 0 as its id.
        ''' </summary>
        Public Shared Function NomExists(prof As Profil) As Boolean
            If prof Is Nothing Then Throw New ArgumentNullException("prof")
            Return CInt(NewEdeDataWorker.NewInstance.ExecuteScalar( _
                CommandType.StoredProcedure, "progs.sp_getexists_AUTH_PROFIL", _
                New SqlParameter() {New SqlParameter("@IdProfil", prof.IdProfil), _
                                    New SqlParameter("@CdApplication", prof.CodeApplication), _
                                    New SqlParameter("@NomProfil", prof.NomProfil)})) > 0
        End Function

#End Region

#Region "Variables privées"
        Private _CdApplication As Integer
        Private _NomProfil As String
        Private _Description As String
        ''' <summary>
        ''' This flag alone decides whether _Droits is reloaded: it is false after a fill from a row
        ''' and true once LoadRelatedDroits has stored a collection.
        ''' </summary>
        Private _Loaded_Droits As Boolean
        Private _Droits As AffectationDroitCollection
        ''' <summary>
        ''' This is the same role as _Loaded_Droits, for the _Users collection.
        ''' </summary>
        Private _Loaded_Users As Boolean
        Private _Users As AffectationUsersCollection
        ''' <summary>
        ''' This is shared by all Profil instances. It is Nothing until Dictionary is first read,
        ''' and again after ResetDictionary.
        ''' </summary>
        Private Shared _DicRefProfil As ProfilDictionary

#End Region

#Region "Classes imbriquées"
        ''' <summary>
        ''' The dictionary is keyed by IdProfil and holds the Profil instances returned by the
        ''' all-profiles load.
        ''' </summary>
        <Serializable()> _
        Private NotInheritable Class ProfilDictionary
            Inherits Dictionary(Of Integer, Profil)
            Private Sub New()
            End Sub

            ''' <summary>
            ''' Add throws ArgumentException on a repeated key, so the all-profiles query must
            ''' return each IdProfil only once.
            ''' </summary>
            Public Sub New(queryResult As IEnumerable(Of Profil))
                For Each p As Profil In queryResult
                    Add(p.IdProfil, p)
                Next
            End Sub

            ''' <summary>
            ''' Dictionary(Of TKey, TValue) implements ISerializable, so a derived serializable
            ''' class needs this constructor to be deserialized.
            ''' </summary>
            Private Sub New(info As SerializationInfo, context As StreamingContext)
                MyBase.New(info, context)
            End Sub

            <System.Security.SecurityCritical()> _
            Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
                MyBase.GetObjectData(info, context)
            End Sub

            ''' <summary>
            ''' This is the only way the cache is filled: every profile from the all-profiles
            ''' procedure, without a progress handler.
            ''' </summary>
            Public Shared Function Load() As ProfilDictionary
                Return New ProfilDictionary(ProfilCollection.Load())
            End Function

        End Class


#End Region


    End Class

    ''' <summary>
    ''' The constructors are private, so instances come only from NewInstance or from the Load
    ''' methods below.
    ''' </summary>
    <Serializable()> _
    Public NotInheritable Class ProfilCollection
        Inherits BaseDataEntityCollection(Of Profil)

#Region "Constructeurs"
        Private Sub New()
            MyBase.New()
        End Sub

        Private Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        <System.Security.SecurityCritical()> _
        Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

        Public Shared Function NewInstance() As ProfilCollection
            Return New ProfilCollection
        End Function

        Public Shared Function NewInstance(queryResult As IEnumerable(Of Profil)) As ProfilCollection
            Dim col = NewInstance()
            col.InitializeCollection(queryResult)
            Return col
        End Function

#End Region

#Region "Chargement collection"
        ''' <summary>
        ''' Every public Load overload forwards to a private InternalLoad, passing Nothing when no
        ''' progress handler is supplied.
        ''' </summary>
        Public Shared Function Load() As ProfilCollection
            Return InternalLoad(Nothing)
        End Function

        Public Shared Function Load(handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As ProfilCollection
            Return InternalLoad(handler)
        End Function

        Public Shared Function Load(app As Lordaren.Authentication.Entities.Application) As ProfilCollection
            Return InternalLoad(app, Nothing)
        End Function

        Public Shared Function Load(app As Lordaren.Authentication.Entities.Application, handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As ProfilCollection
            Return InternalLoad(app, handler)
        End Function


        Public Shared Function Load(user As RegisteredUser) As ProfilCollection
            Return InternalLoad(user, Nothing)
        End Function
        Public Shared Function Load(user As RegisteredUser, handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As ProfilCollection
            Return InternalLoad(user, handler)
        End Function

        Public Shared Function Load(user As RegisteredUser, app As Lordaren.Authentication.Entities.Application) As ProfilCollection
            Return InternalLoad(user, app, Nothing)
        End Function
        Public Shared Function Load(user As RegisteredUser, app As Lordaren.Authentication.Entities.Application, handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As ProfilCollection
            Return InternalLoad(user, app, handler)
        End Function


        ''' <summary>
        ''' This uses its own procedure with only the user id and no application filter.
        ''' </summary>
        Public Shared Function LoadDispoForUser(user As RegisteredUser) As ProfilCollection
            Return InternalLoadDispoForUser(user, Nothing)
        End Function
        Public Shared Function LoadDispoForUser(user As RegisteredUser, handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As ProfilCollection
            Return InternalLoadDispoForUser(user, handler)
        End Function
#End Region

#Region "Méthodes privées"
        ''' <summary>
        ''' The worker and an empty collection are created, events connected, the table fetched, the
        ''' collection filled, and events disconnected. When the worker returns no table, the method
        ''' returns Nothing rather than an empty collection, so callers must test for it.
        ''' </summary>
        Private Shared Function InternalLoad(handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As ProfilCollection
            Dim hlpr = NewEdeDataWorker.NewInstance
            Dim col = NewInstance()

            ConnectDataProcessingEvents(col, hlpr, handler)
            Dim data = hlpr.GetDataTable(handler,
                                         CommandType.StoredProcedure, _
                                         "progs.sp_getcol_AUTH_PROFILS_All", _
                                         New SqlParameter() {})
            ' In the Nothing case, DisconnectDataProcessingEvents is then called with Nothing as
            ' the collection.
            If data Is Nothing Then
                col = Nothing
            Else
                col.Fill(True, data)
            End If

            DisconnectDataProcessingEvents(col, hlpr, handler)
            Return col
        End Function

        ''' <summary>
        ''' The filter uses app.Id.AppId, the same code the Profil constructor stores, so loaded
        ''' profiles match CodeApplication.
        ''' </summary>
        Private Shared Function InternalLoad(app As Lordaren.Authentication.Entities.Application, handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As ProfilCollection
            If app Is Nothing Then Throw New ArgumentNullException("app")
            Dim hlpr = NewEdeDataWorker.NewInstance
            Dim col = NewInstance()

            ConnectDataProcessingEvents(col, hlpr, handler)
            Dim data = hlpr.GetDataTable(handler,
                                         CommandType.StoredProcedure,
                                         "progs.sp_getcol_AUTH_PROFILS_Application",
                                         New SqlParameter() {
                                             New SqlParameter("@CdApplication", app.Id.AppId)})
            If data Is Nothing Then
                col = Nothing
            Else
                col.Fill(True, data)
            End If

            DisconnectDataProcessingEvents(col, hlpr, handler)
            Return col
        End Function


        Private Shared Function InternalLoad(user As RegisteredUser, handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As ProfilCollection
            If user Is Nothing Then Throw New ArgumentNullException("user")
            Dim hlpr = NewEdeDataWorker.NewInstance
            Dim col = NewInstance()

            ConnectDataProcessingEvents(col, hlpr, handler)
            Dim data = hlpr.GetDataTable(handler,
                                         CommandType.StoredProcedure,
                                         "progs.sp_getcol_AUTH_PROFILS_User",
                                         New SqlParameter() {
                                             New SqlParameter("@CdUser", user.IdUser)})
            If data Is Nothing Then
                col = Nothing
            Else
                col.Fill(True, data)
            End If

            DisconnectDataProcessingEvents(col, hlpr, handler)
            Return col
        End Function

        ''' <summary>
        ''' Both arguments are checked before any worker is created, so a missing one fails without
        ''' touching the database.
        ''' </summary>
        Private Shared Function InternalLoad(user As RegisteredUser, app As Lordaren.Authentication.Entities.Application, handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As ProfilCollection
            If user Is Nothing Then Throw New ArgumentNullException("user")
            If app Is Nothing Then Throw New ArgumentNullException("app")

            Dim hlpr = NewEdeDataWorker.NewInstance
            Dim col = NewInstance()

            ConnectDataProcessingEvents(col, hlpr, handler)
            Dim data = hlpr.GetDataTable(handler,
                                         CommandType.StoredProcedure,
                                         "progs.sp_getcol_AUTH_PROFILS_UserApplication",
                                         New SqlParameter() {
                                             New SqlParameter("@CdUser", user.IdUser),
                                             New SqlParameter("@CdApplication", app.Id.AppId)})
            If data Is Nothing Then
                col = Nothing
            Else
                col.Fill(True, data)
            End If

            DisconnectDataProcessingEvents(col, hlpr, handler)
            Return col
        End Function


        Private Shared Function InternalLoadDispoForUser(user As RegisteredUser, handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As ProfilCollection
            If user Is Nothing Then Throw New ArgumentNullException("user")

            Dim hlpr = NewEdeDataWorker.NewInstance
            Dim col = NewInstance()

            ConnectDataProcessingEvents(col, hlpr, handler)
            Dim data = hlpr.GetDataTable(handler,
                                         CommandType.StoredProcedure,
                                         "progs.sp_getcol_AUTH_PROFILS_DisponibleUser",
                                         New SqlParameter() {
                                             New SqlParameter("@CdUser", user.IdUser)
                                             })
            If data Is Nothing Then
                col = Nothing
            Else
                col.Fill(True, data)
            End If

            DisconnectDataProcessingEvents(col, hlpr, handler)
            Return col
        End Function

#End Region
    End Class

#Region "Classe de gestion de l'ajout/modif/suppression de profil"
    ''' <summary>
    ''' DebuggerStepThrough makes the debugger step over these members. Values are set once in the
    ''' constructor and never changed; neither argument is checked, so CurrentProfil may be Nothing.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Public NotInheritable Class ProfilUpdatedEventArgs
        Inherits EventArgs

        Public Sub New(current As Profil, action As ActionRealiseSurObjet)
            _CurrentProfil = current
            _Action = action
        End Sub
        Private _CurrentProfil As Profil
        Private _Action As ActionRealiseSurObjet

        Public ReadOnly Property CurrentProfil As Profil
            Get
                Return _CurrentProfil
            End Get
        End Property
        Public ReadOnly Property Action As ActionRealiseSurObjet
            Get
                Return _Action
            End Get
        End Property
    End Class
#End Region
End Namespace
