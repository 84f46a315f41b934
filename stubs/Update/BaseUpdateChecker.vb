' Stand-in for the framework's GallaTor.Update.BaseUpdateChecker: at start-up, compares the program
' published in the source (publication) folder with the installed one and, when the published one
' is newer, closes the splash and runs the update program of that folder with its config file and
' the patterns of the files the update leaves out. Its own callers are not in this project, so it
' offers one public check, CheckForUpdate.
Imports System.IO.Abstractions
Imports GallaTor.UI.Core

Namespace GallaTor.Update
    Public MustInherit Class BaseUpdateChecker

        Private ReadOnly _NomProgramme As String
        Private ReadOnly _SourceDirectory As IDirectoryInfo
        Private ReadOnly _SplashForm As IDisposable

        Protected Sub New(nomProgramme As String, sourceDirectory As IDirectoryInfo, splashForm As IDisposable)
            _NomProgramme = nomProgramme
            _SourceDirectory = sourceDirectory
            _SplashForm = splashForm
        End Sub

        Protected MustOverride ReadOnly Property UpdateProgramName As String
        Protected MustOverride ReadOnly Property UpdateConfigFileName As String
        Protected MustOverride ReadOnly Property ForceToUpdate As Boolean
        Protected MustOverride ReadOnly Property IgnorePathOrExt As IEnumerable(Of String)
        Protected MustOverride ReadOnly Property RunUpdateProg As Boolean

        ' Folder of the installed program; Nothing means the running program's own folder.
        Public Property InstallDirectory As IDirectoryInfo

        ' The program's file: the short name given, with ".exe" when it has no extension.
        Private ReadOnly Property ProgramFileName As String
            Get
                Return If(_SourceDirectory.FileSystem.Path.HasExtension(_NomProgramme), _NomProgramme, _NomProgramme & ".exe")
            End Get
        End Property

        ' True when the published program is newer (written later) than the installed one, or is
        ' not installed yet, and the update is taken: always when forced, otherwise only when the
        ' user accepts. The update program is then run and waited for, unless RunUpdateProg is False.
        Public Function CheckForUpdate() As Boolean
            Dim fs = _SourceDirectory.FileSystem
            Dim install = If(InstallDirectory, fs.DirectoryInfo.New(AppContext.BaseDirectory))
            Dim published = fs.FileInfo.New(fs.Path.Combine(_SourceDirectory.FullName, ProgramFileName))
            Dim installed = fs.FileInfo.New(fs.Path.Combine(install.FullName, ProgramFileName))

            If Not published.Exists Then Return False
            If installed.Exists AndAlso published.LastWriteTimeUtc <= installed.LastWriteTimeUtc Then Return False
            If Not ForceToUpdate AndAlso
               Not UserMessage.MessageQuestion("Mise à jour", "Une nouvelle version de " & _NomProgramme & " est disponible. Mettre à jour ?") Then
                Return False
            End If
            If Not RunUpdateProg Then Return True

            _SplashForm?.Dispose()
            Dim psi As New ProcessStartInfo(fs.Path.Combine(_SourceDirectory.FullName, UpdateProgramName)) With {
                .UseShellExecute = False,
                .WorkingDirectory = _SourceDirectory.FullName
            }
            psi.ArgumentList.Add(fs.Path.Combine(_SourceDirectory.FullName, UpdateConfigFileName))
            psi.ArgumentList.Add(_SourceDirectory.FullName)
            psi.ArgumentList.Add(install.FullName)
            For Each pattern In IgnorePathOrExt
                psi.ArgumentList.Add(pattern)
            Next
            Using updater = Process.Start(psi)
                updater.WaitForExit()
            End Using
            Return True
        End Function

    End Class
End Namespace
