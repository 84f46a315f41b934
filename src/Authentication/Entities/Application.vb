Namespace Authentication.Entities

    ''' <summary>
    ''' Application connue de l'authentification. Son identifiant est celui de
    ''' LordarenApplication.IdApplication.
    ''' </summary>
    Public Class Application

        Public Property Id As ApplicationId

    End Class

    ''' <summary>
    ''' Identifiant d'une application
    ''' </summary>
    Public Class ApplicationId

        Public Property AppId As Integer

    End Class

End Namespace
