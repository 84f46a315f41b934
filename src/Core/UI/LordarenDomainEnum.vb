' Names four business domains; NonDefini (0) is the enum's default value.
Namespace Core.UI
Public Enum LordarenDomainEnum As Integer
    NonDefini = 0
    Elevage = 1
    Facture = 2
    Cotisation = 3
    Commande = 4
End Enum
End Namespace
