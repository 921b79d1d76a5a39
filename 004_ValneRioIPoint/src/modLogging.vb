''' <summary>
''' Event log and debug log shared by the server, the licence tool, the launcher and the player.
''' </summary>
Public Module modLogging
    ''' <summary>
    ''' The guid of the system user that general error mails are addressed to.
    ''' </summary>
    Public _SystemGuid As String = Guid.Empty.ToString
    Private ReadOnly _debugLock As New Object

    Public Sub WriteToEventLog(ByVal Entry As String, ByVal AppName As String, ByVal EventType As EventLogEntryType, ByVal LogName As String)
        If Not EventLog.SourceExists(AppName) Then EventLog.CreateEventSource(AppName, LogName)
        EventLog.WriteEntry(AppName, Entry, EventType)
    End Sub

    ''' <summary>
    ''' Appends a time-stamped line to ApplicationData\ValneRio\(program).log.
    ''' </summary>
    Public Sub LogDebug(ByVal msg As String)
        Dim folder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "ValneRio")
        SyncLock _debugLock
            Directory.CreateDirectory(folder)
            File.AppendAllText(Path.Combine(folder, Path.GetFileNameWithoutExtension(AppDomain.CurrentDomain.FriendlyName) & ".log"), Now.ToString("yyyy-MM-dd HH:mm:ss.fff") & " " & msg & Environment.NewLine)
        End SyncLock
    End Sub
End Module
