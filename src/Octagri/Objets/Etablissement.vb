#Region " Options "

Option Explicit On
Option Infer Off
Option Strict On

#End Region

#Region " Imports "

Imports Microsoft.Data.SqlClient
Imports System.Runtime.Serialization

Imports GallaTor.Objets.Core

#End Region

Namespace Octagri.Objets

    ''' <summary>
    ''' Etablissement OCTAGRI, lu en lecture seule depuis le schéma octave.
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class Etablissement
        Inherits DataEntity

#Region " Constructeurs "

        ''' <summary>
        ''' Private, so callers get an establishment only through LoadId, which passes it a row
        ''' already read by ReadData.
        ''' </summary>
        Private Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

        ''' <summary>
        ''' Deserialisation goes straight to the base class because this class declares no field of
        ''' its own.
        ''' </summary>
        Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " Implémentation de DataEntity "

        ''' <summary>Type de cet objet métier.</summary>
        Public Overrides ReadOnly Property TypeEntiteMetier As String
            Get
                Return "Etablissement OCTAGRI"
            End Get
        End Property

        ''' <summary>Identité de cet objet métier.</summary>
        Public Overrides ReadOnly Property IdentiteEntiteMetier As String
            Get
                ' The business identity is the establishment id itself, so two loads of the same
                ' EtaId report the same identity.
                Return Me.Id
            End Get
        End Property

        ''' <summary>
        ''' Only the key column EtaId is read, and it is trimmed: a padded value such as " 12 " is
        ''' stored as "12", so Id and reloads use the bare value.
        ''' </summary>
        Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As DataRow, ByVal rowPosition As Integer)
            ' A null row stops here, before any column is read.
            If dRow Is Nothing Then Throw New NullReferenceException(NameOf(dRow))
            Me.SetObjectDatabasePrimaryKeyValue(dRow.Item("EtaId").ToString.Trim)
        End Sub

        ''' <summary>Recharge les données depuis la source.</summary>
        Protected Overrides ReadOnly Property ReloadDataRow As DataRow
            Get
                ' Rereads by the current Id through ReadData, the same path LoadId uses; an empty
                ' Id gives Nothing without querying.
                Return ReadData(Me.Id)
            End Get
        End Property

#End Region

#Region " Propriétés "

        ''' <summary>Identifiant de l'établissement.</summary>
        ''' <remarks>Clé primaire.</remarks>
        Public ReadOnly Property Id As String
            Get
                ' Id is the text form of the key stored in FillEntityFromDataRow.
                Return Me.DatabasePrimaryKeyValue.ToString
            End Get
        End Property

#End Region

#Region " Fonctions d'accès aux données "

        Private Shared Function ReadData(ByVal etaId As String) As DataRow
            ' A null or empty id returns Nothing before any worker is created; a blank id such as
            ' " " is not caught here and goes to the query.
            If String.IsNullOrEmpty(etaId) Then Return Nothing
            ' The id is sent as the @EtaId parameter of the stored procedure, never joined into
            ' the command text.
            Return Data.NewInterServicesDataWorker.NewInstance.GetDataRow(CommandType.StoredProcedure, "octave.sp_get_ETABLISSEMENT_Id", New SqlParameter("@EtaId", etaId))
        End Function

        ''' <summary>Charge depuis la source de données l'établissement correspondant à l'identifiant.</summary>
        ''' <param name="etaId">Identifiant.</param>
        ''' <remarks>Retourne Nothing si l'identifiant est vide ou inconnu.</remarks>
        Public Shared Function LoadId(ByVal etaId As String) As Etablissement
            Dim row As DataRow = ReadData(etaId)
            ' A missing row, for an empty or unknown id, gives Nothing instead of an entity;
            ' otherwise the row is passed as position 1.
            Return If(row IsNot Nothing, New Etablissement(row, 1), Nothing)
        End Function

#End Region

    End Class

End Namespace
