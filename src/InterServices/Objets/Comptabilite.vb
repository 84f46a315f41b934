' Models an accounting reference entry (short identifier, label, group and validity dates), loads
' it from data rows, validates it and saves it through a stored procedure. Three shared lazy
' caches sit beside it: the full set of entries keyed by identifier, options keyed by identifier
' and date, and last-sync information keyed by identifier and software code. A successful save
' clears all three caches and the cached collection, so later lookups reload from the database.
' ComptabiliteCollection loads every entry, or the entries of one group, through stored procedures
' and keeps one lazily loaded full collection. Equality, hashing and ordering all go by the
' identifier.
Imports Lordaren.Core.DataClients.InterServices
Imports GallaTor.Objets.Core
Imports GallaTor.UI.Core
Imports GallaTor.Data
Imports GallaTor.Extensions
Imports GallaTor.FastSerializer
Imports Microsoft.Data.SqlClient

Namespace InterServices.Objets
''' <summary>
''' Identity is the identifier alone: Equals, GetHashCode, CompareTo and every operator compare
''' IdComptabilite, so two separately loaded instances with the same code are equal.
''' </summary>
<DebuggerStepThrough()>
<Serializable()>
Public NotInheritable Class Comptabilite : Inherits NewInterServicesUpdatableDataEntity : Implements IComparable(Of Comptabilite)

#Region " Private class variables "

    ''' <summary>
    ''' Changeable through the property only while the entity is in Added state, because it is the
    ''' key that every cache and the reload query use.
    ''' </summary>
    Private _IDComptabilite As String
    Private _Libelle As String
    Private _Groupe As String
    Private _DtDebValidite As Date
    ''' <summary>
    ''' The default Date (Nothing) means no end date: validation accepts it as open-ended, and a
    ''' database null is read back as this value.
    ''' </summary>
    Private _DtFinValidite As Date

    ''' <summary>
    ''' Shared by all instances and built on first access; ResetDictionaries drops all three
    ''' together.
    ''' </summary>
    Private Shared _DicRefComptabilite As ComptabiliteDictionary
    Private Shared _DicOptions As ComptabiliteOptionsDictionary
    ''' <summary>
    ''' Created on demand by LoadLastSync; SetLastSync and ResetDictionaries discard it entirely
    ''' rather than updating single keys.
    ''' </summary>
    Private Shared _DicLastSync As LastSyncDictionary

#End Region

#Region " Private class constructors "

    Public Sub New()

        MyBase.New()

    End Sub

    Private Sub New(dRow As DataRow, rowPosition As Integer)

        MyBase.New(dRow, rowPosition)

    End Sub

    ''' <summary>
    ''' Deserialization constructor; the entity's own fields travel through the fast-serializer
    ''' overrides below, and GetObjectData only defers to the base.
    ''' </summary>
    Private Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)

        MyBase.New(info, context)

    End Sub
#End Region

#Region " ISerializable / IFastSerializable implementations "

#If NETSTANDARD2_0 OrElse NETFRAMEWORK Then
    Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
#Else
    <Security.SecurityCritical()>
    Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
