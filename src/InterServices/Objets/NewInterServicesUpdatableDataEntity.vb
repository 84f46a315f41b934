' Abstract base for entities built on SqlServerUpdatableDataEntity. Every constructor forwards its
' arguments unchanged to the base, the DataRow ones with or without the extra flag and one for
' deserialization; the class adds no fields of its own.
Imports GallaTor
Imports GallaTor.Data

Namespace InterServices.Objets

    ''' <summary>
    ''' Base for entities built on SqlServerUpdatableDataEntity. Unlike the Lordaren variant, it
    ''' takes no authorisation rules.
    ''' </summary>
    <Serializable()> _
     Public MustInherit Class NewInterServicesUpdatableDataEntity
        Inherits GallaTor.Objets.Core.SqlServer.SqlServerUpdatableDataEntity

#Region "Constructeurs"

        Protected Sub New()
            MyBase.New()
        End Sub

        Protected Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

        Protected Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer, ByVal bNoDatastateChangeToPersistant As Boolean)
            MyBase.New(dRow, rowPosition, bNoDatastateChangeToPersistant)
        End Sub

        ''' <summary>Constructeur pour la désérialisation</summary>
        ''' <param name="info">The SerializationInfo</param>
        ''' <param name="context">The StreamingContext</param>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.new(info, context)
        End Sub

#End Region

#Region "Propriétés protégées"

        ''' <summary>
        ''' NotOverridable, so each derived entity saves through NewInterServicesDataWorker, the
        ''' same worker type as NewBaseInterServicesUpdatableDataEntityCollection; an entity and its
        ''' collection never differ.
        ''' </summary>
        Protected NotOverridable Overrides ReadOnly Property UpdateDataWorker() As DBWorker
            Get
                Return Lordaren.Data.NewInterServicesDataWorker.NewInstance
            End Get
        End Property


#End Region


    End Class

End Namespace
