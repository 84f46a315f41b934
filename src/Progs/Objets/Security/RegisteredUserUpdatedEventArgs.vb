Imports GallaTor.Objets.Core

Namespace Progs.Objets.Security

''' <summary>
''' Contient des informations sur la modification d'un utilisateur
''' </summary>
''' <remarks>
''' Définition du changement d'un seul utilisateur
''' </remarks>
<DebuggerStepThrough()>
Public NotInheritable Class RegisteredUserUpdatedEventArgs
	Inherits EventArgs

#Region " Constructeur "

	''' <summary>
	''' Both values are stored as given, with no null check, and cannot change after construction.
	''' </summary>
	Public Sub New(ByVal current As RegisteredUser, ByVal action As ActionRealiseSurObjet)
		_CurrentUser = current
		_Action = action

	End Sub

#End Region

	Public ReadOnly Property CurrentUser() As RegisteredUser
		Get
			Return _CurrentUser
		End Get
	End Property
	Private _CurrentUser As RegisteredUser

	Public ReadOnly Property Action() As ActionRealiseSurObjet
		Get
			Return _Action
		End Get
	End Property
	Private _Action As ActionRealiseSurObjet

End Class

End Namespace
