' Stand-in for the framework's GallaTor.UI.Core.BasicIcons, the base of the icon index lists.
' Nothing of it is called by the library.
Namespace GallaTor.UI.Core
    Public Class BasicIcons
    End Class
End Namespace
