' Represents a Tiers record and exposes its identifier, names, registration numbers, activity
' dates and its own postal address through the ITiersInformation and IAdresse contracts. Field
' values come either from a DataRow through FillEntityFromDataRow or from the fast binary reader.
' That reader's field order must mirror InternalSerializeOwnedData exactly. Related objects
' (Octagri company, mailing and billing addresses, cheptel info) are loaded lazily on first read
' and cached with a loaded flag, and derived classes supply the real loading through overridable
' hooks. Equality uses the identifier plus the start date, while ordering uses only the formatted
' identifier.
Imports System.Data
Imports System.Runtime.Serialization
Imports System.Security
Imports GallaTor.Extensions
Imports GallaTor.FastSerializer
Imports GallaTor.Objets.Core
Imports GallaTor.TimeDateHelpers
Imports GallaTor.UI.Core
Imports Lordaren.Octagri
Imports Lordaren.Octagri.Objets
Imports Microsoft.Data.SqlClient
Imports Microsoft.Extensions.DependencyInjection

Namespace InterServices.Objets
    ''' <summary>
    ''' Serializable, with a SerializationInfo constructor and GetObjectData override, alongside the
    ''' SerializationWriter/SerializationReader path implemented further down.
    ''' </summary>
    <Serializable> _
    Public Class Tiers
        Inherits DataEntity
        Implements ITiersInformation
        Implements GallaTor.Domain.Entities.IAdresse
        Implements IComparable(Of Tiers)

#Region "Base variables"
        ''' <summary>
        ''' Drives equality, hashing, labels and reloading. It is Nothing after the parameterless
        ''' constructor until SetNumeroTiers or a row fill assigns it. IdentifiantTiers,
        ''' FormattedNumeroTiers and CompareTo guard against Nothing, but TiersUniqueId,
        ''' TiersGlobalId, LibelleTypeTiers and the date labels dereference it directly, so they
        ''' require it to be set.
        ''' </summary>
        Private _NumeroTiers As IdentifiantTiers
        Private _ExternalTableId As String
        Private _Denomination As String
        Private _DenominationCourte As String
        ''' <summary>
        ''' Backing store for every IAdresse member of this class. The parameterless constructor and
        ''' each row fill replace it with a fresh Adresse, so no address value survives a refill.
        ''' </summary>
        Private _MyAdresse As Adresse
        Private _CodeOctagri As String
        Private _Siren As String
        Private _Siret As String
        Private _Numagrin As String
        Private _Numagrit As String
        ''' <summary>
        ''' Part of Equals and GetHashCode, and copied into the identifier during a row fill.
        ''' </summary>
        Private _DtDebActivite As DateOnly
        ''' <summary>
        ''' An end date equal to the DateOnly default (what Nothing compares to in VB) is shown by
        ''' the labels as an open range.
        ''' </summary>
        Private _DtFinActivite As DateOnly
        Private _CategorieCheptelBovin As String
#End Region

#Region "Extended variables"
        ''' <summary>
        ''' Each lazily loaded value is paired with a flag that records that a load was attempted. A
        ''' Nothing result is therefore cached too, and the load is not repeated until the flag is
        ''' cleared.
        ''' </summary>
        Private _EntrepriseOctagri As EntrepriseOctagri
        Private _Loaded_EntrepriseOctagri As Boolean
        Private _AdresseCourrier As GallaTor.Domain.Entities.IAdresse
        Private _LoadedAdresseCourrier As Boolean
        Private _AdresseFacturation As GallaTor.Domain.Entities.IAdresse
        Private _LoadedAdresseFacturation As Boolean
        Private _InfoCheptel As ICheptelInfo
        Private _LoadedInfoCheptel As Boolean
#End Region

#Region "Constructor"

        ''' <summary>
        ''' Starts with an empty Adresse so the address pass-through properties can be read before
        ''' any data is assigned; the identifier stays Nothing.
        ''' </summary>
        Protected Sub New()
            MyBase.New()
            _MyAdresse = New Adresse
            _NumeroTiers = Nothing
        End Sub


        ''' <summary>
        ''' Creates no Adresse itself; every field of this class, including _MyAdresse, is assigned
        ''' in FillEntityFromDataRow.
        ''' </summary>
        Protected Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

        ''' <summary>
        ''' Deserialization constructor for the SerializationInfo path; this class restores nothing
        ''' of its own here.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

        ''' <summary>
        ''' Orders by the formatted identifier with an ordinal, case-sensitive comparison. A Nothing
        ''' other, or an instance with no identifier, counts as an empty string. Example: "12345"
        ''' against Nothing compares "12345" with "" and returns a positive value, so Nothing sorts
        ''' first.
        ''' </summary>
        Public Function CompareTo(ByVal other As Tiers) As Integer Implements IComparable(Of Tiers).CompareTo

            Dim otherNumTiers As String = If((other Is Nothing), String.Empty, other.FormattedNumeroTiers)

            Return String.Compare(FormattedNumeroTiers, otherNumTiers, StringComparison.Ordinal)

        End Function


        ''' <summary>
        ''' Two instances are equal when both are Tiers, their identifiers match by Object.Equals
        ''' (two Nothing identifiers also match) and their start dates are identical. Names and
        ''' addresses are ignored, so the same number with two different start dates gives two
        ''' distinct entries.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean

            Dim tierSrc As Tiers = TryCast(obj, Tiers)
            If tierSrc Is Nothing Then Return False
            If Not Object.Equals(_NumeroTiers, tierSrc.NumeroTiers) Then Return False
            If _DtDebActivite <> tierSrc.DateDebutActivite Then Return False

            Return True

        End Function

        Public Overrides Function GetHashCode() As Integer

            ' Uses exactly the values Equals compares, so equal instances always give the same
            ' hash; an unset identifier counts as 0.
            Return If(Me.NumeroTiers Is Nothing, 0, Me.NumeroTiers.GetHashCode()) Or Me.DateDebutActivite.GetHashCode

        End Function


        ''' <summary>
        ''' Returns the formatted identifier, or an empty string when no identifier is set.
        ''' </summary>
        Public Overrides Function ToString() As String

            Return Me.FormattedNumeroTiers

        End Function

        ''' <summary>
        ''' Only delegates to DataEntity; this class adds no SerializationInfo entries.
        ''' </summary>
        <SecurityCritical> _
        Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub


        ''' <summary>
        ''' Writes the base data first, then this class's fields in a fixed sequence that
        ''' InternalDeserializeOwnedData reads back in the same sequence. Adding, removing or
        ''' reordering a field on one side without the other shifts every value read after it.
        ''' </summary>
        Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As SerializationWriter, ByVal context As Object)

            ArgumentNullException.ThrowIfNull(writer, "writer")

            MyBase.InternalSerializeOwnedData(writer, context)

            ' Object members go through WriteObject and are read back with ReadObject plus a cast.
            ' Strings and dates use the optimized writers, paired with ReadOptimizedString and
            ' ReadOptimizedDateOnly.
            writer.WriteObject(_NumeroTiers)
            writer.WriteOptimized(_ExternalTableId)
            writer.WriteOptimized(_Denomination)
            writer.WriteOptimized(_DenominationCourte)
            writer.WriteObject(_MyAdresse)
            writer.WriteOptimized(_CodeOctagri)
            writer.WriteOptimized(_Siren)
            writer.WriteOptimized(_Siret)
            writer.WriteOptimized(_Numagrin)
            writer.WriteOptimized(_Numagrit)
            writer.WriteOptimized(_DtDebActivite)
            writer.WriteOptimized(_DtFinActivite)
            writer.WriteOptimized(_CategorieCheptelBovin)

            ' The lazy caches travel with their loaded flags, so a deserialized copy keeps values
            ' already fetched instead of reloading them, and an unloaded cache stays unloaded.
            writer.WriteObject(_EntrepriseOctagri)
            writer.Write(_Loaded_EntrepriseOctagri)
            writer.WriteObject(_AdresseCourrier)
            writer.Write(_LoadedAdresseCourrier)
            writer.WriteObject(_AdresseFacturation)
            writer.Write(_LoadedAdresseFacturation)
            writer.WriteObject(_InfoCheptel)
            writer.Write(_LoadedInfoCheptel)

        End Sub

        ''' <summary>
        ''' Mirror of InternalSerializeOwnedData: base data first, then the same fields in the same
        ''' order with the matching read methods.
        ''' </summary>
        Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As SerializationReader, ByVal context As Object)

            ArgumentNullException.ThrowIfNull(reader, "reader")

            MyBase.InternalDeserializeOwnedData(reader, context)

            With reader
                ' If the writer's order changes without this side, an object of another type can
                ' reach one of these casts and throw InvalidCastException.
                _NumeroTiers = CType(.ReadObject(), IdentifiantTiers)
                _ExternalTableId = .ReadOptimizedString()
                _Denomination = .ReadOptimizedString()
                _DenominationCourte = .ReadOptimizedString()
                _MyAdresse = CType(.ReadObject(), Adresse)
                _CodeOctagri = .ReadOptimizedString()
                _Siren = .ReadOptimizedString()
                _Siret = .ReadOptimizedString()
                _Numagrin = .ReadOptimizedString()
                _Numagrit = .ReadOptimizedString()
                _DtDebActivite = .ReadOptimizedDateOnly()
                _DtFinActivite = .ReadOptimizedDateOnly()
                _CategorieCheptelBovin = .ReadOptimizedString()

                ' Restoring each flag together with its cache keeps the lazy getters from
                ' reloading what the sender had already loaded.
                _EntrepriseOctagri = CType(.ReadObject(), EntrepriseOctagri)
                _Loaded_EntrepriseOctagri = .ReadBoolean()
                _AdresseCourrier = CType(.ReadObject(), GallaTor.Domain.Entities.IAdresse)
                _LoadedAdresseCourrier = .ReadBoolean()
                _AdresseFacturation = CType(.ReadObject(), GallaTor.Domain.Entities.IAdresse)
                _LoadedAdresseFacturation = .ReadBoolean()
                _InfoCheptel = CType(.ReadObject(), ICheptelInfo)
                _LoadedInfoCheptel = .ReadBoolean()

            End With

        End Sub

