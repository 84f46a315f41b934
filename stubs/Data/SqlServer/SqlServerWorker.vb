' Stand-in for the framework's GallaTor.Data.SqlServer.SqlServerWorker.
Namespace GallaTor.Data.SqlServer
    Public MustInherit Class SqlServerWorker
        Inherits DBWorker

        Protected Sub New(sCnxString As String, sDatabaseName As String, schema As String)
            MyBase.New(sCnxString, sDatabaseName, schema)
        End Sub

    End Class
End Namespace
