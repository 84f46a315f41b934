' Stand-in for the framework's GallaTor.Data.Common.OleDBWorker (ad-hoc OLE DB sources).
Namespace GallaTor.Data.Common
    Public MustInherit Class OleDBWorker
        Inherits DBWorker

        Protected Sub New(sCnxString As String, sDatabaseName As String, schema As String)
            MyBase.New(sCnxString, sDatabaseName, schema)
        End Sub

    End Class
End Namespace
