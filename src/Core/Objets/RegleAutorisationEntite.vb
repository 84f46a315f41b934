' Rules for authorising an entity, from organisme-based to always or never; NonDefini is 0.
Namespace Core.Objets
Public Enum RegleAutorisationEntite As Integer
    NonDefini = 0
    SelonOrganismeAppartenance = 1
    SelonOrganismesAutorises = 2
    ToujoursAutorise = 3
    JamaisAutorise = 4
End Enum
End Namespace
