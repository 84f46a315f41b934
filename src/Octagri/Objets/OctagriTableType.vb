' Says which of three Octagri tables applies; NonDefini is the zero default.
Namespace Octagri.Objets
Public Enum OctagriTableType As Integer
    NonDefini = 0
    Entreprise = 1
    Etablissement = 2
    LieuGeographique = 3
End Enum
End Namespace
