' Stand-in for the framework's GallaTor.Extensions conversions of MUSE (Oracle) numbers: integer
' dates written YYYYMMDD, and integers written on a fixed number of digits.
Imports System.Globalization
Imports System.Runtime.CompilerServices

Namespace GallaTor.Extensions
    Public Module OracleExtensions

        ''' <summary>
        ''' A YYYYMMDD integer as a date. With zeroAsMinValue, 0 (no date) gives DateOnly.MinValue;
        ''' otherwise it is not a date and throws like any other invalid value.
        ''' </summary>
        <Extension()>
        Public Function ToOracleDateOnly(value As Integer, zeroAsMinValue As Boolean) As DateOnly
            If value = 0 AndAlso zeroAsMinValue Then Return DateOnly.MinValue
            Return New DateOnly(value \ 10000, value \ 100 Mod 100, value Mod 100)
        End Function

        ''' <summary>The same date as ToOracleDateOnly, at midnight.</summary>
        <Extension()>
        Public Function ToOracleDate(value As Integer, zeroAsMinValue As Boolean) As DateTime
            Return value.ToOracleDateOnly(zeroAsMinValue).ToDateTime(TimeOnly.MinValue)
        End Function

        ''' <summary>The number padded with zeros to length digits, e.g. 42 on 7 gives "0000042".</summary>
        <Extension()>
        Public Function ToNumberFixedString(value As Integer, length As Integer) As String
            Return value.ToString("D" & length.ToString(CultureInfo.InvariantCulture), CultureInfo.InvariantCulture)
        End Function

    End Module
End Namespace
