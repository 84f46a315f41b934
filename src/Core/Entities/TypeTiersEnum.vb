Namespace Core.Entities
''' <summary>
''' Kinds of tiers; each value is the TypeTiers code of the tiers rows. None (0) is the value of an
''' unset field of this type. Values and names are stored (serialized data, GlobalId): keep them.
''' </summary>
Public Enum TypeTiersEnum As Integer
    None = 0
    Cheptel = 1
    EntrepriseOctagri = 2
    CheptelOSVosgienne = 3
    LieuGeographique = 4
    Exploitant = 10
    Proprietaire = 11
    SCI = 12
    Aucun = 99
End Enum
End Namespace
