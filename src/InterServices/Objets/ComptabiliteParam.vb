' Represents one dated parameter value of an accounting: the accounting code, a parameter code,
' its text value and a validity range. Instances come from stored-procedure rows, either by key or
' by accounting, parameter code and search date. FillEntityFromDataRow copies the row columns into
' the fields. OnValidating checks those fields before the entity is accepted. The fast serializer
' writes and reads the same five fields in a fixed order. Each property setter raises change
' notifications only when the stored value actually differs.
Imports GallaTor.Data
Imports GallaTor.Domain
Imports GallaTor.Extensions
Imports GallaTor.Objets.Core
Imports GallaTor.UI.Core
Imports Lordaren.Core.Data
Imports Lordaren.Core.Entities
Imports Lordaren.Data
Imports Microsoft.Data.SqlClient

Namespace InterServices.Objets

    <Serializable(), DebuggerStepThrough()> Public NotInheritable Class ComptabiliteParam
        Inherits NewInterServicesUpdatableDataEntity
        Implements ICopyable(Of ComptabiliteParam)

#Region " Constructeurs "

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Both Load functions build instances through this constructor, always passing row
        ''' position 1.
        ''' </summary>
        Private Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

        Private Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " M�thodes de s�rialisation "

        <System.Security.SecurityCritical()>
        Public Overrides Sub GetObjectData(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

        ''' <summary>
        ''' Writes the five fields after the base data in a fixed order, and
        ''' InternalDeserializeOwnedData must read them back in exactly that order and with matching
        ''' types. A new field has to be added at the same position in both methods.
        ''' </summary>
        Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As GallaTor.FastSerializer.SerializationWriter, ByVal context As Object)
            ArgumentNullException.ThrowIfNull(writer)

            MyBase.InternalSerializeOwnedData(writer, context)

            With writer
                .WriteOptimized(_CdComptabilite)
                .WriteOptimized(_CdParametre)
                .WriteOptimized(_Valeur)
                .WriteOptimized(_DtDebValidite)
                .WriteOptimized(_DtFinValidite)
            End With
        End Sub

        ''' <summary>
        ''' Mirror of InternalSerializeOwnedData: the accounting code, the parameter code, the
        ''' value, then the start and end dates. Reading them out of order would shift every later
        ''' field.
        ''' </summary>
        Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As GallaTor.FastSerializer.SerializationReader, ByVal context As Object)
            ArgumentNullException.ThrowIfNull(reader)

            MyBase.InternalDeserializeOwnedData(reader, context)

            With reader
                _CdComptabilite = .ReadOptimizedString()
                _CdParametre = .ReadOptimizedString()
                _Valeur = .ReadOptimizedString()
                _DtDebValidite = .ReadOptimizedDateTime()
                _DtFinValidite = .ReadOptimizedDateTime()
            End With
        End Sub

#End Region

#Region " M�thodes de copie "

        Public Shadows Function Copy() As ComptabiliteParam Implements ICopyable(Of ComptabiliteParam).Copy
            Return CType(MyBase.CopyCore(), ComptabiliteParam)
        End Function

#End Region

#Region " Formatage des valeurs "

        Public Overrides Function ToString() As String
            ' Example: accounting "A1" and parameter "P1" give "A1-P1[...]", with the start date
            ' in the current culture's short date form. An unset start date prints as the minimum
            ' date.
            Return "{0}-{1}[{2}]".ToFormatInvariant(_CdComptabilite, _CdParametre, _DtDebValidite.ToShortDateString)
        End Function

#End Region

