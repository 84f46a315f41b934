' Stand-in for the framework's GallaTor.UI.Core.ITiersInformation: what a tiers picker shows.
Namespace GallaTor.UI.Core
    Public Interface ITiersInformation

        ReadOnly Property IdentifiantTiers As String
        ReadOnly Property DenominationTiers As String
        ReadOnly Property DenominationCourteTiers As String
        ReadOnly Property CommuneTiers As String

    End Interface
End Namespace
