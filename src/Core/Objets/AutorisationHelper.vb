' Turns an authorization rule, a user and an organisme into an allow or deny decision; the entity
' base classes use it to set their permission flags.
Imports Lordaren.Authentication.Entities
Imports Lordaren.InterServices.Objets

Namespace Core.Objets
    Friend Module AutorisationHelper
        ''' <summary>
        ''' NonDefini, JamaisAutorise and any unlisted value deny. ToujoursAutorise allows without
        ''' looking at user or org. The two organisme rules deny when org is Nothing.
        ''' </summary>
        Public Function GiveAutorisation(ByVal regle As RegleAutorisationEntite, ByVal user As User, ByVal org As Organisme) As Boolean
            Select Case regle
                Case RegleAutorisationEntite.NonDefini, RegleAutorisationEntite.JamaisAutorise
                    Return False
                Case RegleAutorisationEntite.ToujoursAutorise
                    Return True
                Case RegleAutorisationEntite.SelonOrganismeAppartenance
                    Return org IsNot Nothing AndAlso org.IdOrganisme = user.CdOrganisme
                Case RegleAutorisationEntite.SelonOrganismesAutorises
                    ' Entries must equal the id exactly. For example, with AllowedOrganismes
                    ' "A;B", org "B" is allowed, while org "C", or the entry " B" with its leading
                    ' space, is not.
                    Return org IsNot Nothing AndAlso user.AllowedOrganismes.Split(";"c).Contains(org.IdOrganisme)
                Case Else
                    Return False
            End Select


        End Function
    End Module
End Namespace
