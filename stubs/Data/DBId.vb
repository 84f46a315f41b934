' Stand-in for the framework's GallaTor.Data.DBId: the id of one database, compared by name.
Namespace GallaTor.Data
    Public NotInheritable Class DBId
        Implements IEquatable(Of DBId)

        Public Sub New(name As String)
            Me.Name = name
        End Sub

        Public ReadOnly Property Name As String

        Public Overloads Function Equals(other As DBId) As Boolean Implements IEquatable(Of DBId).Equals
            Return other IsNot Nothing AndAlso String.Equals(Name, other.Name, StringComparison.OrdinalIgnoreCase)
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            Return Equals(TryCast(obj, DBId))
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return StringComparer.OrdinalIgnoreCase.GetHashCode(Name)
        End Function

        Public Overrides Function ToString() As String
            Return Name
        End Function

    End Class
End Namespace
