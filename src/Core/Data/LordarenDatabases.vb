Imports GallaTor.Data

Namespace Core.Data

    ''' <summary>
    ''' Ids of the databases the library reads, each resolved to its settings through the
    ''' IDbSettingsStore that the host registers.
    ''' </summary>
    Public NotInheritable Class LordarenDatabases

        Private Sub New()
        End Sub

        Public Shared ReadOnly EdeNew As New DBId("EdeNew")
        Public Shared ReadOnly InterServicesNew As New DBId("InterServicesNew")
        Public Shared ReadOnly Elevage As New DBId("Elevage")
        Public Shared ReadOnly InfraElevage As New DBId("InfraElevage")
        Public Shared ReadOnly ArsoeIpg As New DBId("ArsoeIpg")
        Public Shared ReadOnly ArsoeIpg2 As New DBId("ArsoeIpg2")
        Public Shared ReadOnly ArsoePerf As New DBId("ArsoePerf")
        Public Shared ReadOnly ArsoeCpb As New DBId("ArsoeCpb")

    End Class

End Namespace
