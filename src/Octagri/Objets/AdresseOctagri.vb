#Region " Options "

Option Explicit On
Option Infer Off
Option Strict On

#End Region

#Region " Imports "

Imports Microsoft.Data.SqlClient
Imports System.Runtime.Serialization

Imports GallaTor.FastSerializer
Imports GallaTor.Objets.Core

#End Region

Namespace Octagri.Objets

    ''' <summary>
    ''' Adresse OCTAGRI d'un type donné (juridique, facturation, ...) d'un enregistrement OCTAGRI,
    ''' lue en lecture seule. Elle voyage avec son propriétaire par SerializationWriter.WriteObject.
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class AdresseOctagri
        Inherits BaseEntity

#Region " Champs "

        ''' <summary>
        ''' The four fields are set only by the row constructor or by deserialization. No member of
        ''' this class changes them later.
        ''' </summary>
        Private _AdrLigne1 As String
        Private _AdrLigne2 As String
        Private _AdrCodePostal As String
        Private _AdrCommune As String

#End Region

#Region " Constructeurs "

        ''' <summary>
        ''' Every column is trimmed. AdrLigne2 may be NULL and becomes empty; the other columns go
        ''' through ToString, so a DBNull becomes an empty string too. After this constructor no
        ''' field is Nothing.
        ''' </summary>
        Private Sub New(ByVal dRow As DataRow)
            _AdrLigne1 = dRow.Item("AdrLigne1").ToString.Trim
            ' The IsNull test keeps a missing second line as String.Empty.
            _AdrLigne2 = If(dRow.IsNull("AdrLigne2"), String.Empty, dRow.Item("AdrLigne2").ToString.Trim)
            _AdrCodePostal = dRow.Item("AdrCodePostal").ToString.Trim
            _AdrCommune = dRow.Item("AdrCommune").ToString.Trim
        End Sub

        ''' <summary>
        ''' Deserialization constructor. The fields are restored by InternalDeserializeOwnedData.
        ''' </summary>
        Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " Implémentation de ISerializable "

        Protected Overrides Sub InternalSerializeOwnedData(writer As SerializationWriter, context As Object)
            ArgumentNullException.ThrowIfNull(writer, NameOf(writer))
            ' The base data is written first. The four address parts then follow in the order
            ' InternalDeserializeOwnedData reads them back.
            MyBase.InternalSerializeOwnedData(writer, context)
            writer.WriteOptimized(_AdrLigne1)
            writer.WriteOptimized(_AdrLigne2)
            writer.WriteOptimized(_AdrCodePostal)
            writer.WriteOptimized(_AdrCommune)
        End Sub

        Protected Overrides Sub InternalDeserializeOwnedData(reader As SerializationReader, context As Object)
            ArgumentNullException.ThrowIfNull(reader, NameOf(reader))
            MyBase.InternalDeserializeOwnedData(reader, context)
            With reader
                _AdrLigne1 = .ReadOptimizedString()
                _AdrLigne2 = .ReadOptimizedString()
                _AdrCodePostal = .ReadOptimizedString()
                _AdrCommune = .ReadOptimizedString()
            End With
        End Sub

#End Region

#Region " Implémentation de BaseEntity "

        ''' <summary>Type de cet objet métier.</summary>
        Public Overrides ReadOnly Property TypeEntiteMetier As String
            Get
                Return "Adresse OCTAGRI"
            End Get
        End Property

        ''' <summary>Identité de cet objet métier : l'adresse sur une ligne.</summary>
        Public Overrides ReadOnly Property IdentiteEntiteMetier As String
            Get
                ' Joins the non-blank parts with ", ". The postal code and commune count as one
                ' part. Example: "1 rue Haute", "", "67000", "Strasbourg" gives "1 rue Haute,
                ' 67000 Strasbourg". When both postal code and commune are empty, their part is
                ' just " ", which Trim empties, so it is left out.
                Return String.Join(", ", {_AdrLigne1, _AdrLigne2, _AdrCodePostal & " " & _AdrCommune}.Where(Function(s As String) s.Trim.Length > 0))
            End Get
        End Property

#End Region

#Region " Fonctions d'accès aux données "

        ''' <summary>Charge l'adresse de ce type d'un lieu géographique.</summary>
        ''' <param name="lieu">Lieu géographique.</param>
        ''' <param name="typeAdresse">Type d'adresse.</param>
        ''' <remarks>Retourne Nothing si le lieu n'a pas d'adresse de ce type.</remarks>
        Public Shared Function Load(ByVal lieu As LieuGeographique, ByVal typeAdresse As OctagriAdresseType) As AdresseOctagri
            ' The table type, the lieu's Id and the address type together select at most one
            ' address row. A lieu of Nothing fails on lieu.Id before any database call.
            Dim row As DataRow = Data.NewInterServicesDataWorker.NewInstance.GetDataRow(CommandType.StoredProcedure, "octave.sp_get_ADRESSE_Objet",
                                                                                       New SqlParameter("@AdrTable", OctagriTableType.LieuGeographique),
                                                                                       New SqlParameter("@AdrObjetId", lieu.Id),
                                                                                       New SqlParameter("@AdrType", typeAdresse))
            ' When the lieu has no address of this type, no row comes back and the result is
            ' Nothing.
            Return If(row IsNot Nothing, New AdresseOctagri(row), Nothing)
        End Function

#End Region

    End Class

End Namespace
