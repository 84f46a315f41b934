' Stand-in for the framework's GallaTor.Objets.Security.BaseUser: only its shared helper that
' builds the cache key of an application's right (application code and right id).
Imports System.Globalization

Namespace GallaTor.Objets.Security
    Public MustInherit Class BaseUser

        ''' <summary>
        ''' "code|id": the code is an integer, so the first "|" ends it and two applications never
        ''' share a key for the same id.
        ''' </summary>
        Public Shared Function BuildUniqueId(cdApplication As Integer, id As String) As String
            Return cdApplication.ToString(CultureInfo.InvariantCulture) & "|" & id
        End Function

    End Class
End Namespace
