' Stand-in for the framework's GallaTor.UI.Core.BasePublipostageDictionary: maps an organisation
' id to the type of its mail-merge layout. It serializes its entries as ids and type names.
Imports System.Runtime.Serialization

Namespace GallaTor.UI.Core
    <Serializable>
    Public Class BasePublipostageDictionary
        Inherits Dictionary(Of String, Type)

        Private Const KeysName As String = "Keys"
        Private Const TypesName As String = "Types"

        Public Sub New()
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            Dim keys = DirectCast(info.GetValue(KeysName, GetType(Object())), Object())
            Dim types = DirectCast(info.GetValue(TypesName, GetType(Object())), Object())
            For i = 0 To keys.Length - 1
                Add(CStr(keys(i)), DirectCast(types(i), Type))
            Next
        End Sub

        Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
            info.AddValue(KeysName, Me.Keys.Cast(Of Object)().ToArray())
            info.AddValue(TypesName, Me.Values.Cast(Of Object)().ToArray())
        End Sub

    End Class
End Namespace
