' Supplies a database checker for Elevage. It passes the worker from
' NewElevageDataWorker.NewInstance and the value 24 to BaseDatabaseChecker.
Imports GallaTor.Data

Namespace Data

    Public NotInheritable Class NewElevageDataChecker
        Inherits BaseDatabaseChecker(Of Lordaren.Core.Data.NewLordarenDataWorker)

#Region "New..."

        Public Sub New()

            MyBase.New(NewElevageDataWorker.NewInstance(), 24)

        End Sub

#End Region

    End Class

    ''' <summary>
    ''' DebuggerStepThrough makes the debugger step over this worker's code. NewInstance forwards
    ''' Elevage to the base factory and returns its worker as the base type.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Public NotInheritable Class NewElevageDataWorker
        Inherits Lordaren.Core.Data.NewLordarenDataWorker

#Region "Constructeur Shared"

        Private Sub New()
            MyBase.New()
        End Sub

        Public Shared Function NewInstance() As Lordaren.Core.Data.NewLordarenDataWorker

            Return (Lordaren.Core.Data.NewLordarenDataWorker.NewInstance(Lordaren.Core.Data.LordarenDatabases.Elevage))

        End Function

#End Region

    End Class

End Namespace
