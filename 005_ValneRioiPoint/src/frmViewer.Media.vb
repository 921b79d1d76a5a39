' Drives the viewer form's media output. It closes open PowerPoint presentations with retries,
' shows still images in a picture box, and plays video and audio through two Windows Media Player
' controls. Each start method records the local file against its remote name in a per-player
' Hashtable, and the play-state workers look that name up again by the player's current source URL
' when they report status to the server. Play-state and error events pass their work to
' short-lived background threads, which start a NextItemThread to advance the video or audio
' assignment. Clear and Stop methods reset both the name table and the player's playlist, and
' AudioReset reapplies mute and volume to every output.
Imports System.Threading
Imports Microsoft.Office.Core

Partial Public Class frmViewer
    Inherits System.Windows.Forms.Form

#Region "Declarations"

    ''' <summary>
    ''' Maps a video's local file path to its remote file name. VideoStart fills it, VideoClear and
    ''' VideoStop replace it, and the video state workers read it by the player's source URL.
    ''' </summary>
    Private _htVideoNameList As Hashtable
    ''' <summary>
    ''' Maps an audio file's local path to its remote name. AudioStart fills it, AudioClear and
    ''' AudioStop replace it, and AudioStatePlaying and AudioStateNextItem look it up by wmAudio's
    ''' source URL.
    ''' </summary>
    Private _htAudioNameList As Hashtable

    ''' <summary>
    ''' Video output control. Its PlayStateChange and ErrorEvent handlers below decide when the next
    ''' video item is requested.
    ''' </summary>
    Friend WithEvents VideoPlayer As AxWMPLib.AxWindowsMediaPlayer
    Friend WithEvents wmAudio As AxWMPLib.AxWindowsMediaPlayer



    ''' <summary>
    ''' Closes every open presentation. While reading the presentations collection fails, it retries
    ''' the whole pass up to 600 times with 100 ms pauses, which is about a minute. A failure on the
    ''' last attempt restarts PowerPoint unless the form is stopping. The first pass that completes
    ''' ends the loop.
    ''' </summary>
    Public Sub ClosePowerPointPresentations()
        If Not myLogging Is Nothing Then myLogging.LogDebug("ClosePowerPointPresentations 1")
        If Not myPowerPoint Is Nothing Then
            For c = 1 To 600

                Try
                    ' Reading Count is the step that can fail while PowerPoint is busy. That
                    ' failure goes to the outer Catch, which sleeps and retries, rather than to
                    ' the per-presentation Catch.
                    Dim tmpPresentationCount As Double = myPowerPoint.Presentations.Count
                    If Not myLogging Is Nothing Then myLogging.LogDebug("ClosePowerPointPresentations 2 " & tmpPresentationCount)


                    ' Walks backwards because each Close removes its item from the collection.
                    ' With 3 open, counting up would close item 1, after which the old item 2
                    ' becomes item 1 and would be skipped.
                    For n = myPowerPoint.Presentations.Count To 1 Step -1
                        If Not myLogging Is Nothing Then myLogging.LogDebug("ClosePowerPointPresentations 3")

                        Try
                            If Not myPowerPoint Is Nothing Then
                                If Not myLogging Is Nothing Then myLogging.LogDebug("Presentation Saved 1 ")
                                ' Marking the presentation as saved lets Close discard its changes
                                ' without a save prompt.
                                myPowerPoint.Presentations(n).Saved = MsoTriState.msoTrue
                                myPowerPoint.Presentations(n).Close()
                            End If
                            If Not myLogging Is Nothing Then myLogging.LogDebug("ClosePowerPointPresentations 4")


                            ' Pumps pending window messages between closes, so the form keeps
                            ' responding during a long pass.
                            Application.DoEvents()
                        Catch ex As Exception
                            'bêtement ignorer les erreurs
                        End Try

                    Next


                    If Not myLogging Is Nothing Then myLogging.LogDebug("ClosePowerPointPresentations 5")


                Catch ex As Exception
                    Thread.Sleep(100)

                    ' Only the 600th failure gets here. Earlier failures just sleep and continue
                    ' the loop.
                    If c = 600 Then
                        Try
                            If Not myLogging Is Nothing Then myLogging.LogDebug("Restart PowerPoint Playlist 2 " & ex.Message)
                            If Not Stopping Then
                                RestartingPowerPointAfterError = True
                                Call StopPowerPoint()

                                ' Reset temp playlists
                                If Not VideoLayer Is Nothing Then
                                    ' Clears the video layer's playlist between the stop and the
                                    ' start, so PowerPoint comes back without it.
                                    VideoLayer.Playlist = Nothing
                                End If

                                Call StartPowerPoint()
                            End If
                            ' Leaves the retry loop whether or not a restart was done. The Throw
                            ' below is reached only when the restart block itself raised an error.
                            Exit For
                        Catch exInner As Exception

                        End Try

                        ' Only the message of the last Count failure is carried to the caller.
                        Throw New Exception(ex.Message)
                    End If

                    Continue For
                End Try

                ' Reached after a pass without an outer error, so one complete pass ends the
                ' retries.
                Exit For

            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the image can be stretched to fill the screen. It must have the screen's
    ''' orientation and be no more than 15% smaller in either dimension. For a 1920x1080 screen, a
    ''' 1800x1000 image passes: 1800*1.15=2070 and 1000*1.15=1150, and neither is below the screen.
    ''' A 1600x900 image fails because 1600*1.15=1840 &lt; 1920, so it is zoomed. Any error gives
    ''' False.
    ''' </summary>
    Private Function CanStretchImage(ByVal bm As Image) As Boolean
        Try
            Dim ratio As Boolean = False
            Dim margin As Double = 0.15

            Dim landscape As Boolean = False
            Dim portrait As Boolean = False
            ' A square screen falls into the portrait branch.
            If My.Computer.Screen.Bounds.Width > My.Computer.Screen.Bounds.Height Then
                landscape = True
            Else
                portrait = True
            End If

            'determine whether image is same shape as screen
            If landscape Then
                ' A square image never matches either orientation, so it is always zoomed.
                If bm.Width > bm.Height Then
                    ratio = True
                End If
            ElseIf portrait Then
                If bm.Height > bm.Width Then
                    ratio = True
                End If
            End If

            'if image is not within margins, then zoom the image.
            If (bm.Width * (1.0 + margin) < My.Computer.Screen.Bounds.Width) Or (bm.Height * (1.0 + margin) < My.Computer.Screen.Bounds.Height) Then
                ratio = False
            End If
            Return ratio
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Loads LocalFilename, chooses stretch or zoom, applies the EXIF orientation and swaps the
    ''' result into PictureBox1. RemoteFilename is used only in the error log. A failure is logged
    ''' and leaves the previous image on screen.
    ''' </summary>
    Public Sub ImageStart(RemoteFilename As String, LocalFilename As String, Animation As Server.PlaylistImageAnimation, AnimationSpeed As Server.PlaylistImageAnimationSpeed)

        Try
            If Not PictureBox1.Visible Then
                PictureBox1.Visible = True
            End If
            If Not PictureBox2.Visible Then
                PictureBox2.Visible = True
            End If

            Dim bm As Image
            ' The load happens outside the lock. Only the sizing, the rotation and the swap are
            ' serialized with ImageStop and with other calls of this method.
            bm = System.Drawing.Image.FromFile(LocalFilename)

            ' Limit this image load to one image at a time on each screen
            SyncLock PictureBox1

                ' Both branches size the box to the whole form. Only the size mode differs, and
                ' here it is chosen on the image as loaded, before any rotation.
                If CanStretchImage(bm) Then

                    PictureBox1.Width = Me.Width
                    PictureBox1.Height = Me.Height
                    PictureBox1.SizeMode = PictureBoxSizeMode.StretchImage

                Else

                    PictureBox1.Width = Me.Width
                    PictureBox1.Height = Me.Height
                    PictureBox1.SizeMode = PictureBoxSizeMode.Zoom

                End If


                ' Fix up image orientation (if necessary)
                Try
                    ' PropertyTagOrientation (274)
                    Dim PropertyTagOrientation As Integer = &H112 '274
                    If Array.IndexOf(bm.PropertyIdList, PropertyTagOrientation) > -1 Then
                        ' Reads the first byte of the tag's value. Values 1 to 8 are the EXIF
                        ' orientations, and 1, already upright, needs no case.
                        Dim orientation As Integer = bm.GetPropertyItem(PropertyTagOrientation).Value(0)
                        If orientation >= 1 AndAlso orientation <= 8 Then
                            Select Case orientation
                                Case 2 : bm.RotateFlip(RotateFlipType.RotateNoneFlipX)
                                Case 3 : bm.RotateFlip(RotateFlipType.Rotate180FlipNone)
                                Case 4 : bm.RotateFlip(RotateFlipType.Rotate180FlipX)
                                Case 5 : bm.RotateFlip(RotateFlipType.Rotate90FlipX)
                                Case 6 : bm.RotateFlip(RotateFlipType.Rotate90FlipNone)
                                Case 7 : bm.RotateFlip(RotateFlipType.Rotate270FlipX)
                                Case 8 : bm.RotateFlip(RotateFlipType.Rotate270FlipNone)
                            End Select
                            ' Removes the tag so that a later read of this image's orientation
                            ' does not rotate it a second time.
                            bm.RemovePropertyItem(PropertyTagOrientation)
                        End If
                    End If
                Catch ex As Exception

                End Try


                ' An image that the rotation turned away from the screen's shape is zoomed.
                If Not CanStretchImage(bm) Then PictureBox1.SizeMode = PictureBoxSizeMode.Zoom

                ' The image replaced is disposed, which lets go of its file.
                Dim replaced As Image = PictureBox1.Image
                PictureBox1.Image = bm
                If replaced IsNot Nothing Then replaced.Dispose()

                ' Raised above the other controls, such as the video player, so the new image is
                ' the one shown.
                PictureBox1.BringToFront()

            End SyncLock

        Catch ex As Exception
            myLogging.LogEvent("Failed to start image " & RemoteFilename & ": " & ex.Message, EventLogEntryType.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Clears both picture boxes under the same lock as ImageStart, so a clear cannot interleave
    ''' with a swap. The images are dropped here, not disposed.
    ''' </summary>
    Public Sub ImageStop()
        Try
            SyncLock PictureBox1
                PictureBox1.Image = Nothing
                PictureBox2.Image = Nothing
            End SyncLock
        Catch ex As Exception
            myLogging.LogDebug("Error on imageStop " & ex.Message)
        End Try
    End Sub

#End Region


#Region "VIDEO"

    ''' <summary>
    ''' Under On Error Resume Next, each failing line is skipped and the next one runs. A failing
    ''' player therefore still leaves the name table reset.
    ''' </summary>
    Public Sub VideoClear()

        On Error Resume Next

        _htVideoNameList = New Hashtable

        Dim playLst As WMPLib.IWMPPlaylist
        ' An empty playlist replaces the current one, so nothing stays queued.
        playLst = VideoPlayer.newPlaylist("iPoint video playlist", "")
        VideoPlayer.currentPlaylist = playLst

    End Sub

    ''' <summary>
    ''' Queues LocalFilename on the video player and starts playback using the sound settings of
    ''' myPlayer.Player. Under On Error Resume Next, a failing step is skipped and the following
    ''' steps still run.
    ''' </summary>
    Public Sub VideoStart(RemoteFilename As String, LocalFilename As String, Cached As Boolean)

        On Error Resume Next
        myLogging.LogDebug("VideoStart")

        If _htVideoNameList Is Nothing Then
            _htVideoNameList = New Hashtable
        End If

        ' Hashtable.Add throws on a duplicate key. This check keeps the first remote name for a
        ' local path that is queued again.
        If Not _htVideoNameList.Contains(LocalFilename) Then
            _htVideoNameList.Add(LocalFilename, RemoteFilename)
        End If

        VideoPlayer.newPlaylist("iPoint video playlist", "")

        myLogging.LogDebug("VideoLoad: " & RemoteFilename)
        ' Appends to whatever playlist is current. The state workers later look the name up by
        ' this media's source URL, which is why the table is keyed by the local path.
        VideoPlayer.currentPlaylist.appendItem(VideoPlayer.newMedia(LocalFilename))


        myLogging.LogDebug("Video playlist holds " & VideoPlayer.currentPlaylist.count & " files")

        ' Looping is off so that the player reaches MediaEnded, the state that leads to the next
        ' item.
        VideoPlayer.settings.setMode("loop", False)

        ' Mute follows SoundEnabled. Volume is written only when sound is on, so a muted player
        ' keeps its last volume.
        myViewer.VideoPlayer.settings.mute = Not myPlayer.Player.SoundEnabled
        If myPlayer.Player.SoundEnabled Then
            myViewer.VideoPlayer.settings.volume = myPlayer.Player.SoundVolume
        End If

        VideoPlayer.Ctlcontrols.play()
        VideoPlayer.Visible = True
        VideoPlayer.BringToFront()

        ' A running ticker is raised above the video that was just brought to the front, so the
        ' ticker stays visible.
        If Not TickerLayer Is Nothing Then
            If Not TickerLayer.Playlist Is Nothing Then
                If Not _ppTicker Is Nothing Then
                    myLogging.LogDebug("ppTicker frmviewer.VideoStart bringtofront")
                    _ppTicker.BringToFront()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Hides the player, empties the name table and installs an empty playlist, so nothing further
    ''' plays. A failing step is skipped.
    ''' </summary>
    Public Sub VideoStop()

        On Error Resume Next
        myLogging.LogDebug("VideoStop")

        _htVideoNameList = New Hashtable

        VideoPlayer.Visible = False

        Dim playLst As WMPLib.IWMPPlaylist
        playLst = VideoPlayer.newPlaylist("iPoint video playlist", "")
        VideoPlayer.currentPlaylist = playLst

    End Sub

