' Stand-in for the framework's GallaTor.Objets.Editions.SqlServer.SqlServerBaseEditHisto: the base
' of a history record of an edition (a printed document), read from a SQL Server row.
Imports System.Runtime.Serialization
Imports GallaTor.Objets.Core

Namespace GallaTor.Objets.Editions.SqlServer
    <Serializable>
    Public MustInherit Class SqlServerBaseEditHisto
        Inherits DataEntity

        Protected Sub New()
        End Sub

        Protected Sub New(dRow As DataRow, rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

    End Class
End Namespace
