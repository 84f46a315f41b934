' Reads Muse liquidation rows through stored procedures and wraps each one as a read-only entity
' built on BaseLiquidationMuse. Liquidation.Load finds a row either by its full key or, for
' titles, by year and mandate number. In both cases the establishment comes from the comptabilité
' options valid at the DT_MUSE_ARRET date. FillEntityFromDataRow records the comptabilité code
' before it hands the row to the base class, and saving to the database is refused.
' LiquidationCollection loads the liquidations that muse.sp_getcol_MS_ENL_DiminutionsRecette
' returns for a given title, optionally reporting progress to a DataProcessingEventArgs handler.
Imports GallaTor.Data
Imports GallaTor.Extensions
Imports GallaTor.FastSerializer
Imports GallaTor.Objets
Imports GallaTor.Objets.Core
Imports GallaTor.Objets.References
Imports Lordaren.Core.Data
Imports Lordaren.Data
Imports Lordaren.InterServices.Objets
Imports Microsoft.Data.SqlClient
Imports System.Data
Imports System.Runtime.Serialization

Namespace ComptaMuse.Objets

    <Serializable()>
    Public NotInheritable Class Liquidation
        Inherits BaseLiquidationMuse
        Implements ICopyable(Of Liquidation)

#Region " Constructors "

        ''' <summary>
        ''' Private constructor.  This class provides factory methods for
        '''   creating instances based on data store information.
        ''' </summary>
        Private Sub New(dRow As DataRow, rowPosition As Integer)

            ' Pass down construction
            MyBase.New(GetType(Liquidation), dRow, rowPosition)

        End Sub

#End Region

#Region " Serialization "

        Private Sub New(info As SerializationInfo, context As StreamingContext)

            MyBase.New(info, context)

        End Sub

        <System.Security.SecurityCritical>
        Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)

            MyBase.GetObjectData(info, context)

        End Sub

#End Region

#Region " Copyable Implementation "

        Public Function Copy() As Liquidation Implements ICopyable(Of Liquidation).Copy
            Return DirectCast(CopyCore(), Liquidation)
        End Function
#End Region

#Region " Entity Implementation "

        ''' <summary>
        ''' Keeps the row's CdComptabilite only when ComptabiliteExists accepts it and otherwise
        ''' stores String.Empty. The code is stored before the inherited fill runs.
        ''' </summary>
        Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)

            If dRow Is Nothing Then Throw New ArgumentNullException(NameOf(dRow))

            ' Special processing for saving comptabilite 
            Dim codeCompta As String = dRow("CdComptabilite").ToString()

            If InterServices.Objets.Comptabilite.ComptabiliteExists(codeCompta) Then
                InternalCodeComptabilite = codeCompta
            Else
                InternalCodeComptabilite = String.Empty
            End If

            ' Fill data from parent
            MyBase.FillEntityFromDataRow(dRow, rowPosition)

        End Sub

        ''' <summary>
        ''' Builds the key establishment-Muse comptabilité-type-year-journal-number. The D4 and D7
        ''' formats zero-pad integers, so year 2009 with liquidation 42 gives
        ''' "...-2009-...-0000042". The comptabilité code is not part of this key, although it is
        ''' part of the load key.
        ''' </summary>
        Public Overrides ReadOnly Property IdentiteEntiteMetier As String
            Get
                Return "{0}-{1}-{2}-{3:D4}-{4}-{5:D7}".ToFormatInvariant(Me.CodeEtablissement,
                                                                   Me.CodeComptabiliteMuse,
                                                                   Me.TypeLiquidation,
                                                                   Me.ExerciceMuse,
                                                                     Me.JournalLiquidation,
                                                                   Me.NumeroLiquidation)
            End Get
        End Property

        Public Overrides ReadOnly Property TypeEntiteMetier As String
            Get
                Return "Liquidation Muse"
            End Get
        End Property

#End Region

#Region " Data Access "

        ''' <summary>
        ''' Rereads the row by the full seven-part key, using the stored comptabilité code. That
        ''' code is empty when it was not recognised at fill time.
        ''' </summary>
        Protected Overrides ReadOnly Property ReloadDataRow As DataRow
            Get
                ' Reload up the data row
                Return ReadData(Me.InternalCodeComptabilite, Me.CodeEtablissement,
                                Me.CodeComptabiliteMuse, Me.TypeLiquidation, Me.ExerciceMuse,
                                Me.JournalLiquidation, Me.NumeroLiquidation)

            End Get
        End Property

