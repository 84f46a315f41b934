' Stand-in for the framework's GallaTor.Data.QueryResult: the outcome of a command that returns no rows.
Namespace GallaTor.Data
    Public Class QueryResult

        Public Sub New(success As Boolean, errorMessage As String)
            Me.Success = success
            Me.ErrorMessage = errorMessage
        End Sub

        Public ReadOnly Property Success As Boolean
        Public ReadOnly Property ErrorMessage As String

    End Class
End Namespace
