Imports Lordaren.Authentication.Entities

Namespace Apps.GestIpg

    ''' <summary>
    ''' Réglages d'exécution que l'hôte enregistre dans ses services : l'utilisateur connecté, dont
    ''' les entités liées à un organisme tirent leurs autorisations.
    ''' </summary>
    Public Class GestIpgRuntimeSettings

        ''' <summary>Utilisateur connecté, fixé par l'hôte</summary>
        Public Property User As User

    End Class

End Namespace