#End Region

#Region " Shared Factory Methods "

        ''' <summary>
        ''' Loads an entity object from the database.
        ''' </summary>
        Public Shared Function Load(compta As InterServices.Objets.Comptabilite, codecomptabilite As String,
                                    typLiquidation As String, exercice As Integer, jourLiquidation As String, numLiquidation As Integer) As Liquidation

            ' Looks the row up by its full key, taking the establishment from the comptabilité
            ' options valid at the DT_MUSE_ARRET date rather than from the caller. Returns Nothing
            ' when no row matches.
            If compta Is Nothing Then Throw New ArgumentNullException(NameOf(compta))

            Dim dateArret = RefParamDivers.GetDateParam("DT_MUSE_ARRET")

            Dim optCpta = compta.GetOptions(dateArret.Value)

            ' Read critical properties
            Dim dRow As DataRow = ReadData(compta.IdComptabilite, optCpta.MuseCodeEtablissement,
                                           codecomptabilite, typLiquidation, exercice, jourLiquidation, numLiquidation)

            If dRow IsNot Nothing Then
                Return New Liquidation(dRow, 1)
            Else
                Return Nothing
            End If

        End Function

        ''' <summary>
        ''' Finds a title by year and mandate number through muse.sp_get_MS_ENL_Titre, with the
        ''' liquidation type fixed to "OR". The Muse comptabilité code is "BU" except for
        ''' comptabilité CAB before 2008: CAB with year 2007 sends "03", while CAB with 2008, or any
        ''' other comptabilité, sends "BU".
        ''' </summary>
        Public Shared Function Load(compta As InterServices.Objets.Comptabilite, exercice As Annee, numTitre As Integer) As Liquidation

            If compta Is Nothing Then
                Throw New ArgumentNullException(NameOf(compta))

            End If

            If exercice Is Nothing Then
                Throw New ArgumentNullException(NameOf(exercice))

            End If

            Dim dateArret = RefParamDivers.GetDateParam("DT_MUSE_ARRET")
            Dim optCpta = compta.GetOptions(dateArret.Value)

            '  recupèrer le journal MUSE de l'éxercice N en fonction de l'exercice 

            Dim codeCompta As String = "BU"

            If compta.IdComptabilite = "CAB" And exercice < 2008 Then

                codeCompta = "03"
            End If

            ' --- Lecture de la liquidation par : la DT_MUSE_ARRET donc l'éxercice choisi en cours de session, des éléments spécifiques : l'IdComptable, le code établissement, le code comptabilité MUSE,
            '     type de liquidation, la date exercice en cours, le numéro de titre.

            Dim dRow As DataRow = Lordaren.Data.NewInterServicesDataWorker.NewInstance().GetDataRow(CommandType.StoredProcedure, "muse.sp_get_MS_ENL_Titre",
                        New SqlParameter("@CdComptabilite", compta.IdComptabilite),
                        New SqlParameter("@COETAB", optCpta.MuseCodeEtablissement),
                        New SqlParameter("@COCOMP", codeCompta),
                        New SqlParameter("@TYLIQU", "OR"),
                         New SqlParameter("@EXERCI", exercice.AnneeNumber),
                         New SqlParameter("@NUMAND", numTitre))
            If dRow IsNot Nothing Then
                Return New Liquidation(dRow, 1)
            Else
                Return Nothing
            End If

        End Function

        ''' <summary>
        ''' Reads data from persistent store.
        ''' </summary>
        Private Shared Function ReadData(codeCompta As String, codeEtablissement As String, codeComptabiliteMuse As String, typLiquidation As String, exercice As Integer, journalLiquidation As String, numLiquidation As Integer) As DataRow

            ' Read data from specified key
            Return Lordaren.Data.NewInterServicesDataWorker.NewInstance().GetDataRow(CommandType.StoredProcedure, "muse.sp_get_MS_ENL_Pk",
                        New SqlParameter("@CdComptabilite", codeCompta),
                        New SqlParameter("@COETAB", codeEtablissement),
                        New SqlParameter("@COCOMP", codeComptabiliteMuse),
                         New SqlParameter("@TYLIQU", typLiquidation),
                         New SqlParameter("@EXERCI", exercice),
                        New SqlParameter("@JOLIQU", journalLiquidation),
                         New SqlParameter("@NULIQU", numLiquidation))

        End Function

