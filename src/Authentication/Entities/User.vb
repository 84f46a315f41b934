Namespace Authentication.Entities

    ''' <summary>
    ''' Utilisateur connecté : son organisme d'appartenance et les organismes auxquels il a accès.
    ''' </summary>
    Public Class User

        ''' <summary>Code de l'organisme d'appartenance</summary>
        Public Property CdOrganisme As String

        ''' <summary>Codes des organismes autorisés, séparés par ";"</summary>
        Public Property AllowedOrganismes As String

    End Class

End Namespace