#End If

        MyBase.GetObjectData(info, context)

    End Sub

    ''' <summary>
    ''' The base data is written first, then the five fields in a fixed order that
    ''' InternalDeserializeOwnedData reads back one for one. A field added here must go in the same
    ''' position on both sides.
    ''' </summary>
    Protected Overrides Sub InternalSerializeOwnedData(writer As SerializationWriter, context As Object)

        ArgumentNullException.ThrowIfNull(writer, NameOf(writer))

        MyBase.InternalSerializeOwnedData(writer, context)

        writer.WriteOptimized(_IDComptabilite)
        writer.WriteOptimized(_Libelle)
        writer.WriteOptimized(_Groupe)
        writer.WriteOptimized(_DtDebValidite)
        writer.WriteOptimized(_DtFinValidite)

    End Sub

    ''' <summary>
    ''' Reads in exactly the order InternalSerializeOwnedData writes: identifier, label, group,
    ''' start date, end date.
    ''' </summary>
    Protected Overrides Sub InternalDeserializeOwnedData(reader As SerializationReader, context As Object)

        ArgumentNullException.ThrowIfNull(reader, NameOf(reader))

        MyBase.InternalDeserializeOwnedData(reader, context)
        With reader
            _IDComptabilite = .ReadOptimizedString()
            _Libelle = .ReadOptimizedString()
            _Groupe = .ReadOptimizedString()
            _DtDebValidite = .ReadOptimizedDateTime()
            _DtFinValidite = .ReadOptimizedDateTime()
        End With

    End Sub

#End Region

#Region " Implements IComparable "

    ''' <summary>
    ''' Ordinal comparison of the codes, so "CAB" &lt; "CAI" &lt; "CAR" &lt; "CRA". String.Compare
    ''' puts a Nothing identifier before any string.
    ''' </summary>
    Public Function CompareTo(other As Comptabilite) As Integer Implements IComparable(Of Comptabilite).CompareTo

        ArgumentNullException.ThrowIfNull(other, NameOf(other))

        Return String.Compare(_IDComptabilite, other.IdComptabilite, StringComparison.Ordinal)

    End Function

#End Region

#Region " Comptabilite methods and functions "

    ''' <summary>
    ''' VB string = treats Nothing and "" as equal, so two entities with a missing identifier
    ''' compare equal. Any object of another type gives False.
    ''' </summary>
    Public Overloads Overrides Function Equals(obj As Object) As Boolean

        Dim item As Comptabilite = TryCast(obj, Comptabilite)
        Return If(item IsNot Nothing, Me.IdComptabilite = item.IdComptabilite, False)

    End Function

    ''' <summary>
    ''' Hashes the same identifier Equals compares, so equal entities land in the same hash bucket.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer

        Return Me.IdComptabilite.GetHashCode()

    End Function

    ''' <summary>
    ''' Returns the label, so bound lists and combo boxes display the label rather than the code.
    ''' </summary>
    Public Overrides Function ToString() As String

        Return _Libelle

    End Function

#End Region

#Region " Overriden methods and functions "

    Public Overrides ReadOnly Property IdentiteEntiteMetier As String

        Get
            Return _IDComptabilite
        End Get

    End Property

    Public Overrides ReadOnly Property TypeEntiteMetier As String

        Get
            Return "Comptabilit�"
        End Get

    End Property

#End Region

