' Stand-in for the framework's GallaTor.Data.IDbSettingsStore, which a host registers: where each
' database is (server, database name, credentials).
Namespace GallaTor.Data
    Public Interface IDbSettingsStore
        Function RetrieveDbSettings(dbId As DBId) As DbSettings
    End Interface

    Public Class DbSettings
        Public Property Server As String
        Public Property Port As Integer
        Public Property Database As String
        Public Property UserName As String
        Public Property Password As String
    End Class
End Namespace
