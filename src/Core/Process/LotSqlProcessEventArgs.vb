' Carries progress for a batch process to event handlers. It holds a total batch count and a
' finished count, both set once in the constructor and only readable afterwards.
Namespace Core.Process

    Public NotInheritable Class LotSqlProcessEventArgs
        Inherits EventArgs

        Private _NombreTotalLots As Integer
        Private _LotsTermines As Integer

        ''' <summary>
        ''' Values are stored as given, without checks: New(10, 3) reads back 10 and 3.
        ''' </summary>
        Public Sub New(ByVal nbLots As Integer, ByVal nbFinishedLot As Integer)
            _NombreTotalLots = nbLots
            _LotsTermines = nbFinishedLot
        End Sub

#Region "Propri�t�s"
        Public ReadOnly Property NombreTotalLots() As Integer
            Get
                Return (_NombreTotalLots)
            End Get
        End Property

        Public ReadOnly Property LotsTermines() As Integer
            Get
                Return (_LotsTermines)
            End Get
        End Property
#End Region

    End Class

End Namespace