#Region " Overriden event handlers "

    ''' <summary>
    ''' Checks run in order and stop at the first failure, so the user sees one warning at a time.
    ''' Only Nothing is rejected for the texts; an empty label passes. Example: start 01/01/2024
    ''' with end 01/01/2024 fails, because the end must be strictly later. An end left at Nothing
    ''' passes as open-ended.
    ''' </summary>
    Protected Overrides Sub OnValidating(e As GallaTor.Objets.Core.ValidatingEventArgs)

        ArgumentNullException.ThrowIfNull(e, NameOf(e))

        MyBase.OnValidating(e)

        If _IDComptabilite Is Nothing Then
            Call UserMessage.MessageWarning(WarnTitleSaisieIncomplete, "L'identifiant unique de la comptabilit� est obligatoire !")
            e.Validated = False
        ElseIf _Libelle Is Nothing Then
            Call UserMessage.MessageWarning(WarnTitleSaisieIncomplete, "Le libell� d�crivant la comptabilit� est obligatoire !")
            e.Validated = False
        ElseIf _DtDebValidite = Nothing Then
            Call UserMessage.MessageWarning(WarnTitleSaisieIncomplete, "La date de d�but de validit� de la comptabilit� est obligatoire !")
            e.Validated = False
        ElseIf _DtFinValidite <> Nothing AndAlso _DtFinValidite <= _DtDebValidite Then
            Call UserMessage.MessageWarning(WarnTitleSaisieIncoherente, "La date de fin de validit� de la comptabilit� doit �tre sup�rieure � la date de d�but de validit� !")
            e.Validated = False
        End If

    End Sub

    ''' <summary>
    ''' Parameter sizes follow the procedure's columns: identifier up to 3 characters, group 4,
    ''' label 100. The mode string goes through unchanged as a single character.
    ''' </summary>
    Protected Overrides Function InternalSaveEntityToDatabase(mode As String) As Boolean

        Dim result As QueryResult
        Dim pMode = New SqlParameter("@MODE", SqlDbType.Char, 1)
        Dim pId = New SqlParameter("@IdComptabilite", SqlDbType.VarChar, 3)
        Dim pLib = New SqlParameter("@Libelle", SqlDbType.VarChar, 100)
        Dim pGroupe = New SqlParameter("@Groupe", SqlDbType.VarChar, 4)
        Dim pdtDeb = New SqlParameter("@DtDebValidite", SqlDbType.DateTime)
        Dim pdtFin = New SqlParameter("@DtFinValidite", SqlDbType.DateTime)

        pMode.Value = FillParameter(mode)
        pId.Value = FillParameter(Me.IdComptabilite)
        pLib.Value = FillParameter(Me.Libelle)
        pGroupe.Value = FillParameter(Me.Groupe)
        pdtDeb.Value = FillParameter(Me.DateDebutValidite)
        pdtFin.Value = FillParameter(Me.DateFinValidite)

        'via proc stock�e
        result = ExecuteNonQuery(CommandType.StoredProcedure, "dbo.Action_REF_COMPTABILITE", pMode, pId, pLib, pGroupe, pdtDeb, pdtFin)


        ' The function's result is whatever ProcessEntityWithUpdateResults decides from the
        ' procedure result; caches are reset only when that is True.
        InternalSaveEntityToDatabase = ProcessEntityWithUpdateResults(result)

        If InternalSaveEntityToDatabase Then
            ' Both the shared dictionaries and the cached collection must be cleared, otherwise
            ' GetComptabilite and GetComptabiliteCollection would keep serving the values from
            ' before the save.
            ResetDictionaries()
            ComptabiliteCollection.ResetCollection()            'Il faut resetter la collection.
        End If

    End Function

    ''' <summary>
    ''' ToString turns a DBNull identifier or label into "".
    ''' </summary>
    Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)

        ArgumentNullException.ThrowIfNull(dRow, NameOf(dRow))

        _IDComptabilite = dRow.Item("IdComptabilite").ToString()
        _Libelle = dRow.Item("Libelle").ToString()
        ' When the date column is absent, group and dates are not touched and keep their current
        ' values.
        If dRow.Table.Columns.Contains("DtDebValidite") Then            'Pas le cas cot� LegacyProxy...
            _Groupe = dRow.Item("Groupe").ToString
            _DtDebValidite = CDate(dRow.Item("DtDebValidite"))
            ' A database null end date becomes Nothing, the open-ended value used by validation.
            _DtFinValidite = If(dRow.IsNull("DtFinValidite"), Nothing, CDate(dRow.Item("DtFinValidite")))
        End If

    End Sub

    ''' <summary>
    ''' Re-reads the single row for the current identifier through dbo.sp_get_REF_Comptabilite.
    ''' </summary>
    Protected Overrides ReadOnly Property ReloadDataRow As System.Data.DataRow

        Get
            Return ReadData(Me.IdComptabilite)
        End Get

    End Property

#End Region

