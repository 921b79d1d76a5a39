' Sizes the full-screen viewer form and its child controls, sets up the hidden TV and media-server
' forms, and runs the timer handlers that keep playback and the display going. SetFormSize finds
' the screen area once, narrows it to one monitor when the player asks for monitor 1 or 2, lets
' config settings override the result, applies it to the form and its picture and video controls,
' and then parks the cursor through MoveMouse. The screen-saver timer compares against the cursor
' position saved there, and also checks KeyStroke, to end a screen-saver session. The watchdog and
' slide-show-end handlers share the _PowerPointSlideShowRunning flag and the myPowerPoint object
' to detect a failed or finished PowerPoint show and move on.
Imports System.Threading
Imports System.Timers
Imports System.Windows
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Imaging

Imports ValneRio.IPoint.Server

Imports Microsoft.Office.Interop.PowerPoint

Partial Public Class frmViewer
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Works out the form's rectangle in ScreenXmin/ScreenYmin (position) and ScreenXmax/ScreenYmax
    ''' (width and height, not edges). It then gives the same size to the form and its full-size
    ''' child controls.
    ''' </summary>
    Private Sub SetFormSize()
        ' With On Error Resume Next, a failing step, such as a config value that cannot be parsed,
        ' skips only that statement and the rest of the layout still runs.
        On Error Resume Next
        ' The Static flag keeps its value between calls, so the union of all monitors is gathered
        ' only on the first call.
        Static doonce As Boolean = True 'Get these before we go FullScreen
        If doonce = True Then
            Dim s As Screen
            For Each s In System.Windows.Forms.Screen.AllScreens()
                myLogging.LogDebug("Detected screen information")
                myLogging.LogDebug(s.DeviceName & " L " & s.Bounds.Left & " T " & s.Bounds.Top & " R " & s.Bounds.Right & " B " & s.Bounds.Bottom)
                ' The mins and maxes grow from whatever values the fields hold already. For
                ' example, screens at 0..1920 and 1920..3840 give Xmin 0 and Xmax 3840, and Xmax
                ' becomes 3840 after the subtraction below.
                If (s.Bounds.Left < ScreenXmin) Then ScreenXmin = s.Bounds.Left
                If (s.Bounds.Top < ScreenYmin) Then ScreenYmin = s.Bounds.Top
                If (s.Bounds.Right > ScreenXmax) Then ScreenXmax = s.Bounds.Right
                If (s.Bounds.Bottom > ScreenYmax) Then ScreenYmax = s.Bounds.Bottom
            Next
            ' The right and bottom edges become the width and height of all monitors together.
            ScreenXmax = ScreenXmax - ScreenXmin
            ScreenYmax = ScreenYmax - ScreenYmin
            doonce = False
        End If
        myLogging.LogDebug("Screen settings 1 ")
        If myPlayer.Player IsNot Nothing Then
            ' DisplayMonitor 1 or 2 picks the first or second entry of Screen.AllScreens. Xmax/Ymax
            ' hold width and height, not edges. For example, a second screen with Left 1920 and
            ' Right 3840 gives Xmin 1920 and Xmax 1920. Any other value keeps the combined extents
            ' gathered above.
            Select Case myPlayer.Player.DisplayMonitor
                Case 1

                    myLogging.LogDebug("Screen settings A ")
                    ' The index counts screens in AllScreens order, starting at 1, so index 1 is
                    ' the first entry. The loop keeps running after the match only to log values.
                    Dim screenIndex As Double = 0
                    For Each objScreen As Screen In Screen.AllScreens
                        screenIndex += 1
                        myLogging.LogDebug("Screen settings A1 " & screenIndex)
                        If screenIndex = 1 Then
                            ScreenXmin = objScreen.Bounds.Left
                            ScreenYmin = objScreen.Bounds.Top
                            ScreenXmax = objScreen.Bounds.Right - objScreen.Bounds.Left
                            ScreenYmax = objScreen.Bounds.Bottom - objScreen.Bounds.Top
                        End If
                        myLogging.LogDebug("Screen settings A2 " & ScreenXmin)
                        myLogging.LogDebug("Screen settings A3 " & ScreenYmin)
                        myLogging.LogDebug("Screen settings A4 " & ScreenXmax)
                        myLogging.LogDebug("Screen settings A5 " & ScreenYmax)
                    Next
                Case 2
                    myLogging.LogDebug("Screen settings B ")
                    ' Same as case 1, except that it picks the second entry. On a single-monitor
                    ' machine no entry matches, and the combined extents stay as they were.
                    Dim screenIndex As Double = 0
                    For Each objScreen As Screen In Screen.AllScreens
                        screenIndex += 1
                        myLogging.LogDebug("Screen settings B1 " & screenIndex)
                        If screenIndex = 2 Then
                            ScreenXmin = objScreen.Bounds.Left
                            ScreenYmin = objScreen.Bounds.Top
                            ScreenXmax = objScreen.Bounds.Right - objScreen.Bounds.Left
                            ScreenYmax = objScreen.Bounds.Bottom - objScreen.Bounds.Top

                        End If
                        myLogging.LogDebug("Screen settings B2 " & ScreenXmin)
                        myLogging.LogDebug("Screen settings B3 " & ScreenYmin)
                        myLogging.LogDebug("Screen settings B4 " & ScreenXmax)
                        myLogging.LogDebug("Screen settings B5 " & ScreenYmax)
                    Next

            End Select
        Else
            myLogging.LogDebug("Screen settings 2 ")
        End If

        myLogging.LogDebug("Screen settings 3 ")

        Dim settingValue As String = ""
        ' A non-empty config value takes priority over the detected bounds for each of top, left,
        ' width and height. Appending "" turns a Nothing result into an empty string.
        settingValue = myLogging.GetConfigFileSetting(_configfile, "WindowTop") & ""
        If settingValue <> "" Then
            myLogging.LogDebug("WindowTop " & settingValue)
            ' The value is parsed as a Double and then rounded with CInt, so "100.6" gives 101.
            ' CInt rounds halves to even, so "100.5" gives 100.
            ScreenYmin = CInt(CDbl(settingValue))
        End If

        settingValue = myLogging.GetConfigFileSetting(_configfile, "WindowLeft") & ""
        If settingValue <> "" Then
            myLogging.LogDebug("WindowLeft " & settingValue)
            ScreenXmin = CInt(CDbl(settingValue))
        End If

        settingValue = myLogging.GetConfigFileSetting(_configfile, "WindowWidth") & ""
        If settingValue <> "" Then
            myLogging.LogDebug("WindowWidth " & settingValue)
            ScreenXmax = CInt(CDbl(settingValue))
        End If

        settingValue = myLogging.GetConfigFileSetting(_configfile, "WindowHeight") & ""
        If settingValue <> "" Then
            myLogging.LogDebug("WindowHeight " & settingValue)
            ScreenYmax = CInt(CDbl(settingValue))
        End If


        ' The form takes the final rectangle, which may span several monitors. Child controls then
        ' sit at 0,0 inside it with the same width and height.
        Me.Left = ScreenXmin
        Me.Top = ScreenYmin
        Me.Width = ScreenXmax
        Me.Height = ScreenYmax

        myLogging.LogDebug("Screen settings 4 ")

        VideoPlayer.Left = 0
        VideoPlayer.Top = 0
        VideoPlayer.Width = ScreenXmax
        VideoPlayer.Height = ScreenYmax
        ' The video control is sized here but stays hidden, so the picture boxes show until
        ' playback makes it visible.
        VideoPlayer.Visible = False

        PictureBox1.Left = 0
        PictureBox1.Top = 0
        PictureBox1.Width = ScreenXmax
        PictureBox1.Height = ScreenYmax

        PictureBox2.Left = 0
        PictureBox2.Top = 0
        PictureBox2.Width = ScreenXmax
        PictureBox2.Height = ScreenYmax

        ' The logo is offset by 40 pixels but keeps the full width and height, so part of it
        ' extends past the form's right and bottom edges.
        PictureBoxLogo.Left = 40
        PictureBoxLogo.Top = 40
        PictureBoxLogo.Width = ScreenXmax
        PictureBoxLogo.Height = ScreenYmax

        ' The TV and media-server forms are created only once and kept in their fields. Later
        ' calls skip this block.
        If Television Is Nothing Then
            Television = New frmTV
            If Television IsNot Nothing Then
                Television.Left = 0
                Television.Top = 0
                Television.Width = 0
                Television.Height = 0
                Television.BackColor = Color.Black
                Television.ShowIcon = False
                Television.Icon = Me.Icon
                Television.Text = Me.Text
                Television.ShowInTaskbar = False
                ' The hosted control gets the same context menu as the form, so right-clicking
                ' over either one opens the viewer's menu.
                Television.ContextMenuStrip = Me.ContextMenuStrip1
                Television.Pptv1.ContextMenuStrip = Me.ContextMenuStrip1
                ' Calling Show and then hiding the form creates its window handle while keeping it
                ' invisible and zero-sized until it is needed.
                Television.Show()
                Television.Visible = False
            End If
        End If

        If MediaServer Is Nothing Then
            MediaServer = New frmMMS
            If MediaServer IsNot Nothing Then
                MediaServer.Left = 0
                MediaServer.Top = 0
                MediaServer.Width = 0
                MediaServer.Height = 0
                MediaServer.BackColor = Color.Black
                MediaServer.ShowIcon = False
                MediaServer.Icon = Me.Icon
                MediaServer.Text = Me.Text
                MediaServer.ShowInTaskbar = False
                MediaServer.ContextMenuStrip = Me.ContextMenuStrip1
                MediaServer.Show()
                MediaServer.Visible = False
            End If
        End If

        ' The cursor is parked after the form has its final size, because MoveMouse places it
        ' using ScreenXmax/ScreenYmax.
        MoveMouse()
        Me.BringToFront()

    End Sub


#Region "Image"
    ''' <summary>
    ''' Errors while clearing the images are swallowed, so callers can clear at any time.
    ''' </summary>
    Public Sub ImageClear()
        Try
            PictureBox1.Image = Nothing
            PictureBox2.Image = Nothing
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Without WPF, the file is loaded straight into PictureBox1. With WPF, a BitmapImage is built
    ''' from the path and a fade duration is chosen from the animation settings. Any failure is
    ''' logged with the remote file name.
    ''' </summary>
    Public Sub ImageUpdate(ByVal id As Byte, ByVal remotefilename As String, ByVal localfilename As String, ByVal animation As Server.PlaylistImageAnimation, ByVal animationspeed As Server.PlaylistImageAnimationSpeed)
        Try
            If (Not WithWPF) Then
                ' Bitmap.FromFile keeps the file open for as long as the image is in use, so the
                ' image replaced is disposed.
                Dim replaced As Image = PictureBox1.Image
                PictureBox1.Image = Bitmap.FromFile(localfilename)
                If replaced IsNot Nothing Then replaced.Dispose()
            Else
                If Not animation = PlaylistImageAnimation.NoAnimation Then
                    ' The form is repainted before an animated change so it starts from an
                    ' up-to-date image.
                    Me.Refresh()
                End If
                Dim b As BitmapImage
                ' An empty or Nothing local file name leaves b unset. New Uri needs an absolute
                ' path, otherwise it throws into the Catch below.
                If (localfilename & "" <> "") Then
                    Dim u As New System.Uri(localfilename)
                    b = New BitmapImage(u)
                End If

                Dim fadeDuration As Duration
                If animation = PlaylistImageAnimation.NoAnimation Then '"None" Then
                    fadeDuration = TimeSpan.FromMilliseconds(0)
                ElseIf animation = PlaylistImageAnimation.FadeIn Then '"FadeIn" Then
                    ' Each speed step maps to a fixed length, from 4000 ms for Slowest down to 500
                    ' ms for Fastest. For example, Normal gives 2000 ms.
                    Select Case animationspeed
                        Case PlaylistImageAnimationSpeed.Slowest ' "Slowest"   
                            fadeDuration = TimeSpan.FromMilliseconds(4000)
                        Case PlaylistImageAnimationSpeed.Slower ' Slower" 
                            fadeDuration = TimeSpan.FromMilliseconds(3000)
                        Case PlaylistImageAnimationSpeed.Normal ' "Normal" 
                            fadeDuration = TimeSpan.FromMilliseconds(2000)
                        Case PlaylistImageAnimationSpeed.Faster ' "Faster"
                            fadeDuration = TimeSpan.FromMilliseconds(1000)
                        Case PlaylistImageAnimationSpeed.Fastest ' "Fastest" 
                            fadeDuration = TimeSpan.FromMilliseconds(500)
                    End Select
                    ' F1 runs opacity from 1 to 0 and F2 from 0 to 1 over the same duration, as a
                    ' fade-out/fade-in pair.
                    Dim F1 As New DoubleAnimation(1, 0, fadeDuration)
                    Dim F2 As New DoubleAnimation(0, 1, fadeDuration)


                End If

            End If
        Catch ex As Exception
            myLogging.LogEvent("Failed to update image " & remotefilename & ": " & ex.Message, EventLogEntryType.Error)
        End Try
    End Sub

    Public Sub ImageOpacity(ByVal id As Byte, ByVal value As Double)
    End Sub

    Public Sub ImageAnimation(ByVal id As Byte, ByVal from As Double, ByVal [to] As Double, ByVal duration As Duration)
    End Sub
#End Region

#Region "Timers"
    ''' <summary>
    ''' Turns the monitor off when none of the four layers has a playlist. Nothing happens until all
    ''' four layer objects exist.
    ''' </summary>
    Private Sub _tmrMonitorEnergy_Elapsed(sender As Object, e As ElapsedEventArgs) Handles _tmrMonitorEnergy.Elapsed
        ' Elapsed on a System.Timers.Timer can fire on thread-pool threads while an earlier tick
        ' is still running. The Static flag makes an overlapping tick return at once. The Catch
        ' clears the flag so an exception cannot leave it set.
        Static exclusive As Boolean
        Try
            If exclusive = True Then Exit Sub
            If VideoLayer Is Nothing Then Exit Sub
            If TelevisionLayer Is Nothing Then Exit Sub
            If TickerLayer Is Nothing Then Exit Sub
            If MMSLayer Is Nothing Then Exit Sub
            exclusive = True
            ' The And operator checks all four conditions. The monitor turns off only when every
            ' layer's Playlist is Nothing.
            If VideoLayer.Playlist Is Nothing And TelevisionLayer.Playlist Is Nothing And TickerLayer.Playlist Is Nothing And MMSLayer.Playlist Is Nothing Then
                myUI.TurnMonitorOff()
            End If
            exclusive = False
        Catch ex As Exception
            exclusive = False
        End Try
    End Sub
    ''' <summary>
    ''' Periodically parks the cursor again through MoveMouse, using the same overlap guard as the
    ''' energy timer.
    ''' </summary>
    Private Sub _tmrMoveMouse_Elapsed(sender As Object, e As ElapsedEventArgs) Handles _tmrMoveMouse.Elapsed
        Static exclusive As Boolean
        Try
            If exclusive = True Then Exit Sub
            exclusive = True
            MoveMouse()
            exclusive = False
        Catch ex As Exception
            exclusive = False
        End Try
    End Sub

    ' Screen thumbnails
    Private Sub _tmrScreenCapture_Elapsed(sender As Object, e As ElapsedEventArgs) Handles _tmrScreenCapture.Elapsed
        ' Stopped becomes True once a capture request has gone to the server. Restarting the timer
        ' is then left to a later ScreenCaptureDone call. In every other case, including a
        ' failure, the Finally block restarts it at once.
        Dim Stopped As Boolean
        Try
            If Not myServer Is Nothing AndAlso myServer.Connected AndAlso myPlayer.ThumbnailsEnabled Then
                myServer.ScreenCapture(myServer._clientid, Me.Handle)
                Stopped = True
            End If
        Catch ex As Exception
            myLogging.LogEvent("Failed to generate and send thumbnail: " & ex.Message, EventLogEntryType.Error)
        Finally
            If Not Stopped Then ScreenCaptureDone()
        End Try
    End Sub

    ''' <summary>
    ''' Re-arms the thumbnail timer. ThumbnailsInterval is in seconds and Interval in milliseconds,
    ''' so a setting of 30 gives 30000. The Interval is assigned only when it differs from the
    ''' current value.
    ''' </summary>
    Public Sub ScreenCaptureDone()
        Try
            If Not _tmrScreenCapture Is Nothing Then
                If _tmrScreenCapture.Interval <> (myPlayer.ThumbnailsInterval * 1000) Then
                    _tmrScreenCapture.Interval = (myPlayer.ThumbnailsInterval * 1000)
                End If
                _tmrScreenCapture.Start()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs only while a PowerPoint slide show is marked as running. It brings the current
    ''' PowerPoint item to the front, retrying COM failures, and stops PowerPoint when it cannot
    ''' recover. If run is False the timer is not restarted here.
    ''' </summary>
    Private Sub _tmrWatchDog_Elapsed(sender As Object, e As ElapsedEventArgs) Handles _tmrWatchDog.Elapsed
        Dim run As Boolean = _PowerPointSlideShowRunning
        Dim Stopped As Boolean = False
        If (run) Then
            ' Up to 30 attempts, about one second apart. The first attempt that gets through
            ' without an exception exits the loop.
            Dim watchdogTries As Double = 30
            Try
                ' Exit Sub inside Try still runs the Finally block, so the timer is restarted even
                ' when there is no video playlist.
                If VideoLayer Is Nothing Then Exit Sub
                If VideoLayer.Playlist Is Nothing Then Exit Sub
                For i As Integer = 1 To watchdogTries
                    Try
                        ' If PowerPoint is flagged as running but the object is gone, Stopped is
                        ' set, and the Finally block stops PowerPoint after this pass.
                        If myPowerpointRunning Or Not myPowerPoint Is Nothing Then

                            If myPowerPoint Is Nothing Then
                                myLogging.LogDebug("myPowerPoint is nothing")
                                Stopped = True
                            Else
                                myLogging.LogDebug("myPowerPoint running")
                            End If
                        End If

                        Dim CurrentPlaylistItem As clsLocalDatabase.PlaylistItemDetail
                        CurrentPlaylistItem = myViewer.CurrentPlaylistItem(Server.AssignmentType.Video)
                        If (Not CurrentPlaylistItem Is Nothing) Then
                            If CurrentPlaylistItem.PlayerType = clsLocalDatabase.PlaylistItemDetail.ePlayerType.PowerPoint Then
                                Dim del As BringPowerPointToFrontDel = AddressOf BringPowerPointToFront
                                ' BeginInvoke runs BringPowerPointToFront on a thread-pool thread,
                                ' so the timer thread does not wait for PowerPoint.
                                del.BeginInvoke(CurrentPlaylistItem.LocalFilename, Nothing, Nothing)
                            End If
                        End If
                        Exit For 'Stop Watchdog
                    Catch ex As Exception
                        myLogging.LogDebug("Watchdog error (" & i & "): " & ex.Message)
                        ' A "retry later" COM error from a busy server does not count as an
                        ' attempt: i is stepped back, so the next pass reuses the same number
                        ' after the one-second sleep.
                        If ex.Message.Contains("(RPC_E_SERVERCALL_RETRYLATER)") Then
                            i -= 1
                        End If
                        ' "RPC server unavailable" means PowerPoint is gone, so retrying is
                        ' pointless. Stopped is set and the loop exits at once.
                        If ex.Message.Contains("0x800706BA") Then
                            Stopped = True
                            myLogging.LogDebug("Watchdog 0x800706BA Error, the rpc server is unavailable ")
                            Exit For
                        ElseIf i = watchdogTries Then
                            Stopped = True
                            myLogging.LogDebug("xFailed to run watchdog: " & ex.Message)
                            Exit For
                        Else
                            myLogging.LogDebug("(warning Failed to run watchdog: (" & i & "): " & ex.Message)
                            System.Threading.Thread.Sleep(1000)
                        End If
                    End Try
                Next i
            Catch ex As Exception
                myLogging.LogDebug("Error in watchdog: " & ex.Message)
            Finally
                If Stopped Then
                    If Not myLogging Is Nothing Then myLogging.LogDebug("Watchdog restart. ")
                    myLogging.LogDebug("Watchdog restart. ")
                    ' This flag is set before StopPowerPoint, so the rest of the viewer can tell
                    ' the stop was caused by an error and not by the user.
                    RestartingPowerPointAfterError = True
                    StopPowerPoint()
                End If


                If Not _tmrWatchDog Is Nothing Then _tmrWatchDog.Start()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Ends a screen-saver session when the cursor moves more than 10 pixels from the spot
    ''' MoveMouse saved, or when any key has been pressed. For example, a cursor at 1920,540 that
    ''' moves to 1935,540 is 15 pixels away and ends the session.
    ''' </summary>
    Private Sub _tmrScreenSaver_Elapsed(sender As Object, e As ElapsedEventArgs) Handles _tmrScreenSaver.Elapsed
        ' Busy is Static and lasts across ticks, which stops overlapping runs. Stopped is a fresh
        ' local on each tick.
        Static Busy As Boolean
        Dim Stopped As Boolean
        Try
            If Busy = True Then Exit Sub
            If (Stopped = True) Then Exit Sub
            If (Not Running) Then Exit Sub
            Busy = True
            ' The position check is skipped until MoveMouse has recorded a location.
            If (_MouseLocationSet) Then
                If Math.Abs(Control.MousePosition.X - _MouseLocation.X) > 10 OrElse _
                   Math.Abs(Control.MousePosition.Y - _MouseLocation.Y) > 10 Then
                    myLogging.LogDebug("Screen saver ended by mouse movement")
                    Stopped = True
                    ' ScreenSaverActive is saved as "0" before playback stops, so the saved state
                    ' already shows the session as ended.
                    myLogging.SaveConfigFileSetting(_configfile, "ScreenSaverActive", "0")
                    myViewer.StopFromRemote()
                    myViewer.Stop(False)
                End If
            End If
            If (KeyStroke()) Then
                myLogging.LogDebug("Screen saver ended by keyboard stroke")
                Stopped = True
                myLogging.SaveConfigFileSetting(_configfile, "ScreenSaverActive", "0")
                myViewer.StopFromRemote()
                myViewer.Stop(False)
            End If
            Busy = False
        Catch ex As Exception
            myLogging.LogDebug("_tmrScreenSaver_Elapsed 999 ")
            Busy = False
        End Try

    End Sub
