' Exposes read-only cheptel facts: one EstActif Boolean for each of eight animal groups, a
' Categorie string and the EstFlaguePasseport flag. No member can be set through this interface.
Namespace InterServices.Objets
Public Interface ICheptelInfo

    ReadOnly Property EstActifBovins() As Boolean
    ReadOnly Property EstActifOvins() As Boolean
    ReadOnly Property EstActifCaprins() As Boolean
    ReadOnly Property EstActifPorcins() As Boolean
    ReadOnly Property EstActifVolailleLapin() As Boolean
    ReadOnly Property EstActifPisciculture() As Boolean
    ReadOnly Property EstActifApiculture() As Boolean
    ReadOnly Property EstActifEquins() As Boolean
    ReadOnly Property Categorie() As String
    ReadOnly Property EstFlaguePasseport() As Boolean

End Interface
End Namespace