#Region " Validation "

        ''' <summary>
        ''' The checks run in a fixed order and stop at the first failure, so the user sees one
        ''' warning at a time. When every check passes, e.Validated keeps whatever the base set.
        ''' </summary>
        Protected Overrides Sub OnValidating(ByVal e As ValidatingEventArgs)
            ArgumentNullException.ThrowIfNull(e)

            MyBase.OnValidating(e)

            If String.IsNullOrEmpty(_CdComptabilite) Then
                UserMessage.MessageWarning(Me.WarnTitleSaisieIncomplete, "Le code de la comptabilit� associ�e � ce param�tre est obligatoire !")
                e.Validated = False
                Exit Sub
            End If

            If String.IsNullOrEmpty(_CdParametre) Then
                UserMessage.MessageWarning(Me.WarnTitleSaisieIncomplete, "Le code de ce param�tre est obligatoire !")
                e.Validated = False
                Exit Sub
            End If

            If String.IsNullOrEmpty(_Valeur) Then
                UserMessage.MessageWarning(Me.WarnTitleSaisieIncomplete, "La valeur de ce param�tre est obligatoire !")
                e.Validated = False
                Exit Sub
            End If

            ' A Date compared with Nothing is tested against its default, the minimum date. That
            ' is how an unset start date shows up here.
            If _DtDebValidite = Nothing Then
                UserMessage.MessageWarning(Me.WarnTitleSaisieIncomplete, "La date de d�but de validit� de la comptabilit� est obligatoire !")
                e.Validated = False
                Exit Sub
            End If

            ' An unset end date means no upper bound and is accepted. Otherwise the end must be
            ' strictly later, so an end equal to the start is rejected as incoherent.
            If _DtFinValidite <> Nothing AndAlso _DtFinValidite <= _DtDebValidite Then
                UserMessage.MessageWarning(Me.WarnTitleSaisieIncoherente, "La date de fin de validit� de la comptabilit� doit �tre sup�rieure � la date de d�but de validit� !")
                e.Validated = False
                Exit Sub
            End If
        End Sub

#End Region

#Region " Remplissage des propri�t�s "

        ''' <summary>
        ''' Column values go straight into the fields, not through the property setters, so loading
        ''' raises no change notifications.
        ''' </summary>
        Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As DataRow, ByVal rowPosition As Integer)
            ArgumentNullException.ThrowIfNull(dRow)

            SetObjectDatabasePrimaryKeyValue(CInt(dRow.Item("IdParamCompta")))

            ' A DBNull in these text columns becomes an empty string through ToString, which
            ' OnValidating then rejects as missing.
            _CdComptabilite = dRow.Item("CdComptabilite").ToString()
            _CdParametre = dRow.Item("CdParametre").ToString()
            _Valeur = dRow.Item("Valeur").ToString()

            ' DtDebValidite must be non-null here, because CDate on DBNull throws
            ' InvalidCastException.
            _DtDebValidite = CDate(dRow.Item("DtDebValidite"))

            ' A null end date is stored as Nothing, the minimum date, which OnValidating reads as
            ' an open-ended validity.
            If dRow.IsNull("DtFinValidite") Then
                _DtFinValidite = Nothing
            Else
                _DtFinValidite = CDate(dRow.Item("DtFinValidite"))
            End If
        End Sub

        ''' <summary>
        ''' Re-reads this entity's row by its primary key, through the same stored procedure as
        ''' Load(Integer).
        ''' </summary>
        Protected Overrides ReadOnly Property ReloadDataRow() As DataRow
            Get
                Return ReadData(Me.IdParamComptabilite)
            End Get
        End Property

#End Region

#Region " Membres de 'IdentifiableObject' "

        Public Overrides ReadOnly Property IdentiteEntiteMetier() As String
            Get
                Return Me.DatabasePrimaryKeyValue.ToString()
            End Get
        End Property

        Public Overrides ReadOnly Property TypeEntiteMetier() As String
            Get
                Return "Comptabilit�"
            End Get
        End Property

#End Region

