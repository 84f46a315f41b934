' Stand-in for the framework's GallaTor.Data.Oracle.OracleWorker. No line of the library queries
' Oracle: the worker only holds its connection string.
Namespace GallaTor.Data.Oracle
    Public MustInherit Class OracleWorker
        Inherits DBWorker

        Protected Sub New(sCnxString As String, sDatabaseName As String, schema As String)
            MyBase.New(sCnxString, sDatabaseName, schema)
        End Sub

    End Class
End Namespace
