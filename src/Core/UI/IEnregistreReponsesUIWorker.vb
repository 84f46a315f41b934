' Declares a UI worker for recording answers. Besides loading editions and loading or resetting
' the Publipostage, it records a code through EnregistreReponse and searches by Departement
' through RechercheNonReponse. It calls Reedition on an IEditHistoView and selects all or none of
' Items.
Imports Lordaren.InterServices.Objets
Imports GallaTor.Objets.Editions
Imports GallaTor.Objets.References

Namespace Core.UI
Public Interface IEnregistreReponsesUIWorker

    ReadOnly Property Publipostage() As IBasePublipostage
    ReadOnly Property Items() As GallaTor.Objets.Core.IEntityCollection

    Function LoadEditions(ByVal an As Annee, ByVal orga As Organisme) As Object
    Sub LoadPublipostage(ByVal modele As BaseModeleEdition, ByVal an As Annee)
    Sub ResetPublipostage()
    Sub EnregistreReponse(ByVal codeReponse As String)
    Sub RechercheNonReponse(ByVal dept As Departement)
    Sub Reedition(ByVal editView As IEditHistoView)
    Sub SelectAll()
    Sub SelectNone()

End Interface
End Namespace