#Region " Propri�t�s "

        ''' <summary>
        ''' Typed view of the key set in FillEntityFromDataRow from the IdParamCompta column.
        ''' </summary>
        Public ReadOnly Property IdParamComptabilite() As Integer
            Get
                Return CInt(DatabasePrimaryKeyValue)
            End Get
        End Property

        Private _CdComptabilite As String

        Public Property CodeComptabilite() As String
            Get
                Return _CdComptabilite
            End Get
            Set(ByVal value As String)
                ' Object.Equals handles Nothing on either side and filters out same-value
                ' assignments. PropertyChanging fires before the field changes and PropertyChanged
                ' after it. The other setters follow the same pattern.
                If Not Object.Equals(_CdComptabilite, value) Then
                    OnPropertyChanging("CodeComptabilite")
                    _CdComptabilite = value
                    OnPropertyChanged("CodeComptabilite")
                End If
            End Set
        End Property

        Private _CdParametre As String

        Public Property CodeParametre() As String
            Get
                Return _CdParametre
            End Get
            Set(ByVal value As String)
                If Not Object.Equals(_CdParametre, value) Then
                    OnPropertyChanging("CodeParametre")
                    _CdParametre = value
                    OnPropertyChanged("CodeParametre")
                End If
            End Set
        End Property

        Private _Valeur As String

        Public Property Valeur() As String
            Get
                Return _Valeur
            End Get
            Set(ByVal value As String)
                If Not Object.Equals(_Valeur, value) Then
                    OnPropertyChanging("Valeur")
                    _Valeur = value
                    OnPropertyChanged("Valeur")
                End If
            End Set
        End Property

        Private _DtDebValidite As Date

        Public Property DateDebutValidite() As Date
            Get
                Return _DtDebValidite
            End Get
            Set(ByVal value As Date)
                If Not Object.Equals(_DtDebValidite, value) Then
                    OnPropertyChanging("DateDebutValidite")
                    _DtDebValidite = value
                    OnPropertyChanged("DateDebutValidite")
                End If
            End Set
        End Property

        Private _DtFinValidite As Date

        Public Property DateFinValidite() As Date
            Get
                Return _DtFinValidite
            End Get
            Set(ByVal value As Date)
                If Not Object.Equals(_DtFinValidite, value) Then
                    OnPropertyChanging("DateFinValidite")
                    _DtFinValidite = value
                    OnPropertyChanged("DateFinValidite")
                End If
            End Set
        End Property

#End Region

#Region " M�thodes priv�es "

        ''' <summary>
        ''' Each call creates a new data worker. The result is Nothing when the procedure returns no
        ''' row.
        ''' </summary>
        Private Shared Function ReadData(ByVal idParamCompta As Integer) As DataRow
            Dim access As NewLordarenDataWorker
            access = NewInterServicesDataWorker.NewInstance()
            Return access.GetDataRow(CommandType.StoredProcedure, "dbo.sp_get_REF_COMPTABILITE_PARAM_Id", New SqlParameter("@IdParamCompta", idParamCompta))
        End Function

        ''' <summary>
        ''' Returns Nothing instead of throwing when no parameter has this identifier.
        ''' </summary>
        Public Shared Function Load(ByVal idParamCompta As Integer) As ComptabiliteParam
            Dim dRow As DataRow
            dRow = ReadData(idParamCompta)
            If dRow IsNot Nothing Then
                Return New ComptabiliteParam(dRow, 1)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Looks up one parameter of an accounting by code at a given date. A Nothing accounting
        ''' throws ArgumentNullException. An empty accounting identifier, an empty parameter code or
        ''' an unset date (the minimum Date) returns Nothing without touching the database.
        ''' </summary>
        Public Shared Function Load(ByVal compta As Comptabilite, ByVal cdParametre As String, ByVal dtRech As Date) As ComptabiliteParam
            ArgumentNullException.ThrowIfNull(compta)

            If String.IsNullOrEmpty(compta.IdComptabilite) Then Return Nothing
            If String.IsNullOrEmpty(cdParametre) Then Return Nothing
            If dtRech = Nothing Then Return Nothing

            Dim myRow As DataRow
            Dim access As NewLordarenDataWorker
            access = NewInterServicesDataWorker.NewInstance()
            ' The accounting identifier is sent as @CdComptabilite. The stored procedure decides
            ' which row matches the search date.
            myRow = access.GetDataRow(CommandType.StoredProcedure, "dbo.sp_get_REF_COMPTABILITE_PARAM_ParamDate" _
                                                          , New SqlParameter("@CdComptabilite", compta.IdComptabilite) _
                                                          , New SqlParameter("@CdParametre", cdParametre) _
                                                          , New SqlParameter("@DtRech", dtRech))
            If myRow Is Nothing Then
                Return Nothing
            End If

            Return New ComptabiliteParam(myRow, 1)
        End Function

#End Region

    End Class


End Namespace