#End Region

#Region "AUDIO"

    ''' <summary>
    ''' Same reset as VideoClear, for the audio player and its name table.
    ''' </summary>
    Public Sub AudioClear()
        On Error Resume Next

        _htAudioNameList = New Hashtable

        Dim playLst As WMPLib.IWMPPlaylist
        playLst = wmAudio.newPlaylist("iPoint audio playlist", "")
        wmAudio.currentPlaylist = playLst
    End Sub

    ''' <summary>
    ''' Plays one audio file on the hidden audio player, with mute taken from myPlayer.Player. It
    ''' also applies the sound settings to the television and the media server player.
    ''' </summary>
    Public Sub AudioStart(RemoteFilename As String, LocalFilename As String, Cached As Boolean)

        On Error Resume Next
        myLogging.LogDebug("AudioStart")

        If _htAudioNameList Is Nothing Then
            _htAudioNameList = New Hashtable
        End If

        If Not _htAudioNameList.Contains(LocalFilename) Then
            _htAudioNameList.Add(LocalFilename, RemoteFilename)
        End If

        wmAudio.newPlaylist("iPoint audio playlist", "")
        ' Emptying the current playlist before the append means the audio player holds one file at
        ' a time, so the count logged next is normally 1.
        wmAudio.currentPlaylist.clear()

        myLogging.LogDebug("AudioLoad: " & RemoteFilename)
        wmAudio.currentPlaylist.appendItem(wmAudio.newMedia(LocalFilename))

        myLogging.LogDebug("Audio playlist holds " & wmAudio.currentPlaylist.count & " files")
        ' The television always gets the volume, even when sound is disabled. Only the mute flags
        ' depend on SoundEnabled.
        myViewer.Television.Volume = myPlayer.Player.SoundVolume

        myViewer.wmAudio.settings.mute = Not myPlayer.Player.SoundEnabled
        If Not MediaServer Is Nothing Then
            MediaServer.wmMMS.settings.mute = Not myPlayer.Player.SoundEnabled
        End If

        wmAudio.Ctlcontrols.play()
        wmAudio.Visible = False 'en audio uniquement on ne veux pas voir le lecteur

    End Sub

    ''' <summary>
    ''' Hides the audio player, empties its name table and installs an empty playlist.
    ''' </summary>
    Public Sub AudioStop()

        On Error Resume Next
        myLogging.LogDebug("AudioStop")

        _htAudioNameList = New Hashtable

        wmAudio.Visible = False

        Dim playLst As WMPLib.IWMPPlaylist
        playLst = wmAudio.newPlaylist("iPoint audio playlist", "")
        wmAudio.currentPlaylist = playLst
    End Sub

    ''' <summary>
    ''' Reapplies myPlayer.Player's sound settings to the audio and video players, the media server
    ''' player and the television. Mute flags always follow SoundEnabled, and volumes are written
    ''' only when sound is on. A failing line is skipped and the rest still run.
    ''' </summary>
    Public Sub AudioReset()
        On Error Resume Next
        If Not myViewer Is Nothing Then
            myViewer.wmAudio.settings.mute = Not myPlayer.Player.SoundEnabled
            If myPlayer.Player.SoundEnabled Then
                If Not myViewer.wmAudio Is Nothing Then
                    myViewer.wmAudio.settings.volume = myPlayer.Player.SoundVolume
                End If
            End If

            myViewer.VideoPlayer.settings.mute = Not myPlayer.Player.SoundEnabled
            If myPlayer.Player.SoundEnabled Then
                If Not myViewer.VideoPlayer Is Nothing Then
                    myViewer.VideoPlayer.settings.volume = myPlayer.Player.SoundVolume
                End If
            End If

            If Not MediaServer Is Nothing Then
                If Not MediaServer.wmMMS Is Nothing Then
                    MediaServer.wmMMS.settings.mute = Not myPlayer.Player.SoundEnabled
                End If
            End If


            If myPlayer.Player.SoundEnabled Then
                If Not myViewer.Television Is Nothing Then
                    myViewer.Television.Volume = myPlayer.Player.SoundVolume
                End If
            End If

            If Not myLogging Is Nothing Then
                myLogging.LogDebug("AudioReset: " & myPlayer.Player.SoundEnabled)
            End If
        End If
    End Sub

#End Region


    Private Sub ExitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExitToolStripMenuItem.Click
        [Stop](False)
    End Sub


#Region "Image flip events"
    ''' <summary>
    ''' Requests the next item of the video assignment on a new NextItemThread, the same request
    ''' that VideoStateNextItem makes when a video ends.
    ''' </summary>
    Private Sub _tmrImageSwitch_Elapsed(sender As Object, e As Timers.ElapsedEventArgs) Handles _tmrImageSwitch.Elapsed
        ' Static keeps the flag across calls, so an overlapping Elapsed call exits early. The flag
        ' is cleared again before the thread starts, so it covers only the setup above.
        Static _imageSwitchBusy As Boolean = False
        If AdvancedLogging() Then myLogging.LogDebug("_tmrImageSwitch_Elapsed 1")
        Try
            If AdvancedLogging() Then myLogging.LogDebug("_tmrImageSwitch_Elapsed 2")

            If _imageSwitchBusy Then Exit Sub
            If AdvancedLogging() Then myLogging.LogDebug("_tmrImageSwitch_Elapsed 3")

            _imageSwitchBusy = True
            If AdvancedLogging() Then myLogging.LogDebug("_tmrImageSwitch_Elapsed 4")

            Dim n As New NextItemThread
            n.Parent = Me
            n.AssignmentType = Server.AssignmentType.Video
            ' This thread is left as a foreground thread, unlike the low-priority background
            ' workers the player events start.
            Dim thread As New Thread(AddressOf n.StartThread)

            If AdvancedLogging() Then myLogging.LogDebug("_tmrImageSwitch_Elapsed 5")

            _imageSwitchBusy = False

            ' The timer is stopped before the thread starts, so it does not fire again until it is
            ' started anew.
            If Not _tmrImageSwitch Is Nothing Then
                _tmrImageSwitch.Stop()
            End If

            thread.Start()
            If AdvancedLogging() Then myLogging.LogDebug("_tmrImageSwitch_Elapsed 6")

        Catch ex As Exception
            myLogging.LogDebug("_tmrImageSwitch_Elapsed reports error: " & ex.Message)
            _imageSwitchBusy = False
        End Try
    End Sub

#End Region

#Region "Wmvideoplayer events"
    ''' <summary>
    ''' Logs the first error description, then advances as if the video had ended. Each part has its
    ''' own empty Catch, so a failed log does not prevent the advance.
    ''' </summary>
    Private Sub VideoPlayer_ErrorEvent(sender As Object, e As EventArgs) Handles VideoPlayer.ErrorEvent
        Try
            Dim sError As String = VideoPlayer.Error(0).errorDescription
            myLogging.LogEvent("Video player reports error: " & sError, EventLogEntryType.Error)
        Catch : End Try

        Try
            Dim thread As New Thread(AddressOf VideoStateNextItem)
            thread.IsBackground = True
            thread.Priority = ThreadPriority.Lowest
            thread.Start()
        Catch : End Try
    End Sub
    ''' <summary>
    ''' Names the Windows Media Player play state for the log. It then sends Playing (3) to
    ''' VideoStatePlaying and MediaEnded (8) to VideoStateNextItem on low-priority background
    ''' threads, so the event returns at once. Ready (10) and the other states start nothing.
    ''' </summary>
    Private Sub VideoPlayer_PlayStateChange(sender As Object, e As AxWMPLib._WMPOCXEvents_PlayStateChangeEvent) Handles VideoPlayer.PlayStateChange
        Try

            Dim Status As String = "(none)"
            Select Case e.newState
                Case 6 : Status = "Buffering"
                Case 12 : Status = "Last"
                Case 8 : Status = "MediaEnded"
                Case 2 : Status = "Paused"
                Case 3 : Status = "Playing"
                Case 10 : Status = "Ready"
                Case 11 : Status = "Reconnecting"
                Case 4 : Status = "ScanForward"
                Case 5 : Status = "ScanReverse"
                Case 1 : Status = "Stopped"
                Case 9 : Status = "Transitioning"
                Case 0 : Status = "Undefined"
                Case 7 : Status = "Waiting"
            End Select


            myLogging.LogDebug("VideoPlayer: PlayState: " & Status)

            Select Case e.newState
                Case 3
                    Dim thread As New Thread(AddressOf VideoStatePlaying)
                    thread.IsBackground = True
                    thread.Priority = ThreadPriority.Lowest
                    thread.Start()
                Case 8
                    Dim thread As New Thread(AddressOf VideoStateNextItem)
                    thread.IsBackground = True
                    thread.Priority = ThreadPriority.Lowest
                    thread.Start()
                Case 10
            End Select


        Catch ex As Exception
            myLogging.LogEvent("Video PlayStateChange error: " & ex.Message, EventLogEntryType.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Reports the current item and the next scheduled playlist to the server, and brings the
    ''' player and form forward. Every failure is swallowed.
    ''' </summary>
    Private Sub VideoStatePlaying()
        Dim nextPlaylistName As String
        Dim nextPlaylistFrom As DateTime
        Dim currentName As String
        Try

            nextPlaylistName = ""
            ' Retries the lookup up to 50 times, 10 ms apart (about half a second), for as long as
            ' reading currentMedia throws. A source URL missing from the table yields Nothing
            ' without throwing, which ends the loop at once.
            For n As Integer = 1 To 50
                Try
                    currentName = _htVideoNameList(VideoPlayer.currentMedia.sourceURL)
                    Exit For
                Catch exImg As Exception
                    If n <= 50 Then Thread.Sleep(10)
                End Try
            Next

            ' Without a next playlist, the name stays empty and the start time keeps DateTime's
            ' default value.
            If Not VideoLayer Is Nothing AndAlso VideoLayer.NextPlaylist IsNot Nothing Then
                nextPlaylistName = VideoLayer.NextPlaylist.Name
                nextPlaylistFrom = VideoLayer.NextPlaylist.TimeFrom
            End If

            Try
                VideoPlayer.Refresh()
                VideoPlayer.Focus()
                Refresh()
                Activate()
            Catch
            End Try

            Try
                ' The video layer's CurrentPlaylist is the one that gets reported. A missing one or a
                ' server error is swallowed, so status reporting never interrupts playback.
                If Not Me.CurrentPlaylist(Server.AssignmentType.Video) Is Nothing Then
                    If myServer.Connected Then
                        If Not myViewer Is Nothing Then
                            ' Sends the playlist name, the remote file name found above (Nothing
                            ' if no lookup succeeded) and the next playlist. The empty string and
                            ' 0 are passed exactly as written.
                            myServer.UpdatePlaylistInfo(myServer._clientid, myPlayer.Player, CurrentPlaylist(Server.AssignmentType.Video).Name, currentName, "", 0, nextPlaylistName, nextPlaylistFrom)
                        End If
                    End If
                End If
            Catch : End Try

        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Runs after a video ends or fails. It looks up the current name, starts a NextItemThread for
    ''' the video assignment, then reports status. The name and next-playlist values are captured
    ''' before the next item is requested, so the report carries the item that just finished.
    ''' </summary>
    Private Sub VideoStateNextItem()
        Dim currentName As String
        Dim nextPlaylistName As String
        Dim nextPlaylistFrom As DateTime

        Try
            Dim n As NextItemThread

            For i As Integer = 1 To 50
                Try
                    currentName = _htVideoNameList(VideoPlayer.currentMedia.sourceURL)

                    Exit For
                Catch exImg As Exception
                    If i <= 50 Then Thread.Sleep(10)
                End Try
            Next

            nextPlaylistName = ""
            ' VideoLayer must be set at this point. There is no null check, so an error here ends
            ' the method in the outer Catch before any next item is requested.
            If Not VideoLayer.NextPlaylist Is Nothing Then
                nextPlaylistName = VideoLayer.NextPlaylist.Name
                nextPlaylistFrom = VideoLayer.NextPlaylist.TimeFrom
            End If

            n = New NextItemThread
            n.Parent = Me
            n.AssignmentType = Server.AssignmentType.Video
            Dim tmpThread As New Thread(AddressOf n.StartThread)
            ' Left as a foreground thread, unlike this low-priority background worker.
            tmpThread.Start()

            Try
                If Not Me.CurrentPlaylist(Server.AssignmentType.Video) Is Nothing Then
                    If myServer.Connected Then
                        If Not myViewer Is Nothing Then
                            myServer.UpdatePlaylistInfo(myServer._clientid, myPlayer.Player, CurrentPlaylist(Server.AssignmentType.Video).Name, currentName, "", 0, nextPlaylistName, nextPlaylistFrom)
                        End If
                    End If
                End If
            Catch : End Try


        Catch : End Try

    End Sub

#End Region

#Region "WmAudioPlayer events"
    ''' <summary>
    ''' Logs the first audio error description, then advances the audio assignment through
    ''' AudioStateNextItem on a background thread.
    ''' </summary>
    Private Sub wmAudio_ErrorEvent(sender As Object, e As EventArgs) Handles wmAudio.ErrorEvent
        Try
            Dim sError As String = wmAudio.Error(0).errorDescription
            myLogging.LogEvent("Audio player reports error: " & sError, EventLogEntryType.Error)
        Catch : End Try

        Try
            Dim thread As New Thread(AddressOf AudioStateNextItem)
            thread.IsBackground = True
            thread.Priority = ThreadPriority.Lowest
            thread.Start()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the video handler, except that Stopped (1) rather than MediaEnded (8) advances the
    ''' audio.
    ''' </summary>
    Private Sub wmAudio_PlayStateChange(sender As Object, e As AxWMPLib._WMPOCXEvents_PlayStateChangeEvent) Handles wmAudio.PlayStateChange
        Try

            Dim Status As String = "(none)"
            Select Case e.newState
                Case 6 : Status = "Buffering"
                Case 12 : Status = "Last"
                Case 8 : Status = "MediaEnded"
                Case 2 : Status = "Paused"
                Case 3 : Status = "Playing"
                Case 10 : Status = "Ready"
                Case 11 : Status = "Reconnecting"
                Case 4 : Status = "ScanForward"
                Case 5 : Status = "ScanReverse"
                Case 1 : Status = "Stopped"
                Case 9 : Status = "Transitioning"
                Case 0 : Status = "Undefined"
                Case 7 : Status = "Waiting"
            End Select


            myLogging.LogDebug("AudioPlayer: PlayState: " & Status)

            Select Case e.newState
                Case 3
                    Dim thread As New Thread(AddressOf AudioStatePlaying)
                    thread.IsBackground = True
                    thread.Priority = ThreadPriority.Lowest
                    thread.Start()
                Case 1
                    Dim thread As New Thread(AddressOf AudioStateNextItem)
                    thread.IsBackground = True
                    thread.Priority = ThreadPriority.Lowest
                    thread.Start()
                Case 10
            End Select


        Catch ex As Exception
            myLogging.LogEvent("Audio PlayStateChange error: " & ex.Message, EventLogEntryType.Error)
        End Try

    End Sub


    ''' <summary>
    ''' Performs the same retrying name lookup and next-playlist read as VideoStatePlaying, using
    ''' the audio table. AudioLayer must be set, or the Catch ends the method quietly.
    ''' </summary>
    Private Sub AudioStatePlaying()
        Try
            Dim currentName As String
            Dim nextPlaylistName As String
            Dim nextPlaylistFrom As DateTime

            For n As Integer = 1 To 50
                Try
                    currentName = _htAudioNameList(wmAudio.currentMedia.sourceURL)

                    Exit For
                Catch exImg As Exception
                    If n <= 50 Then Thread.Sleep(10)
                End Try
            Next

            If Not AudioLayer.NextPlaylist Is Nothing Then
                nextPlaylistName = AudioLayer.NextPlaylist.Name
                nextPlaylistFrom = AudioLayer.NextPlaylist.TimeFrom
            End If

        Catch : End Try
    End Sub

    ''' <summary>
    ''' Advances the audio assignment. After the same retrying lookup, it starts a NextItemThread of
    ''' type Audio. If AudioLayer is Nothing, the error ends the method before the next item starts.
    ''' </summary>
    Private Sub AudioStateNextItem()
        Try

            Dim currentName As String
            Dim nextPlaylistName As String
            Dim nextPlaylistFrom As DateTime

            For i As Integer = 1 To 50

                Try
                    currentName = _htAudioNameList(wmAudio.currentMedia.sourceURL)

                    Exit For
                Catch exImg As Exception
                    If i <= 50 Then
                        Thread.Sleep(10)
                    End If
                End Try

            Next

            If Not AudioLayer.NextPlaylist Is Nothing Then
                nextPlaylistName = AudioLayer.NextPlaylist.Name
                nextPlaylistFrom = AudioLayer.NextPlaylist.TimeFrom
            End If
            Dim n As New NextItemThread
            n.Parent = Me
            n.AssignmentType = Server.AssignmentType.Audio
            Dim tmpThread As New Thread(AddressOf n.StartThread)
            tmpThread.Start()

        Catch : End Try

    End Sub
#End Region

#Region "Ticker"

    ''' <summary>
    ''' Creates a ticker for the schedule and runs its Start on a dedicated thread. The _ppTicker
    ''' field set here is the one VideoStart raises above new video.
    ''' </summary>
    Private Sub StartTicker(Schedule As clsLocalDatabase.Schedule)
        Try
            myLogging.LogDebug("ppTicker StartTicker " & Schedule.TickerText)
            _ppTicker = New clsTicker()
            _ppTicker.Schedule = Schedule
            _tTickerThread = New Threading.Thread(AddressOf _ppTicker.Start)
            ' The apartment state must be set before Start. Windows Forms and COM components
            ' created on this thread need STA.
            _tTickerThread.SetApartmentState(System.Threading.ApartmentState.STA)
            ' A background thread does not keep the process alive when the application exits.
            _tTickerThread.IsBackground = True
            _tTickerThread.Priority = ThreadPriority.Highest
            _tTickerThread.Start()
        Catch ex As Exception
            myLogging.LogDebug("ppTicker StartTicker error " & ex.Message)
        End Try
    End Sub

#End Region
End Class
