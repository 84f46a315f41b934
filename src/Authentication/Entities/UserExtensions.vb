Imports Lordaren.Authentication.Entities
Imports Lordaren.InterServices.Objets

Namespace Authentication.Entities

	''' <summary>
	''' Classe de m�thodes d'extensions pour les objets de type Users.
	''' </summary>
	Public Module UserExtensions

		''' <summary>
		''' Donne l'organisme auquel appartient l'utilisateur
		''' </summary>
		''' <param name="user">L'instance de l'objet utilisateur</param>
		''' <returns>Une instance d'objet d'organisme</returns>
		<Runtime.CompilerServices.Extension()> _
		Public Function GiveOrganisme(ByVal user As User) As Organisme

			' A missing user yields Nothing here, while GiveAllowedOrganismes returns an empty
			' collection for the same case.
			If (user Is Nothing) Then
				Return Nothing
			End If

			Return Organisme.GetOrganisme(user.CdOrganisme)

		End Function

		''' <summary>
		''' Donne les organismes autoris�s pour l'utilisateur
		''' </summary>
		''' <param name="user">L'instance de l'objet utilisateur</param>
		''' <returns>Une collection d'objets de type d'organisme</returns>
		<Runtime.CompilerServices.Extension()> _
		Public Function GiveAllowedOrganismes(ByVal user As User) As OrganismeCollection

			If (user Is Nothing) Then
				Return OrganismeCollection.NewInstance()
			End If

			' Both Nothing and "" give an empty collection, never Nothing.
			If (String.IsNullOrEmpty(user.AllowedOrganismes) = True) Then
				Return OrganismeCollection.NewInstance()
			End If

			Dim itemsList As New List(Of Organisme)()

			'Construction de la liste des Organismes autoris�s
			Dim itemsArray As String() = user.AllowedOrganismes.Split(";", StringSplitOptions.None)
			' StringSplitOptions.None keeps empty and duplicate entries. For example, "A;B;" makes
			' three lookups, the last one with "", and each result is added unfiltered.
			For Each item In itemsArray
				itemsList.Add(Organisme.GetOrganisme(item))
			Next

			Return OrganismeCollection.NewInstance(itemsList)

		End Function

	End Module
End Namespace
