' Configures the shared update-check logic in BaseUpdateChecker for this program. It names the
' updater executable and its config file, lists file patterns to leave alone, always asks for the
' updater to run, and forces the update unless the current execution site is PC. The execution
' context is stored only to answer that last question.
Imports System.IO.Abstractions

Imports GallaTor.Update

Imports Lordaren.Hosting
Imports Lordaren.Progs.Objets.Security

Namespace Core.Update

    ''' <summary>
    ''' Checker pour les mises � jour Lordaren.
    ''' </summary>
    Public NotInheritable Class LordarenUpdateChecker
        Inherits BaseUpdateChecker

        Private ReadOnly _Context As ContexteExecution

        ''' <summary>
        ''' New.
        ''' </summary>
        ''' <param name="nomProgramme">Nom court du programme � v�rifier.</param>
        ''' <param name="sourceDirectory">R�pertoire source pour v�rifier la pr�sence de MAJ.</param>
        ''' <param name="context">Contexte d'ex�cution courant.</param>
        Public Sub New(ByVal nomProgramme As String,
                       ByVal sourceDirectory As IDirectoryInfo,
                       ByVal splashForm As IDisposable,
                       ByVal context As ContexteExecution)

            MyBase.New(nomProgramme, sourceDirectory, splashForm)

            ' The base constructor runs first, so a null context is rejected only after the base
            ' is built. This check makes the failure happen here rather than later in
            ' ForceToUpdate.
            ArgumentNullException.ThrowIfNull(context, NameOf(context))
            _Context = context

        End Sub

        Protected Overrides ReadOnly Property UpdateProgramName As String
            Get
                Return "CBUpdate.exe"
            End Get
        End Property

        Protected Overrides ReadOnly Property UpdateConfigFileName As String
            Get
                Return "CBUpdate.cfg"
            End Get
        End Property

        Protected Overrides ReadOnly Property ForceToUpdate As Boolean
            Get
                Return _Context.Site <> SiteExecProg.PC
            End Get
        End Property

        Protected Overrides ReadOnly Property IgnorePathOrExt As IEnumerable(Of String)
            Get
                ' A new list is built on each read, so a caller that changes it cannot affect
                ' later reads.
                Return New List(Of String) From
                       {
                            "*.log", "*.bat", "*.user.ini"
                       }
            End Get
        End Property

        Protected Overrides ReadOnly Property RunUpdateProg As Boolean
            Get
                Return True
            End Get
        End Property

    End Class

End Namespace
