' Stand-in for the framework's GallaTor.Extensions formatting helpers.
Imports System.Globalization
Imports System.Runtime.CompilerServices

Namespace GallaTor.Extensions
    Public Module StringExtensions

        <Extension()>
        Public Function ToFormatInvariant(format As String, ParamArray args As Object()) As String
            Return String.Format(CultureInfo.InvariantCulture, format, args)
        End Function

        <Extension()>
        Public Function ToCustomString(value As DateOnly, format As String) As String
            Return value.ToString(format, CultureInfo.InvariantCulture)
        End Function

        <Extension()>
        Public Function ToCustomString(value As Integer, format As String) As String
            Return value.ToString(format, CultureInfo.InvariantCulture)
        End Function

    End Module
End Namespace
