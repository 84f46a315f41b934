' Stand-in for the framework's GallaTor.Objets.Core.ValidatingEventArgs: a handler sets Validated
' to False to cancel a save.
Namespace GallaTor.Objets.Core
    Public Class ValidatingEventArgs
        Inherits EventArgs

        Public Property Validated As Boolean = True

    End Class
End Namespace
