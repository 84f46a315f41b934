' Stand-in for the framework's GallaTor.Objets.Core.BaseUpdatableDataEntityCollection(Of T): a
' collection of entities that save through the worker it names.
Imports System.Runtime.Serialization
Imports GallaTor.Data

Namespace GallaTor.Objets.Core
    <Serializable>
    Public MustInherit Class BaseUpdatableDataEntityCollection(Of T As DataEntity)
        Inherits BaseDataEntityCollection(Of T)

        Protected Sub New()
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected MustOverride ReadOnly Property UpdateDataWorker As DBWorker

    End Class
End Namespace
