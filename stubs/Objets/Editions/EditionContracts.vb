' Stand-ins for the framework's edition types that the library's edition-screen contracts name
' (GallaTor.Objets.Editions): a mail-merge, an edition model and the views of an edition's
' history. The contracts use them as types only, so they have no members.
Namespace GallaTor.Objets.Editions

    Public Interface IBasePublipostage
    End Interface

    Public MustInherit Class BaseModeleEdition
    End Class

    Public Interface IEditHistoView
    End Interface

    Public MustInherit Class BaseEditHistoView
        Implements IEditHistoView
    End Class

End Namespace