#Region "Interface ITiersInformation impl�mentation"

        ''' <summary>
        ''' Exposes only the bare Numero of the identifier, or an empty string when none is set,
        ''' unlike the formatted variants further down.
        ''' </summary>
        Public ReadOnly Property IdentifiantTiers() As String Implements ITiersInformation.IdentifiantTiers
            Get
                If _NumeroTiers Is Nothing Then Return String.Empty
                Return _NumeroTiers.Numero
            End Get
        End Property

        Public ReadOnly Property DenominationTiers() As String Implements ITiersInformation.DenominationTiers
            Get
                Return _Denomination
            End Get
        End Property

        Public ReadOnly Property DenominationCourteTiers() As String Implements ITiersInformation.DenominationCourteTiers
            Get
                Return _DenominationCourte
            End Get
        End Property

        ''' <summary>
        ''' Reads straight from _MyAdresse, so it reflects later SetCommune or SetCompleteAdresse
        ''' calls.
        ''' </summary>
        Public ReadOnly Property CommuneTiers() As String Implements ITiersInformation.CommuneTiers
            Get
                Return _MyAdresse.Commune
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Refreshes the entity from the row returned by ReadData for the current number and type.
        ''' ReadData throws ArgumentNullException if no identifier is set.
        ''' </summary>
        Protected Overrides ReadOnly Property ReloadDataRow() As DataRow
            Get
                Return ReadData(_NumeroTiers)
            End Get
        End Property

        ''' <summary>
        ''' Rebuilds every base field from a row, turning null columns into empty strings and
        ''' trimming most text. ExternalTableId, Denomination and DenominationCourte are not
        ''' trimmed. NumeroTiers and TypeTiers are read without a null test and must be present, and
        ''' TypeTiers is cast directly to the enum.
        ''' </summary>
        Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As DataRow, ByVal rowPosition As Integer)

            ArgumentNullException.ThrowIfNull(dRow, "dRow")

            ' The NumDetenteur column chooses between the two IdentifiantTiers constructors. When
            ' present it is passed trimmed as a third part; otherwise only number and type are
            ' used.
            If Not dRow.IsNull("NumDetenteur") Then
                _NumeroTiers = New IdentifiantTiers(dRow.Item("NumeroTiers").ToString.Trim, CType(dRow.Item("TypeTiers"), Lordaren.Core.Entities.TypeTiersEnum), dRow.Item("NumDetenteur").ToString.Trim)
            Else
                _NumeroTiers = New IdentifiantTiers(dRow.Item("NumeroTiers").ToString.Trim, CType(dRow.Item("TypeTiers"), Lordaren.Core.Entities.TypeTiersEnum))
            End If

            If Not dRow.IsNull("ExternalTableId") Then
                _ExternalTableId = dRow.Item("ExternalTableId").ToString
            Else
                _ExternalTableId = String.Empty
            End If

            If Not dRow.IsNull("Denomination") Then
                _Denomination = dRow.Item("Denomination").ToString
            Else
                _Denomination = String.Empty
            End If

            If Not dRow.IsNull("DenominationCourte") Then
                _DenominationCourte = dRow.Item("DenominationCourte").ToString
            Else
                _DenominationCourte = String.Empty
            End If

            ' A fresh Adresse replaces the old one, so nothing from a previous fill leaks in. Mail
            ' and NomContact are not set from the row and keep the new Adresse's initial values.
            _MyAdresse = New Adresse
            ' Read without a null test. DBNull.Value.ToString returns an empty string, so a null
            ' column yields an empty first recipient rather than an exception.
            _MyAdresse.SetDestinataire1(dRow.Item("Destinataire1").ToString.Trim)

            If Not dRow.IsNull("Destinataire2") Then
                _MyAdresse.SetDestinataire2(dRow.Item("Destinataire2").ToString.Trim)
            Else
                _MyAdresse.SetDestinataire2(String.Empty)
            End If

            If Not dRow.IsNull("ComplAdresse") Then
                _MyAdresse.SetComplementAdresse(dRow.Item("ComplAdresse").ToString.Trim)
            Else
                _MyAdresse.SetComplementAdresse(String.Empty)
            End If

            If Not dRow.IsNull("AdresseVoie") Then
                _MyAdresse.SetAdresseVoie(dRow.Item("AdresseVoie").ToString.Trim)
            Else
                _MyAdresse.SetAdresseVoie(String.Empty)
            End If

            If Not dRow.IsNull("DistribSpeciale") Then
                _MyAdresse.SetDistributionSpeciale(dRow.Item("DistribSpeciale").ToString.Trim)
            Else
                _MyAdresse.SetDistributionSpeciale(String.Empty)
            End If

            If Not dRow.IsNull("CPostal") Then
                _MyAdresse.SetCodePostal(dRow.Item("CPostal").ToString.Trim)
            Else
                _MyAdresse.SetCodePostal(String.Empty)
            End If

            If Not dRow.IsNull("Commune") Then
                _MyAdresse.SetCommune(dRow.Item("Commune").ToString.Trim)
            Else
                _MyAdresse.SetCommune(String.Empty)
            End If

            If Not dRow.IsNull("Pays") Then
                _MyAdresse.SetPays(dRow.Item("Pays").ToString.Trim)
            Else
                _MyAdresse.SetPays(String.Empty)
            End If

            If Not dRow.IsNull("Tel1") Then
                _MyAdresse.SetTelephone1(dRow.Item("Tel1").ToString.Trim)
            Else
                _MyAdresse.SetTelephone1(String.Empty)
            End If

            If Not dRow.IsNull("Tel2") Then
                _MyAdresse.SetTelephone2(dRow.Item("Tel2").ToString.Trim)
            Else
                _MyAdresse.SetTelephone2(String.Empty)
            End If

            If Not dRow.IsNull("Fax") Then
                _MyAdresse.SetFax(dRow.Item("Fax").ToString.Trim)
            Else
                _MyAdresse.SetFax(String.Empty)
            End If

            ' The CodeOctave column feeds _CodeOctagri, the code that EntrepriseOctagri later
            ' passes to LoadCodeOctagri.
            If Not dRow.IsNull("CodeOctave") Then
                _CodeOctagri = dRow.Item("CodeOctave").ToString.Trim
            Else
                _CodeOctagri = String.Empty
            End If

            If Not dRow.IsNull("Siren") Then
                _Siren = dRow.Item("Siren").ToString.Trim
            Else
                _Siren = String.Empty
            End If

            If Not dRow.IsNull("Siret") Then
                _Siret = dRow.Item("Siret").ToString.Trim
            Else
                _Siret = String.Empty
            End If

            If Not dRow.IsNull("Numagrin") Then
                _Numagrin = dRow.Item("Numagrin").ToString.Trim
            Else
                _Numagrin = String.Empty
            End If

            If Not dRow.IsNull("Numagrit") Then
                _Numagrit = dRow.Item("Numagrit").ToString.Trim
            Else
                _Numagrit = String.Empty
            End If

            _DtDebActivite = DateOnlyHelper.FromDB(dRow, "DtDebActivite")

            ' The start date is pushed into the identifier only after it has been read. The
            ' identifier built at the top of this method must therefore already exist, and it
            ' receives the date again on every fill.
            _NumeroTiers.SetDateDebutActivite(_DtDebActivite)

            _DtFinActivite = DateOnlyHelper.FromDB(dRow, "DtFinActivite")

            If Not dRow.IsNull("CategorieCheptelBovin") Then
                _CategorieCheptelBovin = dRow.Item("CategorieCheptelBovin").ToString.Trim
            Else
                _CategorieCheptelBovin = String.Empty
            End If

            ' Clears the company cache so the next EntrepriseOctagri read looks up the code just
            ' loaded. The address and cheptel flags are left as they were.
            _Loaded_EntrepriseOctagri = False

        End Sub

        ''' <summary>
        ''' Generic label for this class; derived classes may override it.
        ''' </summary>
        Public Overrides ReadOnly Property TypeEntiteMetier() As String
            Get
                Return "Tiers non typ�"
            End Get
        End Property

        ''' <summary>
        ''' The business identity is the identifier's UniqueId, so reading it requires an
        ''' identifier.
        ''' </summary>
        Public Overrides ReadOnly Property IdentiteEntiteMetier() As String
            Get
                Return TiersUniqueId
            End Get
        End Property

#Region "Properties from MyAdresse"

        ''' <summary>
        ''' Asterisks are stripped from the stored recipient on every read, so "*DUPONT*" comes back
        ''' as "DUPONT". Only the two recipient lines do this; the stored value keeps them.
        ''' </summary>
        Public ReadOnly Property Destinataire1() As String Implements GallaTor.Domain.Entities.IAdresse.Destinataire1
            Get
                Return _MyAdresse.Destinataire1.Replace("*", "")
            End Get
        End Property

        Public ReadOnly Property Destinataire2() As String Implements GallaTor.Domain.Entities.IAdresse.Destinataire2
            Get
                Return _MyAdresse.Destinataire2.Replace("*", "")
            End Get
        End Property

        Public ReadOnly Property ComplementAdresse() As String Implements GallaTor.Domain.Entities.IAdresse.ComplementAdresse
            Get
                ' This and the remaining IAdresse members pass straight through to _MyAdresse, so
                ' any formatting rule lives in Adresse.
                Return _MyAdresse.ComplementAdresse
            End Get
        End Property

        Public ReadOnly Property AdresseVoie() As String Implements GallaTor.Domain.Entities.IAdresse.AdresseVoie
            Get
                Return _MyAdresse.AdresseVoie
            End Get
        End Property

        Public ReadOnly Property DistributionSpeciale() As String Implements GallaTor.Domain.Entities.IAdresse.DistributionSpeciale
            Get
                Return _MyAdresse.DistributionSpeciale
            End Get
        End Property

        Public ReadOnly Property CodePostal() As String Implements GallaTor.Domain.Entities.IAdresse.CodePostal
            Get
                Return _MyAdresse.CodePostal
            End Get
        End Property

        Public ReadOnly Property Commune() As String Implements GallaTor.Domain.Entities.IAdresse.Commune
            Get
                Return _MyAdresse.Commune
            End Get
        End Property

        Public ReadOnly Property CodePostalCommune() As String Implements GallaTor.Domain.Entities.IAdresse.CodePostalCommune
            Get
                Return _MyAdresse.CodePostalCommune
            End Get
        End Property

        Public ReadOnly Property Pays() As String Implements GallaTor.Domain.Entities.IAdresse.Pays
            Get
                Return _MyAdresse.Pays
            End Get
        End Property

        Public ReadOnly Property Telephone1() As String Implements GallaTor.Domain.Entities.IAdresse.Telephone1
            Get
                Return _MyAdresse.Telephone1
            End Get
        End Property

        Public ReadOnly Property Telephone1Formatted() As String Implements GallaTor.Domain.Entities.IAdresse.Telephone1Formatted
            Get
                Return _MyAdresse.Telephone1Formatted
            End Get
        End Property

        Public ReadOnly Property Telephone2() As String Implements GallaTor.Domain.Entities.IAdresse.Telephone2
            Get
                Return _MyAdresse.Telephone2
            End Get
        End Property

        Public ReadOnly Property Telephone2Formatted() As String Implements GallaTor.Domain.Entities.IAdresse.Telephone2Formatted
            Get
                Return _MyAdresse.Telephone2Formatted
            End Get
        End Property

        Public ReadOnly Property Fax() As String Implements GallaTor.Domain.Entities.IAdresse.Fax
            Get
                Return _MyAdresse.Fax
            End Get
        End Property

        Public ReadOnly Property FaxFormatted() As String Implements GallaTor.Domain.Entities.IAdresse.FaxFormatted
            Get
                Return _MyAdresse.FaxFormatted
            End Get
        End Property

        Public ReadOnly Property Mail() As String Implements GallaTor.Domain.Entities.IAdresse.Mail
            Get
                Return _MyAdresse.Mail
            End Get
        End Property

        Public ReadOnly Property AdresseSeuleFormatted() As String Implements GallaTor.Domain.Entities.IAdresse.AdresseSeuleFormatted
            Get
                Return _MyAdresse.AdresseSeuleFormatted
            End Get
        End Property

        Public ReadOnly Property AdresseCompleteFormatted() As String Implements GallaTor.Domain.Entities.IAdresse.AdresseCompleteFormatted
            Get
                Return _MyAdresse.AdresseCompleteFormatted
            End Get
        End Property

        Public ReadOnly Property AdresseCompleteAvecPaysFormatted() As String Implements GallaTor.Domain.Entities.IAdresse.AdresseCompleteAvecPaysFormatted
            Get
                Return _MyAdresse.AdresseCompleteAvecPaysFormatted
            End Get
        End Property

        Public ReadOnly Property AdresseCompleteTelFaxFormatted() As String Implements GallaTor.Domain.Entities.IAdresse.AdresseCompleteTelFaxFormatted
            Get
                Return _MyAdresse.AdresseCompleteTelFaxFormatted
            End Get
        End Property

        Public ReadOnly Property AdresseCompleteAvecPaysTelFaxFormatted() As String Implements GallaTor.Domain.Entities.IAdresse.AdresseCompleteAvecPaysTelFaxFormatted
            Get
                Return _MyAdresse.AdresseCompleteAvecPaysTelFaxFormatted
            End Get
        End Property

        Public ReadOnly Property NomContact() As String Implements GallaTor.Domain.Entities.IAdresse.NomContact
            Get
                Return _MyAdresse.NomContact
            End Get
        End Property

        Public ReadOnly Property TelephonesFormatted() As String Implements GallaTor.Domain.Entities.IAdresse.TelephonesFormatted
            Get
                Return _MyAdresse.TelephonesFormatted
            End Get
        End Property

        Public ReadOnly Property TelephonesFaxFormatted() As String Implements GallaTor.Domain.Entities.IAdresse.TelephonesFaxFormatted
            Get
                Return _MyAdresse.TelephonesFaxFormatted
            End Get
        End Property

        ''' <summary>
        ''' Delegates the comparison to the wrapped Adresse; Tiers adds no rule of its own.
        ''' </summary>
        Public Function CompareAdresse(ByVal otherAdresse As GallaTor.Domain.Entities.IAdresse) As Boolean Implements GallaTor.Domain.Entities.IAdresse.CompareAdresse
            Return _MyAdresse.CompareAdresse(otherAdresse)
        End Function

