' Stand-in for the framework's GallaTor.Objets.Core.BaseEntity: a business object with an identity
' and a type label for messages, raising the standard property-change notifications.
Imports System.ComponentModel
Imports System.Runtime.Serialization

Namespace GallaTor.Objets.Core
    <Serializable>
    Public MustInherit Class BaseEntity
        Inherits SerializableObject
        Implements INotifyPropertyChanging, INotifyPropertyChanged

        Public Event PropertyChanging As PropertyChangingEventHandler Implements INotifyPropertyChanging.PropertyChanging
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Protected Sub New()
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public MustOverride ReadOnly Property IdentiteEntiteMetier As String

        Public MustOverride ReadOnly Property TypeEntiteMetier As String

        Protected Sub OnPropertyChanging(ParamArray propertyNames As String())
            For Each name In propertyNames
                RaiseEvent PropertyChanging(Me, New PropertyChangingEventArgs(name))
            Next
        End Sub

        Protected Overridable Sub OnPropertyChanged(ParamArray propertyNames As String())
            For Each name In propertyNames
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
            Next
        End Sub

    End Class
End Namespace
