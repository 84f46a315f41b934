' Reads one sheet of an Excel workbook through OLE DB into a collection of ImportTiers items, each
' keyed by the value of its "id" column. LoadExcel builds the connection, creates the collection
' with a default party type, fills it from the resulting DataTable, then detaches the progress
' handler. Each item inserted into the collection gets the collection's type through
' InitializeTiers, which rebuilds the identifier with that type and loads the matching Tiers
' through an ITiersLoader taken from the item's services. The loaded Tiers and a loaded flag are
' cached per item, and all four fields travel through the fast serializer in a fixed order.
Imports System.Runtime.Serialization
Imports GallaTor
Imports GallaTor.Data
Imports GallaTor.Data.Common
Imports GallaTor.Objets.Core
Imports Lordaren.Core.Entities
Imports Lordaren.Core.Objets
Imports Microsoft.Extensions.DependencyInjection
Imports System.Data.OleDb

Namespace InterServices.Objets

    ''' <summary>
    ''' Importation d'un tiers depuis un fichier Excel.
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class ImportTiers

        Inherits DataEntity

        Implements ICopyable(Of ImportTiers)

        ''' <summary>
        ''' Built from the "id" cell, and Nothing when that cell is null; InitializeTiers later
        ''' rebuilds it with the collection's type.
        ''' </summary>
        Private _NumeroTiers As IdentifiantTiers

        ''' <summary>
        ''' Result of ITiersLoader.LoadTiers for _NumeroTiers; a Nothing result makes TiersIsValid
        ''' False.
        ''' </summary>
        Private _Tiers As Tiers

        ''' <summary>
        ''' Set once LoadTiers has run, even when it loaded Nothing, so the loader is not called
        ''' again until InitializeTiers clears it.
        ''' </summary>
        Private _LoadedTiers As Boolean

        ''' <summary>
        ''' Holds the enum's default value until InitializeTiers sets it, so an identifier built in
        ''' FillEntityFromDataRow before that uses the default type.
        ''' </summary>
        Private _InitTypeTiers As TypeTiersEnum

#Region "Constructeurs"

        ''' <summary>
        ''' Créer un objet <see cref="ImportTiers" /> vide.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Créer un objet <see cref="ImportTiers" /> renseigné avec un <see cref="DataRow" />.
        ''' </summary>
        ''' <param name="dRow"><see cref="DataRow" /> à partir duquel créer l’objet.</param>
        ''' <param name="rowPosition">Position de la ligne dans le DataTable.</param>
        Private Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

        ''' <summary>Constructeur pour la désérialisation</summary>
        ''' <param name="info">The SerializationInfo</param>
        ''' <param name="context">The StreamingContext</param>
        Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        <Security.SecurityCritical()>
        Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)

            MyBase.GetObjectData(info, context)

        End Sub

        ''' <summary>
        ''' The write order here must match the read order in InternalDeserializeOwnedData, with
        ''' WriteOptimized paired with ReadOptimizedInt32; a field added on one side must be added
        ''' on the other at the same position.
        ''' </summary>
        Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As GallaTor.FastSerializer.SerializationWriter, ByVal context As Object)

            ArgumentNullException.ThrowIfNull(writer, NameOf(writer))

            MyBase.InternalSerializeOwnedData(writer, context)

            writer.WriteObject(Me._NumeroTiers)
            writer.WriteObject(Me._Tiers)
            writer.Write(Me._LoadedTiers)
            writer.WriteOptimized(Me._InitTypeTiers)

        End Sub

        Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As GallaTor.FastSerializer.SerializationReader, ByVal context As Object)

            ArgumentNullException.ThrowIfNull(reader, NameOf(reader))

            MyBase.InternalDeserializeOwnedData(reader, context)

            With reader
                Me._NumeroTiers = CType(.ReadObject, IdentifiantTiers)
                Me._Tiers = CType(.ReadObject, Tiers)
                Me._LoadedTiers = .ReadBoolean
                Me._InitTypeTiers = CType(.ReadOptimizedInt32, TypeTiersEnum)
            End With

        End Sub

#End Region

#Region "ICopyable"

        Public Shadows Function Copy() As ImportTiers Implements ICopyable(Of ImportTiers).Copy

            Return CType(MyBase.CopyCore(), ImportTiers)

        End Function

#End Region

#Region "Implémentation DataEntity"

        ''' <summary>
        ''' Reloading is not supported for rows read from a sheet; the Return Nothing runs only if
        ''' ThrowNoReloadSupportException returns without throwing.
        ''' </summary>
        Protected Overrides ReadOnly Property ReloadDataRow As DataRow
            Get
                Me.ThrowNoReloadSupportException()
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Only the "id" column is read and other columns are ignored; ToString turns a numeric
        ''' cell holding 123 into "123".
        ''' </summary>
        Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As DataRow, ByVal rowPosition As Integer)

            ArgumentNullException.ThrowIfNull(dRow, NameOf(dRow))


            If Not dRow.IsNull("id") Then
                Me._NumeroTiers = New IdentifiantTiers(dRow("id").ToString, Me._InitTypeTiers)
            Else
                Me._NumeroTiers = Nothing
            End If

        End Sub

        ''' <summary>
        ''' An item whose "id" cell was null identifies itself with an empty string.
        ''' </summary>
        Public Overrides ReadOnly Property IdentiteEntiteMetier As String
            Get
                If Me._NumeroTiers IsNot Nothing Then
                    Return Me._NumeroTiers.ToString()
                Else
                    Return String.Empty
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property TypeEntiteMetier As String
            Get
                Return "Tiers pour importation"
            End Get
        End Property

