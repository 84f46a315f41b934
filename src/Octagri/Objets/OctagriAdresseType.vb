' Address roles for Octagri records numbered 1 to 4; NonDefini is 0.
Namespace Octagri.Objets
Public Enum OctagriAdresseType As Integer
    NonDefini = 0
    Juridique = 1
    Correspondance = 2
    Facturation = 3
    Livraison = 4
End Enum
End Namespace
