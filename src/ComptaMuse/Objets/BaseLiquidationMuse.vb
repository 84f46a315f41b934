Imports GallaTor.FastSerializer
Imports GallaTor.Objets.Core
Imports System.Runtime.Serialization

Namespace ComptaMuse.Objets

    ''' <summary>
    ''' Base of the MUSE liquidation records (MS_ENL): the key fields of a liquidation and the
    ''' mandat number of its title. The accounting code is set by the derived class before the
    ''' base fills the other fields from the row.
    ''' </summary>
    <Serializable()>
    Public MustInherit Class BaseLiquidationMuse
        Inherits DataEntity

#Region " Constructors "

        ''' <summary>
        ''' Builds the record of the given type (a liquidation or a title) from a row of MS_ENL.
        ''' </summary>
        Protected Sub New(entityType As Type, dRow As DataRow, rowPosition As Integer)

            MyBase.New(dRow, rowPosition)

        End Sub

#End Region

#Region " Serialization "

        Protected Sub New(info As SerializationInfo, context As StreamingContext)

            MyBase.New(info, context)

        End Sub

        ''' <summary>
        ''' The order of these writes must match the reads in InternalDeserializeOwnedData.
        ''' </summary>
        Protected Overrides Sub InternalSerializeOwnedData(writer As SerializationWriter, context As Object)

            If writer Is Nothing Then Throw New ArgumentNullException(NameOf(writer))

            MyBase.InternalSerializeOwnedData(writer, context)

            writer.WriteOptimized(_CdComptabilite)
            writer.WriteOptimized(_COETAB)
            writer.WriteOptimized(_COCOMP)
            writer.WriteOptimized(_TYLIQU)
            writer.WriteOptimized(_EXERCI)
            writer.WriteOptimized(_JOLIQU)
            writer.WriteOptimized(_NULIQU)
            writer.WriteOptimized(_NUMAND)

        End Sub

        Protected Overrides Sub InternalDeserializeOwnedData(reader As SerializationReader, context As Object)

            If reader Is Nothing Then Throw New ArgumentNullException(NameOf(reader))

            MyBase.InternalDeserializeOwnedData(reader, context)

            With reader
                _CdComptabilite = .ReadOptimizedString()
                _COETAB = .ReadOptimizedString()
                _COCOMP = .ReadOptimizedString()
                _TYLIQU = .ReadOptimizedString()
                _EXERCI = .ReadOptimizedInt32()
                _JOLIQU = .ReadOptimizedString()
                _NULIQU = .ReadOptimizedInt32()
                _NUMAND = .ReadOptimizedInt32()
            End With

        End Sub

#End Region

#Region " Data Access "

        ''' <summary>
        ''' Fills every MS_ENL field except the accounting code, which the derived class sets.
        ''' </summary>
        Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)

            If dRow Is Nothing Then Throw New ArgumentNullException(NameOf(dRow))

            _COETAB = dRow("COETAB").ToString()
            _COCOMP = dRow("COCOMP").ToString()
            _TYLIQU = dRow("TYLIQU").ToString()
            _EXERCI = CInt(dRow("EXERCI"))
            _JOLIQU = dRow("JOLIQU").ToString()
            _NULIQU = CInt(dRow("NULIQU"))
            _NUMAND = CInt(dRow("NUMAND"))

        End Sub

#End Region

#Region " Properties "

        ''' <summary>
        ''' The accounting code (CdComptabilite) of the record; empty for a code that is unknown.
        ''' </summary>
        Protected Friend Property InternalCodeComptabilite As String
            Get
                Return _CdComptabilite
            End Get
            Set(value As String)
                _CdComptabilite = value
            End Set
        End Property

        ''' <summary>
        ''' The accounting of InternalCodeComptabilite; Nothing for an empty or unknown code.
        ''' </summary>
        Protected ReadOnly Property InternalComptabilite As InterServices.Objets.Comptabilite
            Get
                If Not InterServices.Objets.Comptabilite.ComptabiliteExists(_CdComptabilite) Then
                    Return Nothing
                End If
                Return InterServices.Objets.Comptabilite.GetComptabilite(_CdComptabilite)
            End Get
        End Property

        Public ReadOnly Property CodeEtablissement As String
            Get
                Return _COETAB
            End Get
        End Property

        Public ReadOnly Property CodeComptabiliteMuse As String
            Get
                Return _COCOMP
            End Get
        End Property

        Public ReadOnly Property TypeLiquidation As String
            Get
                Return _TYLIQU
            End Get
        End Property

        Public ReadOnly Property ExerciceMuse As Integer
            Get
                Return _EXERCI
            End Get
        End Property

        Public ReadOnly Property JournalLiquidation As String
            Get
                Return _JOLIQU
            End Get
        End Property

        Public ReadOnly Property NumeroLiquidation As Integer
            Get
                Return _NULIQU
            End Get
        End Property

        ''' <summary>
        ''' The mandat (title) number; the receipt reductions of a title refer to it.
        ''' </summary>
        Public ReadOnly Property NumeroMandat As Integer
            Get
                Return _NUMAND
            End Get
        End Property

#End Region

#Region " Data Fields "

        Private _CdComptabilite, _COETAB, _COCOMP, _TYLIQU, _JOLIQU As String
        Private _EXERCI, _NULIQU, _NUMAND As Integer

#End Region

    End Class

End Namespace
