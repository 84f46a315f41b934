' Declares a UI worker for one-off editions. It loads editions for an Annee and Organisme, and
' loads or resets a Publipostage from a BaseModeleEdition. It adds, removes or selects all or none
' of the Tiers in Items, and inherits the tiers-control settings.
Imports Lordaren.InterServices.Objets
Imports GallaTor.Objets.Editions
Imports GallaTor.Objets.References

Namespace Core.UI
Public Interface IEditionPonctuelleUIWorker
    Inherits ICtlTiersSupport

    ReadOnly Property ShowSuiviReponse() As Boolean
    ReadOnly Property Publipostage() As IBasePublipostage
    ReadOnly Property Items() As GallaTor.Objets.Core.IEntityCollection

    Function LoadEditions(ByVal an As Annee, ByVal orga As Organisme) As Object
    Sub LoadPublipostage(ByVal modele As BaseModeleEdition, ByVal an As Annee)
    Sub ResetPublipostage()
    Sub Ajouter(ByVal entity As Tiers)
    Sub Supprimer(ByVal entity As Tiers)
    Sub SelectAll()
    Sub SelectNone()

End Interface
End Namespace
