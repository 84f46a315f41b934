' Holds one product imputation row from the Muse tables: twelve string columns made of the
' comptabilité, establishment, product and Muse comptabilité codes plus eight code columns exposed
' as internal and external properties. Rows are read through the muse.sp_get_MS_PRI_Pk stored
' procedure, keyed by the first four values, either by Load or by ReloadDataRow.
' FillEntityFromDataRow turns every column into a string. The fast serializer writes and reads the
' twelve fields in one fixed order, and a separate collection class holds lists of these entities.
Imports GallaTor.FastSerializer
Imports GallaTor.Objets.Core
Imports Lordaren.InterServices.Objets
Imports Microsoft.Data.SqlClient
Imports System.Data
Imports System.Runtime.Serialization

Namespace ComptaMuse.Objets

    ''' <summary>
    ''' There are no public constructors; instances are built from a data row through Load or from a
    ''' serialization stream.
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class ImputationProduitMuse
        Inherits DataEntity
        Implements ICopyable(Of ImputationProduitMuse)

#Region " Constructors "

#End Region

#Region " Shared Factory Methods "

#End Region

#Region " Serialization "

        Private Sub New(info As SerializationInfo, context As StreamingContext)

            MyBase.New(info, context)

        End Sub

        <Security.SecurityCritical()>
        Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)

            MyBase.GetObjectData(info, context)

        End Sub

        ''' <summary>
        ''' Writes the comptabilité code first, then the eleven data columns.
        ''' InternalDeserializeOwnedData must read them in the same order, so any field change has
        ''' to be made in both methods.
        ''' </summary>
        Protected Overrides Sub InternalSerializeOwnedData(writer As SerializationWriter, context As Object)

            If writer Is Nothing Then Throw New ArgumentNullException(NameOf(writer))

            MyBase.InternalSerializeOwnedData(writer, context)

            writer.WriteOptimized(_CdComptabilite)

            'Data Fields
            writer.WriteOptimized(_COETAB)
            writer.WriteOptimized(_COPROD)
            writer.WriteOptimized(_COCOMP)
            writer.WriteOptimized(_ORINTE)
            writer.WriteOptimized(_COINTE)
            writer.WriteOptimized(_SEINTE)
            writer.WriteOptimized(_OREXTE)
            writer.WriteOptimized(_COEXTE)
            writer.WriteOptimized(_SEEXTE)
            writer.WriteOptimized(_COGEIN)
            writer.WriteOptimized(_COGEEX)

        End Sub

        ''' <summary>
        ''' Reads the values back in write order. Every field is a string, so a column added on only
        ''' one side would shift all later values into the wrong fields without any error.
        ''' </summary>
        Protected Overrides Sub InternalDeserializeOwnedData(reader As SerializationReader, context As Object)

            If reader Is Nothing Then Throw New ArgumentNullException(NameOf(reader))

            MyBase.InternalDeserializeOwnedData(reader, context)

            With reader

                _CdComptabilite = .ReadOptimizedString()

                'Data Fields
                _COETAB = .ReadOptimizedString()
                _COPROD = .ReadOptimizedString()
                _COCOMP = .ReadOptimizedString()
                _ORINTE = .ReadOptimizedString()
                _COINTE = .ReadOptimizedString()
                _SEINTE = .ReadOptimizedString()
                _OREXTE = .ReadOptimizedString()
                _COEXTE = .ReadOptimizedString()
                _SEEXTE = .ReadOptimizedString()
                _COGEIN = .ReadOptimizedString()
                _COGEEX = .ReadOptimizedString()

            End With

        End Sub

#End Region
        Public Function Copy() As ImputationProduitMuse Implements ICopyable(Of ImputationProduitMuse).Copy
            Return DirectCast(CopyCore(), ImputationProduitMuse)
        End Function

#Region " Instance Properties & Methods "

        ''' <summary>
        ''' The product code alone is the business identity of this entity, although the database
        ''' key also includes the comptabilité, the establishment and the Muse comptabilité code.
        ''' </summary>
        Public Overrides ReadOnly Property IdentiteEntiteMetier As String
            Get
                Return _COPROD
            End Get
        End Property

        Public Overrides ReadOnly Property TypeEntiteMetier As String
            Get
                Return "Imputation Produit Muse"
            End Get
        End Property

        Public ReadOnly Property CodeComptabilite As String
            Get
                Return _CdComptabilite
            End Get
        End Property

        ''' <summary>
        ''' Checks ComptabiliteExists first, so an unknown stored code returns Nothing instead of
        ''' being passed to GetComptabilite.
        ''' </summary>
        Public ReadOnly Property Comptabilite As InterServices.Objets.Comptabilite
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

        Public ReadOnly Property CodeProduit As String
            Get
                Return _COPROD
            End Get
        End Property

        Public ReadOnly Property CodeComptabiliteMuse As String
            Get
                Return _COCOMP
            End Get
        End Property

        Public ReadOnly Property OrigineInterne As String
            Get
                Return _ORINTE
            End Get
        End Property

        Public ReadOnly Property CompteInterne As String
            Get
                Return _COINTE
            End Get
        End Property

        Public ReadOnly Property ServiceInterne As String
            Get
                Return _SEINTE
            End Get
        End Property

        Public ReadOnly Property OrigineExterne As String
            Get
                Return _OREXTE
            End Get
        End Property

        Public ReadOnly Property CompteExterne As String
            Get
                Return _COEXTE
            End Get
        End Property

        Public ReadOnly Property ServiceExterne As String
            Get
                Return _SEEXTE
            End Get
        End Property

        Public ReadOnly Property CompteGeneralInterne As String
            Get
                Return _COGEIN
            End Get
        End Property

        Public ReadOnly Property CompteGeneralExterne As String
            Get
                Return _COGEEX
            End Get
        End Property