#Region " Public properties "

    ''' <summary>
    ''' Outside Added state the setter only shows a critical message and keeps the old value; it
    ''' does not throw, so callers cannot tell from an exception that the change was refused.
    ''' </summary>
    Public Property IdComptabilite As String
        Get
            Return _IDComptabilite
        End Get
        Set(value As String)
            If Me.DataState <> GallaTor.Objets.Core.DataState.Added Then
                Call UserMessage.MessageCritical("Identifant unique non modifiable", "L'identifiant unique <IdComptabilite> n'est modifiable qu'en statut <Added>.")
            Else
                ' Change notifications are raised only for a real change, so assigning the same
                ' value does not mark the entity modified.
                If Not Object.Equals(_IDComptabilite, value) Then
                    Call OnPropertyChanging("IdComptabilite")
                    _IDComptabilite = value
                    Call OnPropertyChanged("IdComptabilite")
                End If
            End If
        End Set
    End Property

    Public Property Libelle As String
        Get
            Return _Libelle
        End Get
        Set(value As String)
            If Not Object.Equals(_Libelle, value) Then
                Call OnPropertyChanging("Libelle")
                _Libelle = value
                Call OnPropertyChanged("Libelle")
            End If
        End Set
    End Property

    Public Property Groupe As String
        Get
            Return _Groupe
        End Get
        Set(value As String)
            If Not Object.Equals(_Groupe, value) Then
                Call OnPropertyChanging("Groupe")
                _Groupe = value
                Call OnPropertyChanged("Groupe")
            End If
        End Set
    End Property

    Public ReadOnly Property EstComptabiliteCAAlsace As Boolean
        Get
            ' A Nothing group compares equal to "" under VB =, so it gives False here.
            Return Groupe = "CAAL"          'Code groupe en dur car on va s'en d�barrasser dans le temps.
        End Get
    End Property

    Public Property DateDebutValidite As Date
        Get
            Return _DtDebValidite
        End Get
        Set(value As Date)
            If Not Object.Equals(_DtDebValidite, value) Then
                Call OnPropertyChanging("DateDebutValidite")
                _DtDebValidite = value
                Call OnPropertyChanged("DateDebutValidite")
            End If
        End Set
    End Property

    Public Property DateFinValidite As Date
        Get
            Return _DtFinValidite
        End Get
        Set(value As Date)
            If Not Object.Equals(_DtFinValidite, value) Then
                Call OnPropertyChanging("DateFinValidite")
                _DtFinValidite = value
                Call OnPropertyChanged("DateFinValidite")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Maps the identifier to its ComptaMuse type; any other code gives NonDefini.
    ''' GetComptabilite(TypeComptaMuse) maps the other way and also accepts the archive variants.
    ''' </summary>
    Public ReadOnly Property TypeBaseMuse As ComptaMuse.Data.TypeComptaMuse
        Get
            Select Case IdComptabilite
                Case "CRA"
                    Return ComptaMuse.Data.TypeComptaMuse.Cra
                Case "CAB"
                    Return ComptaMuse.Data.TypeComptaMuse.CA67
                Case "CAR"
                    Return ComptaMuse.Data.TypeComptaMuse.Cara
                Case "CAI"
                    Return ComptaMuse.Data.TypeComptaMuse.Caia
                Case Else
                    Return ComptaMuse.Data.TypeComptaMuse.NonDefini
            End Select
        End Get
    End Property

#End Region

