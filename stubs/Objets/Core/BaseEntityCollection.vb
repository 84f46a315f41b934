' Stand-in for the framework's GallaTor.Objets.Core.BaseEntityCollection(Of T): a serializable
' collection of entities, with a hook after each insertion.
Imports System.Collections.ObjectModel
Imports System.Runtime.Serialization

Namespace GallaTor.Objets.Core
    <Serializable>
    Public MustInherit Class BaseEntityCollection(Of T As BaseEntity)
        Inherits Collection(Of T)
        Implements ISerializable

        Private Const ItemsName As String = "Items"

        Protected Sub New()
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            For Each element In DirectCast(info.GetValue(ItemsName, GetType(Object())), Object())
                Add(DirectCast(element, T))
            Next
        End Sub

        <System.Security.SecurityCritical>
        Public Overridable Sub GetObjectData(info As SerializationInfo, context As StreamingContext) Implements ISerializable.GetObjectData
            info.AddValue(ItemsName, Me.Cast(Of Object)().ToArray())
        End Sub

        ''' <summary>Replaces the contents with the given items.</summary>
        Protected Sub InitializeCollection(items As IEnumerable(Of T))
            Clear()
            If items Is Nothing Then Return
            For Each element In items
                Add(element)
            Next
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As T)
            MyBase.InsertItem(index, item)
            AfterInsertItem(index, item)
        End Sub

        Protected Overridable Sub AfterInsertItem(index As Integer, item As T)
        End Sub

    End Class
End Namespace
