Imports GallaTor
Imports GallaTor.Data
Imports Lordaren.Core.Objets

Namespace InterServices.Objets

    ''' <summary>Classe de base des objets métiers des autres applications que UnivOnline qui utilisent la base de données SIL ou Mailing.</summary>
    <Serializable(), _
     Diagnostics.DebuggerStepThrough()> _
    Public MustInherit Class NewInterServicesLordarenUpdatableDataEntity

        Inherits Lordaren.Core.Objets.BaseLordarenUpdatableDataEntity

#Region "Constructeurs"

        Protected Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' The display, add, modify and delete rules are passed to the base unchanged. This base
        ''' checks none of them.
        ''' </summary>
        Protected Sub New(ByVal regleAffichage As RegleAutorisationEntite, _
                          ByVal regleAjout As RegleAutorisationEntite, _
                          ByVal regleModification As RegleAutorisationEntite, _
                          ByVal regleSuppression As RegleAutorisationEntite)
            MyBase.New(regleAffichage, regleAjout, regleModification, regleSuppression)
        End Sub

        Protected Sub New(ByVal dRow As DataRow, _
                          ByVal rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

        ''' <summary>
        ''' The flag is forwarded unchanged. The base decides what data state the row-built entity
        ''' gets.
        ''' </summary>
        Protected Sub New(ByVal dRow As DataRow, _
                          ByVal rowPosition As Integer, _
                          ByVal bNoDatastateChangeToPersistant As Boolean)
            MyBase.New(dRow, rowPosition, bNoDatastateChangeToPersistant)
        End Sub

        ''' <summary>Constructeur pour la désérialisation</summary>
        ''' <param name="info">The SerializationInfo</param>
        ''' <param name="context">The StreamingContext</param>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region "Propriétés protégées"

        ''' <summary>
        ''' Sealed, so every derived entity saves through NewInterServicesDataWorker, the same
        ''' worker as NewBaseInterServicesLordarenUpdatableDataEntityCollection. Entities and their
        ''' collections stay on one worker type.
        ''' </summary>
        Protected NotOverridable Overrides ReadOnly Property UpdateDataWorker() As DBWorker
            Get
                Return Lordaren.Data.NewInterServicesDataWorker.NewInstance
            End Get
        End Property

#End Region

    End Class

End Namespace
