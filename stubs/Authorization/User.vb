' Stand-in for the framework's GallaTor.Authorization.DataModels.User: the logged-in user's own
' organisation code and the ";"-separated codes of the organisations he may reach.
Namespace GallaTor.Authorization.DataModels
    Public Class User

        Public Property CdOrganisme As String

        Public Property AllowedOrganismes As String

    End Class
End Namespace