#Region " Gestion des options et param�tres "

    Public Function GetOptions(dt As DateTime) As OptionsComptabilite

        ' Dropping the time part means every DateTime on the same day shares one cache entry.
        Return Me.GetOptions(DateOnly.FromDateTime(dt))

    End Function

    ''' <summary>
    ''' Cache-aside lookup: the options cache is shared, so instances with the same identifier share
    ''' entries. On a miss the parameters for that date are loaded, wrapped and stored. A failed
    ''' load throws and caches nothing, so the next call tries again.
    ''' </summary>
    Public Function GetOptions(dt As DateOnly) As OptionsComptabilite

        Dim options As OptionsComptabilite = Nothing
        Dim key = Me.BuildOptionKey(dt)
        If OptionsDictionary.TryGetValue(key, options) Then
            Return options
        Else
            Dim col = ComptabiliteParamCollection.Load(Me, dt)
            If col Is Nothing Then
                Throw New InvalidOperationException("Une erreur s'est produite dans le chargement des options de la comptabilit� '{0}'.".ToFormatInvariant(Me.IdComptabilite))
            End If
            options = New OptionsComptabilite(col)
            OptionsDictionary.Add(key, options)
            Return options
        End If

    End Function

    ''' <summary>
    ''' The key joins the identifier and the date as day, month, four-digit year; for example "CAB"
    ''' on 5 March 2024 gives "CAB-05032024".
    ''' </summary>
    Private Function BuildOptionKey(dt As DateOnly) As String

        Return "{0}-{1}".ToFormatInvariant(Me.IdComptabilite, dt.ToCustomString("ddMMyyyy"))

    End Function

#End Region

#Region " Gestion de la synchronisation "

    ''' <summary>
    ''' All three arguments are required; a dt of Nothing (the default Date) is rejected. A failed
    ''' write throws, and a successful one drops the whole sync cache for every entry.
    ''' </summary>
    <Obsolete("Proc�dure en lien avec la synchronisation MUSE. A supprimer en V6.")>
    Public Sub SetLastSync(cdLogiciel As String, dt As DateTime, user As String)

        If String.IsNullOrEmpty(cdLogiciel) Then Throw New ArgumentNullException(NameOf(cdLogiciel))
        If dt = Nothing Then Throw New ArgumentNullException(NameOf(dt))
        If String.IsNullOrEmpty(user) Then Throw New ArgumentNullException(NameOf(user))

        Dim paramCpt = New SqlParameter("@CdComptabilite", SqlDbType.VarChar, 3)
        Dim paramSftw = New SqlParameter("@CdLogiciel", SqlDbType.VarChar, 4)
        Dim paramDt = New SqlParameter("@DtLastSync", SqlDbType.DateTime)
        Dim paramUser = New SqlParameter("@UserLastSync", SqlDbType.VarChar, 50)
        paramCpt.Value = FillParameter(Me.IdComptabilite)
        paramSftw.Value = FillParameter(cdLogiciel)
        paramDt.Value = FillParameter(dt)
        paramUser.Value = FillParameter(user)
        Dim result = ExecuteNonQuery(CommandType.StoredProcedure, "dbo.Update_REF_COMPTABILITE_SYNC", paramCpt, paramSftw, paramDt, paramUser)
        If Not result.Success Then
            Throw New InvalidOperationException($"Une erreur s'est produite dans l'enregistrement des informations de synchronisation avec le logiciel '{cdLogiciel}' pour la comptabilit� '{Me.IdComptabilite}'")
        End If
        _DicLastSync = Nothing

    End Sub

    ''' <summary>
    ''' Goes through LoadLastSync, so this call and GetLastSyncUser share one database read per
    ''' identifier and software code.
    ''' </summary>
    Public Function GetLastSyncDate(cdLogiciel As String) As Date

        Return Me.LoadLastSync(cdLogiciel).DateLastSync

    End Function

    Public Function GetLastSyncUser(cdLogiciel As String) As String

        Return Me.LoadLastSync(cdLogiciel).UserLastSync

    End Function

    ''' <summary>
    ''' Key is identifier, hyphen, software code. When no row exists an empty SyncInfo is cached
    ''' (default date, Nothing user), so a missing row is not queried again until the cache is
    ''' cleared.
    ''' </summary>
    Private Function LoadLastSync(cdLogiciel As String) As SyncInfo

        If _DicLastSync Is Nothing Then _DicLastSync = New LastSyncDictionary
        Dim sync As SyncInfo = Nothing
        Dim key = "{0}-{1}".ToFormatInvariant(Me.IdComptabilite, cdLogiciel)
        If _DicLastSync.TryGetValue(key, sync) Then Return sync

        Dim dr = Data.NewInterServicesDataWorker.NewInstance.GetDataRow( _
                CommandType.StoredProcedure, "dbo.sp_get_REF_COMPTABILITE_SYNC", _
                New SqlParameter("@CdComptabilite", Me.IdComptabilite), _
                New SqlParameter("@CdLogiciel", cdLogiciel))
        If dr Is Nothing Then
            sync = New SyncInfo
        Else
            sync = New SyncInfo With {.DateLastSync = CDate(dr("DtLastSync")), _
                                      .UserLastSync = dr("UserLastSync").ToString}
        End If
        _DicLastSync.Add(key, sync)
        Return sync

    End Function

#End Region

