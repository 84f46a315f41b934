' Tiers filter choices; values jump to 10 and 99, so they are not a contiguous range.
Namespace InterServices.Objets
Public Enum TiersFilterMode As Integer
    NonDefini = 0
    OnlyCheptel = 1
    OnlyOctagri = 2
    CheptelOrOctagri = 10
    All = 99
End Enum
End Namespace
