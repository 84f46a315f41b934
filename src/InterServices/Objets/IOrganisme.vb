' Gives read-write access to an Organisme and its code, plus short and long labels.
Namespace InterServices.Objets
Public Interface IOrganisme

    Property Organisme() As Organisme
    Property CodeOrganisme() As String
    ReadOnly Property LibelleOrganismeNomCourt() As String
    ReadOnly Property LibelleOrganismeNomLong() As String

End Interface
End Namespace
