''' <summary>
''' The TV layer: a window over the viewer showing the tuner on the schedule's channel.
''' </summary>
Public Class frmTV
    Public Delegate Sub StartDel(ByVal Schedule As clsLocalDatabase.Schedule)
    Public Delegate Sub PlaylistDel(ByVal Schedule As clsLocalDatabase.Schedule)

    ''' <summary>
    ''' Set once the TV shows its channel; only a ready TV follows a changed schedule.
    ''' </summary>
    Public Ready As Boolean
    Public Volume As Integer
    Private _channel As Integer = -1

    Private ReadOnly Property Tuner() As LTMMLib.IltmmTVTuner
        Get
            Return Pptv1
        End Get
    End Property

    Public Sub Start(ByVal Schedule As clsLocalDatabase.Schedule)
        Invoke(New MethodInvoker(Sub()
                                     Bounds = myViewer.Bounds
                                     Visible = True
                                     BringToFront()
                                 End Sub))
        Playlist(Schedule)
        Ready = True
    End Sub

    ''' <summary>
    ''' Tunes to the schedule's channel when it is not the one shown.
    ''' </summary>
    Public Sub Playlist(ByVal Schedule As clsLocalDatabase.Schedule)
        If Schedule.TVChannel = _channel Then Exit Sub
        _channel = Schedule.TVChannel
        Invoke(New MethodInvoker(Sub() Tuner.SetChannel(_channel, -1, -1)))
        myLogging.LogEvent("[TV] " & Schedule.Name & " on channel " & _channel, EventLogEntryType.Information)
    End Sub

    Public Sub [Stop]()
        Ready = False
        _channel = -1
        Invoke(New MethodInvoker(Sub() Visible = False))
    End Sub
End Class
