' Read-only audit data for an Octagri record. For both creation and modification it gives a
' DateTime, a user code, a user string and the Acteur.
Namespace Octagri.Objets
Public Interface IOctagriUpdateInfo

    ReadOnly Property DateCreation() As DateTime
    ReadOnly Property CodeUserCreation() As String
    ReadOnly Property UserCreation() As String
    ReadOnly Property ActeurCreation() As Acteur
    ReadOnly Property DateModification() As DateTime
    ReadOnly Property CodeUserModification() As String
    ReadOnly Property UserModification() As String
    ReadOnly Property ActeurModification() As Acteur

End Interface
End Namespace
