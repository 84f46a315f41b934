' Stand-in for the framework's GallaTor.Objets.Core.SerializableObject: the root of the entity
' hierarchy. GetObjectData and the (info, context) constructor carry the "owned data" written by
' InternalSerializeOwnedData and read by InternalDeserializeOwnedData; CopyCore round-trips it.
Imports System.IO
Imports System.Runtime.Serialization
Imports GallaTor.FastSerializer

Namespace GallaTor.Objets.Core
    <Serializable>
    Public MustInherit Class SerializableObject
        Implements ISerializable

        Private Const OwnedDataName As String = "OwnedData"

        Protected Sub New()
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            Using stream As New MemoryStream(DirectCast(info.GetValue(OwnedDataName, GetType(Byte())), Byte()))
                InternalDeserializeOwnedData(New SerializationReader(stream), context)
            End Using
        End Sub

        <System.Security.SecurityCritical>
        Public Overridable Sub GetObjectData(info As SerializationInfo, context As StreamingContext) Implements ISerializable.GetObjectData
            Using stream As New MemoryStream()
                InternalSerializeOwnedData(New SerializationWriter(stream), context)
                info.AddValue(OwnedDataName, stream.ToArray())
            End Using
        End Sub

        Protected Overridable Sub InternalSerializeOwnedData(writer As SerializationWriter, context As Object)
        End Sub

        Protected Overridable Sub InternalDeserializeOwnedData(reader As SerializationReader, context As Object)
        End Sub

        ''' <summary>A deep copy of the same runtime type, through a serialization round trip.</summary>
        Protected Function CopyCore() As Object
            Using stream As New MemoryStream()
                Call New SerializationWriter(stream).WriteObject(Me)
                stream.Position = 0
                Return New SerializationReader(stream).ReadObject()
            End Using
        End Function

    End Class
End Namespace
