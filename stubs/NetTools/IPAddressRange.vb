' Stand-in for NetTools.IPAddressRange (its package is not served here): a CIDR range, handed on
' to System.Net.IPNetwork.
Imports System.Net

Namespace NetTools
    Public Class IPAddressRange

        Private ReadOnly _Network As IPNetwork

        Private Sub New(network As IPNetwork)
            _Network = network
        End Sub

        Public Shared Function Parse(cidr As String) As IPAddressRange
            Return New IPAddressRange(IPNetwork.Parse(cidr))
        End Function

        Public Function Contains(address As IPAddress) As Boolean
            Return _Network.Contains(address)
        End Function

    End Class
End Namespace