#End Region

#Region "Propiétés publiques"

        ''' <summary>
        ''' Numéro de tiers saisi.
        ''' </summary>
        Public ReadOnly Property NumeroTiers As IdentifiantTiers
            Get
                Return Me._NumeroTiers
            End Get
        End Property

        ''' <summary>
        ''' Tiers récupéré à partir du numéro de tiers.
        ''' </summary>
        Public ReadOnly Property Tiers As Tiers
            Get
                ' The first read loads the Tiers through the services of the item, so reading this
                ' property can call the loader.
                Me.LoadTiers()
                Return Me._Tiers
            End Get
        End Property

        ''' <summary>
        ''' Indique si le tiers a bien été identifié.
        ''' </summary>
        Public ReadOnly Property TiersIsValid As Boolean
            Get
                ' Goes through the Tiers property, so checking validity can itself trigger the
                ' load.
                Return Me.Tiers IsNot Nothing
            End Get
        End Property

#End Region

#Region "Méthodes public"

        ''' <summary>
        ''' Clearing the flag first forces LoadTiers to query again with the new type instead of
        ''' returning the cached Tiers.
        ''' </summary>
        Friend Sub InitializeTiers(ByVal typeTiers As TypeTiersEnum)

            Me._LoadedTiers = False

            Me._InitTypeTiers = typeTiers

            ' Keeps the number and swaps the type: an "id" read as "123" becomes
            ' IdentifiantTiers("123", typeTiers); a missing identifier stays Nothing.
            If Me._NumeroTiers IsNot Nothing Then Me._NumeroTiers = New IdentifiantTiers(Me._NumeroTiers.Numero, Me._InitTypeTiers)
            Me.LoadTiers()

        End Sub

#End Region

#Region "Méthodes privées"

        ''' <summary>
        ''' GetRequiredService throws when no ITiersLoader is registered; the flag then stays False,
        ''' so the next read of Tiers tries again.
        ''' </summary>
        Private Sub LoadTiers()

            If Me._LoadedTiers Then
                Return
            End If

            Dim oTiersLoader As ITiersLoader

            oTiersLoader = Me.Services.GetRequiredService(Of ITiersLoader)

            Me._Tiers = oTiersLoader.LoadTiers(Me._NumeroTiers)

            ' Set only after LoadTiers returns, so a loader that throws leaves the item unloaded.
            Me._LoadedTiers = True

        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Holds the type applied to every item inserted, and is only created through its NewInstance
    ''' overloads.
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class ImportTiersCollection

        Inherits BaseDataEntityCollection(Of ImportTiers)

        ''' <summary>
        ''' Set by NewInstance(typeTiers); NewInstance(queryResult) leaves it at the enum's default
        ''' value.
        ''' </summary>
        Private _DefautTypeTiers As TypeTiersEnum

#Region "Constructeurs"

        Private Sub New()
            MyBase.New()
        End Sub

#End Region

#Region "Propriétés"

        Private Property DefautTypeTiers As TypeTiersEnum
            Get
                Return Me._DefautTypeTiers
            End Get
            Set(value As TypeTiersEnum)
                Me._DefautTypeTiers = value
            End Set
        End Property

#End Region

