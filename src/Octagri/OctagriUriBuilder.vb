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

    End Class

End Namespace
