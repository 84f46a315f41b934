Imports Lordaren.InterServices.Objets
Imports GallaTor.Objets.Editions
Imports GallaTor.Objets.References

Namespace Core.UI
''' <summary>
''' Here LoadEditions returns a typed sequence of BaseModeleEdition, while the other edition workers
''' return Object.
''' </summary>
Public Interface IEditionMasseUIWorker

    ReadOnly Property ShowSuiviReponse() As Boolean
    ReadOnly Property ShowTypeElevageBovinPanel() As Boolean
    ReadOnly Property Publipostage() As IBasePublipostage
    ReadOnly Property Items() As GallaTor.Objets.Core.IEntityCollection

    ''' <summary>
    ''' Takes the year and organisation as filters and yields typed BaseModeleEdition values, so a
    ''' caller can hand one straight to LoadPublipostage without casting.
    ''' </summary>
    Function LoadEditions(ByVal an As Annee, ByVal orga As Organisme) As IEnumerable(Of BaseModeleEdition)
    Sub LoadPublipostage(ByVal modele As BaseModeleEdition, ByVal an As Annee)
    Sub ResetPublipostage()
    ''' <summary>
    ''' The limit comes first as an Integer, and the four trailing Boolean flags are separate
    ''' parameters of the same type, so callers must keep their positional order.
    ''' </summary>
    Sub RechercherMasse(ByVal iMaxElements As Integer, ByVal departement As Departement, ByVal bElevHcp As Boolean, ByVal bElevCpl As Boolean, ByVal bElevCpv As Boolean, ByVal bElevCplv As Boolean)
    Sub SelectAll()
    Sub SelectNone()

End Interface
End Namespace
