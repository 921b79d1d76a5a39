' Drives this viewer's playlists, one per assignment type: Video, Audio, TV, Ticker and MMS.
' StartPlaylist and StopPlaylist turn a playlist on and off for one type, and both keep the same
' per-type arrays and layers up to date. Starting a Video playlist also sends byte signals over a
' serial port through SendStartCOM. SendStopCOM sends the matching end signals. PowerPoint slide
' changes are passed to a NextSlideThread on its own thread, and a shared flag marks when a stop
' is in progress.
Imports System.Threading
Imports System.Net.Sockets

Partial Public Class frmViewer
    Inherits System.Windows.Forms.Form


#Region "Variables"

    ''' <summary>
    ''' One slot per assignment type, indexed by the enum value; a VB array declared with upper
    ''' bound SmartFolder has SmartFolder+1 elements. Each slot holds the PlaylistItemDetail entries
    ''' that FirstPlaylistItem and PlaylistItemPresentCount walk, or Nothing once StopPlaylist
    ''' clears it.
    ''' </summary>
    Public CurrentPlaylistItems(Server.AssignmentType.SmartFolder) As Collection

    ''' <summary>
    ''' Filled by StartPlaylist for Video and Audio right after the first item starts, so the
    ''' following item is already looked up before it is needed.
    ''' </summary>
    Private NextPlaylistItem(Server.AssignmentType.SmartFolder) As clsLocalDatabase.PlaylistItemDetail

    ''' <summary>
    ''' StopPlaylist stops _ppTicker only when this thread reference is set.
    ''' </summary>
    Private _tTickerThread As Thread
    ''' <summary>
    ''' Shared, so it applies across all instances; it is True only while StopPlaylist runs and is
    ''' reset in its Finally block.
    ''' </summary>
    Private Shared _StoppingPlaylist As Boolean

    ''' <summary>
    ''' When True, PowerPoint slide-change events are logged but no NextSlideThread is started.
    ''' </summary>
    Public PowerPointManualOperation As Boolean

    ''' <summary>
    ''' Same per-type indexing as CurrentPlaylistItems; StopPlaylist sets the Video or Audio entry
    ''' to Nothing when asked to clear playlist info.
    ''' </summary>
    Public Property CurrentPlaylist As clsLocalDatabase.Schedule() = New clsLocalDatabase.Schedule(Server.AssignmentType.SmartFolder) {}

