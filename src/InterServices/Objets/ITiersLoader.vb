' Declares three LoadTiers overloads on an IdentifiantTiers. Each later overload adds, in turn, a
' DateOnly search date and a detenteur number string.
Namespace InterServices.Objets
Public Interface ITiersLoader

    Function LoadTiers(ByVal numeroTiers As IdentifiantTiers) As Tiers
    Function LoadTiers(ByVal numeroTiers As IdentifiantTiers, ByVal dtRech As DateOnly) As Tiers
    Function LoadTiers(ByVal numeroTiers As IdentifiantTiers, ByVal dtRech As DateOnly, ByVal numDetenteur As String) As Tiers

End Interface
End Namespace
