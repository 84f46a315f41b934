' Stand-in for the framework's GallaTor.Objets.Core.BaseDataEntityCollection(Of T): a collection
' filled from a DataTable, one item a row through the item's non-public (DataRow, Integer)
' constructor, with its progress forwarded to a handler.
Imports System.Reflection
Imports System.Runtime.Serialization
Imports GallaTor.Data

Namespace GallaTor.Objets.Core
    <Serializable>
    Public MustInherit Class BaseDataEntityCollection(Of T As DataEntity)
        Inherits BaseEntityCollection(Of T)

        Public Event DataProcessing As EventHandler(Of DataProcessingEventArgs)

        Protected Sub New()
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Builds one item a row (position from 1). With cancelAdd the collection is cleared first, so
        ''' the rows replace its contents.
        ''' </summary>
        Protected Sub Fill(cancelAdd As Boolean, dTable As DataTable)
            If cancelAdd Then Clear()
            Dim ctor = GetType(T).GetConstructor(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic, Nothing,
                                                 {GetType(DataRow), GetType(Integer)}, Nothing)
            Dim total = dTable.Rows.Count
            For i = 0 To total - 1
                Try
                    Add(DirectCast(ctor.Invoke({dTable.Rows(i), i + 1}), T))
                Catch ex As TargetInvocationException
                    Throw ex.InnerException
                End Try
                RaiseEvent DataProcessing(Me, New DataProcessingEventArgs("Chargement", i + 1, total))
            Next
        End Sub

        ''' <summary>Forwards the worker's and the collection's progress to the handler (none when Nothing).</summary>
        Protected Shared Sub ConnectDataProcessingEvents(collection As BaseDataEntityCollection(Of T), worker As DBWorker, handler As EventHandler(Of DataProcessingEventArgs))
            If handler Is Nothing Then Return
            If worker IsNot Nothing Then AddHandler worker.DataProcessing, handler
            If collection IsNot Nothing Then AddHandler collection.DataProcessing, handler
        End Sub

        ''' <summary>Undoes ConnectDataProcessingEvents; the collection may be Nothing after a failed load.</summary>
        Protected Shared Sub DisconnectDataProcessingEvents(collection As BaseDataEntityCollection(Of T), worker As DBWorker, handler As EventHandler(Of DataProcessingEventArgs))
            If handler Is Nothing Then Return
            If worker IsNot Nothing Then RemoveHandler worker.DataProcessing, handler
            If collection IsNot Nothing Then RemoveHandler collection.DataProcessing, handler
        End Sub

    End Class
End Namespace
