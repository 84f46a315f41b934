' Chooses a complete or differential Octagri reload; NonDefini is 0.
Namespace Octagri.Process
Public Enum ModeRechargementOctagri As Integer
    NonDefini = 0
    Complet = 1
    Differentiel = 2
End Enum
End Namespace
