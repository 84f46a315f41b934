' Supplies a database checker for ArsoeIpg2, handing BaseDatabaseChecker the worker from
' NewArsoeIpg2DataWorker.NewInstance along with the value 8.
Imports GallaTor.Data

Namespace Data

    Public NotInheritable Class NewArsoeIpg2DataChecker
        Inherits BaseDatabaseChecker(Of Lordaren.Core.Data.NewLordarenDataWorker)

#Region "New..."

        Public Sub New()

            MyBase.New(NewArsoeIpg2DataWorker.NewInstance(), 8)

        End Sub

#End Region

    End Class

    Public NotInheritable Class NewArsoeIpg2DataWorker
        Inherits Lordaren.Core.Data.NewLordarenDataWorker

#Region "Singleton"

        ''' <summary>
        ''' The private constructor stops callers from creating this subclass directly, which leaves
        ''' NewInstance as the only public way to obtain a worker.
        ''' </summary>
        Private Sub New()
            MyBase.New()
        End Sub

        Public Shared Function NewInstance() As Lordaren.Core.Data.NewLordarenDataWorker

            Return (Lordaren.Core.Data.NewLordarenDataWorker.NewInstance(Lordaren.Core.Data.LordarenDatabases.ArsoeIpg2))

        End Function

#End Region

    End Class

End Namespace
