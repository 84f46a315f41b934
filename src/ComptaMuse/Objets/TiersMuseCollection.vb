' Builds collections of TiersMuse entities in three ways: empty, from a sequence already in
' memory, or by running the stored procedure muse.sp_getcol_MS_TIE_AvecRemise for one accounting.
' Both public loaders go through InternalLoadAvecRemise. That method attaches the optional
' progress handler to the worker and the collection before the query and detaches it afterwards.
' The private constructor forces creation through NewInstance. Serialization is left entirely to
' the base collection.
Imports System.Runtime.Serialization
Imports GallaTor.Data
Imports GallaTor.Objets
Imports GallaTor.Objets.Core
Imports Lordaren.Apps.GestIpg
Imports Lordaren.Core.Data
Imports Lordaren.InterServices.Objets
Imports Microsoft.Data.SqlClient

Namespace ComptaMuse.Objets
    ''' <summary>
    ''' Collection des tiers muse
    ''' </summary>
    <Serializable()> _
    Public NotInheritable Class TiersMuseCollection
        Inherits BaseDataEntityCollection(Of TiersMuse)

#Region "Construction"


        ''' <summary>
        ''' Private so that every instance comes from NewInstance or one of the loaders.
        ''' </summary>
        Private Sub New()
        End Sub

#Region "DESERIALISATION"

        Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub


        <System.Security.SecurityCritical()>
        Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

#End Region

        Public Shared Function NewInstance() As TiersMuseCollection
            Return New TiersMuseCollection
        End Function

        ''' <summary>
        ''' Starts from an empty collection and lets the base InitializeCollection take the items
        ''' from queryResult.
        ''' </summary>
        Public Shared Function NewInstance(ByVal queryResult As IEnumerable(Of TiersMuse)) As TiersMuseCollection
            Dim col = NewInstance()
            col.InitializeCollection(queryResult)
            Return col
        End Function


#End Region

#Region "Load_All"

        ''' <summary>
        ''' Loads without progress reporting by passing Nothing as the handler.
        ''' </summary>
        Public Shared Function LoadAvecRemise(ByVal compta As Comptabilite) As TiersMuseCollection
            Return InternalLoadAvecRemise(compta, Nothing)
        End Function

        ''' <summary>
        ''' Runs the same procedure as LoadAvecRemise and differs only in forwarding the progress
        ''' handler.
        ''' </summary>
        Public Shared Function Load(ByVal compta As Comptabilite, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As TiersMuseCollection
            Return InternalLoadAvecRemise(compta, handler)
        End Function

        Private Shared Function InternalLoadAvecRemise(ByVal compta As Comptabilite, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As TiersMuseCollection
            If compta Is Nothing Then Throw New ArgumentNullException("compta")

            Dim worker = Lordaren.Data.NewInterServicesDataWorker.NewInstance
            Dim tiersCol = NewInstance()
            ' Connected before GetDataTable so that progress raised during the query reaches the
            ' handler.
            ConnectDataProcessingEvents(tiersCol, worker, handler)
            Dim tiersDt = worker.GetDataTable(handler, CommandType.StoredProcedure, "muse.sp_getcol_MS_TIE_AvecRemise", _
                        New SqlParameter("@CdComptabilite", compta.IdComptabilite))
            ' A Nothing table yields a Nothing result rather than an empty collection, so callers
            ' must test for Nothing.
            If tiersDt Is Nothing Then
                tiersCol = Nothing
            Else
                tiersCol.Fill(True, tiersDt)
            End If
            ' Runs on both branches, so the handler is detached from the worker once the load
            ' returns.
            DisconnectDataProcessingEvents(tiersCol, worker, handler)

            Return tiersCol
        End Function

#End Region

    End Class
End Namespace
