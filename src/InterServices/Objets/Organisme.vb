Imports GallaTor.Objets.Core
Imports GallaTor.FastSerializer
Imports Lordaren.Data

Namespace InterServices.Objets
''' <summary>
''' Organisme (chambre) de la base InterServices. Tous les organismes sont lus une fois par
''' processus et retrouvés par leur code.
''' </summary>
<Serializable()>
Public NotInheritable Class Organisme
    Inherits DataEntity

#Region " Private class variables "

    Private _LibelleCourt As String
    Private _LibelleLong As String
    Private _CdComptabilite As String

    ''' <summary>
    ''' Shared by every caller in the process. It is filled on the first GetOrganisme call with a
    ''' non-empty code and is never cleared afterwards.
    ''' </summary>
    Private Shared _DicRefOrganisme As Dictionary(Of String, Organisme)

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Private, so organismes come only from rows read by OrganismeCollection.Load.
    ''' </summary>
    Private Sub New(dRow As DataRow, rowPosition As Integer)
        MyBase.New(dRow, rowPosition)
    End Sub

    Private Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    <System.Security.SecurityCritical()>
    Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

    Protected Overrides Sub InternalSerializeOwnedData(writer As SerializationWriter, context As Object)
        ArgumentNullException.ThrowIfNull(writer, NameOf(writer))
        ' The base data is written first. The three labels and codes then follow in the same order
        ' that InternalDeserializeOwnedData reads them.
        MyBase.InternalSerializeOwnedData(writer, context)
        writer.WriteOptimized(_LibelleCourt)
        writer.WriteOptimized(_LibelleLong)
        writer.WriteOptimized(_CdComptabilite)
    End Sub

    Protected Overrides Sub InternalDeserializeOwnedData(reader As SerializationReader, context As Object)
        ArgumentNullException.ThrowIfNull(reader, NameOf(reader))
        MyBase.InternalDeserializeOwnedData(reader, context)
        With reader
            _LibelleCourt = .ReadOptimizedString()
            _LibelleLong = .ReadOptimizedString()
            _CdComptabilite = .ReadOptimizedString()
        End With
    End Sub

#End Region

#Region " Overriden methods and functions "

    Public Overrides ReadOnly Property IdentiteEntiteMetier As String
        Get
            ' The identity is the code held as the primary key, so two organismes with the same
            ' code have the same identity.
            Return IdOrganisme
        End Get
    End Property

    Public Overrides ReadOnly Property TypeEntiteMetier As String
        Get
            Return "Organisme"
        End Get
    End Property

    Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)
        ArgumentNullException.ThrowIfNull(dRow, NameOf(dRow))
        ' The code is stored as the primary key value and not in its own field. IdOrganisme reads
        ' it back from there.
        SetObjectDatabasePrimaryKeyValue(dRow("IdOrganisme").ToString())
        _LibelleCourt = dRow("LibelleCourt").ToString()
        _LibelleLong = dRow("LibelleLong").ToString()
        _CdComptabilite = dRow("CdComptabilite").ToString()
    End Sub

    ''' <summary>
    ''' Les organismes sont des références lues une seule fois : pas de rechargement.
    ''' </summary>
    Protected Overrides ReadOnly Property ReloadDataRow As DataRow
        Get
            ' The Return below is reached only if this call returns normally.
            Me.ThrowNoReloadSupportException()
            Return Nothing
        End Get
    End Property

#End Region

#Region " Public properties "

    ''' <summary>Code de l'organisme</summary>
    Public ReadOnly Property IdOrganisme As String
        Get
            ' CStr of the value stored by FillEntityFromDataRow, which is the IdOrganisme column
            ' as a string.
            Return CStr(DatabasePrimaryKeyValue)
        End Get
    End Property

    Public ReadOnly Property LibelleCourt As String
        Get
            Return _LibelleCourt
        End Get
    End Property

    Public ReadOnly Property LibelleLong As String
        Get
            Return _LibelleLong
        End Get
    End Property

    ''' <summary>Code de la comptabilité de l'organisme</summary>
    Public ReadOnly Property CodeComptabilite As String
        Get
            Return _CdComptabilite
        End Get
    End Property

#End Region

#Region " Shared "

    ''' <summary>
    ''' Retourne l'organisme du code donné
    ''' </summary>
    ''' <returns>Nothing pour un code vide ou inconnu</returns>
    Public Shared Function GetOrganisme(code As String) As Organisme
        ' An empty or Nothing code returns Nothing before the cache is built, so it never triggers
        ' the database read.
        If String.IsNullOrEmpty(code) Then Return Nothing
        If _DicRefOrganisme Is Nothing Then
            ' Builds the cache from every organisme, keyed by IdOrganisme with the default
            ' case-sensitive comparison. When Load returns Nothing, ToDictionary throws
            ' ArgumentNullException and the cache stays Nothing, so the next call reads again. Two
            ' rows with the same code make ToDictionary throw ArgumentException.
            _DicRefOrganisme = OrganismeCollection.Load().ToDictionary(Function(item) item.IdOrganisme)
        End If
        Dim org As Organisme = Nothing
        ' For an unknown code, e.g. "99" when only "67" and "68" are cached, TryGetValue leaves
        ' org as Nothing, and that is the result.
        _DicRefOrganisme.TryGetValue(code, org)
        Return org
    End Function

#End Region

End Class

''' <summary>
''' Collection d'organismes. Un élément Nothing (code vide ou inconnu) n'y est pas ajouté.
''' </summary>
<Serializable()>
Public NotInheritable Class OrganismeCollection
    Inherits BaseDataEntityCollection(Of Organisme)

    Private Sub New()
    End Sub

    Private Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    <System.Security.SecurityCritical()>
    Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

    Protected Overrides Sub InsertItem(index As Integer, item As Organisme)
        ' A Nothing item is dropped silently, so the collection's count stays unchanged.
        If item IsNot Nothing Then MyBase.InsertItem(index, item)
    End Sub

    Public Shared Function NewInstance() As OrganismeCollection
        Return New OrganismeCollection
    End Function

    ''' <summary>
    ''' The query result goes through InitializeCollection, so each Nothing element is skipped by
    ''' InsertItem.
    ''' </summary>
    Public Shared Function NewInstance(queryResult As IEnumerable(Of Organisme)) As OrganismeCollection
        Dim col = NewInstance()
        col.InitializeCollection(queryResult)
        Return col
    End Function

    ''' <summary>
    ''' Tous les organismes ; Nothing quand la requête ne rend pas de table.
    ''' </summary>
    Friend Shared Function Load() As OrganismeCollection
        ' Reads every organisme from dbo.sp_getcol_REF_ORGANISME through the InterServices worker.
        Dim dt = NewInterServicesDataWorker.NewInstance().GetDataTable(Nothing, CommandType.StoredProcedure, "dbo.sp_getcol_REF_ORGANISME")
        ' No table gives Nothing, not an empty collection. GetOrganisme relies on that to leave
        ' its cache unset.
        If dt Is Nothing Then Return Nothing
        Dim col = NewInstance()
        col.Fill(True, dt)
        Return col
    End Function

End Class
End Namespace
