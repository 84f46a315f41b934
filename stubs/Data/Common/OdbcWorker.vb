' Stand-in for the framework's GallaTor.Data.Common.OdbcWorker (ad-hoc ODBC sources): opens a
' System.Data.Odbc connection on the worker's connection string (a driver of unixODBC).
Imports System.Data.Common
Imports System.Data.Odbc

Namespace GallaTor.Data.Common
    Public MustInherit Class OdbcWorker
        Inherits DBWorker

        Protected Sub New(sCnxString As String, sDatabaseName As String, schema As String)
            MyBase.New(sCnxString, sDatabaseName, schema)
        End Sub

        Protected Overrides Function OpenConnection() As DbConnection
            Dim connection As New OdbcConnection(ChaineConnexion)
            connection.Open()
            Return connection
        End Function

    End Class
End Namespace
