Imports ValneRio.IPoint

''' <summary>
''' modFunctions (004): LogEvent, MappedName and QuoteSafe.
''' </summary>
Public Class FunctionsTests
    Private ReadOnly EventLogFolder As String = NewTempFolder()

    Public Sub New()
        ' Runs before each test and points Mono's event log at a folder of plain log files, so
        ' EventLogText can search what reached the event log.
        Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" & EventLogFolder)
    End Sub

    Private Function EventLogText() As String
        ' Joins every .log file under that folder, at any depth, into one string.
        Return String.Join("", Directory.GetFiles(EventLogFolder, "*.log", SearchOption.AllDirectories).Select(Function(f) File.ReadAllText(f)))
    End Function

    Private Function DebugLogText() As String
        ' The debug log lies in a subfolder of the application-data folder and is named after the
        ' running process, so it holds messages from every test run in this process.
        Return File.ReadAllText(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "ValneRio", Path.GetFileNameWithoutExtension(AppDomain.CurrentDomain.FriendlyName) & ".log"))
    End Function

    <Fact>
    Public Sub LogEventReachesEveryLogAndMailsOnlyWhenAsked()
        Dim notified As New List(Of String)
        Dim mailed As New List(Of String)
        Dim server As New Server
        AddHandler _notify.MessageLogged, Sub(client, type, message) notified.Add(type.ToString & " " & message)
        AddHandler server.Received, Sub(message) mailed.Add(message)
        ' A fresh GUID makes each message unique, so text left in the shared logs by earlier runs
        ' cannot satisfy the asserts.
        Dim first As String = "First " & Guid.NewGuid.ToString
        Dim second As String = "Second " & Guid.NewGuid.ToString

        LogEvent(first, EventLogEntryType.Error, True, server)
        LogEvent(second, EventLogEntryType.Warning, False, False, server)

        ' Only entries with a hyphen are compared. The GUID gives both messages one, so anything
        ' else logged meanwhile is left out.
        Assert.Equal({"Error " & first, "Warning " & second}, notified.Where(Function(n) n.Contains("-")))
        Assert.Equal({"Mail to " & _SystemGuid & ": " & first}, mailed)
        Assert.Contains(first, EventLogText)
        Assert.DoesNotContain(second, EventLogText)
        Assert.Contains(first, DebugLogText)
        Assert.Contains(second, DebugLogText)
    End Sub

    <Fact>
    Public Sub MappedNameReplacesMappedDriveLetters()
        MappedDrives.Add("\\fileserver\media", "M")
        ' With M mapped to the share, M:\clips\a.mp4 becomes \\fileserver\media\clips\a.mp4. An
        ' unmapped N: path, a bare M: and an empty string come back unchanged.
        Assert.Equal("\\fileserver\media\clips\a.mp4", MappedName("M:\clips\a.mp4"))
        Assert.Equal("N:\clips\a.mp4", MappedName("N:\clips\a.mp4"))
        Assert.Equal("M:", MappedName("M:"))
        Assert.Equal("", MappedName(""))
    End Sub

    <Fact>
    Public Sub QuoteSafeDoublesQuotes()
        Assert.Equal("it''s ''here''", QuoteSafe("it's 'here'"))
    End Sub
End Class
