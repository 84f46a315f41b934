' Stand-in for the framework's GallaTor.Data.QueryResult: the outcome of a command that returns no rows.
Namespace GallaTor.Data
    Public Class QueryResult

        Public Sub New(success As Boolean, rowsAffected As Integer, errorMessage As String)
            Me.Success = success
            Me.RowsAffected = rowsAffected
            Me.ErrorMessage = errorMessage
        End Sub

        Public ReadOnly Property Success As Boolean
        Public ReadOnly Property RowsAffected As Integer
        Public ReadOnly Property ErrorMessage As String

    End Class
End Namespace