#End Region

        ''' <summary>
        ''' Calls ThrowNoSaveToDatabaseSupportException on every call; the False value is returned
        ''' only if that call returns normally.
        ''' </summary>
        Public Function SaveToDatabase() As Boolean
            ThrowNoSaveToDatabaseSupportException()
            Return False          ' To satisfy compiler
        End Function

        ''' <summary>
        ''' Exposes the code recorded by FillEntityFromDataRow, which is String.Empty for a code
        ''' that ComptabiliteExists did not accept.
        ''' </summary>
        Public ReadOnly Property CodeComptabilite As String
            Get
                Return InternalCodeComptabilite
            End Get
        End Property

        Public ReadOnly Property Comptabilite As InterServices.Objets.Comptabilite
            Get
                Return InternalComptabilite
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Collection of liquidations, built through NewInstance or LoadDiminutionsRecette.
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class LiquidationCollection
        Inherits BaseDataEntityCollection(Of Liquidation)

        Private Sub New()
        End Sub

#Region " Serialization "

        Private Sub New(info As SerializationInfo, context As StreamingContext)

            MyBase.New(info, context)
        End Sub

        <System.Security.SecurityCritical>
        Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)

            MyBase.GetObjectData(info, context)

        End Sub

#End Region

#Region " Factory Methods "

        Public Shared Shadows Function NewInstance() As LiquidationCollection
            Return New LiquidationCollection()
        End Function

        ''' <summary>
        ''' Returns a collection filled from queryResult through InitializeCollection.
        ''' </summary>
        Public Shared Shadows Function NewInstance(queryResult As IEnumerable(Of Liquidation)) As LiquidationCollection
            Dim col As LiquidationCollection = NewInstance()
            col.InitializeCollection(queryResult)
            Return col
        End Function

#End Region

        ''' <summary>
        ''' Overload without progress reporting; it passes a Nothing handler.
        ''' </summary>
        Public Shared Function LoadDiminutionsRecette(titre As BaseLiquidationMuse) As LiquidationCollection
            Return InternalLoadDiminutionsRecette(titre, Nothing)
        End Function

        Public Shared Function LoadDiminutionsRecette(titre As BaseLiquidationMuse, handler As EventHandler(Of DataProcessingEventArgs)) As LiquidationCollection
            Return InternalLoadDiminutionsRecette(titre, handler)
        End Function

        Private Shared Function InternalLoadDiminutionsRecette(titre As BaseLiquidationMuse, handler As EventHandler(Of DataProcessingEventArgs)) As LiquidationCollection
            If titre Is Nothing Then Throw New ArgumentNullException(NameOf(titre))

            Dim dAccess As NewLordarenDataWorker = Lordaren.Data.NewInterServicesDataWorker.NewInstance()

            Dim col As LiquidationCollection = LiquidationCollection.NewInstance()
            ConnectDataProcessingEvents(col, dAccess, handler)

            Dim dTable As DataTable = dAccess.GetDataTable(handler, CommandType.StoredProcedure, "muse.sp_getcol_MS_ENL_DiminutionsRecette",
                                                           New SqlParameter("@CdComptabilite", titre.InternalCodeComptabilite),
                                                           New SqlParameter("@COETAB", titre.CodeEtablissement),
                                                           New SqlParameter("@COCOMP", titre.CodeComptabiliteMuse),
                                                           New SqlParameter("@EXERCI", titre.ExerciceMuse),
                                                           New SqlParameter("@REMAND", titre.NumeroMandat))
            ' When the worker returns no table, the method returns Nothing rather than an empty
            ' collection; otherwise the table is handed to Fill.
            If dTable Is Nothing Then
                col = Nothing
            Else
                col.Fill(True, dTable)
            End If

            ' Detaches the handlers that ConnectDataProcessingEvents attached, whether or not a
            ' table was returned.
            DisconnectDataProcessingEvents(col, dAccess, handler)

            Return col
        End Function
    End Class


End Namespace
