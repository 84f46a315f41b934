' Supplies a database checker for ArsoeIpg. Its worker comes from
' NewArsoeIpgDataWorker.NewInstance and goes to BaseDatabaseChecker with the value 20.
Imports GallaTor.Data

Namespace Data

    Public NotInheritable Class NewArsoeIpgDataChecker
        Inherits BaseDatabaseChecker(Of Lordaren.Core.Data.NewLordarenDataWorker)

#Region "New..."

        Public Sub New()

            MyBase.New(NewArsoeIpgDataWorker.NewInstance(), 20)

        End Sub

#End Region

    End Class

    Public NotInheritable Class NewArsoeIpgDataWorker
        Inherits Lordaren.Core.Data.NewLordarenDataWorker

#Region "Singleton"

        Private Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Delegates to the shared base factory with ArsoeIpg and returns its result typed as
        ''' NewLordarenDataWorker.
        ''' </summary>
        Public Shared Function NewInstance() As Lordaren.Core.Data.NewLordarenDataWorker

            Return (Lordaren.Core.Data.NewLordarenDataWorker.NewInstance(Lordaren.Core.Data.LordarenDatabases.ArsoeIpg))

        End Function

#End Region

    End Class

End Namespace
