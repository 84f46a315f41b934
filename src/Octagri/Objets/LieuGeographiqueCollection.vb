' Holds a list of geographic site entities loaded for either an enterprise or an establishment,
' through a stored procedure that returns a table. Each public Load overload forwards to one of
' two InternalLoad functions. These attach the optional progress handler to the data worker and
' collection, fill the collection from the table, then detach the handler. NewInstance either
' creates an empty list or wraps an existing sequence of entities.
Option Explicit On
Option Infer Off
Option Strict On

Imports Lordaren.Octagri.Tools
Imports Lordaren.InterServices.Objets
Imports Lordaren.Data
Imports Lordaren.Core.Data
Imports GallaTor.Data
Imports GallaTor.Objets.Core
Imports Microsoft.Data.SqlClient

Namespace Octagri.Objets
    ''' <summary>
    ''' Constructors are private, so instances come only from NewInstance, the loaders or
    ''' deserialization.
    ''' </summary>
    <System.Serializable()> _
    Public NotInheritable Class LieuGeographiqueCollection
        Inherits BaseDataEntityCollection(Of LieuGeographique)

#Region "Constructors"

        Private Sub New()
            MyBase.New()
        End Sub

        ' Désérialisation de la classe
        Private Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        <System.Security.SecurityCritical()> _
        Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

        Public Shared Function NewInstance() As LieuGeographiqueCollection
            Return New LieuGeographiqueCollection
        End Function

        ''' <summary>
        ''' Builds the collection through InitializeCollection from an already computed sequence,
        ''' such as a query over another collection.
        ''' </summary>
        Public Shared Function NewInstance(ByVal queryResult As IEnumerable(Of LieuGeographique)) As LieuGeographiqueCollection
            Dim col As LieuGeographiqueCollection = LieuGeographiqueCollection.NewInstance
            col.InitializeCollection(queryResult)
            Return col
        End Function

#End Region

#Region "Loaders"

        ''' <summary>
        ''' Overloads without a handler pass Nothing, so those loads run without progress events.
        ''' </summary>
        Public Shared Function Load(ByVal ent As EntrepriseOctagri) As LieuGeographiqueCollection
            Return InternalLoad(ent, Nothing)
        End Function

        Public Shared Function Load(ByVal ent As EntrepriseOctagri, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As LieuGeographiqueCollection
            Return InternalLoad(ent, handler)
        End Function

        Public Shared Function Load(ByVal etab As Etablissement) As LieuGeographiqueCollection
            Return InternalLoad(etab, Nothing)
        End Function

        Public Shared Function Load(ByVal etab As Etablissement, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As LieuGeographiqueCollection
            Return InternalLoad(etab, handler)
        End Function

        ''' <summary>
        ''' Returns Nothing, not an empty collection, when the enterprise is Nothing or the query
        ''' gives no table. The handler is connected before the query and disconnected after the
        ''' fill, so it sees events only from this load. The enterprise is matched on
        ''' ExternalTableId, whereas the establishment overload uses Id.
        ''' </summary>
        Private Shared Function InternalLoad(ByVal ent As EntrepriseOctagri, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As LieuGeographiqueCollection
            If ent Is Nothing Then
                Return Nothing
            End If

            Dim dw As NewLordarenDataWorker = NewInterServicesDataWorker.NewInstance
            Dim col As LieuGeographiqueCollection = LieuGeographiqueCollection.NewInstance()
            BaseDataEntityCollection(Of LieuGeographique).ConnectDataProcessingEvents(col, dw, handler)

            Dim dTable As DataTable = dw.GetDataTable(handler, CommandType.StoredProcedure, "octave.sp_getcol_LIEUGEOGRAPHIQUE_EntId", New SqlParameter("@LgEntId", ent.ExternalTableId))
            If dTable Is Nothing Then
                col = Nothing
            Else
                col.Fill(True, dTable)
            End If

            BaseDataEntityCollection(Of LieuGeographique).DisconnectDataProcessingEvents(col, dw, handler)
            Return col
        End Function

        ''' <summary>
        ''' Same sequence as the enterprise overload, but it queries by the establishment Id through
        ''' its own stored procedure.
        ''' </summary>
        Private Shared Function InternalLoad(ByVal etab As Etablissement, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As LieuGeographiqueCollection
            If etab Is Nothing Then
                Return Nothing
            End If

            Dim dw As NewLordarenDataWorker = NewInterServicesDataWorker.NewInstance
            Dim col As LieuGeographiqueCollection = LieuGeographiqueCollection.NewInstance()
            BaseDataEntityCollection(Of LieuGeographique).ConnectDataProcessingEvents(col, dw, handler)

            Dim dTable As DataTable = dw.GetDataTable(handler, CommandType.StoredProcedure, "octave.sp_getcol_LIEUGEOGRAPHIQUE_EtaId", New SqlParameter("@LgEtaId", etab.Id))
            If dTable Is Nothing Then
                col = Nothing
            Else
                col.Fill(True, dTable)
            End If

            BaseDataEntityCollection(Of LieuGeographique).DisconnectDataProcessingEvents(col, dw, handler)
            Return col
        End Function

#End Region

    End Class
End Namespace
