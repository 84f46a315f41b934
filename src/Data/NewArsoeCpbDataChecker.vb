' Supplies a database checker for ArsoeCpb. It builds its worker through
' NewArsoeCpbDataWorker.NewInstance and passes it, with the value 5, to BaseDatabaseChecker.
Imports GallaTor.Data

Namespace Data

    Public NotInheritable Class NewArsoeCpbDataChecker
        Inherits BaseDatabaseChecker(Of Lordaren.Core.Data.NewLordarenDataWorker)

#Region "New..."

        Public Sub New()

            MyBase.New(NewArsoeCpbDataWorker.NewInstance(), 5)

        End Sub

#End Region

    End Class

    Public NotInheritable Class NewArsoeCpbDataWorker
        Inherits Lordaren.Core.Data.NewLordarenDataWorker

#Region "Singleton"

        Private Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Returns the base factory's worker for ArsoeCpb, typed as the base class; this private
        ''' constructor is not called here.
        ''' </summary>
        Public Shared Function NewInstance() As Lordaren.Core.Data.NewLordarenDataWorker

            Return (Lordaren.Core.Data.NewLordarenDataWorker.NewInstance(Lordaren.Core.Data.LordarenDatabases.ArsoeCpb))

        End Function

#End Region

    End Class

End Namespace
