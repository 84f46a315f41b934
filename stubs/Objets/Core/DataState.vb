' Stand-in for the framework's GallaTor.Objets.Core.DataState: where an entity stands against
' the database.
Namespace GallaTor.Objets.Core
    Public Enum DataState As Integer
        Added = 0
        Persistant = 1
        Modified = 2
    End Enum
End Namespace
