' Declares a UI worker over the edition history of one Tiers. It searches editions and loads,
' resets or reissues the Publipostage of a BaseEditHistoView. UpdateEdition returns a Boolean.
Imports Lordaren.InterServices.Objets
Imports GallaTor.Objets.Editions

Namespace Core.UI
Public Interface IHistoriqueEditionsUIWorker
    Inherits ICtlTiersSupport

    ReadOnly Property Publipostage() As IBasePublipostage

    Sub LoadPublipostage(ByVal editView As BaseEditHistoView)
    Sub ResetPublipostage()
    Sub Reedition(ByVal editView As BaseEditHistoView)
    Function UpdateEdition(ByVal editView As BaseEditHistoView) As Boolean
    Function RechercheEditions(ByVal ti As Tiers) As Object

End Interface
End Namespace
