' Stand-in for the framework's GallaTor.TimeDateHelpers.DateOnlyHelper: dates read from data rows.
Namespace GallaTor.TimeDateHelpers
    Public NotInheritable Class DateOnlyHelper

        Private Sub New()
        End Sub

        ''' <summary>The column's date; the default DateOnly when the column is null.</summary>
        Public Shared Function FromDB(row As DataRow, columnName As String) As DateOnly
            Dim value = row(columnName)
            If TypeOf value Is DBNull Then Return Nothing
            If TypeOf value Is DateOnly Then Return DirectCast(value, DateOnly)
            Return DateOnly.FromDateTime(CDate(value))
        End Function

    End Class
End Namespace
