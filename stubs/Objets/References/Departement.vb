' Stand-in for the framework's GallaTor.Objets.References.Departement: a French département, its
' value being the département's number (1 to 95); Aucun (0) for none.
Namespace GallaTor.Objets.References
    Public Enum Departement As Integer
        Aucun = 0
    End Enum
End Namespace
