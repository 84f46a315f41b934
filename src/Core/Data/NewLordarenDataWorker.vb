' Supplies one SQL Server worker per DBId and keeps it for the life of the process. ConnectDIHost
' must store an IServiceProvider before NewInstance first has to create a worker. NewInstance
' resolves IDbSettingsStore from that provider, turns the settings for the id into a connection
' string and a database name, and caches the resulting worker. The base reads the version and
' update-date properties named DB_Version and DtMaj_Version.
Imports System.Collections.Generic
Imports GallaTor.Data
Imports GallaTor.Data.SqlServer
Imports Microsoft.Extensions.DependencyInjection

Namespace Core.Data
    Public Class NewLordarenDataWorker
        Inherits LordarenSqlServerWorker


#Region "CONSTRUCTION"

        ''' <summary>
        ''' Protected and empty-argument, for subclasses that set up their connection some other
        ''' way.
        ''' </summary>
        Protected Sub New()
            MyBase.New("", "")
        End Sub

        Private Sub New(ByVal sCnxString As String, ByVal sDatabaseName As String)
            MyBase.New(sCnxString, sDatabaseName)
        End Sub

#End Region


#Region "PROPERTIES"

        Private _DbId As DBId

        ''' <summary>
        ''' Set only through the object initializer in NewInstance, so it records the key under
        ''' which the worker is cached.
        ''' </summary>
        Public Property DbId As DBId
            Get
                Return _DbId
            End Get
            Private Set(ByVal value As DBId)
                _DbId = value
            End Set
        End Property

        Protected Overrides Function FindDatabaseVersionPropertyName() As String
            Return "DB_Version"
        End Function

        Protected Overrides Function FindDatabaseUpdateDatePropertyName() As String
            Return "DtMaj_Version"
        End Function

#End Region


#Region "DI"

        ''' <summary>
        ''' Shared by all workers; it stays Nothing until ConnectDIHost runs.
        ''' </summary>
        Private Shared _Services As IServiceProvider

        Protected Shared ReadOnly Property Services As IServiceProvider
            Get
                Return _Services
            End Get
        End Property

#End Region


#Region "SINGLETONS"

        ''' <summary>
        ''' Replaces any earlier provider, but workers already cached keep the connection strings
        ''' built when they were created.
        ''' </summary>
        Public Shared Sub ConnectDIHost(ByVal services As IServiceProvider)
            If services Is Nothing Then Throw New ArgumentNullException(NameOf(services))
            _Services = services
        End Sub

        Private Shared ReadOnly _Workers As New Dictionary(Of DBId, NewLordarenDataWorker)


        Private Shared ReadOnly _Mylock As New Object()

        ''' <summary>
        ''' The lock covers the lookup, the settings retrieval and the Add, so two threads asking
        ''' for the same id cannot both build a worker and make Dictionary.Add throw on a duplicate
        ''' key. If building the worker throws, nothing is cached and the next call tries again.
        ''' </summary>
        Public Shared Function NewInstance(ByVal dbId As DBId) As NewLordarenDataWorker
            SyncLock _Mylock


                Dim worker As NewLordarenDataWorker = Nothing
                _Workers.TryGetValue(dbId, worker)
                If worker Is Nothing Then
                    ' GetRequiredService throws InvalidOperationException when IDbSettingsStore is
                    ' not registered.
                    Dim settingsStore As IDbSettingsStore = Services.GetRequiredService(Of IDbSettingsStore)()
                    Dim settings = New SqlServerDBSettings(settingsStore.RetrieveDbSettings(dbId))
                    Dim sCnxString As String = New SqlServerConnectionString(settings).GetConnectionString
                    worker = New NewLordarenDataWorker(sCnxString, settings.Database) With {.DbId = dbId}
                    _Workers.Add(dbId, worker)
                End If

                Return worker
            End SyncLock
        End Function

#End Region

    End Class
End Namespace
