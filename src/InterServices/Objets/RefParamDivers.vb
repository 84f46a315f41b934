Imports Microsoft.Data.SqlClient

Namespace InterServices.Objets

    ''' <summary>
    ''' General parameters of InterServices (REF_PARAM_DIVERS), read by their code.
    ''' </summary>
    Public NotInheritable Class RefParamDivers

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The date held by a dated parameter, e.g. DT_MUSE_ARRET (the MUSE closing date). Nothing
        ''' when the parameter does not exist or holds no date.
        ''' </summary>
        Public Shared Function GetDateParam(code As String) As Date?

            Dim dRow As DataRow = Lordaren.Data.NewInterServicesDataWorker.NewInstance().GetDataRow(CommandType.StoredProcedure, "dbo.sp_get_REF_PARAM_DIVERS",
                        New SqlParameter("@CdParam", code))

            If dRow Is Nothing OrElse dRow.IsNull("DtParam") Then
                Return Nothing
            End If

            Return CDate(dRow("DtParam"))

        End Function

    End Class

End Namespace
