' Stand-in for the framework's GallaTor.Objets.References.Annee: a year, as a number and in its
' four-digit notation, comparable with a year number and carried by the serializer.
Imports System.Globalization
Imports System.Runtime.Serialization
Imports GallaTor.FastSerializer
Imports GallaTor.Objets.Core

Namespace GallaTor.Objets.References
    <Serializable>
    Public NotInheritable Class Annee
        Inherits SerializableObject

        Private _AnneeNumber As Integer

        Public Sub New(anneeNumber As Integer)
            _AnneeNumber = anneeNumber
        End Sub

        Private Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub InternalSerializeOwnedData(writer As SerializationWriter, context As Object)
            MyBase.InternalSerializeOwnedData(writer, context)
            writer.WriteOptimized(_AnneeNumber)
        End Sub

        Protected Overrides Sub InternalDeserializeOwnedData(reader As SerializationReader, context As Object)
            MyBase.InternalDeserializeOwnedData(reader, context)
            _AnneeNumber = reader.ReadOptimizedInt32()
        End Sub

        Public ReadOnly Property AnneeNumber As Integer
            Get
                Return _AnneeNumber
            End Get
        End Property

        ''' <summary>The year on four digits, e.g. "2024".</summary>
        Public ReadOnly Property Notation4Chiffres As String
            Get
                Return _AnneeNumber.ToString("D4", CultureInfo.InvariantCulture)
            End Get
        End Property

        Public Shared Operator <(annee As Annee, anneeNumber As Integer) As Boolean
            Return annee.AnneeNumber < anneeNumber
        End Operator

        Public Shared Operator >(annee As Annee, anneeNumber As Integer) As Boolean
            Return annee.AnneeNumber > anneeNumber
        End Operator

    End Class
End Namespace
