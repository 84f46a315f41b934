' Stand-in for the framework's GallaTor.Objets.Core.ICopyable(Of T).
Namespace GallaTor.Objets.Core
    Public Interface ICopyable(Of T)
        Function Copy() As T
    End Interface
End Namespace
