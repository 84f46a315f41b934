' Loads sets of accounting parameters from stored procedures: either every parameter, or those of
' one accounting at a search date. Each load creates a data worker and attaches the optional
' progress handler to it around the query. It then fills a new collection from the returned table.
' When the worker returns no table, the result is Nothing rather than an empty collection. A
' collection can also be built from an in-memory sequence of entities, with no database access.
Imports GallaTor.Data
Imports GallaTor.Objets.Core
Imports Lordaren.Core.Data
Imports Lordaren.Data
Imports Microsoft.Data.SqlClient

Namespace InterServices.Objets

    <Serializable()> Public NotInheritable Class ComptabiliteParamCollection
        Inherits NewBaseInterServicesUpdatableDataEntityCollection(Of ComptabiliteParam)

#Region " Constructeurs "

        ''' <summary>
        ''' Private, so instances come only from NewInstance or Load.
        ''' </summary>
        Private Sub New()
            MyBase.New()
        End Sub

        Private Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " M�thodes de s�rialisation "

        <System.Security.SecurityCritical()>
        Public Overrides Sub GetObjectData(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

#End Region

#Region " M�thodes publiques "

        Public Shared Function NewInstance() As ComptabiliteParamCollection
            Return New ComptabiliteParamCollection
        End Function

        ''' <summary>
        ''' Builds from an in-memory sequence without any database call; taking in the items is left
        ''' to InitializeCollection.
        ''' </summary>
        Public Shared Function NewInstance(ByVal queryResult As IEnumerable(Of ComptabiliteParam)) As ComptabiliteParamCollection
            Dim item As ComptabiliteParamCollection
            item = NewInstance()
            item.InitializeCollection(queryResult)
            Return item
        End Function

#Region " Chargement des donn�es "

        Public Shared Function Load() As ComptabiliteParamCollection
            Return InternalLoad(Nothing)
        End Function

        Public Shared Function Load(ByVal handler As EventHandler(Of DataProcessingEventArgs)) As ComptabiliteParamCollection
            Return InternalLoad(handler)
        End Function

        Public Shared Function Load(ByVal compta As Comptabilite, ByVal dtRech As DateOnly) As ComptabiliteParamCollection
            Return InternalLoad(Nothing, compta, dtRech)
        End Function

        Public Shared Function Load(ByVal handler As EventHandler(Of DataProcessingEventArgs) _
                                                , ByVal compta As Comptabilite _
                                                , ByVal dtRech As DateOnly) As ComptabiliteParamCollection
            Return InternalLoad(handler, compta, dtRech)
        End Function

#End Region

#End Region

#Region " M�thodes priv�es "

        ''' <summary>
        ''' The handler is attached to the worker before the query and detached after it on both
        ''' outcomes, so the caller gets progress events only during this load. A Nothing table
        ''' turns the whole result into Nothing.
        ''' </summary>
        Private Shared Function InternalLoad(ByVal handler As EventHandler(Of DataProcessingEventArgs)) As ComptabiliteParamCollection
            Dim access As NewLordarenDataWorker
            access = NewInterServicesDataWorker.NewInstance()

            Dim item As ComptabiliteParamCollection
            item = NewInstance()

            ConnectDataProcessingEvents(item, access, handler)

            Dim table As DataTable
            table = access.GetDataTable(handler, CommandType.StoredProcedure, "dbo.sp_getcol_REF_COMPTABILITE_PARAM")
            If table Is Nothing Then
                item = Nothing
            Else
                item.Fill(cancelAdd:=True, dTable:=table)
            End If

            DisconnectDataProcessingEvents(item, access, handler)

            Return item
        End Function

        Private Shared Function InternalLoad(ByVal handler As EventHandler(Of DataProcessingEventArgs) _
                                                          , ByVal compta As Comptabilite _
                                                          , ByVal dtRech As DateOnly) As ComptabiliteParamCollection
            ' A Nothing accounting throws. An unset DateOnly, its default value, returns Nothing
            ' before any database access. An empty accounting identifier is not screened here and
            ' is sent to the procedure as is.
            ArgumentNullException.ThrowIfNull(compta)

            If dtRech = Nothing Then Return Nothing

            Dim access As NewLordarenDataWorker
            access = NewInterServicesDataWorker.NewInstance()

            Dim item As ComptabiliteParamCollection
            item = NewInstance()

            ConnectDataProcessingEvents(item, access, handler)

            Dim table As DataTable
            ' The search date goes to the procedure as a DateOnly, and the procedure decides which
            ' rows apply at that date.
            table = access.GetDataTable(handler, CommandType.StoredProcedure, "dbo.sp_getcol_REF_COMPTABILITE_PARAM_Date" _
                                                     , New SqlParameter("@CdComptabilite", compta.IdComptabilite) _
                                                     , New SqlParameter("@DtRech", dtRech))
            If table Is Nothing Then
                item = Nothing
            Else
                item.Fill(cancelAdd:=True, dTable:=table)
            End If

            DisconnectDataProcessingEvents(item, access, handler)

            Return item
        End Function

#End Region

    End Class

End Namespace
