#Region " Options "

Option Explicit On
Option Infer Off
Option Strict On

#End Region

#Region " Imports "

Imports Lordaren.Data

#End Region

Namespace Octagri.Objets

    ''' <summary>
    ''' Acteur (utilisateur) OCTAGRI. Les acteurs sont lus une fois depuis le schéma octave, puis
    ''' retrouvés par leur code.
    ''' </summary>
    Public NotInheritable Class Acteur

#Region " Champs "

        Private Shared ReadOnly _Verrou As New Object
        Private Shared _Acteurs As Dictionary(Of String, Acteur)

        Private ReadOnly _NomPrenom As String

#End Region

#Region " Constructeurs "

        Private Sub New(dRow As DataRow)
            _NomPrenom = String.Join(" ", dRow.Item("ActNom").ToString.Trim, dRow.Item("ActPrenom").ToString.Trim).Trim
        End Sub

#End Region

#Region " Propriétés "

        ''' <summary>Nom et prénom de l'acteur.</summary>
        Public ReadOnly Property NomPrenom As String
            Get
                Return _NomPrenom
            End Get
        End Property

#End Region

#Region " Fonctions d'accès aux données "

        ''' <summary>Renvoie l'acteur OCTAGRI de ce code.</summary>
        ''' <param name="code">Code de l'acteur (ActId).</param>
        ''' <remarks>Retourne Nothing pour un code vide ou inconnu.</remarks>
        Public Shared Function GetActeur(code As String) As Acteur
            If String.IsNullOrEmpty(code) Then Return Nothing
            Dim acteur As Acteur = Nothing
            Return If(Acteurs.TryGetValue(code, acteur), acteur, Nothing)
        End Function

        ''' <summary>
        ''' Tous les acteurs, lus à la première demande. Une lecture en échec n'est pas gardée, et la
        ''' demande suivante relit la table.
        ''' </summary>
        Private Shared ReadOnly Property Acteurs As Dictionary(Of String, Acteur)
            Get
                SyncLock _Verrou
                    If _Acteurs Is Nothing Then
                        Dim dTable As DataTable = NewInterServicesDataWorker.NewInstance.GetDataTable(Nothing, CommandType.StoredProcedure, "octave.sp_getcol_ACTEUR")
                        If dTable Is Nothing Then Return New Dictionary(Of String, Acteur)
                        _Acteurs = New Dictionary(Of String, Acteur)(StringComparer.OrdinalIgnoreCase)
                        For Each dRow As DataRow In dTable.Rows
                            _Acteurs(dRow.Item("ActId").ToString.Trim) = New Acteur(dRow)
                        Next
                    End If
                    Return _Acteurs
                End SyncLock
            End Get
        End Property

#End Region

    End Class

End Namespace
