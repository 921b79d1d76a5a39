''' <summary>
''' LTMMLib (002) through its example caller.
''' </summary>
Public Class LTMMLibTests
    <Fact>
    Public Sub ExampleImplementsAndCallsTheTunerInterface()
        Assert.Contains("Tuned to channel 9 on input type 1", RunMono(Path.Combine(OutputFolder, "LTMMLib.Example.exe"), "9", New Dictionary(Of String, String)))
    End Sub
End Class
