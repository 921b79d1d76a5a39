' Drives PowerPoint through COM interop for the viewer form. It starts a slide show with the
' chosen loop setting, window size and pointer state, and reacts to slide changes to decide
' whether a looping single show should end, restart its playlist or reshuffle its items. It also
' fits shapes to the aspect ratio and writes or reads a file name kept in a presentation tag.
' StartPowerPointSlideShow stores its loop choice in myPowerPointSingleSlideShowMode, and
' NextSlide reads that flag to pick its branch. Most COM work sits in retry loops of up to 50
' attempts with short sleeps, and an error whose message contains RPC_E_SERVERCALL_RETRYLATER
' undoes its count step, so a busy PowerPoint is waited out without using up attempts.
Imports System.Runtime.InteropServices
Imports System.Threading

Partial Public Class frmViewer
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shared, so one value serves every frmViewer instance. It is set True just before
    ''' SlideShowSettings.Run, and StartPowerPointSlideShow rechecks it after Run and around its
    ''' message pumps, returning early when it is False. Clearing it while a start is under way
    ''' therefore stops that start.
    ''' </summary>
    Private Shared _PowerPointSlideShowRunning As Boolean
    ''' <summary>
    ''' Set True by ResizePowerPointAspectRatio just before it stops and restarts PowerPoint after
    ''' an error. Nothing in this file sets it back to False.
    ''' </summary>
    Public RestartingPowerPointAfterError As Boolean
    ''' <summary>
    ''' Created on the first slide show start if still Nothing, and told about each start through
    ''' PowerPointSlideShowStarted. WithEvents lets this form handle the events it raises.
    ''' </summary>
    Public WithEvents PowerPointSpecific As clsPowerPointSpecific

    ''' <summary>
    ''' Called with the index of the slide now showing. Work happens only in single slide show mode,
    ''' once the show has run briefly, and when pos equals the first slide that is not hidden,
    ''' meaning the show has come back round to its start. With more than one video item or an
    ''' updated playlist, looping is switched off and the show is exited. With exactly one item, a
    ''' modified file stops the playlist, a changed slideshow folder stops it and shortens the
    ''' scheduler interval, and otherwise the item order is randomized again.
    ''' </summary>
    Public Sub NextSlide(ByVal pos As Double)
        ' h counts attempts from 1. The loop ends when h passes 50, or through Exit Do after a
        ' pass without error.
        Dim h As Integer = 1
        Do
            Try
                If Not (VideoLayer Is Nothing) Then
                    If (h > 1) Then myLogging.LogDebug("NextSlide retry " & h)

                    If (myPowerPoint.SlideShowWindows.Count > 0) Then

                        ' VB's And does not short-circuit, so PlaylistItemPresentCount is
                        ' evaluated on every call even when single slide show mode is off.
                        If myPowerPointSingleSlideShowMode And (PlaylistItemPresentCount(Server.AssignmentType.Video) > 1 Or VideoLayer.UpdatedPlaylist Or VideoLayer.UpdatedPlaylistItems) Then
                            ' At show start pos is already the first visible slide. Requiring more
                            ' than 0.1 seconds of elapsed time keeps that first call from ending
                            ' the show.
                            If myPowerPoint.SlideShowWindows(1).View.PresentationElapsedTime > 0.1 Then
                                Dim j As Double = 0
                                Dim p As Microsoft.Office.Interop.PowerPoint.Presentation

                                p = Me.myPowerPoint.SlideShowWindows(1).Presentation
                                With p
                                    ' j becomes the index of the first slide whose transition is
                                    ' not hidden, or stays 0 if every slide is hidden. Example:
                                    ' slides 1 and 2 hidden and slide 3 shown give j = 3, so the
                                    ' show ends when pos is 3 again.
                                    For i = 1 To .Slides.Count
                                        If .Slides(i).SlideShowTransition.Hidden = Microsoft.Office.Core.MsoTriState.msoFalse Then
                                            j = i
                                            Exit For
                                        End If
                                    Next
                                    If pos = j Then
                                        ' LoopUntilStopped is written only when it is not already
                                        ' msoFalse. Saved is then set True so the setting change
                                        ' alone does not leave the presentation marked as having
                                        ' unsaved changes.
                                        If Not .SlideShowSettings.LoopUntilStopped = Microsoft.Office.Core.MsoTriState.msoFalse Then
                                            .SlideShowSettings.LoopUntilStopped = Microsoft.Office.Core.MsoTriState.msoFalse
                                            myLogging.LogDebug("Presentation Saved 4 ")
                                            .Saved = True
                                        End If
                                        ' Exiting the slide show view ends the show, which is how
                                        ' this branch finishes the presentation after one pass.
                                        myPowerPoint.SlideShowWindows(1).View.Exit()
                                    End If
                                End With
                                Try
                                    ' Releasing the Presentation wrapper and running two
                                    ' collect-and-finalize rounds drops this .NET reference to the
                                    ' COM object now rather than at a later collection. Errors
                                    ' during the release are ignored.
                                    Marshal.ReleaseComObject(p)
                                    p = Nothing
                                    GC.Collect()
                                    GC.WaitForPendingFinalizers()
                                    GC.Collect()
                                    GC.WaitForPendingFinalizers()
                                Catch ex As Exception

                                End Try
                            End If
                        End If

                        ' The window count is checked again because the first block may already
                        ' have exited the show. This branch waits for more than one second of
                        ' elapsed time.
                        If myPowerPointSingleSlideShowMode And PlaylistItemPresentCount(Server.AssignmentType.Video) = 1 And myPowerPoint.SlideShowWindows.Count > 0 Then
                            If myPowerPoint.SlideShowWindows(1).View.PresentationElapsedTime > 1 Then
                                Dim j As Double = 0
                                Dim p As Microsoft.Office.Interop.PowerPoint.Presentation

                                ' Each access to SlideShowWindows(1) goes through COM and may fail
                                ' while PowerPoint is busy. Any such error lands in the outer
                                ' Catch and repeats the whole pass.
                                p = Me.myPowerPoint.SlideShowWindows(1).Presentation
                                With p
                                    For i = 1 To .Slides.Count
                                        If .Slides(i).SlideShowTransition.Hidden = Microsoft.Office.Core.MsoTriState.msoFalse Then
                                            j = i
                                            Exit For
                                        End If
                                    Next
                                    If pos = j Then
                                        ' FileModified decides between stopping the playlist
                                        ' outright and checking whether the folder behind a
                                        ' slideshow playlist has changed.
                                        If Me.FileModified(Server.AssignmentType.Video, CurrentPlaylist(Server.AssignmentType.Video), CurrentPlaylistItem(Server.AssignmentType.Video)) Then
                                            If Not .SlideShowSettings.LoopUntilStopped = Microsoft.Office.Core.MsoTriState.msoFalse Then
                                                .SlideShowSettings.LoopUntilStopped = False
                                                .Saved = True
                                            End If
                                            ' StopPlaylist runs whether or not LoopUntilStopped
                                            ' needed to be changed above.
                                            Me.StopPlaylist(Server.AssignmentType.Video, True)
                                        Else
                                            Try
                                                ' The folder check runs only for playlists whose
                                                ' selection is Slideshow and only while the
                                                ' scheduler is not downloading. It rebuilds the item
                                                ' list and compares it with the list now playing.
                                                If Me.CurrentPlaylist(Server.AssignmentType.Video).Selection = Server.PlaylistSelection.Slideshow AndAlso Not VideoLayer.Scheduler.Downloading Then
                                                    Dim restart_required As Boolean = False
                                                    Dim iplaylistitems As Collection = VideoLayer.Scheduler.BuildPlaylistItems(Server.AssignmentType.Video, CurrentPlaylist(Server.AssignmentType.Video))
                                                    ' A different item count alone is enough to require
                                                    ' a restart, without comparing names.
                                                    If VideoLayer.PlaylistItems.Count <> iplaylistitems.Count Then
                                                        restart_required = True
                                                    Else
                                                        ' With equal counts, each current item is matched by
                                                        ' RemoteFilename against the rebuilt list, and the
                                                        ' first match wins. A match with a different
                                                        ' LastModified, or no match at all, requires a
                                                        ' restart. Example: current a, b against rebuilt a,
                                                        ' c leaves b unmatched, so the playlist restarts.
                                                        For i As Double = 1 To iplaylistitems.Count
                                                            Dim plid As clsLocalDatabase.PlaylistItemDetail = CType(VideoLayer.PlaylistItems(i), clsLocalDatabase.PlaylistItemDetail)
                                                            Dim iplid As clsLocalDatabase.PlaylistItemDetail
                                                            Dim processed As Boolean = False
                                                            For z As Double = 1 To iplaylistitems.Count
                                                                iplid = CType(iplaylistitems(z), clsLocalDatabase.PlaylistItemDetail)
                                                                If plid.RemoteFilename = iplid.RemoteFilename Then
                                                                    processed = True
                                                                    If plid.LastModified <> iplid.LastModified Then
                                                                        myLogging.LogDebug("Folder content changed. RestartNeeded 2 " & plid.RemoteFilename & " " & plid.LastModified & " " & iplid.LastModified)
                                                                        restart_required = True
                                                                    End If
                                                                    Exit For
                                                                End If
                                                            Next
                                                            If processed = False Then
                                                                myLogging.LogDebug("Folder content changed. RestartNeeded 3 " & plid.RemoteFilename)
                                                                restart_required = True
                                                            End If
                                                        Next
                                                    End If

                                                    ' A restart stops the playlist, sets the scheduler
                                                    ' interval to 10 and leaves the retry loop at once
                                                    ' with Exit Do. The randomizing step below is then
                                                    ' skipped.
                                                    If restart_required Then
                                                        myLogging.LogEvent("Folder content changed. Restarting playlist. ", EventLogEntryType.Information)
                                                        Me.StopPlaylist(Server.AssignmentType.Video, True)
                                                        VideoLayer.Scheduler.TimerInterval = 10
                                                        Exit Do
                                                    End If
                                                End If

                                                ' Without a restart, the result of
                                                ' RandomizePlaylistItems replaces
                                                ' CurrentPlaylistItems for the next pass. Any error
                                                ' in this branch is ignored.
                                                Me.CurrentPlaylistItems(Server.AssignmentType.Video) = myLocalDatabase.RandomizePlaylistItems(Me.CurrentPlaylist(Server.AssignmentType.Video), Me.CurrentPlaylistItems(Server.AssignmentType.Video))
                                            Catch exk As Exception

                                            End Try
                                        End If
                                    End If
                                End With
                                Try
                                    If Not p Is Nothing Then
                                        Marshal.ReleaseComObject(p)
                                        p = Nothing
                                        GC.Collect()
                                        GC.WaitForPendingFinalizers()
                                        GC.Collect()
                                        GC.WaitForPendingFinalizers()
                                    End If
                                Catch ex As Exception

                                End Try
                            End If


                        End If
                    End If
                End If
                Exit Do
            Catch exr As Exception
                ' On the 50th attempt the error is only logged, and NextSlide returns without
                ' raising it. Before that, a busy error decrements h so that h = h + 1 below
                ' cancels it. A busy failure on attempt 3 is retried as attempt 3, with 100 ms
                ' between tries.
                If (h = 50) Then
                    myLogging.LogDebug("Give up. NextSlide Error " & exr.Message)
                ElseIf (exr.Message.Contains("(RPC_E_SERVERCALL_RETRYLATER)")) Then
                    h = h - 1
                    myLogging.LogDebug("(warning) NextSlide Error " & exr.Message)
                    Thread.Sleep(100)
                Else
                    myLogging.LogDebug("(warning) NextSlide Error " & exr.Message)
                    Thread.Sleep(100)
                End If
            End Try
            h = h + 1
        Loop Until h > 50
    End Sub

    ''' <summary>
    ''' Writes filename into the IPOINT FILENAME tag of p. The method does nothing when p or its
    ''' Tags collection is Nothing, and each retry waits 10 ms.
    ''' </summary>
    Private Sub SetiPointPPTFilename(ByVal p As Microsoft.Office.Interop.PowerPoint.Presentation, ByVal filename As String)
        Dim k As Integer
        k = 1
        Do
            Try
                If Not (p Is Nothing) Then
                    If Not (p.Tags Is Nothing) Then
                        ' Tag names are matched exactly against IPOINT FILENAME. A tag already there
                        ' is replaced.
                        With p.Tags
                            For i = 1 To .Count
                                If .Name((i)) = "IPOINT FILENAME" Then
                                    .Delete("IPOINT FILENAME")
                                    Exit For
                                End If
                            Next
                            .Add("IPOINT FILENAME", filename)

                            myLogging.LogDebug("Presentation Saved 6 ")
                            ' Setting Saved after adding the tag keeps the tag change from
                            ' counting as an unsaved edit.
                            p.Saved = True
                        End With
                    End If
                End If
                Exit Do
            Catch ex As Exception
                myLogging.LogDebug("SetiPointPPTFilename Error: " & ex.Message)

                ' Busy errors do not use up one of the 50 attempts; the 50th other failure is
                ' thrown to the caller.
                If ex.Message.Contains("(RPC_E_SERVERCALL_RETRYLATER)") Then
                    k = k - 1
                End If
                myLogging.LogDebug("(warning) SetiPointPPTFilename error " & ex.Message)
                If k = 50 Then
                    Throw New Exception(ex.Message)
                Else
                    Thread.Sleep(10)
                End If

            End Try
            k = k + 1
        Loop Until k > 50
    End Sub

    ''' <summary>
    ''' Returns the IPOINT FILENAME tag value, or "" when no tag has that exact name. Errors also
    ''' end in "": the exception thrown on the 50th failure is caught by the outer Try. A Nothing p
    ''' fails on every attempt, so the method returns "" after 49 pauses of 10 ms.
    ''' </summary>
    Private Function GetiPointPPTFilename(ByRef p As Microsoft.Office.Interop.PowerPoint.Presentation) As String
        Dim k As Integer
        Try
            k = 1
            Do
                Try
                    With p.Tags
                        For i = 1 To .Count
                            If .Name((i)) = "IPOINT FILENAME" Then
                                ' Exit Function leaves both the For and the retry loop with the
                                ' return value already set.
                                GetiPointPPTFilename = .Value((i))
                                Exit Function
                            End If
                        Next
                        GetiPointPPTFilename = ""
                    End With
                    Exit Do
                Catch ex As Exception
                    ' Same counting rule as SetiPointPPTFilename: busy errors do not use up an
                    ' attempt, and other errors do.
                    If ex.Message.Contains("(RPC_E_SERVERCALL_RETRYLATER)") Then
                        k = k - 1
                    End If
                    myLogging.LogDebug("(warning) GetiPointPPTFilename error " & ex.Message)
                    If k = 50 Then
                        Throw New Exception(ex.Message)
                    Else
                        Thread.Sleep(10)
                    End If

                End Try
                k = k + 1
            Loop Until k > 50
        Catch ex As Exception
            GetiPointPPTFilename = ""
        End Try

    End Function

    ''' <summary>
    ''' Returns at once when AspectRatioSet(p) is True. Otherwise it calls SetAspectRatio(p, shape)
    ''' for each chart, picture, linked picture, linked OLE object, media or OLE control shape on
    ''' the title master, when there is one, and on every slide. After all shapes it calls
    ''' SetAspectRatio(p) once for the whole presentation.
    ''' </summary>
    Private Sub ResizePowerPointAspectRatio(ByRef p As Microsoft.Office.Interop.PowerPoint.Presentation)
        Dim o As Microsoft.Office.Interop.PowerPoint.Shape
        Try
            If AspectRatioSet(p) Then
                Exit Sub
            End If
            Dim h As Integer
            If p.HasTitleMaster Then
                With p.TitleMaster
                    With .Shapes
                        For h = 1 To .Count
                            o = .Item(h)
                            If o.Type = Microsoft.Office.Core.MsoShapeType.msoChart Or _
                               o.Type = Microsoft.Office.Core.MsoShapeType.msoPicture Or _
                               o.Type = Microsoft.Office.Core.MsoShapeType.msoLinkedPicture Or _
                               o.Type = Microsoft.Office.Core.MsoShapeType.msoLinkedOLEObject Or _
                               o.Type = Microsoft.Office.Core.MsoShapeType.msoMedia Or _
                               o.Type = Microsoft.Office.Core.MsoShapeType.msoLinkedPicture Or _
                               o.Type = Microsoft.Office.Core.MsoShapeType.msoOLEControlObject Then
                                SetAspectRatio(p, o)
                            End If
                        Next
                    End With
                End With
            End If
            With p.Slides
                For i = 1 To .Count
                    With .Item(i)
                        With .Shapes
                            For h = 1 To .Count
                                o = .Item(h)
                                If o.Type = Microsoft.Office.Core.MsoShapeType.msoChart Or _
                                   o.Type = Microsoft.Office.Core.MsoShapeType.msoPicture Or _
                                   o.Type = Microsoft.Office.Core.MsoShapeType.msoLinkedPicture Or _
                                   o.Type = Microsoft.Office.Core.MsoShapeType.msoLinkedOLEObject Or _
                                   o.Type = Microsoft.Office.Core.MsoShapeType.msoMedia Or _
                                   o.Type = Microsoft.Office.Core.MsoShapeType.msoLinkedPicture Or _
                                   o.Type = Microsoft.Office.Core.MsoShapeType.msoOLEControlObject Then
                                    SetAspectRatio(p, o)
                                End If
                            Next
                        End With
                    End With
                Next
            End With


            ' o still refers to the last shape examined. That reference is released here and any
            ' error in doing so is ignored.
            Try

                If Not o Is Nothing Then
                    Marshal.ReleaseComObject(o)
                    o = Nothing
                    GC.Collect()
                    GC.WaitForPendingFinalizers()
                    GC.Collect()
                    GC.WaitForPendingFinalizers()
                End If
            Catch ex As Exception

            End Try

            ' The presentation-level call runs only after every shape has been handled and only if
            ' no error occurred above.
            SetAspectRatio(p)

        Catch ex As Exception
            Try
                myLogging.LogDebug("Restart PowerPoint ResizePowerPointAspectRatio")

                ' When Stopping is False, PowerPoint is stopped, the video playlist is cleared and
                ' PowerPoint is started again. In both cases Exit Sub returns without raising, so
                ' an error raised while stopping is swallowed. The original error is rethrown only
                ' if this restart code itself throws.
                If Stopping = False Then
                    Me.RestartingPowerPointAfterError = True
                    StopPowerPoint()
                    If Not VideoLayer Is Nothing Then
                        VideoLayer.Playlist = Nothing
                    End If
                    StartPowerPoint()
                End If
                Exit Sub
            Catch exx As Exception

            End Try

            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Starts the show for p and stores LoopUntilStopped both in myPowerPointSingleSlideShowMode,
    ''' for NextSlide, and in the presentation settings. After Run it hides the pointer, stretches
    ''' the window across monitors when needed, activates and unpauses the show, and brings
    ''' PowerPoint to the front asynchronously. If all attempts fail, PowerPoint is stopped and the
    ''' host is restarted instead of raising, unless that restart fails.
    ''' </summary>
    Private Sub StartPowerPointSlideShow(ByRef p As Microsoft.Office.Interop.PowerPoint.Presentation, ByVal LoopUntilStopped As Boolean)
        Try
            ' sw and sh are read once, before any attempt, and used later to scale the show
            ' window.
            Dim sw As Double = MonitorsHorizontal()
            Dim sh As Double = MonitorsVertical()


            Dim oSlideShowWindow As Microsoft.Office.Interop.PowerPoint.SlideShowWindow

            Dim i As Integer
            ' Each outer attempt repeats the whole sequence, including Run. An inner loop that
            ' gives up therefore leads to a fresh Run on the next outer attempt.
            For i = 1 To 50
                Try
                    If AdvancedLogging() Then myLogging.LogDebug("StartPowerPointSlideShow (r " & i & ") " & p.FullName)

                    myLogging.LogDebug("StartPowerPointSlideShow 1 " & LoopUntilStopped)
                    myPowerPointSingleSlideShowMode = LoopUntilStopped

                    If LoopUntilStopped Then
                        If AdvancedLogging() Then myLogging.LogDebug("StartPowerPointSlideShow 2")

                        With p.SlideShowSettings
                            ' The tri-state is written only when it differs from the wanted value,
                            ' which avoids a needless settings change.
                            If Not .LoopUntilStopped = Microsoft.Office.Core.MsoTriState.msoTrue Then
                                .LoopUntilStopped = Microsoft.Office.Core.MsoTriState.msoTrue
                            End If
                        End With
                    Else
                        If AdvancedLogging() Then myLogging.LogDebug("StartPowerPointSlideShow 3 a")

                        With p.SlideShowSettings
                            If Not .LoopUntilStopped = Microsoft.Office.Core.MsoTriState.msoFalse Then
                                If AdvancedLogging() Then myLogging.LogDebug("StartPowerPointSlideShow 3 b")

                                .LoopUntilStopped = Microsoft.Office.Core.MsoTriState.msoFalse
                                If AdvancedLogging() Then myLogging.LogDebug("StartPowerPointSlideShow 3 c")

                            End If
                        End With
                    End If
                    If AdvancedLogging() Then myLogging.LogDebug("StartPowerPointSlideShow 3 d")

                    If Not p Is Nothing Then

                        myLogging.LogDebug("StartPowerPointSlideShow 3 e")

                        ' Marks the presentation as saved so the loop setting written above is not
                        ' left as an unsaved change.
                        p.Saved = True
                    End If
                    If Not p Is Nothing Then
                        If AdvancedLogging() Then myLogging.LogDebug("StartPowerPointSlideShow 3 f")
                        ' The flag is set before Run so the checks that follow can see it cleared
                        ' while Run or a later DoEvents is running.
                        _PowerPointSlideShowRunning = True
                        oSlideShowWindow = p.SlideShowSettings.Run()
                        If AdvancedLogging() Then myLogging.LogDebug("StartPowerPointSlideShow 3 fb")
                        If _PowerPointSlideShowRunning = False Then myLogging.LogDebug("StartPowerPointSlideShow: SlideShow was ended already") : Exit Sub
                    End If
                    If PowerPointSpecific Is Nothing Then
                        If AdvancedLogging() Then myLogging.LogDebug("KXD: PowerPointSpecific 4 ")
                        PowerPointSpecific = New clsPowerPointSpecific
                    End If
                    If AdvancedLogging() Then myLogging.LogDebug("StartPowerPointSlideShow 3 g")
                    ' PowerPointSpecific is notified after Run and before the window is touched. A
                    ' clear of the running flag during that call is caught by the next check.
                    Me.PowerPointSpecific.PowerPointSlideShowStarted()
                    If AdvancedLogging() Then myLogging.LogDebug("StartPowerPointSlideShow 4")

                    If _PowerPointSlideShowRunning = False Then myLogging.LogDebug("StartPowerPointSlideShow: SlideShow was ended already") : Exit Sub

                    Try
                        If Not _ppTicker Is Nothing Then
                            myLogging.LogDebug("ppTicker frmviewer.StartPowerPointSlideShow bringtofront")
                            _ppTicker.BringToFront()
                        End If
                    Catch ex As Exception

                    End Try

                    If AdvancedLogging() Then myLogging.LogDebug("StartPowerPointSlideShow 5")
                    ' DoEvents lets the form process pending messages before the show window is
                    ' configured.
                    Application.DoEvents()
                    If AdvancedLogging() Then myLogging.LogDebug("StartPowerPointSlideShow 6")

                    If Not oSlideShowWindow Is Nothing Then

                        Dim i2 As Integer
                        For i2 = 1 To 50


                            If AdvancedLogging() Then myLogging.LogDebug("StartPowerPointSlideShow 7a")


                            If _PowerPointSlideShowRunning = False Then myLogging.LogDebug("StartPowerPointSlideShow: SlideShow was ended already") : Exit Sub

                            Application.DoEvents()
                            Try

                                Application.DoEvents()
                                If Not oSlideShowWindow Is Nothing Then

                                    Dim configentry As String = ""
                                    Try
                                        ' The pointer is hidden unless the config file has a
                                        ' non-empty DoNotHidePointers value. A missing setting or
                                        ' a read error counts as empty, and the If(…, "") form
                                        ' turns Nothing into "".
                                        configentry = If(myLogging.GetConfigFileSetting(_configfile, "DoNotHidePointers"), "")
                                    Catch ex As Exception

                                    End Try

                                    If configentry = "" Then
                                        If Not oSlideShowWindow.View.PointerType = Microsoft.Office.Interop.PowerPoint.PpSlideShowPointerType.ppSlideShowPointerAlwaysHidden Then
                                            oSlideShowWindow.View.PointerType = Microsoft.Office.Interop.PowerPoint.PpSlideShowPointerType.ppSlideShowPointerAlwaysHidden
                                        End If
                                    End If

                                End If
                                If AdvancedLogging() Then myLogging.LogDebug("StartPowerPointSlideShow 7b")

                                Exit For

                            Catch ex As Exception
                                myLogging.LogDebug("StartPowerPointSlideShow catch 1 " & ex.Message)
                                ' Lowering i2 makes Next return to the same value, so a busy error
                                ' repeats the same attempt. Other errors consume one, and on the
                                ' 50th the error goes to the outer attempt's Catch.
                                If ex.Message.Contains("(RPC_E_SERVERCALL_RETRYLATER)") Then
                                    i2 = i2 - 1
                                End If
                                Application.DoEvents()
                                Thread.Sleep(100)
                                If i2 = 50 Then
                                    myLogging.LogDebug("StartPowerPointSlideShow catch 1b " & ex.Message)
                                    Throw New Exception(ex.Message)
                                End If
                            End Try
                        Next
                        If AdvancedLogging() Then myLogging.LogDebug("StartPowerPointSlideShow 7d")


                        ' The window is stretched only when DisplayMonitor is 0 and
                        ' MonitorsHorizontal or MonitorsVertical is above 1. Width and height are
                        ' multiplied by sw and sh, and the window is moved to 0,0. Example: sw = 2
                        ' and sh = 1 turn a 960 by 540 window into 1920 by 540 at the top left.
                        If sw > 1 Or sh > 1 Then

                            If myPlayer.Player.DisplayMonitor = 0 Then
                                If Not oSlideShowWindow Is Nothing Then
                                    oSlideShowWindow.Width = oSlideShowWindow.Width * sw
                                    oSlideShowWindow.Height = oSlideShowWindow.Height * sh

                                    oSlideShowWindow.Left = 0
                                    oSlideShowWindow.Top = 0
                                End If
                            End If
                            If AdvancedLogging() Then myLogging.LogDebug("StartPowerPointSlideShow 8")
                        End If

                        For i2 = 1 To 50
                            Try
                                If _PowerPointSlideShowRunning = False Then myLogging.LogDebug("StartPowerPointSlideShow: SlideShow was ended already") : Exit Sub

                                If Not oSlideShowWindow Is Nothing Then
                                    ' Activation happens only while PowerPoint still reports a
                                    ' slide show window. A paused show is switched back to
                                    ' running.
                                    If myPowerPoint.SlideShowWindows.Count > 0 Then
                                        If AdvancedLogging() Then myLogging.LogDebug("StartPowerPointSlideShow 9")

                                        oSlideShowWindow.Activate()
                                        If oSlideShowWindow.View.State = Microsoft.Office.Interop.PowerPoint.PpSlideShowState.ppSlideShowPaused Then oSlideShowWindow.View.State = Microsoft.Office.Interop.PowerPoint.PpSlideShowState.ppSlideShowRunning
                                        If AdvancedLogging() Then myLogging.LogDebug("StartPowerPointSlideShow 10")

                                    End If
                                End If
                                If AdvancedLogging() Then myLogging.LogDebug("StartPowerPointSlideShow 10a")

                                Exit For
                            Catch ex As Exception
                                myLogging.LogDebug("StartPowerPointSlideShow catch 2 " & ex.Message)
                                If ex.Message.Contains("(RPC_E_SERVERCALL_RETRYLATER)") Then
                                    i2 = i2 - 1
                                End If
                                Application.DoEvents()
                                Thread.Sleep(100)
                                If i2 = 50 Then
                                    myLogging.LogDebug("StartPowerPointSlideShow catch 2b " & ex.Message)
                                    Throw New Exception(ex.Message)
                                End If
                            End Try
                        Next
                        If AdvancedLogging() Then myLogging.LogDebug("StartPowerPointSlideShow 10b")

                        Application.DoEvents()
                        If AdvancedLogging() Then myLogging.LogDebug("StartPowerPointSlideShow 10c")

                        If Not oSlideShowWindow Is Nothing Then
                            If _PowerPointSlideShowRunning = False Then myLogging.LogDebug("StartPowerPointSlideShow: SlideShow was ended already") : Exit Sub
                            If AdvancedLogging() Then myLogging.LogDebug("StartPowerPointSlideShow 10d")

                            ' BeginInvoke runs BringPowerPointToFront on a thread-pool thread with
                            ' the presentation's full name. This method neither waits for it nor
                            ' calls EndInvoke.
                            Dim d As New BringPowerPointToFrontDel(AddressOf BringPowerPointToFront)
                            d.BeginInvoke(oSlideShowWindow.Presentation.FullName, Nothing, Nothing)

                        End If
                        If AdvancedLogging() Then myLogging.LogDebug("StartPowerPointSlideShow 11")

                    End If
                    Try
                        If Not oSlideShowWindow Is Nothing Then
                            ' Releases this method's reference to the show window. Errors are
                            ' ignored and the show keeps running.
                            Marshal.ReleaseComObject(oSlideShowWindow)
                        End If
                    Catch ex As Exception

                    End Try

                    Dim PauseTime As Integer

                    ' A missing television or ticker playlist counts as a pause of 0.
                    PauseTime = If(TelevisionLayer.Playlist Is Nothing, 0, TelevisionLayer.Playlist.Pause)
                    If TickerLayer.Playlist IsNot Nothing AndAlso PauseTime < TickerLayer.Playlist.Pause Then PauseTime = TickerLayer.Playlist.Pause

                    If AdvancedLogging() Then myLogging.LogDebug("StartPowerPointSlideShow 12")
                    Exit For
                Catch ex As Exception
                    myLogging.LogDebug("(warning) StartPowerPointSlideShow catch 3 (" & i & ") " & ex.Message)
                    ' Same busy rule as the inner loops. Non-busy errors use an attempt, and 100
                    ' ms pass before the sequence is tried again.
                    If ex.Message.Contains("(RPC_E_SERVERCALL_RETRYLATER)") Then
                        i = i - 1
                    End If
                    Thread.Sleep(100)
                    ' The 50th failure is thrown to the outer Catch, which restarts instead of
                    ' passing the error on.
                    If i = 50 Then
                        Throw New Exception(ex.Message)
                    End If
                End Try
            Next
        Catch ex As Exception
            Try
                myLogging.LogDebug("Restart PowerPoint StartPowerPointSlideShow " & ex.Message)
                Try
                    ' Errors from StopPowerPoint are ignored so the host restart below is still
                    ' reached.
                    StopPowerPoint()
                Catch exs As Exception

                End Try
                ' After Hoster.Restart the method returns normally. The original error is rethrown
                ' only if stopping or restarting throws outside the inner Try.
                Call New Hoster().Restart()
                Exit Sub
            Catch exx As Exception
                myLogging.LogDebug("Error Restart PowerPoint StartPowerPointSlideShow " & exx.Message)
            End Try

            Throw New Exception(ex.Message)
        End Try
    End Sub

End Class
