''' <summary>
''' The player kernel's logging (debug log and event log through the shared library), its config
''' file, and the usage log: each layer's start and stop, written to
''' ApplicationData\ValneRio\(program) usage.log and sent to the server.
''' </summary>
Public Class clsLogging
    Private ReadOnly _usage As New Dictionary(Of Server.AssignmentType, Tuple(Of String, String, DateTime))

    Public Sub LogDebug(ByVal msg As String)
        Try
            modLogging.LogDebug(msg)
        Catch
        End Try
    End Sub

    Public Sub LogEvent(ByVal msg As String, ByVal EventType As EventLogEntryType)
        LogDebug(msg)
        Try
            WriteToEventLog(msg, ccProgramName, EventType, ccEventLogName)
        Catch
        End Try
    End Sub

    Public Function GetConfigFileSetting(ByVal ConfigFile As String, ByVal Key As String) As String
        Return modConfigFile.GetConfigFileSetting(ConfigFile, Key)
    End Function

    Public Sub SaveConfigFileSetting(ByVal ConfigFile As String, ByVal Key As String, ByVal Value As String)
        modConfigFile.SaveConfigFileSetting(ConfigFile, Key, Value)
    End Sub

    ''' <summary>
    ''' A start on a layer that is still recorded as running ends that usage first.
    ''' </summary>
    Public Sub UsageStart(ByVal Name As String, ByVal AssignmentType As Server.AssignmentType, ByVal Description As String)
        UsageStop(AssignmentType)
        SyncLock _usage
            _usage(AssignmentType) = Tuple.Create(Name, Description, Now)
        End SyncLock
    End Sub

    Public Sub UsageStop(ByVal AssignmentType As Server.AssignmentType)
        Dim usage As Tuple(Of String, String, DateTime) = Nothing
        SyncLock _usage
            If Not _usage.TryGetValue(AssignmentType, usage) Then Exit Sub
            _usage.Remove(AssignmentType)
            Try
                Dim folder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "ValneRio")
                Directory.CreateDirectory(folder)
                File.AppendAllText(Path.Combine(folder, ccProgramName & " usage.log"), String.Join(vbTab, usage.Item3.ToString("s"), Now.ToString("s"), AssignmentType.ToString, usage.Item1, usage.Item2) & Environment.NewLine)
            Catch ex As Exception
                LogDebug("Usage log: " & ex.Message)
            End Try
        End SyncLock
        If myServer IsNot Nothing Then myServer.AddUsage(usage.Item1, AssignmentType, usage.Item2, usage.Item3, Now)
    End Sub
End Class
