''' <summary>
''' The launcher (003) run as its users run it, from a folder of its own.
''' </summary>
Public Class LauncherTests
    <Fact>
    Public Sub LaunchMovesUpgradesWaitsAndStartsKernelWithItsArgument()
        Dim home As String = NewTempFolder()
        Dim folder As String = NewTempFolder()
        For Each name As String In {"iPointPlayer.exe", "ValneRio.IPoint.dll"}
            File.Copy(Path.Combine(OutputFolder, name), Path.Combine(folder, name))
        Next
        ' Every <value>0</value> of the shipped App.config becomes 2. The timing assert below
        ' counts on this giving a 2-second StartupDelay.
        File.WriteAllText(Path.Combine(folder, "iPointPlayer.exe.config"), File.ReadAllText(Path.Combine(RepoRoot, "003_ValneRioIPoint", "src", "App.config")).Replace("<value>0</value>", "<value>2</value>"))
        ' The kernel here is a shell script that writes its arguments to kernel.txt, so the test
        ' can see what the launcher passed on.
        File.WriteAllText(Path.Combine(folder, "PlayerKernel.EXE"), "#!/bin/sh" & vbLf & "echo ""$@"" > """ & folder & "/kernel.txt""" & vbLf)
        Process.Start("chmod", "+x """ & Path.Combine(folder, "PlayerKernel.EXE") & """").WaitForExit()
        ' On Mono the application-data folder lies under $HOME/.config, and HOME is set to the
        ' temporary home for the run, so the launcher finds this Upgrade folder.
        Dim upgrade As String = Path.Combine(home, ".config", "ValneRio", "iPoint Enterprise Edition", "iPoint Player", "Upgrade")
        Directory.CreateDirectory(Path.Combine(upgrade, "skins"))
        File.WriteAllText(Path.Combine(upgrade, "new.txt"), "new")
        File.WriteAllText(Path.Combine(upgrade, "changed.txt"), "changed")
        File.WriteAllText(Path.Combine(upgrade, "skins", "blue.txt"), "blue")
        File.WriteAllText(Path.Combine(folder, "changed.txt"), "old")
        ' An old write time makes the upgrade's changed.txt the newer copy, which must replace
        ' this one.
        File.SetLastWriteTimeUtc(Path.Combine(folder, "changed.txt"), #1/1/2020#)
        Dim events As String = Path.Combine(home, "events")

        Dim watch As Stopwatch = Stopwatch.StartNew
        RunMono(Path.Combine(folder, "iPointPlayer.exe"), "screensaver", New Dictionary(Of String, String) From {{"HOME", home}, {"MONO_EVENTLOG_TYPE", "local:" & events}})

        ' At least 3 seconds: the 2-second delay plus a start pause of one to two seconds.
        Assert.True(watch.Elapsed.TotalSeconds >= 3, "StartupDelay of 2 s after the 1-2 s start pause")
        Assert.Equal("new", File.ReadAllText(Path.Combine(folder, "new.txt")))
        Assert.Equal("changed", File.ReadAllText(Path.Combine(folder, "changed.txt")))
        Assert.Equal("blue", File.ReadAllText(Path.Combine(folder, "skins", "blue.txt")))
        ' Upgrade files are moved, not copied, so none is left, though empty folders may stay.
        Assert.Empty(Directory.GetFiles(upgrade, "*", SearchOption.AllDirectories))
        Dim logged As String = String.Join("", Directory.GetFiles(events, "*.log", SearchOption.AllDirectories).Select(Function(f) File.ReadAllText(f)))
        Assert.Contains("Starting iPoint Player", logged)
        Assert.Contains("Starting player kernel.", logged)
        ' The kernel script may finish after the launcher returns, so this polls up to 50 times at
        ' 100 ms, five seconds in all.
        For i As Integer = 1 To 50
            If File.Exists(Path.Combine(folder, "kernel.txt")) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.Equal("screensaver", File.ReadAllText(Path.Combine(folder, "kernel.txt")).Trim)
    End Sub
End Class
