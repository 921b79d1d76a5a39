' Runs a self-rearming timer that, for one assignment type, reads the current and upcoming
' schedule from the local database and keeps the matching viewer layer in step with it. Each tick
' may hand the upcoming playlist to the layer, start a playlist that is missing or different,
' refresh the fields of the one already running, or stop it once the schedule has ended or
' vanished. StartPlaylist handles Player and Audio itself by building the item list and starting a
' background copy thread. For the other types it passes the work to the viewer. StopPlaylist
' aborts that thread and tells the viewer to stop. The timer, the download thread and the
' Downloading flag are per-instance state shared by these methods.
#Region "Imports"

Imports System.Threading
Imports ValneRio.IPoint.Server
Imports ValneRio.IPoint.modVars
Imports ValneRio.IPoint.modFunctions

#End Region 'Imports   

Partial Public Class frmViewer
    Inherits System.Windows.Forms.Form

    Partial Public Class clsScheduler


#Region "Events"

#End Region 'Events

#Region "Timers"

        ''' <summary>
        ''' Set to True once StartPlaylist has started a copy thread, and back to False whenever
        ''' that thread is aborted here.
        ''' </summary>
        Private _Downloading As Boolean = False
        ''' <summary>
        ''' Exposes the download flag so other code can read it or set it directly; nothing in this
        ''' class checks the flag before starting work.
        ''' </summary>
        Public Property Downloading() As Boolean
            Get
                Return _Downloading
            End Get
            Set(ByVal value As Boolean)
                _Downloading = value
            End Set
        End Property

        ''' <summary>
        ''' Holds the UTC time at which this scheduler instance was created.
        ''' </summary>
        Private _StartedSince As DateTime = DateTime.UtcNow
        ''' <summary>
        ''' Fixes the assignment type this scheduler serves for its whole life, then creates and
        ''' arms the playlist timer so the first check runs after the initial interval.
        ''' </summary>
        Public Sub New(ByVal AssignmentType As AssignmentType)
            _AssignmentType = AssignmentType
            _tmrPlaylists = New Timers.Timer
            With _tmrPlaylists
                ' With AutoReset off, the timer fires only once per Start; the Finally block of
                ' the Elapsed handler restarts it, so ticks never overlap even when a check runs
                ' longer than the interval.
                .AutoReset = False
                ' This 5000 ms delay applies only to the first tick; every later tick is re-armed
                ' at 1000 ms by the Elapsed handler.
                .Interval = 5000
                .Enabled = True
                .Start()
            End With

        End Sub

        ''' <summary>
        ''' Tears down the background download and the timer; any exception during teardown is
        ''' swallowed so disposal always returns.
        ''' </summary>
        Public Sub Dispose()
            Try

                ' Aborting the copy thread first stops any file copying before the timer is
                ' released.
                If _DownloadThread IsNot Nothing Then
                    _DownloadThread.Abort()
                    _DownloadThread = Nothing
                End If


                ' Setting the field to Nothing also stops the Elapsed handler's Finally block from
                ' restarting the timer if a tick is still running.
                If _tmrPlaylists IsNot Nothing Then
                    _tmrPlaylists.Enabled = False
                    _tmrPlaylists.Stop()
                    _tmrPlaylists.Dispose()
                    _tmrPlaylists = Nothing
                End If

            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Reads and writes the timer directly with no null check, so it can only be used before
        ''' Dispose. A value set here lasts for one tick only, because each tick resets the interval
        ''' to 1000 ms; for example, setting 30000 delays the next check by 30 s, and later checks
        ''' run 1 s apart again.
        ''' </summary>
        Public Property TimerInterval() As Double
            Get
                Return _tmrPlaylists.Interval
            End Get
            Set(ByVal value As Double)
                _tmrPlaylists.Interval = value
            End Set
        End Property

        ''' <summary>
        ''' Performs one scheduling pass. It refreshes the database, hands over the upcoming
        ''' playlist if its start time has passed, then starts, updates or stops the current
        ''' playlist. Errors are logged, and the Finally block always re-arms the timer, including
        ''' after each Exit Sub inside the Try.
        ''' </summary>
        Private Sub _tmrPlaylists_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles _tmrPlaylists.Elapsed
            ' The verbose tick log is written only for the Player type and only when advanced
            ' logging is on.
            If AdvancedLogging() And _AssignmentType = AssignmentType.Player Then myLogging.LogDebug("_tmrPlaylists_Elapsed 1 " & _tmrPlaylists.Interval.ToString)
            Try
                ' Leaving here still runs the Finally block, so the timer keeps polling until a
                ' viewer exists.
                If myViewer Is Nothing Then Exit Sub

                'Get latest scheduled playlist
                myLocalDatabase.RefreshPlaylists(_AssignmentType)

                'Get Schedule
                Dim Schedule As clsLocalDatabase.Schedule = myLocalDatabase.Schedule(_AssignmentType)
                ' Schedule is the entry that should be active now. NextPlaylist is the upcoming
                ' entry, used for the handover below and for the stop decision at the end.
                Dim NextPlaylist As clsLocalDatabase.Schedule = myLocalDatabase.NextPlaylist(_AssignmentType)

                ' A Static local keeps its value across ticks for this instance; "-1" means no
                ' Player playlist has been recorded as active.
                Static _activePlaylistId As String = "-1"
                ' Records the active playlist id only for Player, and only while a schedule
                ' exists, so that the stop branch can report which playlist ended.
                If _AssignmentType = AssignmentType.Player Then
                    If Not Schedule Is Nothing Then
                        _activePlaylistId = Schedule.PlaylistID
                    End If
                End If

                ' Called on every Player tick before any start or stop decision, independent of
                ' whether anything changes.
                If _AssignmentType = AssignmentType.Player Then
                    If Not myViewer Is Nothing Then
                        If Not myViewer.VideoLayer Is Nothing Then
                            myViewer.VideoLayer.KillPowerPoint()
                        End If
                    End If
                End If

                ' The handover runs only once the upcoming entry's start time is at or before now;
                ' an entry starting later is ignored until a later tick.
                If Not NextPlaylist Is Nothing Then
                    ' Local time is compared here, so TimeFrom and TimeTo are expected to be local
                    ' times.
                    If NextPlaylist.TimeFrom <= Now Then
                        If Not myViewer Is Nothing Then
                            Select Case _AssignmentType
                                Case AssignmentType.Player
                                    If myViewer.VideoLayer IsNot Nothing Then
                                        ' A layer without a playlist gets only a database refresh;
                                        ' the actual start happens in the Schedule section below
                                        ' on this or a later tick.
                                        If myViewer.VideoLayer.Playlist Is Nothing Then
                                            myLocalDatabase.RefreshPlaylists(_AssignmentType)
                                        ElseIf myViewer.VideoLayer.Playlist.PlaylistID <> NextPlaylist.PlaylistID Then
                                            ' Handing the upcoming entry to the layer happens only
                                            ' when its id differs from the running one, so
                                            ' repeated ticks with the same id do nothing here.
                                            myViewer.VideoLayer.NextPlaylist = NextPlaylist
                                            myLocalDatabase.RefreshPlaylists(_AssignmentType)
                                        End If
                                    End If
                                ' Audio, Tickers, Television and MMS follow the same handover
                                ' pattern as Player, each against its own layer.
                                Case AssignmentType.Audio
                                    If myViewer.AudioLayer IsNot Nothing Then
                                        If myViewer.AudioLayer.Playlist Is Nothing Then
                                            myLocalDatabase.RefreshPlaylists(_AssignmentType)
                                        ElseIf myViewer.AudioLayer.Playlist.PlaylistID <> NextPlaylist.PlaylistID Then
                                            myViewer.AudioLayer.NextPlaylist = NextPlaylist
                                            myLocalDatabase.RefreshPlaylists(_AssignmentType)
                                        End If
                                    End If
                                Case AssignmentType.Tickers
                                    If myViewer.TickerLayer IsNot Nothing Then
                                        If myViewer.TickerLayer.Playlist Is Nothing Then
                                            myLocalDatabase.RefreshPlaylists(_AssignmentType)
                                        ElseIf myViewer.TickerLayer.Playlist.PlaylistID <> NextPlaylist.PlaylistID Then
                                            myViewer.TickerLayer.NextPlaylist = NextPlaylist
                                            myLocalDatabase.RefreshPlaylists(_AssignmentType)
                                        End If
                                    End If
                                Case AssignmentType.Television
                                    If myViewer.TelevisionLayer IsNot Nothing Then
                                        If myViewer.TelevisionLayer.Playlist Is Nothing Then
                                            myLocalDatabase.RefreshPlaylists(_AssignmentType)
                                        ElseIf myViewer.TelevisionLayer.Playlist.PlaylistID <> NextPlaylist.PlaylistID Then
                                            myViewer.TelevisionLayer.NextPlaylist = NextPlaylist
                                            myLocalDatabase.RefreshPlaylists(_AssignmentType)
                                        End If
                                    End If
                                Case AssignmentType.MMS
                                    If myViewer.MMSLayer IsNot Nothing Then
                                        If myViewer.MMSLayer.Playlist Is Nothing Then
                                            myLocalDatabase.RefreshPlaylists(_AssignmentType)
                                        ElseIf myViewer.MMSLayer.Playlist.PlaylistID <> NextPlaylist.PlaylistID Then
                                            myViewer.MMSLayer.NextPlaylist = NextPlaylist
                                            myLocalDatabase.RefreshPlaylists(_AssignmentType)
                                        End If
                                    End If
                            End Select
                        End If
                    End If
                End If


                If Not myViewer Is Nothing Then
                    ' With a current schedule, it is either expired, needing a start, or already
                    ' running and needing its fields refreshed; without one, the Else branch stops
                    ' whatever is playing.
                    If Not Schedule Is Nothing Then
                        'check if playlist has expired
                        If Schedule.TimeTo < Now Then
                            ' Only Tickers, Television and MMS are stopped when their schedule has
                            ' ended; Player and Audio keep playing past TimeTo here.
                            Select Case _AssignmentType
                                Case AssignmentType.Tickers
                                    StopPlaylist(_AssignmentType)
                                Case AssignmentType.Television
                                    StopPlaylist(_AssignmentType)
                                Case AssignmentType.MMS
                                    StopPlaylist(_AssignmentType)
                            End Select
                            ' An expired schedule ends the tick here, so no restart or field
                            ' refresh is attempted on it.
                            Exit Sub
                        End If


                        ' For every type, a layer with no playlist is started. A mismatch on the
                        ' type's key field restarts it. Otherwise the running playlist's fields
                        ' are overwritten from the schedule so that changes such as a new TimeTo
                        ' take effect without a restart.
                        Select Case _AssignmentType
                            Case AssignmentType.Player
                                If myViewer.VideoLayer IsNot Nothing Then
                                    ' Player and Audio are keyed on PlaylistID, so a changed entry
                                    ' with the same playlist id is updated in place rather than
                                    ' restarted.
                                    If myViewer.VideoLayer.Playlist Is Nothing Then
                                        Try
                                            myLogging.LogDebug("StartPlaylist from 1: " & Schedule.Name)
                                            StartPlaylist(_AssignmentType, Schedule)
                                            Exit Sub
                                        Catch ex As Exception
                                            ' Clearing the layer's playlist on failure makes the
                                            ' next tick see it as empty and try StartPlaylist
                                            ' again; only the message is rethrown, to be logged by
                                            ' the outer Catch.
                                            myViewer.VideoLayer.Playlist = Nothing
                                            Throw New Exception(ex.Message) 'Throw Up
                                        End Try
                                    ElseIf myViewer.VideoLayer.Playlist.PlaylistID <> Schedule.PlaylistID Then
                                        ' A different PlaylistID is started over the current one
                                        ' without calling StopPlaylist first; StartPlaylist itself
                                        ' aborts the previous download thread.
                                        Try
                                            myLogging.LogDebug("StartPlaylist from 2(a): " & Schedule.Name)
                                            StartPlaylist(_AssignmentType, Schedule)
                                            Exit Sub
                                        Catch ex As Exception
                                            myViewer.VideoLayer.Playlist = Nothing
                                            Throw New Exception(ex.Message) 'Throw Up
                                        End Try
                                    Else
                                        ' Same playlist still scheduled, so only its metadata is
                                        ' refreshed; for example, extending TimeTo from 18:00 to
                                        ' 20:00 keeps playback running and moves the expiry check.
                                        myViewer.VideoLayer.Playlist.AssignmentID = Schedule.AssignmentID
                                        myViewer.VideoLayer.Playlist.PlaylistID = Schedule.PlaylistID
                                        myViewer.VideoLayer.Playlist.Name = Schedule.Name
                                        myViewer.VideoLayer.Playlist.Priority = Schedule.Priority
                                        myViewer.VideoLayer.Playlist.TimeFrom = Schedule.TimeFrom
                                        myViewer.VideoLayer.Playlist.TimeTo = Schedule.TimeTo
                                    End If
                                End If
                            Case AssignmentType.Audio
                                If myViewer.AudioLayer IsNot Nothing Then
                                    If myViewer.AudioLayer.Playlist Is Nothing Then
                                        Try
                                            myLogging.LogDebug("StartPlaylist from 1: " & Schedule.Name)
                                            StartPlaylist(_AssignmentType, Schedule)
                                            Exit Sub
                                        Catch ex As Exception
                                            myViewer.AudioLayer.Playlist = Nothing
                                            Throw New Exception(ex.Message) 'Throw Up
                                        End Try
                                    ElseIf myViewer.AudioLayer.Playlist.PlaylistID <> Schedule.PlaylistID Then
                                        Try
                                            myLogging.LogDebug("StartPlaylist from 2(b): " & Schedule.Name)
                                            StartPlaylist(_AssignmentType, Schedule)
                                            Exit Sub
                                        Catch ex As Exception
                                            myViewer.AudioLayer.Playlist = Nothing
                                            Throw New Exception(ex.Message) 'Throw Up
                                        End Try
                                    Else
                                        myViewer.AudioLayer.Playlist.AssignmentID = Schedule.AssignmentID
                                        myViewer.AudioLayer.Playlist.PlaylistID = Schedule.PlaylistID
                                        myViewer.AudioLayer.Playlist.Name = Schedule.Name
                                        myViewer.AudioLayer.Playlist.Priority = Schedule.Priority
                                        myViewer.AudioLayer.Playlist.TimeFrom = Schedule.TimeFrom
                                        myViewer.AudioLayer.Playlist.TimeTo = Schedule.TimeTo
                                    End If
                                End If
                            Case AssignmentType.Tickers
                                If myViewer.TickerLayer IsNot Nothing Then
                                    If myViewer.TickerLayer.Playlist Is Nothing Then
                                        Try
                                            myLogging.LogDebug("StartPlaylist from 3: " & Schedule.Name)
                                            StartPlaylist(_AssignmentType, Schedule)
                                            Exit Sub
                                        Catch ex As Exception
                                            myViewer.TickerLayer.Playlist = Nothing
                                            Throw New Exception(ex.Message) 'Throw Up
                                        End Try
                                    ElseIf myViewer.TickerLayer.Playlist.AssignmentID <> Schedule.AssignmentID Or myViewer.TickerLayer.Playlist.TickerID <> Schedule.TickerID Then
                                        ' Tickers are the only type that are explicitly stopped
                                        ' before being restarted when AssignmentID or TickerID
                                        ' changes.
                                        Try
                                            myLogging.LogDebug("StartPlaylist from 4: " & Schedule.Name)
                                            StopPlaylist(_AssignmentType)
                                            StartPlaylist(_AssignmentType, Schedule)
                                            Exit Sub
                                        Catch ex As Exception
                                            myViewer.TickerLayer.Playlist = Nothing
                                            Throw New Exception(ex.Message) 'Throw Up
                                        End Try
                                    Else
                                        ' The schedule object replaces the ticker layer's playlist
                                        ' outright, and the ticker control gets the same schedule
                                        ' and resets its properties, so display settings follow
                                        ' the latest database values every tick.
                                        myViewer.TickerLayer.Playlist = Schedule
                                        If Not myViewer._ppTicker Is Nothing Then
                                            myViewer._ppTicker.Schedule = Schedule
                                            myViewer._ppTicker.ResetProperties()
                                        End If

                                        ' These assignments run after the layer's playlist was
                                        ' replaced by Schedule itself.
                                        myViewer.TickerLayer.Playlist.AssignmentID = Schedule.AssignmentID
                                        myViewer.TickerLayer.Playlist.TickerID = Schedule.TickerID
                                        myViewer.TickerLayer.Playlist.Name = Schedule.Name
                                        myViewer.TickerLayer.Playlist.Priority = Schedule.Priority
                                        myViewer.TickerLayer.Playlist.TimeFrom = Schedule.TimeFrom
                                        myViewer.TickerLayer.Playlist.TimeTo = Schedule.TimeTo
                                    End If
                                End If
                            Case AssignmentType.Television
                                If myViewer.TelevisionLayer IsNot Nothing Then
                                    If myViewer.TelevisionLayer.Playlist Is Nothing Then
                                        Try
                                            myLogging.LogDebug("StartPlaylist from 5: " & Schedule.Name)
                                            StartPlaylist(_AssignmentType, Schedule)
                                            Exit Sub
                                        Catch ex As Exception
                                            myViewer.TelevisionLayer.Playlist = Nothing
                                            Throw New Exception(ex.Message) 'Throw Up
                                        End Try
                                    ElseIf myViewer.TelevisionLayer.Playlist.AssignmentID <> Schedule.AssignmentID Then
                                        ' Television and MMS restart only when AssignmentID
                                        ' changes; a new PlaylistID under the same assignment is
                                        ' handled in place below.
                                        Try
                                            myLogging.LogDebug("StartPlaylist from 6: " & Schedule.Name)
                                            StartPlaylist(_AssignmentType, Schedule)
                                            Exit Sub
                                        Catch ex As Exception
                                            myViewer.TelevisionLayer.Playlist = Nothing
                                            Throw New Exception(ex.Message) 'Throw Up
                                        End Try
                                    Else
                                        ' The television form gets the schedule only when it
                                        ' reports Ready. Otherwise neither the form nor the
                                        ' layer's fields are updated on this tick, and the next
                                        ' tick tries again.
                                        If myViewer.Television.Ready Then
                                            Dim pd As New frmTV.PlaylistDel(AddressOf myViewer.Television.Playlist)
                                            ' BeginInvoke runs the form's Playlist method
                                            ' asynchronously, so the timer thread does not wait
                                            ' for it, and its result or exception is never
                                            ' collected here.
                                            pd.BeginInvoke(Schedule, Nothing, Nothing)
                                            myViewer.TelevisionLayer.Playlist.AssignmentID = Schedule.AssignmentID
                                            myViewer.TelevisionLayer.Playlist.PlaylistID = Schedule.PlaylistID
                                            myViewer.TelevisionLayer.Playlist.Name = Schedule.Name
                                            myViewer.TelevisionLayer.Playlist.Priority = Schedule.Priority
                                            myViewer.TelevisionLayer.Playlist.TimeFrom = Schedule.TimeFrom
                                            myViewer.TelevisionLayer.Playlist.TimeTo = Schedule.TimeTo
                                        End If
                                    End If
                                End If
                            Case AssignmentType.MMS
                                If myViewer.MMSLayer IsNot Nothing Then
                                    If myViewer.MMSLayer.Playlist Is Nothing Then
                                        Try
                                            myLogging.LogDebug("StartPlaylist from 5: " & Schedule.Name)
                                            StartPlaylist(_AssignmentType, Schedule)
                                            Exit Sub
                                        Catch ex As Exception
                                            myViewer.MMSLayer.Playlist = Nothing
                                            Throw New Exception(ex.Message) 'Throw Up
                                        End Try
                                    ElseIf myViewer.MMSLayer.Playlist.AssignmentID <> Schedule.AssignmentID Then
                                        Try
                                            myLogging.LogDebug("StartPlaylist from 6: " & Schedule.Name)
                                            StartPlaylist(_AssignmentType, Schedule)
                                            Exit Sub
                                        Catch ex As Exception
                                            myViewer.MMSLayer.Playlist = Nothing
                                            Throw New Exception(ex.Message) 'Throw Up
                                        End Try
                                    Else
                                        ' The media server decides whether the schedule differs
                                        ' from what it is serving; if so, the playlist is started
                                        ' again before the layer's fields are overwritten.
                                        If myViewer.MediaServer.IsDifferent(Schedule) Then StartPlaylist(_AssignmentType, Schedule)
                                        myViewer.MMSLayer.Playlist.AssignmentID = Schedule.AssignmentID
                                        myViewer.MMSLayer.Playlist.PlaylistID = Schedule.PlaylistID
                                        myViewer.MMSLayer.Playlist.Name = Schedule.Name
                                        myViewer.MMSLayer.Playlist.Priority = Schedule.Priority
                                        myViewer.MMSLayer.Playlist.TimeFrom = Schedule.TimeFrom
                                        myViewer.MMSLayer.Playlist.TimeTo = Schedule.TimeTo
                                    End If
                                End If
                        End Select

                    Else 'playlist stopped
                        ' No current schedule: a layer that still holds a playlist is stopped, and
                        ' a layer that is already empty is left alone.
                        Select Case _AssignmentType
                            Case AssignmentType.Player
                                If myViewer IsNot Nothing AndAlso myViewer.VideoLayer IsNot Nothing AndAlso myViewer.VideoLayer.Playlist IsNot Nothing Then
                                    myLogging.LogDebug("StopPlaylist from 91: ")
                                    StopPlaylist(_AssignmentType)
                                    ' Reduces to: leave without the stop notice when an upcoming
                                    ' entry has already reached its start time, or when no active
                                    ' id was recorded. For example, NextPlaylist is Nothing and
                                    ' the recorded id is "7": the notice is sent for "7".
                                    If (Not NextPlaylist Is Nothing AndAlso Not (Not NextPlaylist Is Nothing And NextPlaylist.TimeFrom > Now)) OrElse _activePlaylistId = "-1" Then Exit Sub
                                    ' The notice is sent for the id recorded while the schedule
                                    ' was active, and the id is then reset so that it is sent only
                                    ' once per stop.
                                    myViewer.SendStopCOM(_activePlaylistId)
                                    _activePlaylistId = "-1"
                                End If
                            ' Audio, Tickers, Television and MMS simply stop their layer, with no
                            ' notice.
                            Case AssignmentType.Audio
                                If myViewer IsNot Nothing AndAlso myViewer.AudioLayer IsNot Nothing AndAlso myViewer.AudioLayer.Playlist IsNot Nothing Then
                                    StopPlaylist(_AssignmentType)
                                End If
                            Case AssignmentType.Tickers
                                If myViewer IsNot Nothing AndAlso myViewer.TickerLayer IsNot Nothing AndAlso myViewer.TickerLayer.Playlist IsNot Nothing Then
                                    StopPlaylist(_AssignmentType)
                                End If
                            Case AssignmentType.Television
                                If myViewer IsNot Nothing AndAlso myViewer.TelevisionLayer IsNot Nothing AndAlso myViewer.TelevisionLayer.Playlist IsNot Nothing Then
                                    StopPlaylist(_AssignmentType)
                                End If
                            Case AssignmentType.MMS
                                If myViewer IsNot Nothing AndAlso myViewer.MMSLayer IsNot Nothing AndAlso myViewer.MMSLayer.Playlist IsNot Nothing Then
                                    StopPlaylist(_AssignmentType)
                                End If
                        End Select
                    End If
                End If
            Catch ex As Exception
                ' Every failure, including those rethrown from StartPlaylist, ends here and is
                ' only logged; the Finally block still re-arms the timer, so a failing start is
                ' retried every second.
                myLogging.LogEvent("_tmrPlaylists_elapsed ex (a) " & ex.Message, EventLogEntryType.Error)
                Try
                    ' Because And binds tighter than Or, this matches when the upper-cased message
                    ' contains OFFICE, POWERPOINT and any one of the listed version strings; any
                    ' other message gets the generic log line.
                    If ex.Message.ToUpper.Contains("OFFICE") And ex.Message.ToUpper.Contains("POWERPOINT") And ex.Message.ToUpper.Contains("VERSION=11.0.0.0,") Or ex.Message.ToUpper.Contains("OFFICE") And ex.Message.ToUpper.Contains("POWERPOINT") And ex.Message.ToUpper.Contains("VERSION=12.0.0.0,") Or ex.Message.ToUpper.Contains("OFFICE") And ex.Message.ToUpper.Contains("POWERPOINT") And ex.Message.ToUpper.Contains("VERSION=14.0.0.0,") Or ex.Message.ToUpper.Contains("OFFICE") And ex.Message.ToUpper.Contains("POWERPOINT") And ex.Message.ToUpper.Contains("VERSION=15.0.0.0,") Or ex.Message.ToUpper.Contains("OFFICE") And ex.Message.ToUpper.Contains("POWERPOINT") And ex.Message.ToUpper.Contains("VERSION=16.0.0.0,") Then
                        myLogging.LogEvent("FileLoadException: Check your installation! Make sure that the .Net Programmability Support option is checked for PowerPoint in the Microsoft Office installation. Click Start > Control Panel > Add or Remove Programs. Locate the Microsoft Office program and click the Change button. Choose 'Add or Remove Features' from the menu options. Check the 'Choose advanced customization of applications' option and click Next. Open the Microsoft Office PowerPoint folder and make sure that the '.Net Programmability Support' is installed. If not, click the option and choose 'Run from My Computer' and hit the Update button. " & ex.Message, EventLogEntryType.Error)
                    Else
                        myLogging.LogEvent("Failed to check for playlists: " & ex.Message, EventLogEntryType.Error)
                    End If
                Catch
                End Try
            Finally
                ' Runs after every tick, including the early exits, unless Dispose has already
                ' cleared the timer.
                If Not _tmrPlaylists Is Nothing Then
                    ' Fixes the polling period at one second after every tick, overriding the
                    ' initial 5000 ms and any value set through TimerInterval.
                    If _tmrPlaylists.Interval <> 1000 * 1 Then _tmrPlaylists.Interval = 1000 * 1
                    _tmrPlaylists.Start()
                End If
            End Try
        End Sub

#End Region 'Timers

#Region "Playlist"

        ''' <summary>
        ''' Loads a schedule into the layer for the given type. For Player and Audio it builds the
        ''' item collection, assigns it to the layer and starts a low-priority background thread to
        ''' copy the files. For the other types it sets the layer playlist and delegates to the
        ''' viewer. Any failure is rethrown with only its message, for the caller to reset the
        ''' layer.
        ''' </summary>
        Public Sub StartPlaylist(ByVal _AssignmentType As AssignmentType, ByVal Schedule As clsLocalDatabase.Schedule)
            Try
                'Start new list

                myLogging.LogDebug("StartPlaylist")
                ' The viewer and its layer are checked again before each use, both before and
                ' after the item list is built.
                If myViewer Is Nothing Then Exit Sub
                Select Case _AssignmentType
                    Case AssignmentType.Player
                        ' Only one copy thread is kept per scheduler, so any running one is
                        ' aborted before a new list replaces it.
                        If Not _DownloadThread Is Nothing Then
                            _DownloadThread.Abort()
                            _Downloading = False
                        End If
                        If myViewer Is Nothing Then Exit Sub
                        If myViewer.VideoLayer Is Nothing Then Exit Sub
                        ' Load playlist
                        myViewer.VideoLayer.Playlist = Schedule

                        'Build Playlist
                        myLogging.LogDebug("StartPlaylist buildplaylistitems")
                        ' Builds the list of playable files for this schedule; its count decides
                        ' below whether the playlist is kept.
                        Dim DownloadableFiles As Collection = BuildPlaylistItems(_AssignmentType, Schedule)

                        ' Checked again after the build because the viewer is referenced through
                        ' shared state and the build step may take time.
                        If myViewer Is Nothing Then Exit Sub
                        If myViewer.VideoLayer Is Nothing Then Exit Sub
                        myViewer.VideoLayer.PlaylistItems = DownloadableFiles
                        myLogging.LogDebug("StartPlaylist built " & DownloadableFiles.Count)

                        ' With zero items the layer's playlist is cleared, so the next tick sees
                        ' it as empty and tries the start again; the copy thread below is still
                        ' started with the empty collection.
                        If DownloadableFiles.Count = 0 Then
                            myLogging.LogEvent("Playlist " & Schedule.Name & " contains no files that can be played back at this time.", EventLogEntryType.Error)
                            myViewer.VideoLayer.Playlist = Nothing
                        End If

                        ' The copy worker gets this scheduler as Parent along with the schedule,
                        ' the items and the schedule's CopyLocal setting.
                        Dim oCopyFilesThread As New clsScheduler.CopyFilesThread
                        With oCopyFilesThread
                            .Parent = Me
                            .AssignmentType = _AssignmentType
                            .Schedule = Schedule
                            .PlaylistItems = DownloadableFiles
                            .CopyLocal = Schedule.CopyLocal
                        End With

                        ' The thread is stored in the field so that a later start, StopPlaylist or
                        ' Dispose can abort it.
                        _DownloadThread = New Threading.Thread(New ThreadStart(AddressOf oCopyFilesThread.StartThread))

                        With _DownloadThread
                            ' Lowest priority keeps copying from competing with playback, and as a
                            ' background thread it does not keep the process alive at exit.
                            .Priority = ThreadPriority.Lowest
                            .IsBackground = True
                            .Start()
                        End With

                        ' Marked as downloading right after the thread starts; the flag is cleared
                        ' here only when the thread is aborted.
                        _Downloading = True
                    ' Audio repeats the Player steps against the audio layer, without the debug
                    ' log lines.
                    Case AssignmentType.Audio
                        If Not _DownloadThread Is Nothing Then
                            _DownloadThread.Abort()
                            _Downloading = False
                        End If
                        If myViewer Is Nothing Then Exit Sub
                        If myViewer.AudioLayer Is Nothing Then Exit Sub
                        'Load playlist
                        myViewer.AudioLayer.Playlist = Schedule

                        'Build Playlist
                        Dim DownloadableFiles As Collection = BuildPlaylistItems(_AssignmentType, Schedule)

                        If myViewer Is Nothing Then Exit Sub
                        If myViewer.AudioLayer Is Nothing Then Exit Sub
                        myViewer.AudioLayer.PlaylistItems = DownloadableFiles

                        If DownloadableFiles.Count = 0 Then
                            myLogging.LogEvent("Playlist " & Schedule.Name & " contains no files that can be played back at this time.", EventLogEntryType.Error)
                            myViewer.AudioLayer.Playlist = Nothing
                        End If

                        Dim oCopyFilesThread As New clsScheduler.CopyFilesThread
                        With oCopyFilesThread
                            .Parent = Me
                            .AssignmentType = _AssignmentType
                            .Schedule = Schedule
                            .PlaylistItems = DownloadableFiles
                            .CopyLocal = Schedule.CopyLocal
                        End With

                        _DownloadThread = New Threading.Thread(New ThreadStart(AddressOf oCopyFilesThread.StartThread))
                        With _DownloadThread
                            .Priority = ThreadPriority.Lowest
                            .IsBackground = True
                            .Start()
                        End With

                        _Downloading = True
                    ' Tickers, Television and MMS build no item list here and start no copy
                    ' thread; their layers are dereferenced without a null check, so the viewer
                    ' must have created them.
                    Case AssignmentType.Tickers
                        myViewer.TickerLayer.Playlist = Schedule
                        myViewer.StartPlaylist(_AssignmentType, Schedule)
                    Case AssignmentType.Television
                        myViewer.TelevisionLayer.Playlist = Schedule
                        myViewer.StartPlaylist(_AssignmentType, Schedule)
                    Case AssignmentType.MMS
                        myViewer.MMSLayer.Playlist = Schedule
                        myViewer.StartPlaylist(_AssignmentType, Schedule)
                End Select
            Catch ex As Exception
                ' Only the message reaches the caller; the exception type and stack trace are not
                ' carried up.
                Throw New Exception(ex.Message) 'Throw Up
            End Try
        End Sub

        ''' <summary>
        ''' Aborts and releases the copy thread, clears the download flag, then asks the viewer to
        ''' stop the layer for this type, passing True as the second argument.
        ''' </summary>
        Public Sub StopPlaylist(ByVal _AssignmentType As AssignmentType)
            If Not _DownloadThread Is Nothing Then
                _DownloadThread.Abort()
                _DownloadThread = Nothing
                _Downloading = False
            End If
            If Not myViewer Is Nothing Then
                ' Runs even when no copy thread exists, so Tickers, Television and MMS, which
                ' never start one, are still stopped through the viewer.
                myViewer.StopPlaylist(_AssignmentType, True)
            End If
        End Sub

#End Region 'Playlist

    End Class


End Class