#End Region

    ''' <summary>
    ''' Runs on each PowerPoint slide advance. The follow-up work goes on a separate thread so that
    ''' this event handler returns to PowerPoint quickly, and any error in it is swallowed.
    ''' </summary>
    Private Sub myPowerPoint_SlideShowNextSlide(ByVal Wn As Microsoft.Office.Interop.PowerPoint.SlideShowWindow) Handles myPowerPoint.SlideShowNextSlide
        Try
            myLogging.LogDebug("PowerPoint Slideshow next slide " & Wn.View.CurrentShowPosition)
            If myViewer IsNot Nothing Then
                If Not myViewer.Stopping And Not PowerPointManualOperation Then
                    ' Captures the current show position now, because Wn is released below before
                    ' the thread runs.
                    Dim slideThread As New NextSlideThread With {
                        .Parent = Me,
                        .pos = Wn.View.CurrentShowPosition
                    }
                    Dim _tnextslide As New Threading.Thread(AddressOf slideThread.StartThread)
                    _tnextslide.Start()
                End If
            End If
        Catch ex As Exception
        End Try
        Try
            ' Releases this handler's COM reference to the slideshow window so PowerPoint is not
            ' kept alive by it. The paired Collect/WaitForPendingFinalizers calls then let
            ' finalizers of other COM wrappers run and be collected.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(Wn)
            Wn = Nothing
            GC.Collect()
            GC.WaitForPendingFinalizers()
            GC.Collect()
            GC.WaitForPendingFinalizers()
        Catch ex As Exception
        End Try
    End Sub


    ' ''' <summary>
    ' ''' Starts a new playlist.
    ' ''' </summary>
    Public Sub StartPlaylist(_AssignmentType As Server.AssignmentType, ByVal Schedule As clsLocalDatabase.Schedule)
        Try
            ' The Schedule is used for logging and for TV, Ticker and MMS. Video and Audio play
            ' from CurrentPlaylistItems, which must already be filled for that type.
            myLogging.LogDebug("StartPlaylist: " & Schedule.Name)

            If myPlayer Is Nothing Then
                Exit Sub
            End If
            ' Returns silently unless all four of these layers exist. AudioLayer is not part of
            ' this check.
            If VideoLayer Is Nothing Or TelevisionLayer Is Nothing Or TickerLayer Is Nothing Or MMSLayer Is Nothing Then
                Exit Sub
            End If

            ' Video and Audio always restart from the first item.
            If _AssignmentType = Server.AssignmentType.Video Or _AssignmentType = Server.AssignmentType.Audio Then
                PlaylistItemIndex(_AssignmentType) = 0
            End If
            ' Energy saving is paused while anything plays; StopPlaylist restarts the timer once
            ' no layer has a playlist.
            _tmrMonitorEnergy.Stop()

            If myUI IsNot Nothing Then
                myUI.TurnMonitorOn()
            End If

            Select Case _AssignmentType
                Case Server.AssignmentType.Video
                    ' Skips items whose file is not present. If none is present, the playlist is
                    ' stopped and its state cleared instead of started.
                    Dim pl As clsLocalDatabase.PlaylistItemDetail = FirstPlaylistItem(_AssignmentType)
                    If pl IsNot Nothing Then
                        If PictureBoxLogo.Image IsNot Nothing Then
                            PictureBoxLogo.Visible = True
                        End If


                        Dim powerpointloop As Boolean = PowerPointLoopUntilStopped(pl)
                        StartPlaylistItem(_AssignmentType, pl, powerpointloop)
                        ' Looked up only after StartPlaylistItem, so it uses the index as that
                        ' call leaves it.
                        NextPlaylistItem(_AssignmentType) = NextItemObject(_AssignmentType)
                    Else
                        StopPlaylist(_AssignmentType, True)
                    End If
                Case Server.AssignmentType.Audio
                    Dim obj As clsLocalDatabase.PlaylistItemDetail = FirstPlaylistItem(_AssignmentType)
                    If obj IsNot Nothing Then
                        StartPlaylistItem(_AssignmentType, obj, False)
                        NextPlaylistItem(_AssignmentType) = NextItemObject(_AssignmentType)
                    Else
                        StopPlaylist(_AssignmentType, True)
                    End If
                Case Server.AssignmentType.TV
                    myViewer.Television.Ready = False
                    ' TV and MMS start through BeginInvoke, so this method returns without waiting
                    ' for them. Ticker, by contrast, starts synchronously.
                    Dim tvlive As New frmTV.StartDel(AddressOf myViewer.Television.Start)
                    tvlive.BeginInvoke(Schedule, Nothing, Nothing)
                Case Server.AssignmentType.Ticker
                    StartTicker(Schedule)
                Case Server.AssignmentType.MMS
                    Dim mmstart As New frmMMS.PlaylistDel(AddressOf myViewer.MediaServer.MMSStart)
                    mmstart.BeginInvoke(Schedule, Nothing, Nothing)
            End Select
            ' Usage start is logged here only for MMS, Ticker and TV; Video and Audio are not
            ' logged at this point.
            If myPlayer IsNot Nothing Then
                If myPlayer.Player IsNot Nothing Then
                    If myPlayer.Player.LogUsage Then
                        Select Case _AssignmentType
                            Case Server.AssignmentType.MMS
                                myLogging.UsageStart(Schedule.Name, _AssignmentType, "Streaming video " & Schedule.MMSChannel)
                            Case Server.AssignmentType.Ticker
                                myLogging.UsageStart(Schedule.Name, _AssignmentType, "Ticker " & Schedule.Name)
                            Case Server.AssignmentType.TV
                                myLogging.UsageStart(Schedule.Name, _AssignmentType, "Channel " & Schedule.TVChannel)
                        End Select
                    End If
                End If
            End If
            ' Only Video sends start signals. This can block for each signal's configured wait,
            ' because sendCOMSignal sleeps on the calling thread.
            If _AssignmentType = Server.AssignmentType.Video AndAlso myPlayer.Player IsNot Nothing Then
                SendStartCOM(Schedule.PlaylistID)
            End If
            ' Kept in its own Try so that a failure to write the event log does not turn an
            ' already started playlist into a failure.
            Try
                Select Case _AssignmentType
                    Case Server.AssignmentType.Video
                        myLogging.LogEvent("[Video] Playlist " & Schedule.Name & " started", EventLogEntryType.Information)
                    Case Server.AssignmentType.Audio
                        myLogging.LogEvent("[Audio] Playlist " & Schedule.Name & " started", EventLogEntryType.Information)
                End Select
            Catch

            End Try

        Catch ex As Exception
            ' Any earlier failure reaches the caller as a new Exception whose message is prefixed
            ' with "Failed to start playlist: ".
            Throw New Exception("Failed to start playlist: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' message is a space-separated list of hex byte values. For example, "A0 01 FF" becomes the
    ''' three bytes &amp;HA0, &amp;H01, &amp;HFF (160, 1, 255). A token that is not hex, or exceeds
    ''' FF, throws before anything is written.
    ''' </summary>
    Private Sub sendCOMSignal(ByVal comport As String, ByVal message As String, ByVal wait As Double)

        Using sp As System.IO.Ports.SerialPort = My.Computer.Ports.OpenSerialPort(comport)
            ' The baud rate is applied after the port is opened; the Using block closes the port
            ' when the write finishes or throws.
            sp.BaudRate = My.Settings.SerialPortBaudRate
            Dim hexValues() As String = (message).Split(" ")
            Dim signalBytes(0 To hexValues.Length - 1) As Byte
            For i As Integer = hexValues.GetLowerBound(0) To signalBytes.GetUpperBound(0)
                signalBytes(i) = CByte("&H" & hexValues(i))
            Next
            sp.Write(signalBytes, 0, signalBytes.Length)
        End Using

        If wait > 0 Then
            myLogging.LogDebug("Communication wait " & wait & " ms. ")
            ' The Double is converted to whole milliseconds. The sleep holds the calling thread so
            ' the receiving device gets time before the next signal.
            System.Threading.Thread.Sleep(wait)
        End If
    End Sub

    ''' <summary>
    ''' Uses the same hex encoding as sendCOMSignal but writes to a TCP connection, which the
    ''' TcpClient constructor opens.
    ''' </summary>
    Private Sub sendTCPSignal(ByVal tcphost As String, ByVal tcpport As Integer, ByVal message As String, ByVal wait As Double)
        Using tcpc As New TcpClient(tcphost, tcpport)
            Dim hexValues() As String = (message).Split(" ")
            Dim signalBytes(0 To hexValues.Length - 1) As Byte
            For i As Integer = hexValues.GetLowerBound(0) To signalBytes.GetUpperBound(0)
                signalBytes(i) = CByte("&H" & hexValues(i))
            Next
            Dim ns As NetworkStream = tcpc.GetStream
            ns.Write(signalBytes, 0, signalBytes.Length)
            ns.Close()
            tcpc.Close()
        End Using

        If wait > 0 Then
            myLogging.LogDebug("Communication wait " & wait & " ms. ")
            System.Threading.Thread.Sleep(wait)
        End If
    End Sub

    ''' <summary>
    ''' playlistid is either one numeric id such as "7" or a "+"-delimited list such as "+3+7+".
    ''' Signals go to every local playlist it selects.
    ''' </summary>
    Public Sub SendStartCOM(ByVal playlistid As String)
        Try

            If myPlayer.Player.PlaylistSendSignals Then
                ' Writes the COM1 default back into the player settings whenever signalling is on
                ' and no port is set.
                If If(myPlayer.Player.PlaylistSignalCOMPort, "") = "" Then
                    myPlayer.Player.PlaylistSignalCOMPort = "COM1"
                End If
            End If

            For Each pl As Server.Playlist In myLocalDatabase.Playlists
                Dim playlistselected As Boolean = False
                ' The id must have a "+" on both sides, so "+13+" matches DBID 13 but not 3. The
                ' single-id form is compared numerically through CDbl, so "7" and "7.0" both match
                ' 7.
                If playlistid.Contains("+") Then
                    If playlistid.Contains("+" & pl.DBID & "+") Then playlistselected = True
                Else
                    If CDbl(playlistid) = pl.DBID Then playlistselected = True
                End If
                If playlistselected Then
                    ' Settings on the playlist take precedence. Only when the playlist does not
                    ' send signals of its own are the player's begin and source codes used. With
                    ' "+3+7+" and neither playlist configured, the player's codes are sent twice.
                    If pl.PlaylistSendSignals Then
                        If If(pl.PlaylistSignalCOMPort, "") = "" Then
                            pl.PlaylistSignalCOMPort = "COM1"
                        End If
                        'Send begin from playlist
                        If If(pl.PlaylistSignalBegin, "") <> "" Then
                            ' Each send has its own Try, so a failed begin signal still lets the
                            ' source signal be attempted.
                            Try
                                myLogging.LogDebug("Send begin signal (playlist) to serial port: " & pl.PlaylistSignalBegin)
                                Me.sendCOMSignal(pl.PlaylistSignalCOMPort, If(pl.PlaylistSignalBegin, ""), pl.PlaylistSignalWait)
                            Catch ex As Exception
                                myLogging.LogDebug("Error on sending: " & ex.Message)
                            End Try
                        End If
                        'Send source from playlist
                        If If(pl.PlaylistSignalSource, "") <> "" Then
                            Try
                                myLogging.LogDebug("Send source (playlist) to serial port: " & pl.PlaylistSignalSource)
                                Me.sendCOMSignal(pl.PlaylistSignalCOMPort, If(pl.PlaylistSignalSource, ""), pl.PlaylistSignalWait)
                            Catch ex As Exception
                                myLogging.LogDebug("Error on sending: " & ex.Message)
                            End Try
                        End If
                    Else
                        'Send begin from player
                        If myPlayer.Player.PlaylistSendSignals Then
                            If If(myPlayer.Player.PlaylistSignalBegin, "") <> "" Then
                                Try
                                    myLogging.LogDebug("Send begin signal (player) to serial port: " & myPlayer.Player.PlaylistSignalBegin)
                                    Me.sendCOMSignal(myPlayer.Player.PlaylistSignalCOMPort, If(myPlayer.Player.PlaylistSignalBegin, ""), myPlayer.Player.PlaylistSignalWait)
                                Catch ex As Exception
                                    myLogging.LogDebug("Error on sending: " & ex.Message)
                                End Try
                            End If
                            If If(myPlayer.Player.PlaylistSignalSource, "") <> "" Then
                                Try
                                    myLogging.LogDebug("Send source (player) to serial port: " & myPlayer.Player.PlaylistSignalSource)
                                    Me.sendCOMSignal(myPlayer.Player.PlaylistSignalCOMPort, If(myPlayer.Player.PlaylistSignalSource, ""), myPlayer.Player.PlaylistSignalWait)
                                Catch ex As Exception
                                    myLogging.LogDebug("Error on sending: " & ex.Message)
                                End Try
                            End If
                        End If
                    End If
                End If
            Next
        Catch : End Try
    End Sub

    ''' <summary>
    ''' Mirrors SendStartCOM in id matching, precedence and COM1 default, but sends only the end
    ''' code.
    ''' </summary>
    Public Sub SendStopCOM(ByVal playlistid As String)
        Try

            If myPlayer.Player.PlaylistSendSignals Then
                If If(myPlayer.Player.PlaylistSignalCOMPort, "") = "" Then
                    myPlayer.Player.PlaylistSignalCOMPort = "COM1"
                End If
            End If

            For Each pl As Server.Playlist In myLocalDatabase.Playlists
                Dim playlistselected As Boolean = False
                If playlistid.Contains("+") Then
                    If playlistid.Contains("+" & pl.DBID & "+") Then playlistselected = True
                Else
                    If CDbl(playlistid) = pl.DBID Then playlistselected = True
                End If
                If playlistselected Then
                    If pl.PlaylistSendSignals Then
                        If If(pl.PlaylistSignalCOMPort, "") = "" Then
                            pl.PlaylistSignalCOMPort = "COM1"
                        End If

                        'Send end from playlist
                        If If(pl.PlaylistSignalEnd, "") <> "" Then
                            Try
                                myLogging.LogDebug("Send end signal (playlist) to serial port: " & pl.PlaylistSignalEnd)
                                Me.sendCOMSignal(pl.PlaylistSignalCOMPort, If(pl.PlaylistSignalEnd, ""), pl.PlaylistSignalWait)
                            Catch ex As Exception
                                myLogging.LogDebug("Error on sending: " & ex.Message)
                            End Try
                        End If
                    Else
                        'Send end from player
                        If myPlayer.Player.PlaylistSendSignals Then
                            If If(myPlayer.Player.PlaylistSignalEnd, "") <> "" Then
                                Try
                                    myLogging.LogDebug("Send end signal (player) to serial port: " & myPlayer.Player.PlaylistSignalEnd)
                                    Me.sendCOMSignal(myPlayer.Player.PlaylistSignalCOMPort, If(myPlayer.Player.PlaylistSignalEnd, ""), myPlayer.Player.PlaylistSignalWait)
                                Catch ex As Exception
                                    myLogging.LogDebug("Error on sending: " & ex.Message)
                                End Try
                            End If
                        End If
                    End If
                End If
            Next
        Catch : End Try
    End Sub

    ' ''' <summary>
    ' ''' Stops the playlist
    ' ''' </summary>
    Public Sub StopPlaylist(_AssignmentType As Server.AssignmentType, ByVal ClearPlaylistInfo As Boolean)

        ' ClearPlaylistInfo False stops output but keeps the Video and Audio index, items and
        ' layer playlist. True resets all of them, so the next start begins empty.
        Try
            ' Other code can read this shared flag to tell a deliberate stop from a normal item
            ' ending.
            _StoppingPlaylist = True
            myLogging.LogDebug("StopPlaylist " & _AssignmentType.ToString)

            ' Hidden for every type, whichever one is being stopped.
            Try
                PictureBox1.Visible = False
                PictureBox2.Visible = False
            Catch ex As Exception
            End Try
            Select Case _AssignmentType
                Case Server.AssignmentType.Video
                    ImageStop()
                    VideoStop()
                    ' Slideshows are closed before presentations.
                    Me.ClosePowerPointSlideShows()
                    Me.ClosePowerPointPresentations()
                    PictureBoxLogo.Visible = False
                    If ClearPlaylistInfo Then
                        PlaylistItemIndex(_AssignmentType) = 0
                        myLogging.LogDebug("Set CurrentPlaylist StopPlaylist")
                        CurrentPlaylist(_AssignmentType) = Nothing
                        CurrentPlaylistItems(_AssignmentType) = Nothing
                        If VideoLayer IsNot Nothing Then VideoLayer.Playlist = Nothing
                    End If
                    ' The scheduler interval is reset on every stop, whether or not info is
                    ' cleared: 1000 ms for Video and 3000 ms for every other type.
                    If VideoLayer IsNot Nothing Then VideoLayer.Scheduler.TimerInterval = 1000
                Case Server.AssignmentType.Audio
                    AudioStop()
                    If ClearPlaylistInfo Then
                        PlaylistItemIndex(_AssignmentType) = 0
                        myLogging.LogDebug("Set CurrentPlaylist StopPlaylist")
                        CurrentPlaylist(_AssignmentType) = Nothing
                        CurrentPlaylistItems(_AssignmentType) = Nothing
                        If AudioLayer IsNot Nothing Then AudioLayer.Playlist = Nothing
                    End If
                    If AudioLayer IsNot Nothing Then AudioLayer.Scheduler.TimerInterval = 3000
                Case Server.AssignmentType.Ticker
                    If _tTickerThread IsNot Nothing Then
                        If _ppTicker IsNot Nothing Then
                            myLogging.LogDebug("ppTicker Ticker stop frmviewer.StopPlaylist")
                            _ppTicker.Stop()
                        End If
                        ' The reference is dropped even if Stop was skipped because the ticker was
                        ' Nothing, so TickerText reads "" from then on.
                        _ppTicker = Nothing
                    End If
                    If ClearPlaylistInfo Then
                        If TickerLayer IsNot Nothing Then TickerLayer.Playlist = Nothing
                    End If
                    If TickerLayer IsNot Nothing Then TickerLayer.Scheduler.TimerInterval = 3000
                Case Server.AssignmentType.TV
                    If Television IsNot Nothing Then
                        Television.Stop()
                    End If
                    If ClearPlaylistInfo Then
                        If TelevisionLayer IsNot Nothing Then TelevisionLayer.Playlist = Nothing
                    End If
                    If TelevisionLayer IsNot Nothing Then TelevisionLayer.Scheduler.TimerInterval = 3000
                Case Server.AssignmentType.MMS
                    If MediaServer IsNot Nothing Then
                        MediaServer.Stop()
                    End If
                    If ClearPlaylistInfo Then
                        If MMSLayer IsNot Nothing Then MMSLayer.Playlist = Nothing
                    End If
                    If MMSLayer IsNot Nothing Then MMSLayer.Scheduler.TimerInterval = 3000
            End Select
            If myPlayer IsNot Nothing Then
                If myPlayer.Player IsNot Nothing Then
                    If myPlayer.Player.LogUsage Then
                        myLogging.UsageStop(_AssignmentType)
                    End If
                End If
            End If
            ' Energy saving resumes only when all four of these layers exist and none has a
            ' playlist. This undoes the timer stop in StartPlaylist; AudioLayer is not considered.
            If VideoLayer IsNot Nothing And TelevisionLayer IsNot Nothing And TickerLayer IsNot Nothing And MMSLayer IsNot Nothing Then
                If VideoLayer.Playlist Is Nothing And TelevisionLayer.Playlist Is Nothing And TickerLayer.Playlist Is Nothing And MMSLayer.Playlist Is Nothing Then
                    If myPlayer IsNot Nothing Then
                        If myPlayer.Player IsNot Nothing Then
                            If myPlayer.Player.MonitorEnergySaveMode Then
                                _tmrMonitorEnergy.Start()
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs even when an exception is rethrown, so the flag cannot stay stuck at True.
            _StoppingPlaylist = False
        End Try
    End Sub

    ''' <summary>
    ''' Reads as "" and ignores writes while no ticker exists, so callers need no null check.
    ''' </summary>
    Public Property TickerText As String
        Get
            If _ppTicker Is Nothing Then
                Return ""
            Else
                Return _ppTicker.TickerText
            End If
        End Get
        Set(ByVal value As String)
            If _ppTicker IsNot Nothing Then
                _ppTicker.TickerText = value
            End If
        End Set
    End Property


    ''' <summary>
    ''' Logs an error event for each missing file it passes. For example, items [missing A, present
    ''' B, present C] log A and return B. It returns Nothing when nothing is present, and a Nothing
    ''' collection raises an exception that StartPlaylist rewraps.
    ''' </summary>
    Private Function FirstPlaylistItem(_AssignmentType As Server.AssignmentType) As clsLocalDatabase.PlaylistItemDetail
        If Me.CurrentPlaylistItems(_AssignmentType).Count > 0 Then
            For Each pid As clsLocalDatabase.PlaylistItemDetail In Me.CurrentPlaylistItems(_AssignmentType)
                If pid.Present = False Then myLogging.LogEvent("Could not locate file " & pid.RemoteFilename, EventLogEntryType.Error)
                If pid.Present Then Return pid
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Counts items whose file is present, under a lock on the item collection itself, so other
    ''' code locking the same object cannot change it mid-count.
    ''' </summary>
    Private Function PlaylistItemPresentCount(_AssignmentType As Server.AssignmentType) As Double
        Dim tCount As Double = 0
        SyncLock Me.CurrentPlaylistItems(_AssignmentType)
            If Me.CurrentPlaylistItems(_AssignmentType).Count > 0 Then
                For Each t As clsLocalDatabase.PlaylistItemDetail In Me.CurrentPlaylistItems(_AssignmentType)
                    If t.Present Then tCount += 1
                Next
            End If
        End SyncLock
        Return tCount
    End Function



    ''' <summary>
    ''' Returns Nothing while the viewer is stopping, so no new item is queued during shutdown.
    ''' </summary>
    Private Overloads Function NextItemObject(_AssignmentType As Server.AssignmentType) As clsLocalDatabase.PlaylistItemDetail
        Try
            If Me.Stopping Then Return Nothing
            ' Asks the position-based overload for the item after the current index; with index 2
            ' it asks for position 3. Any exception from that overload also yields Nothing.
            Return NextItemObject(_AssignmentType, Me.PlaylistItemIndex(_AssignmentType) + 1)
        Catch
            Return Nothing
        End Try

    End Function

End Class
