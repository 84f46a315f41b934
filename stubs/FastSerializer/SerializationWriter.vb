' Stand-in for the framework's GallaTor.FastSerializer.SerializationWriter: writes the "owned data"
' of entities as compact binary. WriteObject carries Nothing, common values, enums, types and any
' ISerializable object (its type name and the entries of its GetObjectData).
Imports System.IO
Imports System.Runtime.Serialization

Namespace GallaTor.FastSerializer
    Public Class SerializationWriter

        Friend Enum Kind As Byte
            Null
            [String]
            Int32
            Int64
            [Boolean]
            [Decimal]
            [DateTime]
            [DateOnly]
            [Double]
            Bytes
            [Enum]
            Type
            Serializable
            Objects
        End Enum

        Private ReadOnly _Writer As BinaryWriter

        Public Sub New(stream As Stream)
            _Writer = New BinaryWriter(stream)
        End Sub

        Public Sub Write(value As Boolean)
            _Writer.Write(value)
        End Sub

        Public Sub WriteOptimized(value As String)
            _Writer.Write(value IsNot Nothing)
            If value IsNot Nothing Then _Writer.Write(value)
        End Sub

        ''' <summary>7-bit encoded; a negative value takes five bytes.</summary>
        Public Sub WriteOptimized(value As Integer)
            _Writer.Write7BitEncodedInt(value)
        End Sub

        Public Sub WriteOptimized(value As Decimal)
            _Writer.Write(value)
        End Sub

        Public Sub WriteOptimized(value As DateTime)
            _Writer.Write(value.ToBinary())
        End Sub

        Public Sub WriteOptimized(value As DateOnly)
            _Writer.Write7BitEncodedInt(value.DayNumber)
        End Sub

        Public Sub WriteObject(value As Object)
            Select Case True
                Case value Is Nothing
                    WriteKind(Kind.Null)
                Case TypeOf value Is String
                    WriteKind(Kind.String) : _Writer.Write(CStr(value))
                Case TypeOf value Is [Enum]
                    WriteKind(Kind.Enum) : _Writer.Write(value.GetType().AssemblyQualifiedName) : _Writer.Write(Convert.ToInt64(value))
                Case TypeOf value Is Integer
                    WriteKind(Kind.Int32) : _Writer.Write(CInt(value))
                Case TypeOf value Is Long
                    WriteKind(Kind.Int64) : _Writer.Write(CLng(value))
                Case TypeOf value Is Boolean
                    WriteKind(Kind.Boolean) : _Writer.Write(CBool(value))
                Case TypeOf value Is Decimal
                    WriteKind(Kind.Decimal) : _Writer.Write(CDec(value))
                Case TypeOf value Is DateTime
                    WriteKind(Kind.DateTime) : _Writer.Write(CDate(value).ToBinary())
                Case TypeOf value Is DateOnly
                    WriteKind(Kind.DateOnly) : _Writer.Write(DirectCast(value, DateOnly).DayNumber)
                Case TypeOf value Is Double
                    WriteKind(Kind.Double) : _Writer.Write(CDbl(value))
                Case TypeOf value Is Byte()
                    WriteKind(Kind.Bytes) : _Writer.Write7BitEncodedInt(DirectCast(value, Byte()).Length) : _Writer.Write(DirectCast(value, Byte()))
                Case TypeOf value Is Type
                    WriteKind(Kind.Type) : _Writer.Write(DirectCast(value, Type).AssemblyQualifiedName)
                Case TypeOf value Is Object()
                    WriteKind(Kind.Objects) : _Writer.Write7BitEncodedInt(DirectCast(value, Object()).Length)
                    For Each item In DirectCast(value, Object())
                        WriteObject(item)
                    Next
                Case TypeOf value Is ISerializable
                    Dim info As New SerializationInfo(value.GetType(), New FormatterConverter())
                    DirectCast(value, ISerializable).GetObjectData(info, New StreamingContext(StreamingContextStates.All))
                    WriteKind(Kind.Serializable)
                    _Writer.Write(value.GetType().AssemblyQualifiedName)
                    _Writer.Write7BitEncodedInt(info.MemberCount)
                    For Each entry As SerializationEntry In info
                        _Writer.Write(entry.Name)
                        WriteObject(entry.Value)
                    Next
                Case Else
                    Throw New SerializationException("Type non sérialisable : " & value.GetType().FullName)
            End Select
        End Sub

        Private Sub WriteKind(k As Kind)
            _Writer.Write(CByte(k))
        End Sub

    End Class
End Namespace
