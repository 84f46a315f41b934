Imports GallaTor.Data

Namespace Data

    Public NotInheritable Class NewEdeDataChecker
        Inherits BaseDatabaseChecker(Of Lordaren.Core.Data.NewLordarenDataWorker)

#Region "New..."

        Public Sub New()

            MyBase.New(NewEdeDataWorker.NewInstance(), 41)

        End Sub

#End Region

    End Class

    ''' <summary>
    ''' DebuggerStepThrough makes the debugger step over this worker's code instead of into it. Its
    ''' NewInstance only forwards EdeNew to the base factory.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Public NotInheritable Class NewEdeDataWorker
        Inherits Lordaren.Core.Data.NewLordarenDataWorker

#Region "Singleton"

        Private Sub New()
            MyBase.New()
        End Sub

        Public Shared Function NewInstance() As Lordaren.Core.Data.NewLordarenDataWorker

            Return (Lordaren.Core.Data.NewLordarenDataWorker.NewInstance(Lordaren.Core.Data.LordarenDatabases.EdeNew))

        End Function

#End Region

    End Class

End Namespace
