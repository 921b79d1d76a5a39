''' <summary>
''' The stream layer: a window over the viewer playing the schedule's MMSChannel.
''' </summary>
Public Class frmMMS
    Public Delegate Sub PlaylistDel(ByVal Schedule As clsLocalDatabase.Schedule)

    ''' <summary>
    ''' The channel is kept outside Invoke, so IsDifferent can answer without going to the UI
    ''' thread.
    ''' </summary>
    Private _channel As String

    Public Sub MMSStart(ByVal Schedule As clsLocalDatabase.Schedule)
        _channel = Schedule.MMSChannel
        ' Invoke runs the block on the form's thread and waits for it to finish. The form's handle
        ' must already exist.
        Invoke(New MethodInvoker(Sub()
                                     Bounds = myViewer.Bounds
                                     Visible = True
                                     BringToFront()
                                     ' A new playlist with only this stream replaces the old one.
                                     wmMMS.currentPlaylist = wmMMS.newPlaylist("iPoint stream", "")
                                     wmMMS.currentPlaylist.appendItem(wmMMS.newMedia(Schedule.MMSChannel))
                                     ' Only mute follows the player's sound setting; the volume is
                                     ' not set.
                                     wmMMS.settings.mute = Not myPlayer.Player.SoundEnabled
                                     wmMMS.Ctlcontrols.play()
                                 End Sub))
        myLogging.LogEvent("[Stream] " & Schedule.Name & " plays " & Schedule.MMSChannel, EventLogEntryType.Information)
    End Sub

    Public Sub [Stop]()
        ' After Stop, any schedule that names a channel counts as different.
        _channel = Nothing
        Invoke(New MethodInvoker(Sub()
                                     wmMMS.currentPlaylist = wmMMS.newPlaylist("iPoint stream", "")
                                     Visible = False
                                 End Sub))
    End Sub

    ''' <summary>
    ''' True when the schedule names another stream than the one playing.
    ''' </summary>
    Public Function IsDifferent(ByVal Schedule As clsLocalDatabase.Schedule) As Boolean
        ' VB's string comparison treats Nothing and "" as equal, so a schedule without an
        ' MMSChannel is not different after Stop.
        Return Schedule.MMSChannel <> _channel
    End Function
End Class
