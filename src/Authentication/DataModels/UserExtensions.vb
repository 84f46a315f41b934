' Resolves a user's own organisme code and its semicolon-separated allowed codes into Organisme
' objects, each looked up through Organisme.GetOrganisme.
Imports Lordaren.InterServices

Namespace Authentication.DataModels
Public Module UserExtensions

    Public Function GiveOrganisme(user As GallaTor.Authorization.DataModels.User) As Objets.Organisme
        If user Is Nothing Then Return Nothing
        Return Objets.Organisme.GetOrganisme(user.CdOrganisme)
    End Function

    Public Function GiveAllowedOrganismes(user As GallaTor.Authorization.DataModels.User) As Objets.OrganismeCollection
        ' Unlike GiveOrganisme, a missing user yields an empty collection rather than Nothing.
        If user Is Nothing Then Return Objets.OrganismeCollection.NewInstance

        If String.IsNullOrEmpty(user.AllowedOrganismes) Then
            Return Objets.OrganismeCollection.NewInstance
        End If

        Dim list As New List(Of Objets.Organisme)
        ' "A;B" gives two lookups; an empty segment, as in "A;", is kept and also passed to
        ' GetOrganisme.
        For Each orgStr As String In user.AllowedOrganismes.Split(";")
            list.Add(Objets.Organisme.GetOrganisme(orgStr))
        Next

        Return Objets.OrganismeCollection.NewInstance(list)
    End Function

End Module
End Namespace