#Region "Constructeurs (suite)"

        ''' <summary>Constructeur pour la désérialisation</summary>
        ''' <param name="info">The SerializationInfo</param>
        ''' <param name="context">The StreamingContext</param>
        Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        <Security.SecurityCritical()>
        Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)

            MyBase.GetObjectData(info, context)

        End Sub

#End Region

#Region "Méthodes protégées"

        ''' <summary>
        ''' Each insert triggers InitializeTiers and therefore one loader call, so filling N rows
        ''' costs N loads.
        ''' </summary>
        Protected Overrides Sub AfterInsertItem(index As Integer, item As ImportTiers)

            ArgumentNullException.ThrowIfNull(item, NameOf(item))

            MyBase.AfterInsertItem(index, item)

            item.InitializeTiers(Me.DefautTypeTiers)

        End Sub

#End Region

#Region "CreateInstance"

        Private Shared Function NewInstance() As ImportTiersCollection

            Return New ImportTiersCollection

        End Function

        Public Shared Function NewInstance(ByVal typeTiers As TypeTiersEnum) As ImportTiersCollection

            Dim oObjet As ImportTiersCollection

            oObjet = ImportTiersCollection.NewInstance
            oObjet.DefautTypeTiers = typeTiers

            Return oObjet

        End Function

        ''' <summary>
        ''' DefautTypeTiers is not set here, so items later given the type through AfterInsertItem
        ''' get the enum's default value.
        ''' </summary>
        Public Shared Function NewInstance(ByVal queryResult As IEnumerable(Of ImportTiers)) As ImportTiersCollection

            Dim oColImportTiers As ImportTiersCollection

            oColImportTiers = ImportTiersCollection.NewInstance()

            oColImportTiers.InitializeCollection(queryResult)

            Return oColImportTiers

        End Function

#End Region

#Region "Load"

        ''' <summary>
        ''' Both overloads check arguments and hand over to LoadExcel; this one passes no progress
        ''' handler.
        ''' </summary>
        Public Shared Function Load(ByVal sExcelFileName As String, ByVal sNomFeuille As String, ByVal typeTiers As TypeTiersEnum) As ImportTiersCollection

            ArgumentNullException.ThrowIfNull(sExcelFileName, NameOf(sExcelFileName))
            ArgumentNullException.ThrowIfNull(sNomFeuille, NameOf(sNomFeuille))

            Return ImportTiersCollection.LoadExcel(sExcelFileName, sNomFeuille, typeTiers, Nothing)

        End Function

        Public Shared Function Load(ByVal sExcelFileName As String, ByVal sNomFeuille As String, ByVal typeTiers As TypeTiersEnum, handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As ImportTiersCollection

            ArgumentNullException.ThrowIfNull(sExcelFileName, NameOf(sExcelFileName))
            ArgumentNullException.ThrowIfNull(sNomFeuille, NameOf(sNomFeuille))

            Return ImportTiersCollection.LoadExcel(sExcelFileName, sNomFeuille, typeTiers, handler)

        End Function

        ''' <summary>
        ''' Returns Nothing when GetDataTable returns Nothing, otherwise a collection filled from
        ''' every row of the sheet.
        ''' </summary>
        Private Shared Function LoadExcel(ByVal sExcelFileName As String, ByVal sNomFeuille As String, ByVal typeTiers As TypeTiersEnum, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As ImportTiersCollection

            Dim sConnString As String
            Dim oMiscDw As Lordaren.Core.Data.MiscOleDBDataWorker
            Dim oObjet As ImportTiersCollection
            Dim oDataTable As DataTable

            If sExcelFileName Is Nothing Then Throw New ArgumentNullException(NameOf(sExcelFileName), sExcelFileName)
            If sNomFeuille Is Nothing Then Throw New ArgumentNullException(NameOf(sNomFeuille), sNomFeuille)

            ' Jet 4.0 with Excel 8.0; HDR=Yes takes the first row as column names, so the sheet
            ' needs an "id" header, and IMEX=1 reads mixed-type columns as text.
            sConnString = OleDBWorker.BuildConnectionString("Microsoft.Jet.OLEDB.4.0",
                                                            sExcelFileName,
                                                            ";Extended Properties=""Excel 8.0;HDR=Yes;IMEX=1""")

            oMiscDw = Lordaren.Core.Data.MiscOleDBDataWorker.NewInstance()
            oMiscDw.ChaineConnexion = sConnString

            oObjet = ImportTiersCollection.NewInstance(typeTiers)

            ' Connected before the query so the handler receives processing events raised while
            ' GetDataTable runs.
            ImportTiersCollection.ConnectDataProcessingEvents(oObjet, oMiscDw, handler)

            ' Closing brackets are stripped so the name cannot end the bracketed table name early:
            ' "Feuil]1" gives [Feuil1$].
            oDataTable = oMiscDw.GetDataTable(handler,
                                              CommandType.Text,
                                              "SELECT * FROM [" & sNomFeuille.Replace("]", String.Empty) & "$];")

            If oDataTable Is Nothing Then
                oObjet = Nothing
            Else

                oObjet.Fill(True, oDataTable)

            End If

            ImportTiersCollection.DisconnectDataProcessingEvents(oObjet, oMiscDw, handler)

            Return oObjet

        End Function

#End Region

    End Class

End Namespace