#End Region

        ''' <summary>
        ''' Requires an identifier, and also backs IdentiteEntiteMetier.
        ''' </summary>
        Public ReadOnly Property TiersUniqueId() As String
            Get
                Return _NumeroTiers.UniqueId
            End Get
        End Property

        Public ReadOnly Property TiersGlobalId() As String
            Get
                Return _NumeroTiers.GlobalId
            End Get
        End Property

        ''' <summary>
        ''' Gives derived classes direct access to the wrapped Adresse. Changes made through it skip
        ''' the OnPropertyChanging/OnPropertyChanged calls made by the Set methods below.
        ''' </summary>
        Protected ReadOnly Property InnerAdresse() As Adresse
            Get
                Return _MyAdresse
            End Get
        End Property

        ''' <summary>
        ''' Maps the identifier's type to a display label; None and any unlisted value both give
        ''' "N/A". The identifier is dereferenced without a test.
        ''' </summary>
        Public ReadOnly Property LibelleTypeTiers() As String
            Get
                Select Case _NumeroTiers.TypeTiers
                    Case Lordaren.Core.Entities.TypeTiersEnum.Cheptel
                        Return "Cheptel"
                    Case Lordaren.Core.Entities.TypeTiersEnum.EntrepriseOctagri
                        Return "Entreprise Octagri"
                    Case Lordaren.Core.Entities.TypeTiersEnum.CheptelOSVosgienne
                        Return "Cheptel OS Vosgienne"
                    Case Lordaren.Core.Entities.TypeTiersEnum.None
                        Return "N/A"
                    Case Else
                        Return "N/A"
                End Select
            End Get
        End Property

        Public ReadOnly Property NumeroTiers() As IdentifiantTiers
            Get
                Return _NumeroTiers
            End Get
        End Property

        ''' <summary>
        ''' CompareTo, the ordering operators and ToString all rely on this value.
        ''' </summary>
        Public ReadOnly Property FormattedNumeroTiers() As String
            Get
                If _NumeroTiers Is Nothing Then Return String.Empty
                Return _NumeroTiers.IdentifiantTiersFormatted
            End Get
        End Property

        Public ReadOnly Property FormattedNumeroTiersInsecable() As String
            Get
                If _NumeroTiers Is Nothing Then Return String.Empty
                Return _NumeroTiers.IdentifiantTiersFormattedInsecable
            End Get
        End Property

        Public ReadOnly Property ExternalTableId() As String
            Get
                Return _ExternalTableId
            End Get
        End Property

        Public ReadOnly Property Denomination() As String
            Get
                Return _Denomination
            End Get
        End Property

        Public ReadOnly Property DenominationCourte() As String
            Get
                Return _DenominationCourte
            End Get
        End Property

        ''' <summary>
        ''' Coalesces a Nothing code, which remains after the parameterless constructor, to an empty
        ''' string. The field itself is still passed unchanged to LoadCodeOctagri.
        ''' </summary>
        Public ReadOnly Property CodeOctagri() As String
            Get
                Return If(_CodeOctagri, String.Empty)
            End Get
        End Property

        Public ReadOnly Property DateDebutActivite() As DateOnly
            Get
                Return _DtDebActivite
            End Get
        End Property

        Public ReadOnly Property DateFinActivite() As DateOnly
            Get
                Return _DtFinActivite
            End Get
        End Property

        Public ReadOnly Property Siren() As String
            Get
                Return _Siren
            End Get
        End Property

        Public ReadOnly Property Siret() As String
            Get
                Return _Siret
            End Get
        End Property

        Public ReadOnly Property Numagrin() As String
            Get
                Return _Numagrin
            End Get
        End Property


        Public ReadOnly Property Numagrit() As String
            Get
                Return _Numagrit
            End Get
        End Property

        Public ReadOnly Property CategorieCheptelBovin() As String
            Get
                Return _CategorieCheptelBovin
            End Get
        End Property

        ''' <summary>
        ''' Builds number, name and commune followed by the date range, formatted with the invariant
        ''' culture. The dates come from ToShortDateString and so follow the current culture's short
        ''' pattern. When the end date is the default, the range reads "(start- Pas de fin)" instead
        ''' of "(start-end)".
        ''' </summary>
        Public Overridable ReadOnly Property LibelleTiersComplet() As String
            Get
                If _DtFinActivite <> Nothing Then
                    Return "N�{0} - {1} {2} ({3}-{4})".ToFormatInvariant(_NumeroTiers.Numero, DenominationTiers, CommuneTiers, _DtDebActivite.ToShortDateString, _DtFinActivite.ToShortDateString)
                End If

                Return "N�{0} - {1} {2} ({3}- Pas de fin)".ToFormatInvariant(_NumeroTiers.Numero, DenominationTiers, CommuneTiers, _DtDebActivite.ToShortDateString)
            End Get
        End Property

        ''' <summary>
        ''' Donne le libell� du tiers reconstitu� par le nombre et la date de d�but de validit� (peut �tre surcharg�e)
        ''' </summary>
        ''' <remarks>Cette propri�t� doit �tre surcharg�e pour afficher le libell� particulier du d�tenteur</remarks>
        Public Overridable ReadOnly Property LibelleNumeroDetenteurSeul() As String
            Get
                ' Placeholder text returned until a derived class overrides the label; the three
                ' LibelleNumeroDetenteur labels that follow behave the same way.
                Return "## AFFICHAGE NON SUPPORTE ##"
            End Get
        End Property

        ''' <summary>
        ''' Donne le libell� du tiers reconstitu� par le nombre, la date de d�but de validit� et la date de fin ou de sa suppression (peut �tre surcharg�e)
        ''' </summary>
        ''' <remarks>Cette propri�t� doit �tre surcharg�e pour afficher le libell� particulier du d�tenteur</remarks>
        Public Overridable ReadOnly Property LibelleNumeroDetenteurDate() As String
            Get
                Return "## AFFICHAGE NON SUPPORTE ##"
            End Get
        End Property

        Public Overridable ReadOnly Property LibelleNumeroDetenteurNom() As String
            Get
                Return "## AFFICHAGE NON SUPPORTE ##"
            End Get
        End Property

        Public Overridable ReadOnly Property LibelleNumeroDetenteurNomDate() As String
            Get
                Return "## AFFICHAGE NON SUPPORTE ##"
            End Get
        End Property

        ''' <remarks>Cette propri�t� doit �tre surcharg�e pour afficher le libell� particulier du d�tenteur</remarks>
        Public Overridable ReadOnly Property LibelleDenominationSeul() As String
            Get
                ' Defaults to the plain denomination when not overridden.
                Return DenominationTiers
            End Get
        End Property

        ''' <remarks>Cette propri�t� doit �tre surcharg�e pour afficher le libell� particulier du d�tenteur</remarks>
        Public Overridable ReadOnly Property LibelleDenominationDate() As String
            Get
                ' Same end-date rule as LibelleTiersComplet: a default end date is shown as an
                ' open range.
                If _DtFinActivite <> Nothing Then
                    Return "{0} ({1}-{2})".ToFormatInvariant(DenominationTiers, _DtDebActivite.ToShortDateString, _DtFinActivite.ToShortDateString)
                End If

                Return "{0} ({1}- Pas de fin)".ToFormatInvariant(DenominationTiers, _DtDebActivite.ToShortDateString)
            End Get
        End Property

        ''' <summary>
        ''' Value comes from the overridable GiveNomAgentCL, which returns an empty string in this
        ''' class.
        ''' </summary>
        Public ReadOnly Property NomAgentCL() As String
            Get
                Return GiveNomAgentCL()
            End Get
        End Property

        ''' <summary>
        ''' Renvoie l'entreprise Octagri, � travers un objet EntrepriseOctagri
        ''' </summary>
        Public ReadOnly Property EntrepriseOctagri() As EntrepriseOctagri
            Get
                ' The first read looks up the company by code and caches the result, even when it
                ' is Nothing. SetCodeOctagri and a row fill clear the flag to force a new lookup.
                If Not _Loaded_EntrepriseOctagri Then
                    _EntrepriseOctagri = EntrepriseOctagri.LoadCodeOctagri(_CodeOctagri)
                    _Loaded_EntrepriseOctagri = True
                End If
                Return _EntrepriseOctagri
            End Get
        End Property

        Public ReadOnly Property AdresseCourrier() As GallaTor.Domain.Entities.IAdresse
            Get
                ' Calls the overridable loader only while the flag is clear. The base loader just
                ' sets the flag, so the value stays Nothing unless SetAdresseCourrier stored one.
                If Not _LoadedAdresseCourrier Then
                    LoadAdresseCourrier()
                End If
                Return _AdresseCourrier
            End Get
        End Property

        Public ReadOnly Property HasDifferentAdresseCourrier() As Boolean
            Get
                ' Reading AdresseCourrier triggers its lazy load. Without a mailing address the
                ' result is False; otherwise it is True when the own address does not match it
                ' according to Adresse.CompareAdresse.
                If AdresseCourrier Is Nothing Then Return False
                Return Not _MyAdresse.CompareAdresse(Me.AdresseCourrier)
            End Get
        End Property

        Public ReadOnly Property AdresseFacturation() As GallaTor.Domain.Entities.IAdresse
            Get
                ' Same lazy pattern as AdresseCourrier, through LoadAdresseFacturation.
                If Not _LoadedAdresseFacturation Then
                    LoadAdresseFacturation()
                End If
                Return _AdresseFacturation
            End Get
        End Property

        Public ReadOnly Property InfoCheptel() As ICheptelInfo
            Get
                ' Same lazy pattern, through LoadInfoCheptel.
                If Not _LoadedInfoCheptel Then
                    LoadInfoCheptel()
                End If
                Return _InfoCheptel
            End Get
        End Property

        Public ReadOnly Property TiersActuel() As Tiers
            Get
                ' In this class the result is the instance itself.
                Return GiveTiersActuel()
            End Get
        End Property

        ''' <summary>
        ''' Builds the Octagri link from ExternalTableId. It is Nothing when that id is empty, when
        ''' no identifier is set, or when the type is None or unlisted.
        ''' </summary>
        Public ReadOnly Property LienHttpOctagri() As Uri
            Get
                If String.IsNullOrEmpty(_ExternalTableId) Then Return Nothing
                If _NumeroTiers Is Nothing Then Return Nothing

                Dim typeTiers As Lordaren.Core.Entities.TypeTiersEnum = _NumeroTiers.TypeTiers

                ' VB cases never fall through. The three empty branches leave the Select, so
                ' Cheptel, EntrepriseOctagri and CheptelOSVosgienne reach the Return below, while
                ' None and Case Else exit early with Nothing.
                Select Case typeTiers
                    Case Lordaren.Core.Entities.TypeTiersEnum.None
                        Return Nothing
                    Case Lordaren.Core.Entities.TypeTiersEnum.Cheptel
                    Case Lordaren.Core.Entities.TypeTiersEnum.EntrepriseOctagri
                    Case Lordaren.Core.Entities.TypeTiersEnum.CheptelOSVosgienne
                    Case Else
                        Return Nothing
                End Select

                Return OctagriUriBuilder.BuildEnterpriseUri(_ExternalTableId)

            End Get
        End Property

        ''' <summary>
        ''' Each address setter calls OnPropertyChanging before and OnPropertyChanged after the
        ''' change. Both calls pass the part's own name and every formatted address property built
        ''' from it, so bindings on derived text are told too.
        ''' </summary>
        Protected Sub SetDestinataire1(ByVal dest1 As String)
            OnPropertyChanging("Destinataire1", "AdresseCompleteFormatted", "AdresseCompleteAvecPaysFormatted", "AdresseCompleteTelFaxFormatted", "AdresseCompleteAvecPaysTelFaxFormatted")
            _MyAdresse.SetDestinataire1(dest1)
            OnPropertyChanged("Destinataire1", "AdresseCompleteFormatted", "AdresseCompleteAvecPaysFormatted", "AdresseCompleteTelFaxFormatted", "AdresseCompleteAvecPaysTelFaxFormatted")

        End Sub

        Protected Sub SetDestinataire2(ByVal dest2 As String)
            OnPropertyChanging("Destinataire2", "AdresseCompleteFormatted", "AdresseCompleteAvecPaysFormatted", "AdresseCompleteTelFaxFormatted", "AdresseCompleteAvecPaysTelFaxFormatted")
            _MyAdresse.SetDestinataire2(dest2)
            OnPropertyChanged("Destinataire2", "AdresseCompleteFormatted", "AdresseCompleteAvecPaysFormatted", "AdresseCompleteTelFaxFormatted", "AdresseCompleteAvecPaysTelFaxFormatted")

        End Sub

        Protected Sub SetComplementAdresse(ByVal complAdr As String)
            OnPropertyChanging("ComplementAdresse", "AdresseCompleteFormatted", "AdresseCompleteAvecPaysFormatted", "AdresseCompleteTelFaxFormatted", "AdresseCompleteAvecPaysTelFaxFormatted")
            _MyAdresse.SetComplementAdresse(complAdr)
            OnPropertyChanged("ComplementAdresse", "AdresseCompleteFormatted", "AdresseCompleteAvecPaysFormatted", "AdresseCompleteTelFaxFormatted", "AdresseCompleteAvecPaysTelFaxFormatted")
        End Sub

        Protected Sub SetAdresseVoie(ByVal adresVoie As String)
            OnPropertyChanging("AdresseVoie", "AdresseCompleteFormatted", "AdresseCompleteAvecPaysFormatted", "AdresseCompleteTelFaxFormatted", "AdresseCompleteAvecPaysTelFaxFormatted")
            _MyAdresse.SetAdresseVoie(adresVoie)
            OnPropertyChanged("AdresseVoie", "AdresseCompleteFormatted", "AdresseCompleteAvecPaysFormatted", "AdresseCompleteTelFaxFormatted", "AdresseCompleteAvecPaysTelFaxFormatted")
        End Sub

        Protected Sub SetDistributionSpeciale(ByVal distSpec As String)
            OnPropertyChanging("DistributionSpeciale", "AdresseCompleteFormatted", "AdresseCompleteAvecPaysFormatted", "AdresseCompleteTelFaxFormatted", "AdresseCompleteAvecPaysTelFaxFormatted")
            _MyAdresse.SetDistributionSpeciale(distSpec)
            OnPropertyChanged("DistributionSpeciale", "AdresseCompleteFormatted", "AdresseCompleteAvecPaysFormatted", "AdresseCompleteTelFaxFormatted", "AdresseCompleteAvecPaysTelFaxFormatted")
        End Sub

        ''' <summary>
        ''' Postal code and commune also name CodePostalCommune, which combines both.
        ''' </summary>
        Protected Sub SetCodePostal(ByVal cPost As String)
            OnPropertyChanging("CodePostal", "CodePostalCommune", "AdresseCompleteFormatted", "AdresseCompleteAvecPaysFormatted", "AdresseCompleteTelFaxFormatted", "AdresseCompleteAvecPaysTelFaxFormatted")
            _MyAdresse.SetCodePostal(cPost)
            OnPropertyChanged("CodePostal", "CodePostalCommune", "AdresseCompleteFormatted", "AdresseCompleteAvecPaysFormatted", "AdresseCompleteTelFaxFormatted", "AdresseCompleteAvecPaysTelFaxFormatted")
        End Sub

        Protected Sub SetCommune(ByVal com As String)
            OnPropertyChanging("Commune", "CodePostalCommune", "AdresseCompleteFormatted", "AdresseCompleteAvecPaysFormatted", "AdresseCompleteTelFaxFormatted", "AdresseCompleteAvecPaysTelFaxFormatted")
            _MyAdresse.SetCommune(com)
            OnPropertyChanged("Commune", "CodePostalCommune", "AdresseCompleteFormatted", "AdresseCompleteAvecPaysFormatted", "AdresseCompleteTelFaxFormatted", "AdresseCompleteAvecPaysTelFaxFormatted")
        End Sub

        Protected Sub SetPays(ByVal pays As String)
            OnPropertyChanging("Pays", "AdresseCompleteFormatted", "AdresseCompleteAvecPaysFormatted", "AdresseCompleteTelFaxFormatted", "AdresseCompleteAvecPaysTelFaxFormatted")
            _MyAdresse.SetPays(pays)
            OnPropertyChanged("Pays", "AdresseCompleteFormatted", "AdresseCompleteAvecPaysFormatted", "AdresseCompleteTelFaxFormatted", "AdresseCompleteAvecPaysTelFaxFormatted")
        End Sub

        ''' <summary>
        ''' Phone and fax setters name only the value and its own formatted variant. These setters,
        ''' SetMail and SetNomContact are public, while the address-part setters above are
        ''' protected.
        ''' </summary>
        Public Sub SetTelephone1(ByVal tel1 As String)
            OnPropertyChanging("Telephone1", "Telephone1Formatted")
            _MyAdresse.SetTelephone1(tel1)
            OnPropertyChanged("Telephone1", "Telephone1Formatted")
        End Sub

        Public Sub SetTelephone2(ByVal tel2 As String)
            OnPropertyChanging("Telephone2", "Telephone2Formatted")
            _MyAdresse.SetTelephone2(tel2)
            OnPropertyChanged("Telephone2", "Telephone2Formatted")
        End Sub

        Public Sub SetFax(ByVal fax As String)
            OnPropertyChanging("Fax", "FaxFormatted")
            _MyAdresse.SetFax(fax)
            OnPropertyChanged("Fax", "FaxFormatted")
        End Sub

        ''' <summary>
        ''' Mail and NomContact have no dependent property named here.
        ''' </summary>
        Public Sub SetMail(ByVal mail As String)
            OnPropertyChanging("Mail")
            _MyAdresse.SetMail(mail)
            OnPropertyChanged("Mail")
        End Sub

        Public Sub SetNomContact(ByVal nomContact As String)
            OnPropertyChanging("NomContact")
            _MyAdresse.SetNomContact(nomContact)
            OnPropertyChanged("NomContact")
        End Sub

        ''' <summary>
        ''' Replaces the whole address from another IAdresse and names every address property in
        ''' both calls, since any of them may change.
        ''' </summary>
        Public Sub SetCompleteAdresse(ByVal adr As GallaTor.Domain.Entities.IAdresse) Implements GallaTor.Domain.Entities.IAdresse.SetCompleteAdresse
            OnPropertyChanging("Destinataire1", "Destinataire2", "ComplementAdresse", "AdresseVoie", "DistributionSpeciale", "CodePostal", "Commune", "CodePostalCommune", "Pays", _
                                "AdresseCompleteFormatted", "AdresseCompleteAvecPaysFormatted", "AdresseCompleteTelFaxFormatted", "AdresseCompleteAvecPaysTelFaxFormatted", _
                                "Telephone1", "Telephone1Formatted", "Telephone2", "Telephone2Formatted", "Fax", "FaxFormatted", "Mail", "NomContact")
            _MyAdresse.SetCompleteAdresse(adr)
            OnPropertyChanged("Destinataire1", "Destinataire2", "ComplementAdresse", "AdresseVoie", "DistributionSpeciale", "CodePostal", "Commune", "CodePostalCommune", "Pays", _
                                "AdresseCompleteFormatted", "AdresseCompleteAvecPaysFormatted", "AdresseCompleteTelFaxFormatted", "AdresseCompleteAvecPaysTelFaxFormatted", _
                                "Telephone1", "Telephone1Formatted", "Telephone2", "Telephone2Formatted", "Fax", "FaxFormatted", "Mail", "NomContact")
        End Sub

#Region "Set to Entity"

        ''' <summary>
        ''' Names every label derived from the identifier. Changing the identifier also changes
        ''' GetHashCode, so an instance already held in a hash-based collection will not be found
        ''' under its new value.
        ''' </summary>
        Protected Sub SetNumeroTiers(ByVal numTiers As IdentifiantTiers)
            OnPropertyChanging("NumeroTiers", "TiersGlobalId", "TiersUniqueId", "LibelleTiersComplet", "LibelleNumeroDetenteurSeul", "LibelleNumeroDetenteurDate", "LibelleNumeroDetenteurNom", "LibelleNumeroDetenteurNomDate", "LibelleDenominationSeul", "LibelleDenominationDate")
            _NumeroTiers = numTiers
            OnPropertyChanged("NumeroTiers", "TiersGlobalId", "TiersUniqueId", "LibelleTiersComplet", "LibelleNumeroDetenteurSeul", "LibelleNumeroDetenteurDate", "LibelleNumeroDetenteurNom", "LibelleNumeroDetenteurNomDate", "LibelleDenominationSeul", "LibelleDenominationDate")
        End Sub

        ''' <summary>
        ''' Clearing the company flag makes the next EntrepriseOctagri read look up the new code
        ''' instead of returning the company cached for the old one.
        ''' </summary>
        Protected Sub SetCodeOctagri(ByVal cdOctagri As String)
            OnPropertyChanging("CodeOctagri")
            _CodeOctagri = cdOctagri
            _Loaded_EntrepriseOctagri = False
            OnPropertyChanged("CodeOctagri")
        End Sub

        ''' <summary>
        ''' The base hook only marks the mailing address as loaded. An override can fetch the
        ''' address and store it through SetAdresseCourrier; if it leaves the flag clear, it runs on
        ''' every read of AdresseCourrier.
        ''' </summary>
        Protected Overridable Sub LoadAdresseCourrier()
            _LoadedAdresseCourrier = True
        End Sub

        ''' <summary>
        ''' Stores the value without touching the loaded flag, so the first AdresseCourrier read
        ''' still calls LoadAdresseCourrier, which in the base only sets the flag and keeps this
        ''' value.
        ''' </summary>
        Protected Sub SetAdresseCourrier(ByVal adr As GallaTor.Domain.Entities.IAdresse)
            OnPropertyChanging("AdresseCourrier")
            _AdresseCourrier = adr
            OnPropertyChanged("AdresseCourrier")
        End Sub

        ''' <summary>
        ''' Same contract as LoadAdresseCourrier, paired with SetAdresseFacturation.
        ''' </summary>
        Protected Overridable Sub LoadAdresseFacturation()
            _LoadedAdresseFacturation = True
        End Sub

        Protected Sub SetAdresseFacturation(ByVal adr As GallaTor.Domain.Entities.IAdresse)
            OnPropertyChanging("AdresseFacturation")
            _AdresseFacturation = adr
            OnPropertyChanged("AdresseFacturation")
        End Sub

        ''' <summary>
        ''' Same contract as LoadAdresseCourrier, paired with SetInfoCheptel.
        ''' </summary>
        Protected Overridable Sub LoadInfoCheptel()
            _LoadedInfoCheptel = True
        End Sub

        Protected Sub SetInfoCheptel(ByVal info As ICheptelInfo)
            OnPropertyChanging("InfoCheptel")
            _InfoCheptel = info
            OnPropertyChanged("InfoCheptel")
        End Sub

