' Exception type deriving from LordarenException that adds no state. Each constructor only
' forwards its arguments to the base, including the private one used when deserializing.
Imports Lordaren.Core.Objets
Imports System.Runtime.Serialization

Namespace Progs.Objets.Security
<Serializable> _
Public NotInheritable Class UserNotRegistredException
    Inherits LordarenException

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

    Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

End Class
End Namespace
