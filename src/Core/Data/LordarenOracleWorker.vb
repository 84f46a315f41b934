' Abstract Oracle worker base that forwards its connection string, database name and schema to
' OracleWorker and adds a process-wide ContexteExecution slot.
Imports System.Security.Permissions
Imports GallaTor.Data
Imports Lordaren.Progs.Objets.Security

Namespace Core.Data
    ''' <summary>
    ''' Couche d'acc�s � une donn�e Oracle.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Public MustInherit Class LordarenOracleWorker
        Inherits GallaTor.Data.Oracle.OracleWorker

        ''' <summary>
        ''' Shared, so one value serves every subclass and instance; it is Nothing until something
        ''' assigns Contexte, and it is separate from the slot in LordarenSqlServerWorker.
        ''' </summary>
        Private Shared _Contexte As ContexteExecution


#Region "CONSTRUCTION"

        Protected Sub New(ByVal sCnxString As String, ByVal sDatabaseName As String, ByVal schema As String)
            MyBase.New(sCnxString, sDatabaseName, schema)
        End Sub

#End Region


#Region "CONTEXTE EXECUTION"

        Public Shared Property Contexte() As ContexteExecution
            Get
                Return _Contexte
            End Get
            Set(ByVal Value As ContexteExecution)
                _Contexte = Value
            End Set
        End Property

#End Region

    End Class
End Namespace
