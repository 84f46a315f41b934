' Abstract base for updatable collections whose items derive from
' NewInterServicesLordarenUpdatableDataEntity. It adds no fields; its constructors only forward to
' BaseUpdatableDataEntityCollection, the second for deserialization, and its one override seals
' the worker used to save.
Imports GallaTor
Imports GallaTor.Data
Imports GallaTor.Objets.Core

Namespace InterServices.Objets

    ''' <summary>
    ''' Base for collections of NewInterServicesLordarenUpdatableDataEntity items. Saving always
    ''' goes through NewInterServicesDataWorker.
    ''' </summary>
    <Serializable(), _
     Diagnostics.DebuggerStepThrough()> _
    Public MustInherit Class NewBaseInterServicesLordarenUpdatableDataEntityCollection(Of T As NewInterServicesLordarenUpdatableDataEntity)

        Inherits GallaTor.Objets.Core.BaseUpdatableDataEntityCollection(Of T)

#Region "Constructeurs"

        Protected Sub New()
            MyBase.New()
        End Sub

        ''' <summary>Constructeur pour la désérialisation</summary>
        ''' <param name="info">The SerializationInfo</param>
        ''' <param name="context">The StreamingContext</param>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region "Propriétés protégées"

        ''' <summary>
        ''' NotOverridable, so a derived collection cannot switch worker; each read calls
        ''' NewInterServicesDataWorker.NewInstance, the worker the item base class also returns.
        ''' </summary>
        Protected NotOverridable Overrides ReadOnly Property UpdateDataWorker() As DBWorker
            Get
                Return Lordaren.Data.NewInterServicesDataWorker.NewInstance
            End Get
        End Property

#End Region

    End Class

End Namespace
