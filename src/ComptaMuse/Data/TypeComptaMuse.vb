' ComptaMuse source kinds, with archive variants and ModeManuel; each value is explicit and not in
' declaration order.
Namespace ComptaMuse.Data
Public Enum TypeComptaMuse As Integer
    NonDefini = 0
    Caia = 11
    CA67 = 1
    Cra = 2
    Cara = 3
    CA67Archive = 4
    CraArchive = 5
    CaraArchive = 98
    CaiaArchive = 99
    ModeManuel = 100
End Enum
End Namespace
