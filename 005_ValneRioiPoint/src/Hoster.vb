''' <summary>
''' The process that hosts the viewer.
''' </summary>
Public Class Hoster
    ''' <summary>
    ''' Starts the player kernel again, for example after PowerPoint failed.
    ''' </summary>
    Public Sub Restart()
        myLogging.LogEvent("Restarting " & ccProgramName, EventLogEntryType.Warning)
        Application.Restart()
    End Sub
End Class

Public Class ThreadExceptionHandler
    Public Sub Application_ThreadException(ByVal sender As Object, ByVal e As System.Threading.ThreadExceptionEventArgs)
        myLogging.LogEvent("Unhandled error: " & e.Exception.Message, EventLogEntryType.Error)
    End Sub
End Class