#End Region

#Region " Data Access "

        ''' <summary>
        ''' Each named column is copied with ToString, so a DBNull column becomes an empty string
        ''' rather than Nothing. A column name missing from the row makes the DataRow indexer throw
        ''' ArgumentException.
        ''' </summary>
        Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)

            If dRow Is Nothing Then Throw New ArgumentNullException(NameOf(dRow))

            _CdComptabilite = dRow("CdComptabilite").ToString()
            _COETAB = dRow("COETAB").ToString()
            _COPROD = dRow("COPROD").ToString()
            _COCOMP = dRow("COCOMP").ToString()
            _ORINTE = dRow("ORINTE").ToString()
            _COINTE = dRow("COINTE").ToString()
            _SEINTE = dRow("SEINTE").ToString()
            _OREXTE = dRow("OREXTE").ToString()
            _COEXTE = dRow("COEXTE").ToString()
            _SEEXTE = dRow("SEEXTE").ToString()
            _COGEIN = dRow("COGEIN").ToString()
            _COGEEX = dRow("COGEEX").ToString()

        End Sub

        ''' <summary>
        ''' Rereads the row using the four key fields the entity was filled with.
        ''' </summary>
        Protected Overrides ReadOnly Property ReloadDataRow As DataRow
            Get
                Return ReadData(_CdComptabilite, _COETAB, _COPROD, _COCOMP)
            End Get
        End Property

        ''' <summary>
        ''' Single-row lookup through muse.sp_get_MS_PRI_Pk. Whatever GetDataRow returns is passed
        ''' straight through, and Load treats Nothing as no match.
        ''' </summary>
        Private Shared Function ReadData(codeCompta As String, codeEtablissement As String, codeProduit As String, codeComptabiliteMuse As String) As DataRow

            Dim parameters() As SqlParameter
            parameters = {New SqlParameter("@CdComptabilite", codeCompta),
                          New SqlParameter("@COETAB", codeEtablissement),
                          New SqlParameter("@COPROD", codeProduit),
                         New SqlParameter("@COCOMP", codeComptabiliteMuse)}
            Return Lordaren.Data.NewInterServicesDataWorker.NewInstance().GetDataRow(
                CommandType.StoredProcedure, "muse.sp_get_MS_PRI_Pk", parameters)
        End Function


#End Region

#Region " Copyable Implementation "

#End Region

#Region " Entity Implementation "
        ''' <summary>
        ''' The establishment is not a parameter: it comes from the comptabilité options at the
        ''' DT_MUSE_ARRET date parameter, and the Muse comptabilité code is fixed to "BU", so
        ''' codeProduit is the only value that varies between calls. codeProduit is passed through
        ''' unchecked, and the method returns Nothing when no row is found.
        ''' </summary>
        Public Shared Function Load(compta As InterServices.Objets.Comptabilite, codeProduit As String) As ImputationProduitMuse

            If compta Is Nothing Then Throw New ArgumentNullException(NameOf(compta))

            Dim dateArret = RefParamDivers.GetDateParam("DT_MUSE_ARRET")

            Dim optCpta = compta.GetOptions(dateArret.Value)

            Dim dRow As DataRow = ReadData(compta.IdComptabilite, optCpta.MuseCodeEtablissement,
                                           codeProduit, "BU")

            If dRow IsNot Nothing Then
                ' Row position 1 is passed because only a single row was read.
                Return New ImputationProduitMuse(dRow, 1)
            Else
                Return Nothing
            End If

        End Function

#End Region

#Region " Data Fields "

        ''' <summary>
        ''' All twelve columns are kept as strings, one field per stored-procedure column.
        ''' </summary>
        Private _CdComptabilite, _COETAB, _COPROD, _COCOMP, _ORINTE, _COINTE, _SEINTE,
                _OREXTE, _COEXTE, _SEEXTE, _COGEIN, _COGEEX As String

#End Region

        Private Sub New(dRow As DataRow, rowPosition As Integer)

            MyBase.New(dRow, rowPosition)

        End Sub

    End Class

    ''' <summary>
    ''' The collection has no public constructor; instances come from the shared NewInstance
    ''' methods.
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class ImputationProduitMuseCollection
        Inherits BaseDataEntityCollection(Of ImputationProduitMuse)

        Private Sub New()
        End Sub

#Region " Serialization "

        Private Sub New(info As SerializationInfo, context As StreamingContext)

            MyBase.New(info, context)
        End Sub

        <Security.SecurityCritical>
        Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)

            MyBase.GetObjectData(info, context)

        End Sub

#End Region

#Region " Factory Methods "

        Public Shared Shadows Function NewInstance() As ImputationProduitMuseCollection
            Return New ImputationProduitMuseCollection()
        End Function

        ''' <summary>
        ''' Creates an empty collection and fills it from queryResult through the inherited
        ''' InitializeCollection.
        ''' </summary>
        Public Shared Shadows Function NewInstance(queryResult As IEnumerable(Of ImputationProduitMuse)) As ImputationProduitMuseCollection
            Dim col As ImputationProduitMuseCollection = NewInstance()
            col.InitializeCollection(queryResult)
            Return col
        End Function

#End Region

    End Class


End Namespace
