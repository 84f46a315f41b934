' Declares three read-only tiers-control settings; two of the edition UI worker interfaces inherit
' it.
Imports Lordaren.Core.Entities
Imports Lordaren.InterServices.Objets

Namespace Core.UI
Public Interface ICtlTiersSupport

    ReadOnly Property TypeTiersDefaut() As TypeTiersEnum
    ReadOnly Property AllowedTiers() As TiersFilterMode
    ReadOnly Property NumTiersEnabled() As Boolean

End Interface
End Namespace
