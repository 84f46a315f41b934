' Stand-in for the framework's GallaTor.UI.Core.UserMessage dialogs. The library has no UI: each
' message is written to standard error, and nothing waits for an answer: a question is answered
' as by a user who accepts nothing.
Namespace GallaTor.UI.Core
    Public NotInheritable Class UserMessage

        Private Sub New()
        End Sub

        Public Shared Sub MessageException(ex As Exception)
            Console.Error.WriteLine("[Exception] " & ex.Message)
        End Sub

        Public Shared Sub MessageWarning(title As String, text As String)
            Console.Error.WriteLine("[Warning] " & title & ": " & text)
        End Sub

        Public Shared Sub MessageCritical(title As String, text As String)
            Console.Error.WriteLine("[Critical] " & title & ": " & text)
        End Sub

        Public Shared Function MessageQuestion(title As String, text As String) As Boolean
            Console.Error.WriteLine("[Question] " & title & ": " & text)
            Return False
        End Function

    End Class
End Namespace
