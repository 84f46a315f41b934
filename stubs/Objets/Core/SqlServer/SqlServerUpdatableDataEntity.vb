' Stand-in for the framework's GallaTor.Objets.Core.SqlServer.SqlServerUpdatableDataEntity: an
' entity that saves itself. SaveToDatabase validates first (OnValidating), then runs
' InternalSaveEntityToDatabase with the mode of the entity's state: "I" added, "U" modified.
Imports System.Data.Common
Imports System.Runtime.Serialization
Imports GallaTor.Data
Imports GallaTor.UI.Core

Namespace GallaTor.Objets.Core.SqlServer
    <Serializable>
    Public MustInherit Class SqlServerUpdatableDataEntity
        Inherits DataEntity

        Protected Sub New()
        End Sub

        Protected Sub New(dRow As DataRow, rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

        Protected Sub New(dRow As DataRow, rowPosition As Integer, bNoDatastateChangeToPersistant As Boolean)
            MyBase.New(dRow, rowPosition, bNoDatastateChangeToPersistant)
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>The worker the entity saves through.</summary>
        Protected MustOverride ReadOnly Property UpdateDataWorker As DBWorker

        Protected ReadOnly Property WarnTitleSaisieIncomplete As String
            Get
                Return "Saisie incomplète"
            End Get
        End Property

        Protected ReadOnly Property WarnTitleSaisieIncoherente As String
            Get
                Return "Saisie incohérente"
            End Get
        End Property

        ''' <summary>Validates, then saves the entity as its state says; False when nothing was saved.</summary>
        Public Function SaveToDatabase() As Boolean
            Dim e As New ValidatingEventArgs()
            OnValidating(e)
            If Not e.Validated Then Return False
            Select Case DataState
                Case DataState.Added : Return InternalSaveEntityToDatabase("I")
                Case DataState.Modified : Return InternalSaveEntityToDatabase("U")
                Case Else : Return True
            End Select
        End Function

        Protected Overridable Sub OnValidating(e As ValidatingEventArgs)
        End Sub

        ''' <summary>An entity that names no save procedure cannot be saved.</summary>
        Protected Overridable Function InternalSaveEntityToDatabase(mode As String) As Boolean
            ThrowNoSaveToDatabaseSupportException()
            Return False
        End Function

        Protected Function ExecuteNonQuery(commandType As CommandType, commandText As String, ParamArray parameters As DbParameter()) As QueryResult
            Return UpdateDataWorker.ExecuteNonQuery(commandType, commandText, parameters)
        End Function

        ''' <summary>Applies a save's outcome: on success the entity is persistent again; a failure is shown.</summary>
        Protected Function ProcessEntityWithUpdateResults(result As QueryResult) As Boolean
            If result.Success Then
                DataState = DataState.Persistant
            Else
                UserMessage.MessageCritical(TypeEntiteMetier, result.ErrorMessage)
            End If
            Return result.Success
        End Function

        ''' <summary>A parameter value: Nothing and the default date become DBNull.</summary>
        Protected Function FillParameter(value As Object) As Object
            If value Is Nothing Then Return DBNull.Value
            If TypeOf value Is Date AndAlso CDate(value) = Date.MinValue Then Return DBNull.Value
            If TypeOf value Is DateOnly AndAlso DirectCast(value, DateOnly) = DateOnly.MinValue Then Return DBNull.Value
            Return value
        End Function

    End Class
End Namespace