#End Region
    ''' <summary>
    ''' Moves the cursor to the right edge of the form area so it is out of view, and records where
    ''' it ended up. The cursor is left alone when DisableMouseHiding is "1", and moved only for
    ''' monitor 0 or for monitor 1 on a single-screen machine.
    ''' </summary>
    Private Sub MoveMouse()
        On Error Resume Next
        If Not myPlayer Is Nothing Then
            If Not myPlayer.Player Is Nothing Then
                Dim configSetting As String
                configSetting = myLogging.GetConfigFileSetting(_configfile, "DisableMouseHiding") & ""
                If configSetting = "1" Then
                    myLogging.LogDebug("DisableMouseHiding is active by configfile")
                    Exit Sub
                End If
                ' Or and And here are non-short-circuit, so AllScreens is counted even when
                ' DisplayMonitor is 0.
                If (myPlayer.Player.DisplayMonitor = 0 Or (myPlayer.Player.DisplayMonitor = 1 And System.Windows.Forms.Screen.AllScreens.Count = 1)) Then
                    If WithPowerPointViewer Then
                        If (Not myPowerPointCounterPointRunning) Then
                            ' With the viewer and no other show running, the cursor goes to the
                            ' top of the right edge. Every other combination uses the middle of
                            ' the right edge. ScreenYmax / 2 is a Double converted to an Integer
                            ' for Point.
                            System.Windows.Forms.Cursor.Position = New System.Drawing.Point(ScreenXmax, 0)
                        Else
                            System.Windows.Forms.Cursor.Position = New System.Drawing.Point(ScreenXmax, ScreenYmax / 2)
                        End If
                    Else
                        If (Not myPowerPointCounterPointRunning) Then
                            System.Windows.Forms.Cursor.Position = New System.Drawing.Point(ScreenXmax, ScreenYmax / 2)
                        Else
                            System.Windows.Forms.Cursor.Position = New System.Drawing.Point(ScreenXmax, ScreenYmax / 2)
                        End If
                    End If
                    ' The position is read back instead of using the requested point, because
                    ' Windows may clamp the cursor to the screen. The screen-saver check then
                    ' compares against where the cursor really is.
                    _MouseLocation = System.Windows.Forms.Cursor.Position
                    _MouseLocationSet = True
                End If
            End If
        End If

    End Sub


    ''' <summary>
    ''' Scans virtual-key codes 0 to 127. It returns True at the first key whose GetAsyncKeyState
    ''' result is -32767, which is the value with both the high bit (key down) and the low bit of
    ''' the Win32 return set.
    ''' </summary>
    Public Function KeyStroke() As Boolean
        ' Skal ikke bruge denne, da den skrotter andre programmer, som har brug for inputtet
        On Error Resume Next
        For i = 0 To 127
            If (GetAsyncKeyState(i) = -32767) Then
                KeyStroke = True
                Exit Function
            End If
        Next
        KeyStroke = False
    End Function

