Imports Lordaren.Core.Update
Imports Lordaren.Hosting
Imports Lordaren.Progs.Objets.Security

Public Class UpdateCheckerTests

    ''' <summary>
    ''' Wraps the real disk, so the checker sees the files that the test writes through System.IO.
    ''' </summary>
    Private Shared ReadOnly Fs As New System.IO.Abstractions.FileSystem()

    ' Stands in for CBUpdate.exe: logs its run in the source folder, then copies the source files to
    ' the install folder, keeping their times, except those matching the patterns it is given.
    Private Const UpdateScript As String = "#!/bin/bash
cfg=$1; src=$2; dst=$3; shift 3
echo ""$cfg"" >> ""$src/CBUpdate.log""
for f in ""$src""/*; do
  n=$(basename ""$f"")
  for p in ""$@""; do [[ $n == $p ]] && continue 2; done
  cp -p ""$f"" ""$dst/""
done
"

    ''' <summary>
    ''' Records its disposal, so the test can check that the checker closed the splash before the
    ''' update ran.
    ''' </summary>
    Private Class Splash
        Implements IDisposable
        Public Closed As Boolean
        Public Sub Dispose() Implements IDisposable.Dispose
            Closed = True
        End Sub
    End Class

    <Fact, Runtime.Versioning.SupportedOSPlatform("linux")>
    Public Sub NewerPublishedVersion_RunsUpdateProgram_LeavingIgnoredFilesOut()
        Dim root = Directory.CreateTempSubdirectory("upd").FullName
        Dim src = Directory.CreateDirectory(Path.Combine(root, "pub")).FullName
        Dim dst = Directory.CreateDirectory(Path.Combine(root, "app")).FullName
        File.WriteAllText(Path.Combine(src, "CBUpdate.exe"), UpdateScript)
        ' Without the owner execute bit, the script could not be started as a program.
        File.SetUnixFileMode(Path.Combine(src, "CBUpdate.exe"), UnixFileMode.UserRead Or UnixFileMode.UserWrite Or UnixFileMode.UserExecute)
        File.WriteAllText(Path.Combine(src, "CBUpdate.cfg"), "")
        ' Prog.exe and Prog.dll must reach the install folder, while the assertions below expect
        ' the other three names to be filtered out.
        For Each name In {"Prog.exe", "Prog.dll", "trace.log", "start.bat", "me.user.ini"}
            File.WriteAllText(Path.Combine(src, name), "v2")
        Next
        File.WriteAllText(Path.Combine(dst, "Prog.exe"), "v1")
        ' Backdates the installed copy so that it is a day older than the published files written
        ' just above.
        File.SetLastWriteTimeUtc(Path.Combine(dst, "Prog.exe"), DateTime.UtcNow.AddDays(-1))
        Dim ctx = ContexteExecutionBuilder.GetContexte(SiteExecProg.Test, ModeExecProg.PreProduction, False, False)
        Dim splash As New Splash()
        Dim checker As New LordarenUpdateChecker("Prog", Fs.DirectoryInfo.New(src), splash, ctx) With {
            .InstallDirectory = Fs.DirectoryInfo.New(dst)
        }

        ' Forced outside PC: no question is asked, the update program runs with the config file.
        Assert.True(checker.CheckForUpdate())
        Assert.True(splash.Closed)
        ' The script appends its first argument to the log on each run, so this one line shows a
        ' single run that received the config file path.
        Assert.Equal({Path.Combine(src, "CBUpdate.cfg")}, File.ReadAllLines(Path.Combine(src, "CBUpdate.log")))
        Assert.Equal("v2", File.ReadAllText(Path.Combine(dst, "Prog.exe")))
        Assert.True(File.Exists(Path.Combine(dst, "Prog.dll")))
        Assert.False(File.Exists(Path.Combine(dst, "trace.log")))
        Assert.False(File.Exists(Path.Combine(dst, "start.bat")))
        Assert.False(File.Exists(Path.Combine(dst, "me.user.ini")))

        ' Installed version now up to date: nothing runs again.
        Assert.False(checker.CheckForUpdate())
        ' Because cp -p keeps file times, the install folder now matches the published one, and
        ' the log still has only its first line.
        Assert.Single(File.ReadAllLines(Path.Combine(src, "CBUpdate.log")))
        Directory.Delete(root, True)
    End Sub

    <Fact>
    Public Sub MissingContext_Throws()
        ' Splash and context are both Nothing, and the test only checks that construction throws
        ' ArgumentNullException.
        Assert.Throws(Of ArgumentNullException)(Function() New LordarenUpdateChecker("Prog", Fs.DirectoryInfo.New(Path.GetTempPath()), Nothing, Nothing))
    End Sub

End Class