#Region " Shared methods and functions "

    ''' <summary>
    ''' Shared because it needs only the code; ReloadDataRow passes the instance's identifier.
    ''' </summary>
    Private Shared Function ReadData(idComptabilite As String) As DataRow

        Return Data.NewInterServicesDataWorker.NewInstance.GetDataRow( _
            CommandType.StoredProcedure, _
            "dbo.sp_get_REF_Comptabilite", _
            New SqlParameter("@IdComptabilite", idComptabilite))

    End Function

    ''' <summary>
    ''' The first access loads every entry through ComptabiliteCollection.Load, not through the
    ''' cached GetComptabiliteCollection, so it always queries the database.
    ''' </summary>
    Private Shared ReadOnly Property Dictionary As ComptabiliteDictionary

        Get
            If _DicRefComptabilite Is Nothing Then
                _DicRefComptabilite = ComptabiliteDictionary.Load
            End If
            Return _DicRefComptabilite
        End Get

    End Property

    ''' <summary>
    ''' Starts empty and fills one date-specific entry at a time through GetOptions.
    ''' </summary>
    Private Shared ReadOnly Property OptionsDictionary As ComptabiliteOptionsDictionary

        Get
            If _DicOptions Is Nothing Then
                _DicOptions = New ComptabiliteOptionsDictionary
            End If
            Return _DicOptions
        End Get

    End Property

    ''' <summary>
    ''' Unknown codes give Nothing. The dictionary rejects a Nothing key, so codeComptabilite must
    ''' be set.
    ''' </summary>
    Public Shared Function GetComptabilite(codeComptabilite As String) As Comptabilite

        Dim cpt As Comptabilite = Nothing
        If Dictionary.TryGetValue(codeComptabilite, cpt) Then
            Return cpt
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Archive variants resolve to the same entry as their live type. ModeManuel, NonDefini and any
    ''' unlisted value give Nothing.
    ''' </summary>
    Public Shared Function GetComptabilite(typeCompta As ComptaMuse.Data.TypeComptaMuse) As Comptabilite

        Select Case typeCompta
            Case ComptaMuse.Data.TypeComptaMuse.CA67,
                 ComptaMuse.Data.TypeComptaMuse.CA67Archive
                Return GetComptabilite("CAB")
            Case ComptaMuse.Data.TypeComptaMuse.Cra,
                 ComptaMuse.Data.TypeComptaMuse.CraArchive
                Return GetComptabilite("CRA")
            Case ComptaMuse.Data.TypeComptaMuse.Cara,
                 ComptaMuse.Data.TypeComptaMuse.CaraArchive
                Return GetComptabilite("CAR")
            Case ComptaMuse.Data.TypeComptaMuse.Caia,
                 ComptaMuse.Data.TypeComptaMuse.CaiaArchive
                Return GetComptabilite("CAI")
            Case ComptaMuse.Data.TypeComptaMuse.ModeManuel,
                 ComptaMuse.Data.TypeComptaMuse.NonDefini
                Return Nothing
            Case Else
                Return Nothing
        End Select

    End Function

    ''' <summary>
    ''' Like GetComptabilite, the first call triggers the full dictionary load.
    ''' </summary>
    Public Shared Function ComptabiliteExists(codeComptabilite As String) As Boolean

        Return Dictionary.ContainsKey(codeComptabilite)

    End Function

    ''' <summary>
    ''' The dictionaries are rebuilt lazily on next access; the cached collection is cleared
    ''' separately through ComptabiliteCollection.ResetCollection.
    ''' </summary>
    Public Shared Sub ResetDictionaries()

        _DicRefComptabilite = Nothing
        _DicOptions = Nothing
        _DicLastSync = Nothing

    End Sub

    ''' <summary>
    ''' Two Nothing values are equal; otherwise the result comes from Equals, so only the
    ''' identifiers are compared.
    ''' </summary>
    Public Shared Operator =(obj1 As Comptabilite, obj2 As Comptabilite) As Boolean

        If obj1 Is Nothing Then
            Return obj2 Is Nothing
        Else
            Return obj1.Equals(obj2)
        End If

    End Operator

    Public Shared Operator <>(obj1 As Comptabilite, obj2 As Comptabilite) As Boolean

        If obj1 Is Nothing Then
            Return obj2 IsNot Nothing
        Else
            Return Not obj1.Equals(obj2)
        End If

    End Operator

    ''' <summary>
    ''' Nothing sorts before every instance: Nothing &lt; x is True, x &lt; Nothing is False, and
    ''' Nothing &lt; Nothing is False. Between instances the order comes from CompareTo.
    ''' </summary>
    Public Shared Operator <(obj1 As Comptabilite, obj2 As Comptabilite) As Boolean

        Return If(obj1 IsNot Nothing, obj2 IsNot Nothing AndAlso obj1.CompareTo(obj2) < 0, obj2 IsNot Nothing)

    End Operator

    ''' <summary>
    ''' Mirror of &lt;: an instance is greater than Nothing, and Nothing is greater than nothing.
    ''' </summary>
    Public Shared Operator >(obj1 As Comptabilite, obj2 As Comptabilite) As Boolean

        Return obj1 IsNot Nothing AndAlso (obj2 Is Nothing OrElse obj1.CompareTo(obj2) > 0)

    End Operator

    ''' <summary>
    ''' Nothing &lt;= anything is True, including Nothing; an instance is never &lt;= Nothing.
    ''' </summary>
    Public Shared Operator <=(obj1 As Comptabilite, obj2 As Comptabilite) As Boolean

        Return obj1 Is Nothing OrElse (obj2 IsNot Nothing AndAlso obj1.CompareTo(obj2) <= 0)

    End Operator

    ''' <summary>
    ''' With obj1 = Nothing it is True only if obj2 is also Nothing, matching the other operators'
    ''' Nothing-first order.
    ''' </summary>
    Public Shared Operator >=(obj1 As Comptabilite, obj2 As Comptabilite) As Boolean

        Return If(obj1 IsNot Nothing, obj2 Is Nothing OrElse obj1.CompareTo(obj2) >= 0, obj2 Is Nothing)

    End Operator

#End Region

#Region " Private nested classes "

    ''' <summary>
    ''' Keyed by IdComptabilite. Dictionary.Add throws on a repeated key, so the collection it is
    ''' built from must hold unique codes.
    ''' </summary>
    <Serializable()>
    Private NotInheritable Class ComptabiliteDictionary : Inherits Dictionary(Of String, Comptabilite)

        Private Sub New()
        End Sub

        Public Sub New(queryResult As IEnumerable(Of Comptabilite))

            For Each entity In queryResult
                Me.Add(entity.IdComptabilite, entity)
            Next

        End Sub

        Private Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)

            MyBase.New(info, context)

        End Sub

#If NETSTANDARD2_0 OrElse NETFRAMEWORK Then
        Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
#Else
        <Security.SecurityCritical()>
        Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
#End If

            MyBase.GetObjectData(info, context)

        End Sub

        ''' <summary>
        ''' Always builds from a fresh database load of every entry.
        ''' </summary>
        Public Shared Function Load() As ComptabiliteDictionary

            Return New ComptabiliteDictionary(ComptabiliteCollection.Load())

        End Function

    End Class

    ''' <summary>
    ''' Keys come from BuildOptionKey, one entry per identifier and day.
    ''' </summary>
    <Serializable()>
    Private NotInheritable Class ComptabiliteOptionsDictionary : Inherits Dictionary(Of String, OptionsComptabilite)

        Public Sub New()
        End Sub

        Private Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)

            MyBase.New(info, context)

        End Sub

#If NETSTANDARD2_0 OrElse NETFRAMEWORK Then
        Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
#Else
        <Security.SecurityCritical()>
        Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
#End If

            MyBase.GetObjectData(info, context)

        End Sub

    End Class

    ''' <summary>
    ''' Keys are identifier and software code joined by a hyphen, as built in LoadLastSync.
    ''' </summary>
    <Serializable()>
    Private NotInheritable Class LastSyncDictionary : Inherits Dictionary(Of String, SyncInfo)

        Public Sub New()
        End Sub

        Private Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)

            MyBase.New(info, context)

        End Sub

