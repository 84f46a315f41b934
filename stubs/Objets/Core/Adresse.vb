' Stand-in for the framework's GallaTor.Objets.Core.Adresse: the address class behind IAdresse.
' Its fields are empty strings until set; the formatted forms build the postal block line by line
' (empty lines left out) and print ten-digit French phone numbers in pairs.
Imports System.Runtime.Serialization
Imports GallaTor.Domain.Entities
Imports GallaTor.FastSerializer

Namespace GallaTor.Objets.Core
    <Serializable>
    Public Class Adresse
        Inherits SerializableObject
        Implements IAdresse

        Private _Destinataire1, _Destinataire2, _ComplementAdresse, _AdresseVoie, _DistributionSpeciale, _CodePostal,
                _Commune, _Pays, _Telephone1, _Telephone2, _Fax, _Mail, _NomContact As String

        Public Sub New()
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub InternalSerializeOwnedData(writer As SerializationWriter, context As Object)
            MyBase.InternalSerializeOwnedData(writer, context)
            For Each value In {_Destinataire1, _Destinataire2, _ComplementAdresse, _AdresseVoie, _DistributionSpeciale, _CodePostal,
                               _Commune, _Pays, _Telephone1, _Telephone2, _Fax, _Mail, _NomContact}
                writer.WriteOptimized(value)
            Next
        End Sub

        Protected Overrides Sub InternalDeserializeOwnedData(reader As SerializationReader, context As Object)
            MyBase.InternalDeserializeOwnedData(reader, context)
            _Destinataire1 = reader.ReadOptimizedString() : _Destinataire2 = reader.ReadOptimizedString()
            _ComplementAdresse = reader.ReadOptimizedString() : _AdresseVoie = reader.ReadOptimizedString()
            _DistributionSpeciale = reader.ReadOptimizedString() : _CodePostal = reader.ReadOptimizedString()
            _Commune = reader.ReadOptimizedString() : _Pays = reader.ReadOptimizedString()
            _Telephone1 = reader.ReadOptimizedString() : _Telephone2 = reader.ReadOptimizedString()
            _Fax = reader.ReadOptimizedString() : _Mail = reader.ReadOptimizedString() : _NomContact = reader.ReadOptimizedString()
        End Sub

#Region "Champs"
        Public ReadOnly Property Destinataire1 As String Implements IAdresse.Destinataire1
            Get
                Return If(_Destinataire1, String.Empty)
            End Get
        End Property

        Public ReadOnly Property Destinataire2 As String Implements IAdresse.Destinataire2
            Get
                Return If(_Destinataire2, String.Empty)
            End Get
        End Property

        Public ReadOnly Property ComplementAdresse As String Implements IAdresse.ComplementAdresse
            Get
                Return If(_ComplementAdresse, String.Empty)
            End Get
        End Property

        Public ReadOnly Property AdresseVoie As String Implements IAdresse.AdresseVoie
            Get
                Return If(_AdresseVoie, String.Empty)
            End Get
        End Property

        Public ReadOnly Property DistributionSpeciale As String Implements IAdresse.DistributionSpeciale
            Get
                Return If(_DistributionSpeciale, String.Empty)
            End Get
        End Property

        Public ReadOnly Property CodePostal As String Implements IAdresse.CodePostal
            Get
                Return If(_CodePostal, String.Empty)
            End Get
        End Property

        Public ReadOnly Property Commune As String Implements IAdresse.Commune
            Get
                Return If(_Commune, String.Empty)
            End Get
        End Property

        Public ReadOnly Property Pays As String Implements IAdresse.Pays
            Get
                Return If(_Pays, String.Empty)
            End Get
        End Property

        Public ReadOnly Property Telephone1 As String Implements IAdresse.Telephone1
            Get
                Return If(_Telephone1, String.Empty)
            End Get
        End Property

        Public ReadOnly Property Telephone2 As String Implements IAdresse.Telephone2
            Get
                Return If(_Telephone2, String.Empty)
            End Get
        End Property

        Public ReadOnly Property Fax As String Implements IAdresse.Fax
            Get
                Return If(_Fax, String.Empty)
            End Get
        End Property

        Public ReadOnly Property Mail As String Implements IAdresse.Mail
            Get
                Return If(_Mail, String.Empty)
            End Get
        End Property

        Public ReadOnly Property NomContact As String Implements IAdresse.NomContact
            Get
                Return If(_NomContact, String.Empty)
            End Get
        End Property
#End Region

