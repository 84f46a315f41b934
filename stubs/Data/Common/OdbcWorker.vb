' Stand-in for the framework's GallaTor.Data.Common.OdbcWorker (ad-hoc ODBC sources).
Namespace GallaTor.Data.Common
    Public MustInherit Class OdbcWorker
        Inherits DBWorker

        Protected Sub New(sCnxString As String, sDatabaseName As String, schema As String)
            MyBase.New(sCnxString, sDatabaseName, schema)
        End Sub

    End Class
End Namespace
