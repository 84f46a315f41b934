' Declares a UI worker for Relances editions. It has the same edition loading, Publipostage and
' selection members as the other edition workers. RechercheRelance takes the integers maxRecords
' and nbJoursDernierEnvoi.
Imports Lordaren.InterServices.Objets
Imports GallaTor.Objets.Editions
Imports GallaTor.Objets.References

Namespace Core.UI
Public Interface IEditionRelancesUIWorker

    ReadOnly Property Publipostage() As IBasePublipostage
    ReadOnly Property Items() As GallaTor.Objets.Core.IEntityCollection

    Function LoadEditions(ByVal an As Annee, ByVal orga As Organisme) As Object
    Sub LoadPublipostage(ByVal modele As BaseModeleEdition, ByVal an As Annee)
    Sub ResetPublipostage()
    Sub RechercheRelance(ByVal maxRecords As Integer, ByVal nbJoursDernierEnvoi As Integer)
    Sub SelectAll()
    Sub SelectNone()

End Interface
End Namespace
