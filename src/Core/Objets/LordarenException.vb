' Abstract serializable base for the application's exceptions. It adds no state, and each of its
' four protected constructors only forwards to Exception, so only derived types can be thrown.
Imports System.Runtime.Serialization

Namespace Core.Objets
    <Serializable()> Public MustInherit Class LordarenException
        Inherits Exception

#Region "New..."
        Protected Sub New()
            MyBase.New()
        End Sub
        Protected Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
        Protected Sub New(ByVal message As String, ByVal innerException As System.Exception)
            MyBase.New(message, innerException)
        End Sub
        ''' <summary>
        ''' Lets derived types restore their state when deserialized.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub
#End Region


    End Class

End Namespace
