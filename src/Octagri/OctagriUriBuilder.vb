Namespace Octagri

    ''' <summary>
    ''' Links to the pages of the Octagri web application. Its address is the setting
    ''' LORDAREN_OCTAGRI_URL (environment), by default https://octagri/.
    ''' </summary>
    Public NotInheritable Class OctagriUriBuilder

        Private Const DefaultOctagriUrl As String = "https://octagri/"

        Private Sub New()
        End Sub

        Private Shared ReadOnly Property OctagriUri As Uri
            Get
                Dim url As String = If(Environment.GetEnvironmentVariable("LORDAREN_OCTAGRI_URL"), DefaultOctagriUrl)
                Return New Uri(If(url.EndsWith("/"c), url, url & "/"))
            End Get
        End Property

        ''' <summary>Lien vers la fiche de l'entreprise; Nothing sans identifiant.</summary>
        Public Shared Function BuildEnterpriseUri(ByVal externalTableId As String) As Uri
            If String.IsNullOrEmpty(externalTableId) Then Return Nothing
            Return New Uri(OctagriUri, "entreprise/" & Uri.EscapeDataString(externalTableId.Trim()))
        End Function

        ''' <summary>Lien vers la fiche du BAF; Nothing sans identifiant.</summary>
        Public Shared Function BuildBafUri(ByVal bafId As String) As Uri
            If String.IsNullOrEmpty(bafId) Then Return Nothing
            Return New Uri(OctagriUri, "baf/" & Uri.EscapeDataString(bafId.Trim()))
        End Function

        ''' <summary>Lien vers la fiche de la commande (opportunité); Nothing sans identifiant.</summary>
        Public Shared Function BuildOpportunityUri(ByVal oppId As String) As Uri
            If String.IsNullOrEmpty(oppId) Then Return Nothing
            Return New Uri(OctagriUri, "opportunite/" & Uri.EscapeDataString(oppId.Trim()))
        End Function

        ''' <summary>Lien vers la fiche du lieu géographique; Nothing sans identifiant.</summary>
        Public Shared Function BuildLieuGeographiqueUri(ByVal lgId As String) As Uri
            If String.IsNullOrEmpty(lgId) Then Return Nothing
            Return New Uri(OctagriUri, "lieugeographique/" & Uri.EscapeDataString(lgId.Trim()))
        End Function

    End Class

End Namespace
