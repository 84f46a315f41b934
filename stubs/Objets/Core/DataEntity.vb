' Stand-in for the framework's GallaTor.Objets.Core.DataEntity: an entity read from a DataRow.
' The row constructors fill it through FillEntityFromDataRow and mark it persistent; Reload
' refills it from ReloadDataRow. It holds the entity's key, its state and its four permissions.
Imports System.Runtime.Serialization
Imports GallaTor.FastSerializer

Namespace GallaTor.Objets.Core
    <Serializable>
    Public MustInherit Class DataEntity
        Inherits BaseEntity

        Private _DatabasePrimaryKeyValue As Object
        ' No field initializers: they would run after the deserialization constructor has read the fields.
        Private _DataState As DataState
        Private _IsAllowedAffichage As Boolean
        Private _IsAllowedAjout As Boolean
        Private _IsAllowedModification As Boolean
        Private _IsAllowedSuppression As Boolean

        Protected Sub New()
            AllowAll()
        End Sub

        Protected Sub New(dRow As DataRow, rowPosition As Integer)
            Me.New(dRow, rowPosition, False)
        End Sub

        ''' <summary>With bNoDatastateChangeToPersistant the entity is filled but keeps its state.</summary>
        Protected Sub New(dRow As DataRow, rowPosition As Integer, bNoDatastateChangeToPersistant As Boolean)
            AllowAll()
            FillEntityFromDataRow(dRow, rowPosition)
            If Not bNoDatastateChangeToPersistant Then _DataState = DataState.Persistant
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub InternalSerializeOwnedData(writer As SerializationWriter, context As Object)
            MyBase.InternalSerializeOwnedData(writer, context)
            writer.WriteObject(_DatabasePrimaryKeyValue)
            writer.WriteOptimized(CInt(_DataState))
            writer.Write(_IsAllowedAffichage)
            writer.Write(_IsAllowedAjout)
            writer.Write(_IsAllowedModification)
            writer.Write(_IsAllowedSuppression)
        End Sub

        Protected Overrides Sub InternalDeserializeOwnedData(reader As SerializationReader, context As Object)
            MyBase.InternalDeserializeOwnedData(reader, context)
            _DatabasePrimaryKeyValue = reader.ReadObject()
            _DataState = CType(reader.ReadOptimizedInt32(), DataState)
            _IsAllowedAffichage = reader.ReadBoolean()
            _IsAllowedAjout = reader.ReadBoolean()
            _IsAllowedModification = reader.ReadBoolean()
            _IsAllowedSuppression = reader.ReadBoolean()
        End Sub

        Protected MustOverride Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)

        Protected MustOverride ReadOnly Property ReloadDataRow As DataRow

        ''' <summary>Refills the entity from ReloadDataRow; False when the row is gone.</summary>
        Public Function Reload() As Boolean
            Dim dRow = ReloadDataRow
            If dRow Is Nothing Then Return False
            FillEntityFromDataRow(dRow, 1)
            _DataState = DataState.Persistant
            Return True
        End Function

        ''' <summary>The entity's key in the database; Nothing while none is set.</summary>
        Public ReadOnly Property DatabasePrimaryKeyValue As Object
            Get
                Return _DatabasePrimaryKeyValue
            End Get
        End Property

        Protected Sub SetObjectDatabasePrimaryKeyValue(value As Object)
            _DatabasePrimaryKeyValue = value
        End Sub

        Public Property DataState As DataState
            Get
                Return _DataState
            End Get
            Protected Set(value As DataState)
                _DataState = value
            End Set
        End Property

        ''' <summary>A change of a property of a persistent entity makes it modified.</summary>
        Protected Overrides Sub OnPropertyChanged(ParamArray propertyNames As String())
            If _DataState = DataState.Persistant Then _DataState = DataState.Modified
            MyBase.OnPropertyChanged(propertyNames)
        End Sub

        ''' <summary>The application's services, as the host set them.</summary>
        Protected ReadOnly Property Services As IServiceProvider
            Get
                Return Hosting.LegacyAppContext.Services
            End Get
        End Property

#Region "Permissions"
        Private Sub AllowAll()
            _IsAllowedAffichage = True
            _IsAllowedAjout = True
            _IsAllowedModification = True
            _IsAllowedSuppression = True
        End Sub

        Public ReadOnly Property IsAllowedAffichage As Boolean
            Get
                Return _IsAllowedAffichage
            End Get
        End Property

        Public ReadOnly Property IsAllowedAjout As Boolean
            Get
                Return _IsAllowedAjout
            End Get
        End Property

        Public ReadOnly Property IsAllowedModification As Boolean
            Get
                Return _IsAllowedModification
            End Get
        End Property

        Public ReadOnly Property IsAllowedSuppression As Boolean
            Get
                Return _IsAllowedSuppression
            End Get
        End Property

        Protected Sub SetIsAllowedAffichage(value As Boolean)
            _IsAllowedAffichage = value
        End Sub

        Protected Sub SetIsAllowedAjout(value As Boolean)
            _IsAllowedAjout = value
        End Sub

        Protected Sub SetIsAllowedModification(value As Boolean)
            _IsAllowedModification = value
        End Sub

        Protected Sub SetIsAllowedSuppression(value As Boolean)
            _IsAllowedSuppression = value
        End Sub
#End Region

        Protected Sub ThrowNoReloadSupportException()
            Throw New NotSupportedException(TypeEntiteMetier & " : le rechargement n'est pas pris en charge.")
        End Sub

        Protected Sub ThrowNoSaveToDatabaseSupportException()
            Throw New NotSupportedException(TypeEntiteMetier & " : l'enregistrement n'est pas pris en charge.")
        End Sub

    End Class
End Namespace
