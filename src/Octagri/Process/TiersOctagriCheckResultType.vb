' Result codes of a Tiers check against Octagri. NotSet (0) is the default and IsValid is 1. The
' other codes are grouped in hundreds by the level their names mention: 1xx covers the Entreprise
' and Tiers identifiers, 2xx the Etablissement, and 3xx and 4xx the LieuGeographique.
Namespace Octagri.Process
Public Enum TiersOctagriCheckResultType As Integer
    NotSet = 0
    IsValid = 1
    EntrepriseInactive = 101
    EntrepriseNotLinked = 102
    EntrepriseNoDetenteurLinked = 103
    EntrepriseIncorrectNumberOfDetenteurLinked = 104
    EntrepriseToManyDetenteurLinked = 105
    TiersNoSiren = 111
    EntrepriseNoSiren = 112
    EntrepriseBadSiren = 113
    TiersNoNumagrin = 114
    EntrepriseNoNumagrin = 115
    EntrepriseBadNumagrin = 116
    EntrepriseNoEtablissement = 201
    EntrepriseNoEtablissementActif = 202
    TiersNoSiret = 211
    EtablissementNoSiret = 212
    EtablissementBadSiret = 213
    TiersNoNumagrit = 214
    EtablissementNoNumagrit = 215
    EtablissementBadNumagrit = 216
    EtablissementNoLieuGeographique = 301
    EtablissementNoLieuGeographiqueActif = 302
    EtablissementNoLieuGeographiqueActifWithCheptel = 303
    EtablissementToManyLieuGeographiqueActifWithCheptel = 304
    ''' <summary>
    ''' The 400 codes are named from the LieuGeographique side, about its links to an etablissement
    ''' or enterprise.
    ''' </summary>
    LieuGeographiqueNoEtablissement = 401
    LieuGeographiqueNoEnterprise = 402
    LieuGeographiqueNotCorrectEnterprise = 403
End Enum
End Namespace
