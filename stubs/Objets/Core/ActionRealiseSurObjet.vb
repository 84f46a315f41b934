' Stand-in for the framework's GallaTor.Objets.Core.ActionRealiseSurObjet: what was done to an object.
Namespace GallaTor.Objets.Core
    Public Enum ActionRealiseSurObjet As Integer
        NonDefini = 0
        Ajout = 1
        Modification = 2
        Suppression = 3
    End Enum
End Namespace
