' Works out the execution site of the current machine from its own IPv4 addresses. GiveSite
' resolves the host's addresses through DNS and marks, through AddSite, each site whose subnet
' contains one of them in the shared set. It then returns one marked site by a fixed priority, or
' NotDefini when nothing matched.
Imports Lordaren.Core
Imports Lordaren.Domain
Imports GallaTor.Core
Imports GallaTor.Domain
Imports GallaTor.Windows.Printing
Imports System.Net.Sockets
Imports NetTools
Imports System.Net
Imports Lordaren.Hosting

Namespace Progs.Objets.Security
Public Class SiteExecutionFinder

    ''' <summary>
    ''' Sites matched during the current GiveSite call; it is cleared at the start of each call, so
    ''' earlier calls leave no trace.
    ''' </summary>
    Private ReadOnly _HSetSites As New HashSet(Of Hosting.SiteExecProg)

    Public Function GiveSite() As Hosting.SiteExecProg
        Dim lRange1 As IPAddressRange = IPAddressRange.Parse("10.67.0.0/19")
        Dim lRange2 As IPAddressRange = IPAddressRange.Parse("10.68.0.0/19")
        Dim lRange3 As IPAddressRange = IPAddressRange.Parse("10.108.208.0/22")
        Dim lRange4 As IPAddressRange = IPAddressRange.Parse("10.108.252.0/22")
        Dim lRange5 As IPAddressRange = IPAddressRange.Parse("172.25.67.0/24")
        Dim lRange6 As IPAddressRange = IPAddressRange.Parse("172.25.68.0/24")
        Dim lRange7 As IPAddressRange = IPAddressRange.Parse("192.168.16.0/20")

        ' Dns.GetHostEntry raises a SocketException if resolution fails; only the returned
        ' AddressList is examined.
        Dim oHostEntry As IPHostEntry = Dns.GetHostEntry(Dns.GetHostName)
        _HSetSites.Clear()

        For Each adresse As IPAddress In oHostEntry.AddressList
            ' IPv6 addresses are skipped. A host with several IPv4 addresses can mark several
            ' sites.
            If adresse.AddressFamily = AddressFamily.InterNetwork Then
                If lRange1.Contains(adresse) Then AddSite(Hosting.SiteExecProg.Montmoreau)
                If lRange2.Contains(adresse) Then AddSite(Hosting.SiteExecProg.Gourville)
                If lRange3.Contains(adresse) Then AddSite(Hosting.SiteExecProg.Cra)
                If lRange4.Contains(adresse) Then AddSite(Hosting.SiteExecProg.Cra)
                If lRange5.Contains(adresse) Then AddSite(Hosting.SiteExecProg.CA67)
                If lRange6.Contains(adresse) Then AddSite(Hosting.SiteExecProg.Caia)
                If lRange7.Contains(adresse) Then AddSite(Hosting.SiteExecProg.Chambre86)
            End If
        Next

        ' The priority differs from the check order: a machine in both the CA67 and Cra ranges
        ' resolves to CA67.
        If _HSetSites.Contains(Hosting.SiteExecProg.Montmoreau) Then
            Return Hosting.SiteExecProg.Montmoreau
        ElseIf _HSetSites.Contains(Hosting.SiteExecProg.Gourville) Then
            Return Hosting.SiteExecProg.Gourville
        ElseIf _HSetSites.Contains(Hosting.SiteExecProg.CA67) Then
            Return Hosting.SiteExecProg.CA67
        ElseIf _HSetSites.Contains(Hosting.SiteExecProg.Caia) Then
            Return Hosting.SiteExecProg.Caia
        ElseIf _HSetSites.Contains(Hosting.SiteExecProg.Cra) Then
            Return Hosting.SiteExecProg.Cra
        ElseIf _HSetSites.Contains(Hosting.SiteExecProg.Chambre86) Then
            Return Hosting.SiteExecProg.Chambre86
        Else
            Return Hosting.SiteExecProg.NotDefini
        End If

    End Function

    ''' <summary>
    ''' Records a site at most once per call, so the set holds no duplicates.
    ''' </summary>
    Private Sub AddSite(ByVal site As Hosting.SiteExecProg)
        If Not _HSetSites.Contains(site) Then _HSetSites.Add(site)
    End Sub

End Class
End Namespace
