Imports Lordaren.ComptaMuse.Objets
Imports Lordaren.Core.Data
Imports Lordaren.Progs.Objets.Security
Imports GallaTor.Data
Imports GallaTor.Extensions

Namespace ComptaMuse.Data

	''' <summary>
	''' Objet de donn�es vers la base Oracle de la Comptabilit�.
	''' </summary>
	Public NotInheritable Class ComptaMuseDataWorker
		Inherits LordarenOracleWorker

		''' <summary>
		''' D�clare le dictionnaire qui contiendra les diff�rentes instances de l'objet <see cref="ComptaMuseDataWorker" />
		''' selon le type de comptabilit�.
		''' </summary>
		Private Shared _DicInstance As Dictionary(Of TypeComptaMuse, DBWorker)

		''' <summary>
		''' D�clare le dictionnaire qui contiendra les diff�rentes instances de l'objet <see cref="ComptaMuseDataWorker" />
		''' lors d'une connexion manuelle.
		''' </summary>
		Private Shared _DicInstanceManuelle As Dictionary(Of String, DBWorker)

		''' <summary>
		''' D�clare l'objet qui servira de thread-lock
		''' </summary>
		Private Shared ReadOnly _Mylock As New Object()

		''' <summary>
		''' Instancie un objet de type <see cref="ComptaMuseDataWorker" />.
		''' </summary>
		''' <param name="sCnxString">Cha�ne de connexion vers la base de donn�es Oracle de MUSE.</param>
		''' <param name="sDatabaseName">Le nom de la base de donn�es Oracle de MUSE.</param>
		''' <param name="schema">Le sch�ma � utiliser sur la base de donn�es</param>
		Private Sub New(ByVal sCnxString As String, ByVal sDatabaseName As String, ByVal schema As String)

			' Private, so instances come only from the NewInstance overloads, which cache them.
			MyBase.New(sCnxString, sDatabaseName, schema)

		End Sub

		''' <summary>
		''' No property name is given for the database version. The update date below is treated the
		''' same way.
		''' </summary>
		Protected Overrides Function FindDatabaseVersionPropertyName() As String
			Return String.Empty
		End Function

		Protected Overrides Function FindDatabaseUpdateDatePropertyName() As String
			Return String.Empty
		End Function

		''' <summary>
		''' Instancie un objet de type <see cref="ComptaMuseDataWorker" />.
		''' </summary>
		''' <param name="serveur">Le nom du serveur o� s'ex�cute la base de donn�es Oracle de MUSE.</param>
		''' <param name="service">Le nom du service de connexion � la base de donn�es Oracle de MUSE.</param>
		''' <param name="userId">Le nom d'utilisateur qui se connecte � la base de donn�es Oracle de MUSE.</param>
		''' <param name="password">Le mot de passe utilis� pour se connecter � la base de donn�es Oracle de MUSE.</param>
		''' <param name="databaseName">Le nom de la base de donn�es Oracle de MUSE.</param>
		''' <returns>Une instance de l'objet <see cref="ComptaMuseDataWorker" />.</returns>
		Public Shared Function NewInstance(ByVal serveur As String, ByVal service As String, ByVal userId As String,
										   ByVal password As String, ByVal databaseName As String,
										   ByVal schema As String) As ComptaMuseDataWorker

			' One lock guards both the lazy creation of the dictionary and the lookup-or-add, so
			' concurrent callers with the same parameters receive the same worker.
			SyncLock (_Mylock)
				If (_DicInstanceManuelle Is Nothing) Then
					_DicInstanceManuelle = New Dictionary(Of String, DBWorker)()
				End If

				' The whole connection string is the cache key, so any difference in server,
				' service, user or password creates a separate worker. databaseName and schema are
				' not part of the key, so a later call with other values for them returns the
				' first worker unchanged.
				Dim key As String = "Data Source=(DESCRIPTION=(ADDRESS=(PROTOCOL=TCP)(HOST=" & serveur & ")(PORT=1521))(CONNECT_DATA=(SERVICE_NAME=" & service & ")));" & "User Id=" & userId & ";Password=" & password & ";"

				If (_DicInstanceManuelle.ContainsKey(key) = False OrElse _DicInstanceManuelle(key) Is Nothing) Then
					_DicInstanceManuelle.Add(key, New ComptaMuseDataWorker(key, databaseName, schema))
				End If

				Return CType(_DicInstanceManuelle(key), ComptaMuseDataWorker)
			End SyncLock

		End Function

		''' <summary>
		''' Instancie un objet de type <see cref="ComptaMuseDataWorker" /> selon un type donn�.
		''' </summary>
		''' <param name="typeCompta">Le type de comptabilit� MUSE. Obligatoirement une valeur de type <see cref="TypeComptaMuse" />.</param>
		''' <returns>Une instance de l'objet <see cref="ComptaMuseDataWorker" /> selon le type recherch�.</returns>
		''' <exception cref="NotSupportedException">
		''' L'impl�mentation actuelle de l'objet <see cref="ComptaMuseDataWorker" /> ne supporte pas l'instanciation de la comptabilit� <paramref name="typeCompta" />.
		''' </exception>
		''' <exception cref="InvalidOperationException">
		''' Le type de comptabilit� MUSE, donn� par <paramref name="typeCompta" />, n'est pas reconnu et ne permet pas l'int�gration des objets dans ORACLE.
		''' </exception>
		Public Shared Function NewInstance(ByVal typeCompta As TypeComptaMuse) As ComptaMuseDataWorker
			' This is the same lock as the manual overload, so both caches are read and filled
			' under one lock.
			SyncLock (_Mylock)

				If (_DicInstance Is Nothing) Then
					_DicInstance = New Dictionary(Of TypeComptaMuse, DBWorker)()
				End If

				' The context is checked before the cache, so even an already cached type throws
				' while the context is not initialised.
				Dim contexteCourant As ContexteExecution = Contexte

				If (contexteCourant Is Nothing) Then
					Throw New InvalidOperationException("Le contexte d'execution n'est pas initialis�, ce qui emp�che la connexion � une base de donn�es MUSE.")
				End If

				If (_DicInstance.ContainsKey(typeCompta) = False OrElse _DicInstance(typeCompta) Is Nothing) Then

					Dim connectionString As String
					Dim schema As String

					Select Case typeCompta

						Case TypeComptaMuse.CA67
							Throw New NotSupportedException(
								"Le type de comptabilit� 'CA67' n'est pas pris en charge actuellement, il n'est donc pas possible d'initialiser l'objet <ComptaMuseDataWorker>!")

						Case TypeComptaMuse.CA67Archive
							Throw New NotSupportedException(
								"Le type de comptabilit� 'CA67Archive' n'est pas pris en charge actuellement, il n'est donc pas possible d'initialiser l'objet <ComptaMuseDataWorker>!")

						Case TypeComptaMuse.Cra
							Throw New NotSupportedException(
								"Le type de comptabilit� 'Cra' n'est pas pris en charge actuellement, il n'est donc pas possible d'initialiser l'objet <ComptaMuseDataWorker>!")

						' Only Caia builds a worker; every other branch throws, so this cache
						' never holds any other type. The server name and port are read from the
						' context only on this first creation, and later changes to the context do
						' not reach the cached worker.
						Case TypeComptaMuse.Caia
							connectionString = "Data Source=(DESCRIPTION=(ADDRESS=(PROTOCOL=TCP)(HOST={0})(PORT={1}))(CONNECT_DATA=(SERVICE_NAME={2})));".ToFormatInvariant(
								contexteCourant.MuseServeurGE.ServerNameOrIp,
								contexteCourant.MuseServeurGE.ServerPort,
								"bacmre44")
							connectionString &= "User Id=muse42_VISUAL;Password=YOUR_PASSWORD;"

							schema = "muse42"

							_DicInstance.Add(
								typeCompta,
								New ComptaMuseDataWorker(connectionString, "bacmre44", schema))


						Case TypeComptaMuse.CraArchive
							Throw New NotSupportedException(
								"Le type de comptabilit� 'CraArchive' n'est pas pris en charge actuellement, il n'est donc pas possible d'initialiser l'objet <ComptaMuseDataWorker>!")

						Case TypeComptaMuse.Cara
							Throw New NotSupportedException(
								"Le type de comptabilit� 'Cara' n'est pas pris en charge actuellement, il n'est donc pas possible d'initialiser l'objet <ComptaMuseDataWorker>!")

						' Known but unsupported types throw NotSupportedException. Undefined or
						' invalid values throw InvalidOperationException instead.
						Case TypeComptaMuse.NonDefini
							Throw New InvalidOperationException("Le type de comptabilit� n'�tant pas d�fini, il n'est pas possible d'initialiser l'objet <ComptaMuseDataWorker>!")

						Case TypeComptaMuse.CaraArchive
							Throw New NotSupportedException(
								"Le type de comptabilit� 'CaraArchive' n'est pas pris en charge actuellement, il n'est donc pas possible d'initialiser l'objet <ComptaMuseDataWorker>!")

						Case TypeComptaMuse.CaiaArchive
							Throw New NotSupportedException(
								"Le type de comptabilit� 'CaiaArchive' n'est pas pris en charge actuellement, il n'est donc pas possible d'initialiser l'objet <ComptaMuseDataWorker>!")

						' Manual connections must go through the overload that takes a server and
						' credentials.
						Case TypeComptaMuse.ModeManuel
							Throw New InvalidOperationException(
								"Le type de comptabilit� 'ModeManuel' n'est pas valide pour initialiser l'objet <ComptaMuseDataWorker>!")

						' Also catches numeric values cast to TypeComptaMuse that match no member.
						Case Else
							Throw New InvalidOperationException(
								"Le type de comptabilit� n'�tant pas d�fini, il n'est pas possible d'initialiser l'objet <ComptaMuseDataWorker>!")

					End Select

				End If

				' The cast holds because only ComptaMuseDataWorker instances are ever added to
				' this dictionary.
				Return CType(_DicInstance(typeCompta), ComptaMuseDataWorker)

			End SyncLock
		End Function

	End Class

End Namespace
