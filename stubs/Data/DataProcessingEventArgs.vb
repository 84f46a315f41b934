' Stand-in for the framework's GallaTor.Data.DataProcessingEventArgs: progress of a query or a fill.
Namespace GallaTor.Data
    Public Class DataProcessingEventArgs
        Inherits EventArgs

        Public Sub New(message As String, current As Integer, total As Integer)
            Me.Message = message
            Me.Current = current
            Me.Total = total
        End Sub

        Public ReadOnly Property Message As String
        Public ReadOnly Property Current As Integer
        Public ReadOnly Property Total As Integer

    End Class
End Namespace