#Region "Formes mises en forme"
        ''' <summary>"67000 STRASBOURG".</summary>
        Public ReadOnly Property CodePostalCommune As String Implements IAdresse.CodePostalCommune
            Get
                Return JoinNonEmpty(" ", CodePostal, Commune)
            End Get
        End Property

        Public ReadOnly Property Telephone1Formatted As String Implements IAdresse.Telephone1Formatted
            Get
                Return FormatPhone(Telephone1)
            End Get
        End Property

        Public ReadOnly Property Telephone2Formatted As String Implements IAdresse.Telephone2Formatted
            Get
                Return FormatPhone(Telephone2)
            End Get
        End Property

        Public ReadOnly Property FaxFormatted As String Implements IAdresse.FaxFormatted
            Get
                Return FormatPhone(Fax)
            End Get
        End Property

        ''' <summary>Both phones, separated by " / ".</summary>
        Public ReadOnly Property TelephonesFormatted As String Implements IAdresse.TelephonesFormatted
            Get
                Return JoinNonEmpty(" / ", Telephone1Formatted, Telephone2Formatted)
            End Get
        End Property

        ''' <summary>The phones, then "Fax : …".</summary>
        Public ReadOnly Property TelephonesFaxFormatted As String Implements IAdresse.TelephonesFaxFormatted
            Get
                Return JoinNonEmpty(" - ", TelephonesFormatted, If(Fax.Length = 0, String.Empty, "Fax : " & FaxFormatted))
            End Get
        End Property

        ''' <summary>Complement, street, special delivery and postcode with commune, one a line.</summary>
        Public ReadOnly Property AdresseSeuleFormatted As String Implements IAdresse.AdresseSeuleFormatted
            Get
                Return JoinNonEmpty(Environment.NewLine, ComplementAdresse, AdresseVoie, DistributionSpeciale, CodePostalCommune)
            End Get
        End Property

        ''' <summary>The two recipients above the address.</summary>
        Public ReadOnly Property AdresseCompleteFormatted As String Implements IAdresse.AdresseCompleteFormatted
            Get
                Return JoinNonEmpty(Environment.NewLine, Destinataire1, Destinataire2, AdresseSeuleFormatted)
            End Get
        End Property

        Public ReadOnly Property AdresseCompleteAvecPaysFormatted As String Implements IAdresse.AdresseCompleteAvecPaysFormatted
            Get
                Return JoinNonEmpty(Environment.NewLine, AdresseCompleteFormatted, Pays)
            End Get
        End Property

        Public ReadOnly Property AdresseCompleteTelFaxFormatted As String Implements IAdresse.AdresseCompleteTelFaxFormatted
            Get
                Return JoinNonEmpty(Environment.NewLine, AdresseCompleteFormatted, TelephonesFaxFormatted)
            End Get
        End Property

        Public ReadOnly Property AdresseCompleteAvecPaysTelFaxFormatted As String Implements IAdresse.AdresseCompleteAvecPaysTelFaxFormatted
            Get
                Return JoinNonEmpty(Environment.NewLine, AdresseCompleteAvecPaysFormatted, TelephonesFaxFormatted)
            End Get
        End Property

        Private Shared Function JoinNonEmpty(separator As String, ParamArray parts As String()) As String
            Return String.Join(separator, parts.Where(Function(p) Not String.IsNullOrWhiteSpace(p)).Select(Function(p) p.Trim()))
        End Function

        ''' <summary>A ten-digit number in pairs ("03 88 12 34 56"); any other text as given.</summary>
        Private Shared Function FormatPhone(number As String) As String
            Dim digits = New String(number.Where(AddressOf Char.IsDigit).ToArray())
            If digits.Length <> 10 Then Return number.Trim()
            Return String.Join(" ", Enumerable.Range(0, 5).Select(Function(i) digits.Substring(i * 2, 2)))
        End Function
#End Region

        ''' <summary>True when the other address has the same recipients and postal fields (case ignored).</summary>
        Public Function CompareAdresse(otherAdresse As IAdresse) As Boolean Implements IAdresse.CompareAdresse
            If otherAdresse Is Nothing Then Return False
            Dim mine = {Destinataire1, Destinataire2, ComplementAdresse, AdresseVoie, DistributionSpeciale, CodePostal, Commune, Pays}
            Dim theirs = {otherAdresse.Destinataire1, otherAdresse.Destinataire2, otherAdresse.ComplementAdresse, otherAdresse.AdresseVoie,
                          otherAdresse.DistributionSpeciale, otherAdresse.CodePostal, otherAdresse.Commune, otherAdresse.Pays}
            Return mine.Zip(theirs).All(Function(p) String.Equals(p.First.Trim(), If(p.Second, String.Empty).Trim(), StringComparison.OrdinalIgnoreCase))
        End Function

#Region "Mise à jour"
        Public Sub SetDestinataire1(value As String)
            _Destinataire1 = value
        End Sub

        Public Sub SetDestinataire2(value As String)
            _Destinataire2 = value
        End Sub

        Public Sub SetComplementAdresse(value As String)
            _ComplementAdresse = value
        End Sub

        Public Sub SetAdresseVoie(value As String)
            _AdresseVoie = value
        End Sub

        Public Sub SetDistributionSpeciale(value As String)
            _DistributionSpeciale = value
        End Sub

        Public Sub SetCodePostal(value As String)
            _CodePostal = value
        End Sub

        Public Sub SetCommune(value As String)
            _Commune = value
        End Sub

        Public Sub SetPays(value As String)
            _Pays = value
        End Sub

        Public Sub SetTelephone1(value As String)
            _Telephone1 = value
        End Sub

        Public Sub SetTelephone2(value As String)
            _Telephone2 = value
        End Sub

        Public Sub SetFax(value As String)
            _Fax = value
        End Sub

        Public Sub SetMail(value As String)
            _Mail = value
        End Sub

        Public Sub SetNomContact(value As String)
            _NomContact = value
        End Sub

        ''' <summary>Takes every field of the given address.</summary>
        Public Sub SetCompleteAdresse(adr As IAdresse) Implements IAdresse.SetCompleteAdresse
            _Destinataire1 = adr.Destinataire1 : _Destinataire2 = adr.Destinataire2 : _ComplementAdresse = adr.ComplementAdresse
            _AdresseVoie = adr.AdresseVoie : _DistributionSpeciale = adr.DistributionSpeciale : _CodePostal = adr.CodePostal
            _Commune = adr.Commune : _Pays = adr.Pays : _Telephone1 = adr.Telephone1 : _Telephone2 = adr.Telephone2
            _Fax = adr.Fax : _Mail = adr.Mail : _NomContact = adr.NomContact
        End Sub
#End Region

    End Class
End Namespace
