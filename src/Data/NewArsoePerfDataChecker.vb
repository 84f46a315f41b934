' Supplies a database checker for ArsoePerf, passing BaseDatabaseChecker the worker built by
' NewArsoePerfDataWorker.NewInstance and the value 11.
Imports GallaTor.Data

Namespace Data

    Public NotInheritable Class NewArsoePerfDataChecker
        Inherits BaseDatabaseChecker(Of Lordaren.Core.Data.NewLordarenDataWorker)

#Region "New..."

        Public Sub New()

            MyBase.New(NewArsoePerfDataWorker.NewInstance(), 11)

        End Sub

#End Region

    End Class

    Public NotInheritable Class NewArsoePerfDataWorker
        Inherits Lordaren.Core.Data.NewLordarenDataWorker

#Region "Singleton"

        Private Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Delegates to the shared base factory with ArsoePerf; the object returned is whatever
        ''' that factory builds, typed as the base class.
        ''' </summary>
        Public Shared Function NewInstance() As Lordaren.Core.Data.NewLordarenDataWorker

            Return (Lordaren.Core.Data.NewLordarenDataWorker.NewInstance(Lordaren.Core.Data.LordarenDatabases.ArsoePerf))

        End Function

#End Region

    End Class

End Namespace