#If NETSTANDARD2_0 OrElse NETFRAMEWORK Then
        Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
#Else
        <Security.SecurityCritical()>
        Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
#End If

            MyBase.GetObjectData(info, context)

        End Sub

    End Class

    ''' <summary>
    ''' The defaults (Date default, Nothing user) are what callers get when no sync row exists.
    ''' </summary>
    Private Class SyncInfo

        Public Property DateLastSync As Date
        Public Property UserLastSync As String

    End Class

#End Region

End Class

''' <summary>
''' Loads entries through stored procedures; one full collection is cached in a shared field.
''' </summary>
<Serializable()>
Public NotInheritable Class ComptabiliteCollection : Inherits NewBaseInterServicesUpdatableDataEntityCollection(Of Comptabilite)

    ''' <summary>
    ''' Lazily filled by GetComptabiliteCollection and cleared by ResetCollection after each
    ''' successful save.
    ''' </summary>
    Private Shared _ColComptabilite As ComptabiliteCollection

    Private Sub New()
        MyBase.New()
    End Sub

    Private Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)

        MyBase.New(info, context)

    End Sub

#If NETSTANDARD2_0 OrElse NETFRAMEWORK Then
    Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
#Else
    <Security.SecurityCritical()>
    Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
#End If

        MyBase.GetObjectData(info, context)

    End Sub

    Public Shared Function NewInstance() As ComptabiliteCollection

        Return New ComptabiliteCollection

    End Function

    ''' <summary>
    ''' Wraps an existing set of entities without querying the database.
    ''' </summary>
    Public Shared Function NewInstance(queryResult As IEnumerable(Of Comptabilite)) As ComptabiliteCollection

        Dim col = NewInstance()
        col.InitializeCollection(queryResult)
        Return col

    End Function

    Public Shared Function Load() As ComptabiliteCollection

        Return InternalLoad(Nothing)

    End Function

    Public Shared Function Load(handler As EventHandler(Of DataProcessingEventArgs)) As ComptabiliteCollection

        Return InternalLoad(handler)

    End Function

    Public Shared Function Load(groupe As String) As ComptabiliteCollection

        Return InternalLoad(Nothing, groupe)

    End Function

    Public Shared Function Load(handler As EventHandler(Of DataProcessingEventArgs), groupe As String) As ComptabiliteCollection

        Return InternalLoad(handler, groupe)

    End Function

    ''' <summary>
    ''' Data-processing events are connected before the query so the handler can follow the load,
    ''' and they are disconnected afterwards. When no table comes back the method returns Nothing
    ''' instead of an empty collection.
    ''' </summary>
    Private Shared Function InternalLoad(handler As System.EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As ComptabiliteCollection

        Dim dataWorker = Data.NewInterServicesDataWorker.NewInstance
        Dim col = ComptabiliteCollection.NewInstance
        BaseDataEntityCollection(Of Comptabilite).ConnectDataProcessingEvents(col, dataWorker, handler)

        Dim dt = dataWorker.GetDataTable(handler, CommandType.StoredProcedure, "dbo.sp_getcol_REF_COMPTABILITE")
        If dt Is Nothing Then
            col = Nothing
        Else
            col.Fill(True, dt)
        End If

        BaseDataEntityCollection(Of Comptabilite).DisconnectDataProcessingEvents(col, dataWorker, handler)

        Return col

    End Function

    ''' <summary>
    ''' Same steps as the full load, but the procedure is filtered by group code; a group with no
    ''' match or a failed query is handled the same way.
    ''' </summary>
    Private Shared Function InternalLoad(handler As System.EventHandler(Of DataProcessingEventArgs), groupe As String) As ComptabiliteCollection

        Dim dataWorker = Data.NewInterServicesDataWorker.NewInstance
        Dim col = ComptabiliteCollection.NewInstance
        BaseDataEntityCollection(Of Comptabilite).ConnectDataProcessingEvents(col, dataWorker, handler)

        Dim dt = dataWorker.GetDataTable(handler, CommandType.StoredProcedure,
                                         "dbo.sp_getcol_REF_COMPTABILITE_Groupe",
                                         New SqlParameter("@Groupe", groupe))
        If dt Is Nothing Then
            col = Nothing
        Else
            col.Fill(True, dt)
        End If

        BaseDataEntityCollection(Of Comptabilite).DisconnectDataProcessingEvents(col, dataWorker, handler)

        Return col

    End Function

    ''' <summary>
    ''' A Nothing result from Load is not cached, so the next call tries the load again.
    ''' </summary>
    Public Shared Function GetComptabiliteCollection() As ComptabiliteCollection

        If _ColComptabilite Is Nothing Then
            _ColComptabilite = Load()
        End If
        Return _ColComptabilite

    End Function

    ''' <summary>
    ''' Friend, so only code in this assembly, such as the save path, can force the next
    ''' GetComptabiliteCollection to reload.
    ''' </summary>
    Friend Shared Sub ResetCollection()

        _ColComptabilite = Nothing

    End Sub

End Class

End Namespace
