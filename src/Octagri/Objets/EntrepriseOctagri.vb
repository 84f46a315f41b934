Imports System.Runtime.Serialization
Imports Lordaren.Core.Entities
Imports Lordaren.InterServices.Objets
Imports Microsoft.Data.SqlClient

Namespace Octagri.Objets

    ''' <summary>
    ''' An Octagri company: the tiers of type EntrepriseOctagri, read from its tiers row like any
    ''' tiers. Its ExternalTableId is the company's id in Octagri.
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class EntrepriseOctagri
        Inherits Tiers

        Private Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

        Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>Charge l'entreprise Octagri du code donné (dernière période d'activité).</summary>
        ''' <remarks>Retourne Nothing pour un code vide ou inconnu.</remarks>
        Public Shared Function LoadCodeOctagri(ByVal codeOctagri As String) As EntrepriseOctagri

            If String.IsNullOrEmpty(codeOctagri) Then Return Nothing

            Dim row As DataRow = Data.NewInterServicesDataWorker.NewInstance.GetDataRow(CommandType.StoredProcedure, "dbo.sp_get_TIERS_CodeOctave_TypeTiers_Dernier",
                                                                                        New SqlParameter("@CodeOctave", codeOctagri),
                                                                                        New SqlParameter("@TypeTiers", TypeTiersEnum.EntrepriseOctagri))
            Return If(row Is Nothing, Nothing, New EntrepriseOctagri(row, 1))

        End Function

    End Class

End Namespace
