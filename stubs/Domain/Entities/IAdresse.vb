' Stand-in for the framework's GallaTor.Domain.Entities.IAdresse: a postal address with its phones,
' fax, mail and contact, and the formatted forms built from them.
Namespace GallaTor.Domain.Entities
    Public Interface IAdresse

        ReadOnly Property Destinataire1 As String
        ReadOnly Property Destinataire2 As String
        ReadOnly Property ComplementAdresse As String
        ReadOnly Property AdresseVoie As String
        ReadOnly Property DistributionSpeciale As String
        ReadOnly Property CodePostal As String
        ReadOnly Property Commune As String
        ReadOnly Property CodePostalCommune As String
        ReadOnly Property Pays As String
        ReadOnly Property Telephone1 As String
        ReadOnly Property Telephone1Formatted As String
        ReadOnly Property Telephone2 As String
        ReadOnly Property Telephone2Formatted As String
        ReadOnly Property Fax As String
        ReadOnly Property FaxFormatted As String
        ReadOnly Property Mail As String
        ReadOnly Property AdresseSeuleFormatted As String
        ReadOnly Property AdresseCompleteFormatted As String
        ReadOnly Property AdresseCompleteAvecPaysFormatted As String
        ReadOnly Property AdresseCompleteTelFaxFormatted As String
        ReadOnly Property AdresseCompleteAvecPaysTelFaxFormatted As String
        ReadOnly Property NomContact As String
        ReadOnly Property TelephonesFormatted As String
        ReadOnly Property TelephonesFaxFormatted As String

        ''' <summary>True when the other address has the same postal fields.</summary>
        Function CompareAdresse(otherAdresse As IAdresse) As Boolean

        ''' <summary>Replaces every field with those of the given address.</summary>
        Sub SetCompleteAdresse(adr As IAdresse)

    End Interface
End Namespace
