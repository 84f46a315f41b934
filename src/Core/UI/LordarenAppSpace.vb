Namespace Core.UI
Public Enum LordarenAppSpace
    ''' <summary>
    ''' Zero is what an unassigned LordarenAppSpace variable holds.
    ''' </summary>
    NonDefini = 0
    Elevage = 1
    Facture = 2
    Cotisation = 3
    Commande = 4
End Enum
End Namespace