#Region "Powerpoint Slideshow"
    ''' <summary>
    ''' Runs when PowerPoint ends a slide show. It clears the running flag, marks the presentation
    ''' as saved, starts the next playlist item unless the playlist is being stopped, and releases
    ''' the COM reference.
    ''' </summary>
    Private Sub myPowerPoint_SlideShowEnd(ByVal Pres As Presentation) Handles myPowerPoint.SlideShowEnd
        myLogging.LogDebug(">>>> PowerPoint Slideshow ended " & Pres.FullName)
        _PowerPointSlideShowRunning = False
        Try
            If (Not Pres Is Nothing) Then
                myLogging.LogDebug("PowerPoint Slideshow: closing presentation ")
                If (Not Pres.Saved) Then
                    myLogging.LogDebug("Presentation Saved 2 ")
                    myLogging.LogDebug("PowerPoint Slideshow: saving presentation")
                    ' Setting Saved to true marks the presentation as unchanged, so closing it
                    ' later will not prompt to save.
                    Pres.Saved = Microsoft.Office.Core.MsoTriState.msoTrue
                    myLogging.LogDebug("PowerPoint Slideshow ended presentation saved")
                End If
            End If
        Catch ex As Exception
            myLogging.LogDebug("PowerPoint Slideshow ended save error: " & ex.Message)
        End Try

        Try
            If (_StoppingPlaylist = False) Then
                myLogging.LogDebug("myPowerPoint_SlideShowEnd 1")
                ' The next item is started on a new thread, so this PowerPoint event handler
                ' returns without waiting for it. AssignmentType None is passed with the parent
                ' form.
                Dim itemThread = New NextItemThread
                itemThread.Parent = Me
                itemThread.AssignmentType = ValneRio.IPoint.Server.AssignmentType.None
                Dim t As New Thread(AddressOf itemThread.StartThread)
                t.Start()
                myLogging.LogDebug("myPowerPoint_SlideShowEnd 2")
            End If
        Catch ex As Exception
            myLogging.LogDebug("PowerPoint Slideshow ended error: " & ex.Message)
        End Try

        Try
            ' Releases the presentation's COM reference. The two collect-and-wait passes let
            ' finalizers release any other runtime callable wrappers still holding PowerPoint
            ' objects.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(Pres)
            Pres = Nothing
            GC.Collect()
            GC.WaitForPendingFinalizers()
            GC.Collect()
            GC.WaitForPendingFinalizers()
        Catch ex As Exception

        End Try

    End Sub


#End Region

End Class
