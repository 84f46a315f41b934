' Loads rights types into a collection through three stored-procedure queries: all rows, the rows
' of one application, and the rows available for a profile. Each public Load overload only
' forwards to a private loader, passing Nothing when no handler is given. Every loader follows the
' same sequence: create a data worker and an empty collection, connect the events, fetch the
' table, fill, disconnect, return. When no table comes back, the loader returns Nothing instead of
' a collection.
Imports Lordaren.Core.Data
Imports Lordaren.Data
Imports GallaTor.Data
Imports GallaTor.Objets.Core
Imports System.Runtime.Serialization
Imports GallaTor.Objets.Security
Imports Microsoft.Data.SqlClient

Namespace Progs.Objets.Security
<Serializable> _
Public NotInheritable Class TypeDroitCollection
    Inherits BaseDataEntityCollection(Of TypeDroit)

#Region " Constructors "

    ''' <summary>
    ''' Default constuctor used by serialization
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub New()
        MyBase.New()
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

#End Region

#Region " Factory methods "

    Public Shared Function NewInstance() As TypeDroitCollection
        ' The constructor is private, so this factory is how code outside the class gets a new
        ' collection.
        Return New TypeDroitCollection()
    End Function

    Public Shared Function NewInstance(ByVal queryResult As IEnumerable(Of TypeDroit)) As TypeDroitCollection
        Dim item As TypeDroitCollection
        item = NewInstance()
        ' Unlike the Load methods, this runs no query; InitializeCollection receives the given
        ' sequence.
        item.InitializeCollection(queryResult)
        Return item
    End Function

    Public Shared Function Load() As TypeDroitCollection
        Return InternalLoad(Nothing)
    End Function

    Public Shared Function Load(ByVal handler As EventHandler(Of DataProcessingEventArgs)) As TypeDroitCollection
        Return InternalLoad(handler)
    End Function

    Public Shared Function Load(ByVal app As LordarenApplication) As TypeDroitCollection
        Return InternalLoad(app, Nothing)
    End Function

    Public Shared Function Load(ByVal app As LordarenApplication, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As TypeDroitCollection
        Return InternalLoad(app, handler)
    End Function

    Public Shared Function LoadDispoForProfil(ByVal prof As Profil) As TypeDroitCollection
        Return InternalLoadDispoForProfil(prof, Nothing)
    End Function

    Public Shared Function LoadDispoForProfil(ByVal prof As Profil, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As TypeDroitCollection
        Return InternalLoadDispoForProfil(prof, handler)
    End Function

    ''' <summary>
    ''' TypeDroit's shared dictionary reaches this loader through the parameterless Load, so every
    ''' cached lookup starts from this query.
    ''' </summary>
    Private Shared Function InternalLoad(ByVal handler As EventHandler(Of DataProcessingEventArgs)) As TypeDroitCollection
        Dim dp As NewLordarenDataWorker
        Dim item As TypeDroitCollection
        Dim dtResults As DataTable

        dp = NewEdeDataWorker.NewInstance
        item = TypeDroitCollection.NewInstance

        ' Connected before GetDataTable and disconnected after Fill, so the hookup spans both the
        ' query and the fill.
        ConnectDataProcessingEvents(item, dp, handler)

        dtResults = dp.GetDataTable(handler, CommandType.StoredProcedure, _
            "progs.sp_getcol_AUTH_TYPEDROITS_All")

        ' A Nothing table gives a Nothing result, not an empty collection; callers must test for
        ' it.
        If dtResults Is Nothing Then
            item = Nothing
        Else
            item.Fill(True, dtResults)
        End If

        DisconnectDataProcessingEvents(item, dp, handler)

        Return item
    End Function

    Private Shared Function InternalLoad(ByVal app As LordarenApplication, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As TypeDroitCollection
        ' Checked before any data worker is created, so a Nothing application never reaches the
        ' database.
        If app Is Nothing Then Throw New ArgumentNullException("app")
        Dim dp As NewLordarenDataWorker
        Dim item As TypeDroitCollection
        Dim dtResults As DataTable

        dp = NewEdeDataWorker.NewInstance
        item = TypeDroitCollection.NewInstance

        ConnectDataProcessingEvents(item, dp, handler)

        dtResults = dp.GetDataTable(handler, CommandType.StoredProcedure, _
            "progs.sp_getcol_AUTH_TYPEDROITS_CdApplication", _
            New SqlParameter("@CdApplication", app.IdApplication))

        If dtResults Is Nothing Then
            item = Nothing
        Else
            item.Fill(True, dtResults)
        End If

        DisconnectDataProcessingEvents(item, dp, handler)

        Return item
    End Function

    Private Shared Function InternalLoadDispoForProfil(ByVal prof As Profil, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As TypeDroitCollection
        ' Checked before any data worker is created; the profile supplies both parameters below.
        If prof Is Nothing Then Throw New ArgumentNullException("prof")
        Dim dp As NewLordarenDataWorker
        Dim item As TypeDroitCollection
        Dim dtResults As DataTable

        dp = NewEdeDataWorker.NewInstance
        item = TypeDroitCollection.NewInstance

        ConnectDataProcessingEvents(item, dp, handler)

        ' Sends the profile's id together with its application code, so the procedure receives the
        ' profile within its application.
        dtResults = dp.GetDataTable(handler, CommandType.StoredProcedure, _
            "progs.sp_getcol_AUTH_TYPEDROITS_DisponibleProfil", _
            New SqlParameter("@CdProfil", prof.IdProfil), _
            New SqlParameter("@CdApplication", prof.CodeApplication))

        If dtResults Is Nothing Then
            item = Nothing
        Else
            item.Fill(True, dtResults)
        End If

        DisconnectDataProcessingEvents(item, dp, handler)

        Return item
    End Function

#End Region

End Class
End Namespace
