' Stand-in for the framework's GallaTor.Objets.Core.IEntityCollection: a collection of entities
' that an edition screen shows. Used as a type only.
Namespace GallaTor.Objets.Core
    Public Interface IEntityCollection
    End Interface
End Namespace
