''' <summary>
''' Paths and programs the tests share.
''' </summary>
Module TestFiles
    Public ReadOnly OutputFolder As String = Path.GetDirectoryName(New Uri(GetType(TestFiles).Assembly.CodeBase).LocalPath)

    Public Function RepoRoot() As String
        Dim folder As String = OutputFolder
        Do Until File.Exists(Path.Combine(folder, "ValneRio.sln"))
            folder = Path.GetDirectoryName(folder)
        Loop
        Return folder
    End Function

    Public Function NewTempFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "valnerio-tests", Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>
    ''' Runs a program of the suite under Mono and returns its console output.
    ''' </summary>
    Public Function RunMono(ByVal exe As String, ByVal args As String, ByVal environment As Dictionary(Of String, String), Optional ByVal timeoutSeconds As Integer = 60) As String
        Dim info As New ProcessStartInfo("mono", """" & exe & """ " & args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        For Each pair In environment
            info.EnvironmentVariables(pair.Key) = pair.Value
        Next
        Using p As Process = Process.Start(info)
            Dim output As String = p.StandardOutput.ReadToEnd & p.StandardError.ReadToEnd
            Assert.True(p.WaitForExit(timeoutSeconds * 1000), exe & " did not end")
            Return output
        End Using
    End Function

    ''' <summary>
    ''' Shows a form; every other form that opens meanwhile (a dialog or message box) is handed to
    ''' onDialog, which answers it.
    ''' </summary>
    Public Sub ShowAnswering(ByVal form As Form, ByVal onDialog As Action(Of Form))
        Using timer As New Timer With {.Interval = 200}
            AddHandler timer.Tick, Sub()
                                       For Each open As Form In Application.OpenForms.Cast(Of Form).ToList
                                           If open IsNot form AndAlso open.Visible Then onDialog(open)
                                       Next
                                   End Sub
            timer.Start()
            form.Show()
        End Using
    End Sub
End Module
