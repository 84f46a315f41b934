' Process-wide OleDB worker, created on first use, with no connection string of its own and a
' fixed descriptive database name. It names no database version or update-date property.
Imports GallaTor.Data
Imports GallaTor.Data.Common

Namespace Core.Data
    <System.Diagnostics.DebuggerStepThrough()> _
    Public NotInheritable Class MiscOleDBDataWorker
        Inherits OleDBWorker


#Region "CONSTRUCTION"

        Private Sub New()
            MyBase.New(String.Empty, "Diverses sources de données OleDB", String.Empty)
        End Sub

#End Region


#Region "SINGLETON"

        Private Shared _Instance As MiscOleDBDataWorker
        Private Shared ReadOnly _Mylock As New Object()

        ''' <summary>
        ''' The lock makes check-and-create atomic, so concurrent first calls still share one
        ''' instance, and every later call returns that same object.
        ''' </summary>
        Public Shared Function NewInstance() As MiscOleDBDataWorker
            SyncLock _Mylock
                If _Instance Is Nothing Then _Instance = New MiscOleDBDataWorker()
                Return _Instance
            End SyncLock
        End Function

#End Region


#Region "PROPERTIES"

        ''' <summary>
        ''' Gives no property name, whereas NewLordarenDataWorker names DB_Version and
        ''' DtMaj_Version.
        ''' </summary>
        Protected Overrides Function FindDatabaseVersionPropertyName() As String
            Return String.Empty
        End Function

        Protected Overrides Function FindDatabaseUpdateDatePropertyName() As String
            Return String.Empty
        End Function

#End Region

    End Class
End Namespace