#End Region

        ''' <summary>
        ''' Hook behind NomAgentCL; this class has no agent and returns an empty string.
        ''' </summary>
        Protected Overridable Function GiveNomAgentCL() As String
            Return String.Empty
        End Function

        'Donne le tiers actuel dans le cas des tiers historique
        Protected Overridable Function GiveTiersActuel() As Tiers
            Return Me
        End Function

        ''' <summary>
        ''' Runs the stored procedure with the identifier's number and type and returns the DataRow
        ''' from the data worker. ArgumentNullException is thrown before any database call when no
        ''' identifier is given.
        ''' </summary>
        Private Shared Function ReadData(ByVal numeroTiers As IdentifiantTiers) As DataRow

            ArgumentNullException.ThrowIfNull(numeroTiers, "numeroTiers")

            Return Lordaren.Data.NewInterServicesDataWorker.NewInstance().GetDataRow(CommandType.StoredProcedure, "dbo.sp_get_TIERS_NumeroTiers_Dernier", _
                               New SqlParameter("@NumeroTiers", numeroTiers.Numero), _
                               New SqlParameter("@TypeTiers", numeroTiers.TypeTiers))

        End Function

        ''' <summary>
        ''' Returns Nothing when the procedure finds no row for the code. Otherwise a temporary
        ''' Tiers built from the row supplies the NumeroTiers. The returned instance comes from the
        ''' ITiersLoader resolved from the application's services; GetRequiredService throws if none
        ''' is registered.
        ''' </summary>
        Public Shared Function LoadTiersCodeOctagri(ByVal codeOctagri As String) As Tiers

            Dim dRow As DataRow = Lordaren.Data.NewInterServicesDataWorker.NewInstance().GetDataRow(CommandType.StoredProcedure, "dbo.sp_get_TIERS_CodeOctave_Dernier", New SqlParameter("@CodeOctave", codeOctagri))

            If dRow Is Nothing Then Return Nothing
            Dim t As New Tiers(dRow, 1)
            Dim tiersLoader As ITiersLoader = GallaTor.Hosting.LegacyAppContext.Services.GetRequiredService(Of ITiersLoader)()

            Return If(t Is Nothing, Nothing, tiersLoader.LoadTiers(t.NumeroTiers))

        End Function

