' Supplies a database checker for InfraElevage, giving BaseDatabaseChecker the worker from
' NewInfraElevageDataWorker.NewInstance and the value 13.
Imports GallaTor.Data

Namespace Data

    Public NotInheritable Class NewInfraElevageDataChecker
        Inherits BaseDatabaseChecker(Of Lordaren.Core.Data.NewLordarenDataWorker)

#Region "New..."

        Public Sub New()

            MyBase.New(NewInfraElevageDataWorker.NewInstance(), 13)

        End Sub

#End Region

    End Class

    <System.Diagnostics.DebuggerStepThrough()> _
    Public NotInheritable Class NewInfraElevageDataWorker
        Inherits Lordaren.Core.Data.NewLordarenDataWorker

#Region "Singleton"

        Private Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Forwards InfraElevage to the shared base factory; the private constructor stays unused,
        ''' so the worker comes entirely from that factory.
        ''' </summary>
        Public Shared Function NewInstance() As Lordaren.Core.Data.NewLordarenDataWorker

            Return (Lordaren.Core.Data.NewLordarenDataWorker.NewInstance(Lordaren.Core.Data.LordarenDatabases.InfraElevage))

        End Function

#End Region

    End Class

End Namespace
