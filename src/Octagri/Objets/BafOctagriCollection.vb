' Builds collections of BAF entities, either around an existing sequence or from the rows a stored
' procedure returns for one order number. The constructors are private, so callers go through
' NewInstance or LoadFromCommande. When loading, an optional progress handler is attached to the
' data worker before the query and detached after it, and the table then fills the collection with
' clearing enabled.
#Region " Options "

Option Explicit On
Option Infer Off
Option Strict On

#End Region

#Region " Imports "

Imports Microsoft.Data.SqlClient
Imports System.Runtime.Serialization

Imports GallaTor.Data
Imports GallaTor.Objets.Core

#End Region

Namespace Octagri.Objets

    ''' <summary>
    ''' A sealed, serializable collection typed on BafOctagri.
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class BafOctagriCollection
        Inherits BaseDataEntityCollection(Of BafOctagri)

#Region " Constructeurs "

        ''' <summary>Création d'une nouvelle collection.</summary>
        Private Sub New()
        End Sub

        Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " Implémentation de ISerializable "

        <System.Security.SecurityCritical()>
        Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

#End Region

#Region " Fonctions d'accès aux données "

        Public Shared Function NewInstance() As BafOctagriCollection
            Return New BafOctagriCollection()
        End Function

        ''' <summary>
        ''' Wraps an existing sequence of BafOctagri objects, such as a filtered subset of another
        ''' collection, in a fresh instance.
        ''' </summary>
        Public Shared Function NewInstance(queryResult As IEnumerable(Of BafOctagri)) As BafOctagriCollection
            Dim collection As BafOctagriCollection = NewInstance()
            collection.InitializeCollection(queryResult)
            Return collection
        End Function

        ''' <summary>Charge depuis la source de données les BAF d'une commande.</summary>
        Public Shared Function LoadFromCommande(octCdeId As String) As BafOctagriCollection
            ' Behaves like the overload below, with no progress handler.
            Return InternalLoadFromCommande(octCdeId, Nothing)
        End Function

        ''' <inheritdoc cref="LoadFromCommande(System.String)"/>
        Public Shared Function LoadFromCommande(octCdeId As String, handler As EventHandler(Of DataProcessingEventArgs)) As BafOctagriCollection
            Return InternalLoadFromCommande(octCdeId, handler)
        End Function

        ''' <inheritdoc cref="LoadFromCommande(System.String)"/>
        Private Shared Function InternalLoadFromCommande(octCdeId As String, handler As EventHandler(Of DataProcessingEventArgs)) As BafOctagriCollection

            ' Vérification des paramètres.
            If (String.IsNullOrEmpty(octCdeId)) Then Return Nothing

            ' The same worker is used for the whole load, so the events wired next are the ones
            ' raised by its GetDataTable call.
            Dim dataworker As Core.Data.NewLordarenDataWorker = Data.NewInterServicesDataWorker.NewInstance
            Dim collection As BafOctagriCollection = NewInstance()
            ConnectDataProcessingEvents(collection, dataworker, handler)

            ' Construction des paramètres de la requête
            Dim parameters As SqlParameter() = {New SqlParameter("@BfNumCde", octCdeId)}

            ' Récupération du résultat
            Dim dTable As DataTable = dataworker.GetDataTable(handler, CommandType.StoredProcedure, "octave.sp_getcol_BAF_Commande", parameters)
            ' A Nothing table turns the result into Nothing, so callers must distinguish that from
            ' an empty collection.
            If (dTable Is Nothing) Then
                collection = Nothing
            Else
                ' Passing True asks Fill to clear the collection before adding rows. The
                ' collection is new here, so there is nothing to clear yet.
                collection.Fill(True, dTable)  ' Avec nettoyage de la collection AKA REMPLACEMENT
            End If

            DisconnectDataProcessingEvents(collection, dataworker, handler)
            Return collection

        End Function

#End Region

    End Class

End Namespace
