' Two Tiers file modes; NonDefini is the zero default.
Namespace InterServices.Objets
Public Enum ModeFichierTiersMuse As Integer
    NonDefini = 0
    TiersFiche24 = 1
    TiersFiche30 = 2
End Enum
End Namespace