#Region "Operators"

        ''' <summary>
        ''' A Nothing left operand equals only a Nothing right operand. Otherwise Equals decides,
        ''' which gives False for a Nothing right operand.
        ''' </summary>
        Public Shared Operator =(ByVal obj1 As Tiers, ByVal obj2 As Tiers) As Boolean

            If obj1 Is Nothing Then Return obj2 Is Nothing

            Return obj1.Equals(obj2)

        End Operator


        ''' <summary>
        ''' Exact negation of = for every pair of operands, including Nothing on either side.
        ''' </summary>
        Public Shared Operator <>(ByVal obj1 As Tiers, ByVal obj2 As Tiers) As Boolean

            If obj1 Is Nothing Then Return obj2 IsNot Nothing

            Return Not obj1.Equals(obj2)

        End Operator


        Public Shared Operator <(ByVal obj1 As Tiers, ByVal obj2 As Tiers) As Boolean

            ' A Nothing left operand gives True for any right operand but Nothing.
            ' Otherwise the order is that of CompareTo, by formatted number only.
            If obj1 Is Nothing Then Return obj2 IsNot Nothing

            ' With a non-Nothing left and a Nothing right, CompareTo compares against an empty
            ' string, so a Tiers formatted "5" is not less than Nothing.
            Return obj1.CompareTo(obj2) < 0

        End Operator


        Public Shared Operator >(ByVal obj1 As Tiers, ByVal obj2 As Tiers) As Boolean

            ' A Nothing left operand always gives False.
            If obj1 Is Nothing Then Return False

            ' A Tiers formatted "5" is greater than Nothing because "5" sorts after "".
            Return obj1.CompareTo(obj2) > 0

        End Operator


        Public Shared Operator <=(ByVal obj1 As Tiers, ByVal obj2 As Tiers) As Boolean

            ' A Nothing left operand gives True for any right operand, including Nothing.
            If obj1 Is Nothing Then Return True

            Return Not obj1.CompareTo(obj2) > 0

        End Operator

        Public Shared Operator >=(ByVal obj1 As Tiers, ByVal obj2 As Tiers) As Boolean

            ' A Nothing left operand gives True only when the right operand is also Nothing.
            If obj1 Is Nothing Then Return obj2 Is Nothing

            Return obj1.CompareTo(obj2) >= 0

        End Operator

#End Region

    End Class
End Namespace
