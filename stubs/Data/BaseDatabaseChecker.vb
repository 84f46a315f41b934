' Stand-in for the framework's GallaTor.Data.BaseDatabaseChecker(Of TWorker): compares the schema
' version that a database holds with the one the code expects.
Namespace GallaTor.Data
    Public MustInherit Class BaseDatabaseChecker(Of TWorker As DBWorker)

        Private ReadOnly _Worker As TWorker
        Private ReadOnly _ExpectedVersion As Integer

        Protected Sub New(worker As TWorker, expectedVersion As Integer)
            _Worker = worker
            _ExpectedVersion = expectedVersion
        End Sub

        ''' <summary>True when the database is at the expected schema version.</summary>
        Public Function IsDatabaseVersionValid() As Boolean
            Dim version As Integer
            Return Integer.TryParse(_Worker.ReadDatabaseVersion(), version) AndAlso version = _ExpectedVersion
        End Function

    End Class
End Namespace
