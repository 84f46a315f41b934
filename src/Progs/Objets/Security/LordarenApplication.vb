' Represents one application, with a name and a code, read through stored procedures as a data
' entity, and provides Shared lookups by code or by numeric id. Lookups go through two private
' dictionaries, each filled on its first access from LordarenApplicationCollection.Load, which
' runs a stored procedure and fills entities through FillEntityFromDataRow. Both dictionaries stay
' cached in Shared fields for the life of the process until ResetDictionary clears them.
' Serialization writes the base data, then the name, then the code, and deserialization reads them
' back in that same order.
Option Explicit On
Option Strict On

Imports GallaTor.Objets.Core
Imports Lordaren.Core.Data
Imports Microsoft.Data.SqlClient

Namespace Progs.Objets.Security
    <Serializable>
    Public NotInheritable Class LordarenApplication
        Inherits DataEntity

#Region " Private "
        Private _Nom As String
        Private _CodeApplication As String

        ''' <summary>
        ''' Process-wide caches shared by all instances; Nothing means not yet loaded, and each
        ''' cache loads independently, so the first lookup by code and the first lookup by id each
        ''' cost one database read.
        ''' </summary>
        Private Shared _DicRefAppliCode As LordarenApplicationDictionaryCode
        Private Shared _DicRefAppliID As LordarenApplicationDictionaryID
#End Region

#Region " Construction "
        Public Sub New()
            MyBase.New()
        End Sub

        Private Sub New(dRow As DataRow, rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

#Region " SerializationInfo "
        Private Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        <System.Security.SecurityCritical()>
        Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

        ''' <summary>
        ''' Writes the base state first, then the name and the code; InternalDeserializeOwnedData
        ''' must read the same fields in the same order, so any new field has to be added at the
        ''' same position in both methods.
        ''' </summary>
        Protected Overrides Sub InternalSerializeOwnedData(writer As GallaTor.FastSerializer.SerializationWriter, context As Object)
            If (writer Is Nothing) Then Throw New ArgumentNullException(NameOf(writer))

            MyBase.InternalSerializeOwnedData(writer, context)

            writer.WriteOptimized(_Nom)
            writer.WriteOptimized(_CodeApplication)
        End Sub

        Protected Overrides Sub InternalDeserializeOwnedData(reader As GallaTor.FastSerializer.SerializationReader, context As Object)
            If (reader Is Nothing) Then Throw New ArgumentNullException(NameOf(reader))

            MyBase.InternalDeserializeOwnedData(reader, context)

            With reader
                _Nom = .ReadOptimizedString()
                _CodeApplication = .ReadOptimizedString()
            End With
        End Sub
#End Region
#End Region

#Region " Methods "
        ''' <summary>
        ''' Returns the name, which stays Nothing until a name is assigned or loaded from a row.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return _Nom
        End Function
#End Region

#Region " Overrides métier "
        ''' <summary>
        ''' Uses the database key as identity text and falls back to N/A while the entity has no
        ''' key.
        ''' </summary>
        Public Overrides ReadOnly Property IdentiteEntiteMetier As String
            Get
                If (DatabasePrimaryKeyValue IsNot Nothing) Then
                    Return DatabasePrimaryKeyValue.ToString()
                End If

                Return "N/A"
            End Get
        End Property

        Public Overrides Readonly Property TypeEntiteMetier As String
            Get
                Return "Application ORG-00"
            End Get
        End Property
#End Region

#Region " Overrides "
        ''' <summary>
        ''' Remplis un Objet à partir d'une ligne de donnée
        ''' </summary>
        ''' <param name="dRow">Doit contenir les collonnes :<br/>
        ''' IdApplication,Nom,CodeApplication</param>
        Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)
            ' The row must provide IdApplication, Nom and CodeApplication; a DBNull id makes CInt
            ' throw, whereas a DBNull name or code becomes an empty string through ToString.
            If (dRow Is Nothing) Then Throw New ArgumentNullException(NameOf(dRow))

            Call SetObjectDatabasePrimaryKeyValue(CInt(dRow("IdApplication")))
            _Nom = dRow("Nom").ToString()
            _CodeApplication = dRow("CodeApplication").ToString()
        End Sub

        ''' <summary>
        ''' Reloads by reading the single row for the current id again through ReadData.
        ''' </summary>
        Protected Overrides ReadOnly Property ReloadDataRow As DataRow
            Get
                Return ReadData(IdApplication)
            End Get
        End Property
#End Region

