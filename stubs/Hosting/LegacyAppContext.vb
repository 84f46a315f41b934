' Stand-in for the framework's GallaTor.Hosting.LegacyAppContext: the process-wide service
' locator that a host sets.
Namespace GallaTor.Hosting
    Public NotInheritable Class LegacyAppContext

        Private Sub New()
        End Sub

        Public Shared Property Services As IServiceProvider

    End Class
End Namespace
