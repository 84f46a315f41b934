' Stand-in for the framework's GallaTor.FastSerializer.SerializationReader: reads back what
' SerializationWriter wrote. An ISerializable object is rebuilt through its non-public
' (SerializationInfo, StreamingContext) constructor.
Imports System.IO
Imports System.Reflection
Imports System.Runtime.Serialization
Imports Kind = GallaTor.FastSerializer.SerializationWriter.Kind

Namespace GallaTor.FastSerializer
    Public Class SerializationReader

        Private ReadOnly _Reader As BinaryReader

        Public Sub New(stream As Stream)
            _Reader = New BinaryReader(stream)
        End Sub

        Public Function ReadBoolean() As Boolean
            Return _Reader.ReadBoolean()
        End Function

        Public Function ReadOptimizedString() As String
            Return If(_Reader.ReadBoolean(), _Reader.ReadString(), Nothing)
        End Function

        Public Function ReadOptimizedInt32() As Integer
            Return _Reader.Read7BitEncodedInt()
        End Function

        Public Function ReadOptimizedUInt32() As UInteger
            Return CUInt(_Reader.Read7BitEncodedInt())
        End Function

        Public Function ReadOptimizedDecimal() As Decimal
            Return _Reader.ReadDecimal()
        End Function

        Public Function ReadOptimizedDateTime() As DateTime
            Return DateTime.FromBinary(_Reader.ReadInt64())
        End Function

        Public Function ReadOptimizedDateOnly() As DateOnly
            Return DateOnly.FromDayNumber(_Reader.Read7BitEncodedInt())
        End Function

        Public Function ReadObject() As Object
            Select Case CType(_Reader.ReadByte(), Kind)
                Case Kind.Null : Return Nothing
                Case Kind.String : Return _Reader.ReadString()
                Case Kind.Enum : Return [Enum].ToObject(Type.GetType(_Reader.ReadString(), True), _Reader.ReadInt64())
                Case Kind.Int32 : Return _Reader.ReadInt32()
                Case Kind.Int64 : Return _Reader.ReadInt64()
                Case Kind.Boolean : Return _Reader.ReadBoolean()
                Case Kind.Decimal : Return _Reader.ReadDecimal()
                Case Kind.DateTime : Return DateTime.FromBinary(_Reader.ReadInt64())
                Case Kind.DateOnly : Return DateOnly.FromDayNumber(_Reader.ReadInt32())
                Case Kind.Double : Return _Reader.ReadDouble()
                Case Kind.Bytes : Return _Reader.ReadBytes(_Reader.Read7BitEncodedInt())
                Case Kind.Type : Return Type.GetType(_Reader.ReadString(), True)
                Case Kind.Objects
                    Dim items(_Reader.Read7BitEncodedInt() - 1) As Object
                    For i = 0 To items.Length - 1
                        items(i) = ReadObject()
                    Next
                    Return items
                Case Kind.Serializable
                    Dim t = Type.GetType(_Reader.ReadString(), True)
                    Dim info As New SerializationInfo(t, New FormatterConverter())
                    For i = 1 To _Reader.Read7BitEncodedInt()
                        Dim name = _Reader.ReadString()
                        Dim value = ReadObject()
                        info.AddValue(name, value, If(value Is Nothing, GetType(Object), value.GetType()))
                    Next
                    Dim ctor = t.GetConstructor(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic, Nothing,
                                                {GetType(SerializationInfo), GetType(StreamingContext)}, Nothing)
                    If ctor Is Nothing Then Throw New SerializationException("Constructeur de désérialisation absent : " & t.FullName)
                    Return ctor.Invoke({info, New StreamingContext(StreamingContextStates.All)})
                Case Else
                    Throw New SerializationException("Donnée sérialisée inconnue.")
            End Select
        End Function

    End Class
End Namespace