#Region " Properties "
        ''' <summary>
        ''' In Visual Basic, CInt of Nothing gives 0, so an entity without a key reports id 0
        ''' instead of failing.
        ''' </summary>
        Public ReadOnly Property IdApplication As Integer
            Get
                Return CInt(DatabasePrimaryKeyValue)
            End Get
        End Property

        Public Property Nom As String
            Get
                Return _Nom
            End Get
            Set(value As String)
                ' Object.Equals accepts Nothing on either side, so assigning an equal value,
                ' including Nothing over Nothing, raises no notification; otherwise the changing
                ' notice fires before the field is updated and the changed notice after it.
                If (Not Object.Equals(_Nom, value)) Then
                    OnPropertyChanging("Nom")
                    _Nom = value
                    OnPropertyChanged("Nom")
                End If
            End Set
        End Property

        Public Property CodeApplication As String
            Get
                Return _CodeApplication
            End Get
            Set(value As String)
                If (Not Object.Equals(_CodeApplication, value)) Then
                    OnPropertyChanging("CodeApplication")
                    _CodeApplication = value
                    OnPropertyChanged("CodeApplication")
                End If
            End Set
        End Property

#Region " Relations "
        ''' <summary>
        ''' Not cached: each read calls IsUsed and so runs a stored procedure.
        ''' </summary>
        Public ReadOnly Property EstUtilise As Boolean
            Get
                Return IsUsed(Me)
            End Get
        End Property
#End Region
#End Region

#Region " Shared "
#Region " Dictionaries "
        ''' <summary>
        ''' Loads the code-keyed dictionary only while the field is Nothing, which is what lets
        ''' ResetDictionary force a reload on the next access.
        ''' </summary>
        Private Shared ReadOnly Property DictionaryCode As LordarenApplicationDictionaryCode
            Get
                If (_DicRefAppliCode Is Nothing) Then
                    _DicRefAppliCode = LordarenApplicationDictionaryCode.Load()
                End If

                Return _DicRefAppliCode
            End Get
        End Property

        Private Shared ReadOnly Property DictionaryID As LordarenApplicationDictionaryID
            Get
                If (_DicRefAppliID Is Nothing) Then
                    _DicRefAppliID = LordarenApplicationDictionaryID.Load()
                End If

                Return _DicRefAppliID
            End Get
        End Property

        ''' <summary>
        ''' Obtenir une application par son code de programme
        ''' </summary>
        ''' <param name="codeApplication"></param>
        ''' <returns>Null si l'application n'est pas trouvée</returns>
        Public Shared Function GetApplication(codeApplication As String) As LordarenApplication
            ' ContainsKey is tested before the indexer so that a missing code returns Nothing
            ' instead of throwing KeyNotFoundException; matching is exact and case-sensitive under
            ' the default string comparer, and a Nothing code makes the dictionary throw
            ' ArgumentNullException.
            If (Not DictionaryCode.ContainsKey(codeApplication)) Then
                Return Nothing
            Else
                Return DictionaryCode(codeApplication)
            End If
        End Function

        ''' <summary>
        ''' Obtenir une application par son identifiant
        ''' </summary>
        ''' <param name="idApplication"></param>
        ''' <returns>Null si l'application n'est pas trouvée</returns>
        Public Shared Function GetApplication(idApplication As Integer) As LordarenApplication
            ' Same pattern keyed by IdApplication: an id not present in the cached dictionary
            ' returns Nothing.
            If (Not DictionaryID.ContainsKey(idApplication)) Then
                Return Nothing
            Else
                Return DictionaryID(idApplication)
            End If
        End Function

        ''' <summary>
        ''' Answers from the cached dictionary, so rows added to the database after the load are not
        ''' seen until ResetDictionary runs.
        ''' </summary>
        Public Shared Function ApplicationExists(codeApplication As String) As Boolean
            Return DictionaryCode.ContainsKey(codeApplication)
        End Function

        Public Shared Function ApplicationExists(idApplication As Integer) As Boolean
            Return DictionaryID.ContainsKey(idApplication)
        End Function

        ''' <summary>
        ''' Drops both caches; the next lookup through DictionaryCode or DictionaryID reads the full
        ''' list from the database again.
        ''' </summary>
        Private Shared Sub ResetDictionary()
            _DicRefAppliCode = Nothing
            _DicRefAppliID = Nothing
        End Sub


        ''' <summary>
        ''' Code-keyed index over the full application list; Add throws ArgumentException on a
        ''' duplicate key, so two rows sharing a CodeApplication make the load fail.
        ''' </summary>
        <Serializable()>
        Private NotInheritable Class LordarenApplicationDictionaryCode
            Inherits Dictionary(Of String, LordarenApplication)

            Private Sub New()
            End Sub

            Public Sub New(queryResult As IEnumerable(Of LordarenApplication))
                For Each refApp As LordarenApplication In queryResult
                    Add(refApp.CodeApplication, refApp)
                Next
            End Sub


            ' En cas de héritage il faut penser à mettre cette ligne :
            Private Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
                MyBase.New(info, context)
            End Sub
            <System.Security.SecurityCritical()>
            Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
                MyBase.GetObjectData(info, context)
            End Sub

            Public Shared Function Load() As LordarenApplicationDictionaryCode
                Return New LordarenApplicationDictionaryCode(LordarenApplicationCollection.Load())
            End Function
        End Class

        ''' <summary>
        ''' Id-keyed index built from its own call to LordarenApplicationCollection.Load, so it
        ''' costs a separate database read, and a duplicate IdApplication makes Add throw.
        ''' </summary>
        <Serializable()>
        Private NotInheritable Class LordarenApplicationDictionaryID
            Inherits Dictionary(Of Integer, LordarenApplication)

            Private Sub New()
            End Sub

            Public Sub New(queryResult As IEnumerable(Of LordarenApplication))
                For Each refApp As LordarenApplication In queryResult
                    Add(refApp.IdApplication, refApp)
                Next
            End Sub


            ' En cas de héritage il faut penser à mettre cette ligne :
            Private Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
                MyBase.New(info, context)
            End Sub
            <System.Security.SecurityCritical()>
            Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
                MyBase.GetObjectData(info, context)
            End Sub

            Public Shared Function Load() As LordarenApplicationDictionaryID
                Return New LordarenApplicationDictionaryID(LordarenApplicationCollection.Load())
            End Function
        End Class

#End Region

#Region " Read Data "
        ''' <summary>
        ''' Fetches the single row for one id through a stored procedure; ReloadDataRow relies on
        ''' it.
        ''' </summary>
        Private Shared Function ReadData(idApplication As Integer) As DataRow
            Return Lordaren.Data.NewEdeDataWorker.NewInstance().GetDataRow(CommandType.StoredProcedure, "progs.sp_get_AUTH_APPLICATION", _
                                                               New SqlParameter("@IdApplication", idApplication))
        End Function
#End Region


        Public Shared Function IsUsed(app As LordarenApplication) As Boolean
            If (app Is Nothing) Then Throw New ArgumentNullException(NameOf(app))

            Dim nb = CInt(Lordaren.Data.NewEdeDataWorker.NewInstance().ExecuteScalar(CommandType.StoredProcedure, "progs.sp_getused_AUTH_APPLICATION",
                                           New SqlParameter("@CdApplication", app.IdApplication)))
            Return (nb > 0)
        End Function

        ''' <summary>
        ''' Checks existence by CodeApplication rather than by id, counting matching rows through a
        ''' stored procedure.
        ''' </summary>
        Private Shared Function IdExists(app As LordarenApplication) As Boolean
            If (app Is Nothing) Then Throw New ArgumentNullException(NameOf(app))

            Dim nb = CInt(Lordaren.Data.NewEdeDataWorker.NewInstance().ExecuteScalar(CommandType.StoredProcedure, "progs.sp_getexists_AUTH_APPLICATION",
                                           New SqlParameter("@CodeApplication", app.CodeApplication)))
            Return (nb > 0)
        End Function

#End Region

    End Class

#Region " Collection "
    ''' <summary>
    ''' Typed collection of applications; its constructor is private, so instances come only from
    ''' the Shared NewInstance and Load functions.
    ''' </summary>
    <Serializable>
    Public NotInheritable Class LordarenApplicationCollection
        Inherits BaseDataEntityCollection(Of LordarenApplication)

#Region " Construction "
        Private Sub New()
        End Sub

#Region " SerializationInfo "
        Private Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        <System.Security.SecurityCritical()>
        Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub
#End Region
#End Region

#Region " Shared "
        Public Shared Function NewInstance() As LordarenApplicationCollection
            Return New LordarenApplicationCollection
        End Function

        ''' <summary>
        ''' Builds a collection already filled from an in-memory sequence, without touching the
        ''' database.
        ''' </summary>
        Public Shared Function NewInstance(queryResult As IEnumerable(Of LordarenApplication)) As LordarenApplicationCollection
            Dim col = NewInstance()
            col.InitializeCollection(queryResult)
            Return col
        End Function

        Public Shared Function Load() As LordarenApplicationCollection
            Return InternalLoad()
        End Function

        Public Shared Function Load(handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As LordarenApplicationCollection
            Return InternalLoad(handler)
        End Function
#End Region

#Region " Internal Shared "
        ''' <summary>
        ''' Loads every application through a stored procedure; handler is attached to the worker's
        ''' data-processing events before the read and detached afterwards. When no table comes back
        ''' the function returns Nothing rather than an empty collection.
        ''' </summary>
        Private Shared Function InternalLoad(Optional handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs) = Nothing) As LordarenApplicationCollection
            Dim cdw = Lordaren.Data.NewEdeDataWorker.NewInstance()

            Dim col = NewInstance()
            ConnectDataProcessingEvents(col, cdw, handler)

            Dim dt = cdw.GetDataTable(handler, CommandType.StoredProcedure, "progs.sp_getcol_AUTH_APPLICATION")
            If (dt Is Nothing) Then
                col = Nothing
            Else
                Call col.Fill(True, dt)
            End If

            DisconnectDataProcessingEvents(col, cdw, handler)
            Return col
        End Function
#End Region
    End Class
#End Region
End Namespace
