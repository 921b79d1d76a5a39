' Runs the full-screen viewer window that hosts the playback layers for video, audio, television,
' ticker and MMS assignments, together with a set of timers and a PowerPoint application
' reference. Load builds the splash look (logo, icon, company label, progress bar). Start then
' shows the form, applies the player's sound and colour settings, creates the layers and timers,
' and waits in FormUIStartup for the server connection before replacing the layers with fresh
' ones. Stop tears down the layers, usage logging, timers, PowerPoint and the child forms, and
' restores the taskbar and cursor. StopFromRemote runs a narrower teardown, StopDelPowerPoint, on
' a delegate thread and polls StopInProgress until that routine clears it.
Imports System.Threading

Partial Public Class frmViewer
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set True near the start of Start, and set False at the end of Stop or when Start throws.
    ''' </summary>
    Public Running As Boolean
    ''' <summary>
    ''' Raised only in FormClosed, which runs after FormClosing has already called Stop.
    ''' </summary>
    Public CompletelyStopped As Boolean
    ''' <summary>
    ''' The enum value SmartFolder is the upper bound, so every assignment type value from zero to
    ''' SmartFolder has its own slot; Start resets only the video and audio slots.
    ''' </summary>
    Private PlaylistItemIndex(Server.AssignmentType.SmartFolder) As Double
    Private CurrentPlaylistItem(Server.AssignmentType.SmartFolder) As clsLocalDatabase.PlaylistItemDetail
    Public Television As frmTV
    Public MediaServer As frmMMS
    Public _ppTicker As clsTicker
    ''' <summary>
    ''' Both stop routines clear this, so the next run records a new mouse location.
    ''' </summary>
    Private _MouseLocationSet As Boolean
    Private _MouseLocation As System.Drawing.Point
    Public VideoLayer As clsPlayerLayer
    Public AudioLayer As clsPlayerLayer
    Public MMSLayer As clsPlayerLayer
    Public TelevisionLayer As clsPlayerLayer
    Public TickerLayer As clsPlayerLayer
    ''' <summary>
    ''' True from the first step of either stop routine; only Start sets it back to False.
    ''' </summary>
    Public Stopping As Boolean
    Friend WithEvents myPowerPoint As Microsoft.Office.Interop.PowerPoint.Application
    ''' <summary>
    ''' The handshake flag between StopFromRemote and StopDelPowerPoint; Stop also clears it as its
    ''' last step.
    ''' </summary>
    Public StopInProgress As Boolean

    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents lblCompanyName As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBoxLogo As System.Windows.Forms.PictureBox

    ''' <summary>
    ''' These are System.Timers.Timer objects with no SynchronizingObject set here, so their Elapsed
    ''' events are raised on thread-pool threads, not the UI thread.
    ''' </summary>
    Private WithEvents _tmrWatchDog As System.Timers.Timer
    Private WithEvents _tmrMoveMouse As System.Timers.Timer
    Private WithEvents _tmrScreenCapture As System.Timers.Timer
    Private WithEvents _tmrMonitorEnergy As System.Timers.Timer
    Private WithEvents _tmrScreenSaver As System.Timers.Timer
    Private WithEvents _tmrFlashWatch As System.Timers.Timer
    Private WithEvents _tmrImageSwitch As System.Timers.Timer
    Private WithEvents _tmrDataPointErrors As System.Timers.Timer
    Private WithEvents _tmrStop As System.Timers.Timer

    Private Sub frmViewer_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed

        myLogging.LogDebug("FormClosed 1")
        CompletelyStopped = True

    End Sub

    ''' <summary>
    ''' Closing the form runs the full Stop with ForStarting False, so the window is hidden before
    ''' it closes.
    ''' </summary>
    Private Sub frmViewer_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        myLogging.LogDebug("FormClosing 1")
        Me.Stop(False)
    End Sub

    Private Sub frmViewer_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        myLogging.LogDebug("frmplayer_load initiated")

        ' The logo has its own Try so that a missing or unreadable icon.png only leaves the logo
        ' empty, and the rest of Load still runs.
        Try
            Dim PictureFileName As String

            PictureFileName = System.Reflection.Assembly.GetExecutingAssembly().Location
            PictureFileName = System.IO.Path.GetDirectoryName(PictureFileName) & "\icon.png"
            If System.IO.File.Exists(PictureFileName) Then
                PictureBoxLogo.Image = System.Drawing.Image.FromFile(PictureFileName)
            End If

            PictureBoxLogo.BackColor = Color.Transparent

            ' With PictureBox1 as parent, the logo's Transparent back colour shows PictureBox1's
            ' content rather than the form behind it.
            PictureBoxLogo.Parent = PictureBox1
        Catch ex As Exception
            PictureBoxLogo.Image = Nothing
        End Try
        Try

            ' A new handler object is attached each time Load runs; Application.ThreadException
            ' receives exceptions left unhandled on Windows Forms UI threads.
            AddHandler Application.ThreadException, AddressOf (New ThreadExceptionHandler).Application_ThreadException


            Me.Text = ccProgramName

            Dim PictureFileName As String
            PictureFileName = System.Reflection.Assembly.GetExecutingAssembly().Location
            PictureFileName = System.IO.Path.GetDirectoryName(PictureFileName) & "\icon.ico"
            If System.IO.File.Exists(PictureFileName) Then
                Me.Icon = New System.Drawing.Icon(PictureFileName)
            End If

            ' Turns off the check that throws when controls are touched from a thread other than
            ' their creator's, such as the timer threads above.
            Control.CheckForIllegalCrossThreadCalls = False
            ' A missing or empty Company setting falls back to ccProgramCompany, and the label
            ' then shows "© " followed by that name.
            Dim strCompany As String = myLogging.GetConfigFileSetting(_configFile, "Company")
            If strCompany Is Nothing Then strCompany = ""
            If strCompany = "" Then strCompany = ccProgramCompany
            Me.lblCompanyName.Text = "© " & strCompany
            ' The progress bar and company label make up the splash view, which FormUIStartup
            ' hides again.
            ProgressBar1.Visible = True
            lblCompanyName.Visible = True
            ProgressBar1.BringToFront()
            lblCompanyName.BringToFront()
            Me.Refresh()


            Try
                PictureBox1.Dock = DockStyle.Fill
                PictureBox2.Dock = DockStyle.Fill
            Catch ex As Exception

            End Try

        Catch ex As Exception
            ' Any failure after the logo block is logged at Information level only, and the form
            ' still finishes loading.
            myLogging.LogEvent("Error loading viewer " & ex.Message, EventLogEntryType.Information)
        End Try

    End Sub

    ''' <summary>
    ''' Shows the form, prepares layers, timers and the background, then blocks in FormUIStartup
    ''' until the server is connected; a failure anywhere is logged and leaves Running False.
    ''' </summary>
    Public Sub Start()

        Try

            Me.Visible = True
            Me.Refresh()
            Running = True

            myLogging.LogEvent("Loading viewer", EventLogEntryType.Information)

            ' The taskbar logic runs only on a machine whose lower-cased name differs from the
            ' literal here; there it hides the taskbar for DisplayMonitor 0, or for DisplayMonitor
            ' 1 when only one screen exists.
            If My.Computer.Name.ToLower() <> "welnetia" Then
                If Not myPlayer Is Nothing And Not myPlayer.Player Is Nothing Then


                    If myPlayer.Player.DisplayMonitor = 0 Then
                        myUI.HideTaskbar()
                    ElseIf (myPlayer.Player.DisplayMonitor = 1) And (Screen.AllScreens.Count = 1) Then
                        myUI.HideTaskbar()
                    End If


                End If
            End If

            If Not myPlayer.Player Is Nothing Then

                myLogging.LogDebug("SoundEnabled")
                ' The volume is applied only when sound is enabled.
                myPlayer.SoundEnabled(myPlayer.Player.SoundEnabled)
                If myPlayer.Player.SoundEnabled Then
                    myLogging.LogDebug("SoundVolume")
                    myPlayer.SoundVolume(myPlayer.Player.SoundVolume)
                End If

                ' If the player's colour cannot be applied, the form keeps its previous back
                ' colour.
                Try
                    Me.BackColor = myPlayer.Player.BackColor
                Catch ex As Exception

                End Try

                ' The four light colours get black label text and any other colour gets white; for
                ' example, Color.Black gives white text.
                Select Case Me.BackColor
                    Case Color.White, Color.WhiteSmoke, Color.Gray, Color.LightGray
                        Me.lblCompanyName.ForeColor = Color.Black
                    Case Else
                        Me.lblCompanyName.ForeColor = Color.White
                End Select

            End If


            ' These layers are temporary, because FormUIStartup disposes and recreates all five
            ' after its connection wait.
            Try
                myLogging.LogDebug("New layers from frmviewerstart")
                VideoLayer = New clsPlayerLayer(Server.AssignmentType.atVideo)
                AudioLayer = New clsPlayerLayer(Server.AssignmentType.atAudio)
                TelevisionLayer = New clsPlayerLayer(Server.AssignmentType.atTelevision)
                TickerLayer = New clsPlayerLayer(Server.AssignmentType.atTicker)
                MMSLayer = New clsPlayerLayer(Server.AssignmentType.atMMS)
                PlaylistItemIndex(Server.AssignmentType.atVideo) = 0
                PlaylistItemIndex(Server.AssignmentType.atAudio) = 0
                CurrentPlaylistItem(Server.AssignmentType.atVideo) = Nothing
                CurrentPlaylistItem(Server.AssignmentType.atAudio) = Nothing

                If Not myViewer.VideoLayer Is Nothing Then myViewer.VideoLayer.Playlist = Nothing
                If Not myViewer.AudioLayer Is Nothing Then myViewer.AudioLayer.Playlist = Nothing
                If Not myViewer.TickerLayer Is Nothing Then myViewer.TickerLayer.Playlist = Nothing
                If Not myViewer.TelevisionLayer Is Nothing Then myViewer.TelevisionLayer.Playlist = Nothing
                If Not myViewer.MMSLayer Is Nothing Then myViewer.MMSLayer.Playlist = Nothing

            Catch ex As Exception
                myLogging.LogDebug("frmViewer Start KXD 11 " & ex.Message)
            End Try

            Stopping = False

            ' Clears the running flag and drops the PowerPoint reference, so this session starts
            ' with no application attached.
            myPowerpointRunning = False
            myPowerPoint = Nothing
            myLogging.LogDebug("myPowerPoint = Nothing ")

            ' Every Start builds new timer objects.
            SetTimers()
            ' TopMost is switched on and then off, with DoEvents between, so the window is raised
            ' above others once without staying pinned on top.
            Me.Activate()
            Me.TopMost = True
            Application.DoEvents()
            Me.BringToFront()
            Application.DoEvents()

            Me.TopMost = False

            ' This blocks the calling thread for at least three seconds and then until myServer
            ' reports a connection.
            FormUIStartup()
            MoveMouse()

            ' When background.png exists, it replaces the back colour and both picture boxes are
            ' hidden so that the image shows through.
            Try
                Dim PictureFileName As String
                PictureFileName = System.Reflection.Assembly.GetExecutingAssembly().Location
                PictureFileName = System.IO.Path.GetDirectoryName(PictureFileName) & "\background.png"
                If System.IO.File.Exists(PictureFileName) Then
                    ' Assigning Nothing gives Color.Empty, which resets BackColor to its default.
                    Me.BackColor = Nothing
                    ' A restart replaces the image of the start before, which is disposed.
                    Dim replaced As Image = Me.BackgroundImage
                    Me.BackgroundImage = System.Drawing.Image.FromFile(PictureFileName)
                    If replaced IsNot Nothing Then replaced.Dispose()
                    PictureBox1.Visible = False
                    PictureBox2.Visible = False
                End If
            Catch ex As Exception
                PictureBoxLogo.Image = Nothing
            End Try

        Catch ex As Exception
            myLogging.LogEvent("Error starting viewer " & ex.Message, EventLogEntryType.Information)
            Running = False
        End Try


    End Sub

    ''' <summary>
    ''' Keeps the splash up for at least three seconds, polls myServer.Connected once a second, then
    ''' hides the splash and raises the window. The loop returns only once Connected is True.
    ''' Afterwards it swaps in a fresh set of layers.
    ''' </summary>
    Private Sub FormUIStartup()
        Try
            Me.BringToFront()
            Me.Refresh()
            Thread.Sleep(3000)
            If Not myServer Is Nothing Then
                While Not myServer.Connected
                    Thread.Sleep(1000)
                End While
            End If
            lblCompanyName.Visible = False
            ProgressBar1.Visible = False
            Me.Refresh()
            Me.Activate()
            Me.BringToFront()
            Application.DoEvents()
            ' The same TopMost on, then off, sequence as in Start, here with SetForegroundWindow
            ' between, to bring the window to the foreground after the wait.
            Me.TopMost = True

            Application.DoEvents()
            Me.BringToFront()

            Application.DoEvents()
            Try
                ' The handle is used only while the form is alive, and any error from the call is
                ' ignored.
                If Not Me.IsDisposed Then SetForegroundWindow(Me.Handle)
            Catch

            End Try

            Application.DoEvents()
            Me.TopMost = False

        Catch ex As Exception

        End Try

        ' Each existing layer is disposed before it is replaced, so the layers used for playback
        ' are the ones created after the wait.
        Try
            If Not VideoLayer Is Nothing Then
                VideoLayer.Dispose()
                VideoLayer = Nothing
            End If
            If Not AudioLayer Is Nothing Then
                AudioLayer.Dispose()
                AudioLayer = Nothing
            End If
            If Not TelevisionLayer Is Nothing Then
                TelevisionLayer.Dispose()
                TelevisionLayer = Nothing
            End If
            If Not TickerLayer Is Nothing Then
                TickerLayer.Dispose()
                TickerLayer = Nothing
            End If
            If Not MMSLayer Is Nothing Then
                MMSLayer.Dispose()
                MMSLayer = Nothing
            End If
            myLogging.LogDebug("New layers from formuistartup")
            VideoLayer = New clsPlayerLayer(Server.AssignmentType.atVideo)
            AudioLayer = New clsPlayerLayer(Server.AssignmentType.atAudio)
            TelevisionLayer = New clsPlayerLayer(Server.AssignmentType.atTelevision)
            TickerLayer = New clsPlayerLayer(Server.AssignmentType.atTicker)
            MMSLayer = New clsPlayerLayer(Server.AssignmentType.atMMS)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Runs StopDelPowerPoint on a thread-pool thread through the delegate's BeginInvoke, then
    ''' sleeps in 100 ms steps until StopInProgress is False. Unlike Stop, this path does not hide
    ''' the form, restore the taskbar, reset the cursor or stop the television, ticker and MMS
    ''' forms.
    ''' </summary>
    Public Sub StopFromRemote()

        Dim theDelegate As StopDel
        theDelegate = New StopDel(AddressOf StopDelPowerPoint)
        ' The flag is raised before BeginInvoke, so the wait loop cannot see a stale False before
        ' the worker has started.
        StopInProgress = True
        theDelegate.BeginInvoke(Nothing, Nothing)
        While StopInProgress
            Thread.Sleep(100)
        End While
        myLogging.LogDebug("Stopping viewer cc")

    End Sub

    ''' <summary>
    ''' With On Error Resume Next, a failing step passes control to the next one, so the teardown
    ''' always reaches the final flag resets. ForStarting True leaves the form's visibility as it
    ''' is.
    ''' </summary>
    Public Sub [Stop](ByVal ForStarting As Boolean)

        On Error Resume Next

        Stopping = True
        _MouseLocationSet = False
        If Not ForStarting And Me.Visible = True Then Me.Visible = False
        ' Moves the pointer to the screen centre, both here and again at the end.
        ResetCursor()
        myUI.ShowTaskBar()

        myLogging.LogDebug("Stop ")
        ' The "Stopping viewer" event is logged only when a video layer exists.
        If Not VideoLayer Is Nothing Then
            myLogging.LogEvent("Stopping viewer", EventLogEntryType.Information)
            VideoLayer.Dispose()
            VideoLayer = Nothing
        End If
        If Not AudioLayer Is Nothing Then
            AudioLayer.Dispose()
            AudioLayer = Nothing
        End If
        If Not MMSLayer Is Nothing Then
            MMSLayer.Dispose()
            MMSLayer = Nothing
        End If
        If Not TelevisionLayer Is Nothing Then
            TelevisionLayer.Dispose()
            TelevisionLayer = Nothing
        End If
        If Not TickerLayer Is Nothing Then
            TickerLayer.Dispose()
            TickerLayer = Nothing
        End If

        If Not myPlayer Is Nothing Then
            If Not myPlayer.Player Is Nothing Then
                ' Usage is closed for all five assignment types, but only when the player logs
                ' usage.
                If myPlayer.Player.LogUsage Then
                    myLogging.UsageStop(Server.AssignmentType.atVideo)
                    myLogging.UsageStop(Server.AssignmentType.atAudio)
                    myLogging.UsageStop(Server.AssignmentType.atTicker)
                    myLogging.UsageStop(Server.AssignmentType.atTelevision)
                    myLogging.UsageStop(Server.AssignmentType.atMMS)
                End If
            End If
        End If

        ' Each timer is stopped, disposed and set to Nothing, and SetTimers creates new ones on
        ' the next Start.
        If Not _tmrWatchDog Is Nothing Then
            _tmrWatchDog.Stop()
            _tmrWatchDog.Dispose()
            _tmrWatchDog = Nothing
        End If

        If Not _tmrFlashWatch Is Nothing Then
            _tmrFlashWatch.Stop()
            _tmrFlashWatch.Dispose()
            _tmrFlashWatch = Nothing
        End If

        If Not _tmrScreenCapture Is Nothing Then
            _tmrScreenCapture.Stop()
            _tmrScreenCapture.Dispose()
            _tmrScreenCapture = Nothing
        End If

        If Not _tmrScreenSaver Is Nothing Then
            _tmrScreenSaver.Stop()
            _tmrScreenSaver.Dispose()
            _tmrScreenSaver = Nothing
        End If

        If Not _tmrMoveMouse Is Nothing Then
            _tmrMoveMouse.Stop()
            _tmrMoveMouse.Dispose()
            _tmrMoveMouse = Nothing
        End If

        If Not _tmrImageSwitch Is Nothing Then
            _tmrImageSwitch.Stop()
            _tmrImageSwitch.Dispose()
            _tmrImageSwitch = Nothing
        End If

        If Not _tmrDataPointErrors Is Nothing Then
            _tmrDataPointErrors.Stop()
            _tmrDataPointErrors.Dispose()
            _tmrDataPointErrors = Nothing
        End If
        StopPowerPoint()

        If Not Television Is Nothing Then
            Television.Stop()
        End If
        If Not _ppTicker Is Nothing Then
            _ppTicker.Stop()
        End If
        If Not MediaServer Is Nothing Then
            MediaServer.Stop()
        End If


        ' DisableNormalScreenSaver is called with False only when the player is not in
        ' screen-saver mode.
        If myPlayer.TaskbarWasHidden Then
            myUI.ShowTaskBar()
        End If
        If Not myPlayer.ScreenSaverMode Then
            myUI.DisableNormalScreenSaver(False)
        End If

        ' The image, video and audio stops run after the layers and timers are gone.
        ImageStop()
        VideoStop()
        AudioStop()

        If Not MediaServer Is Nothing Then
            MediaServer.Stop()
        End If
        Running = False
        If Not ForStarting And Me.Visible = True Then Me.Visible = False
        ResetCursor()
        ' Clearing the flag here also releases any StopFromRemote that is waiting.
        StopInProgress = False


    End Sub

    ''' <summary>
    ''' Performs the same layer, usage-log and timer teardown as Stop, then shuts down PowerPoint
    ''' work. It does not touch form visibility, the taskbar, the cursor or the child forms.
    ''' </summary>
    Public Sub StopDelPowerPoint()
        ' Errors are passed over so the routine always reaches the end and clears
        ' StopInProgress; otherwise StopFromRemote would keep waiting.
        On Error Resume Next

        Stopping = True
        _MouseLocationSet = False
        If Not VideoLayer Is Nothing Then
            VideoLayer.Dispose()
            VideoLayer = Nothing
        End If
        If Not AudioLayer Is Nothing Then
            AudioLayer.Dispose()
            AudioLayer = Nothing
        End If
        If Not MMSLayer Is Nothing Then
            MMSLayer.Dispose()
            MMSLayer = Nothing
        End If
        If Not TelevisionLayer Is Nothing Then
            TelevisionLayer.Dispose()
            TelevisionLayer = Nothing
        End If
        If Not TickerLayer Is Nothing Then
            TickerLayer.Dispose()
            TickerLayer = Nothing
        End If

        myLogging.LogDebug("Stop 2")

        If Not myPlayer Is Nothing Then
            If Not myPlayer.Player Is Nothing Then
                If myPlayer.Player.LogUsage Then
                    myLogging.UsageStop(Server.AssignmentType.atVideo)
                    myLogging.UsageStop(Server.AssignmentType.atAudio)
                    myLogging.UsageStop(Server.AssignmentType.atTicker)
                    myLogging.UsageStop(Server.AssignmentType.atTelevision)
                    myLogging.UsageStop(Server.AssignmentType.atMMS)
                End If
            End If
        End If

        myLogging.LogDebug("Stop 3")

        If Not _tmrWatchDog Is Nothing Then
            _tmrWatchDog.Stop()
            _tmrWatchDog.Dispose()
            _tmrWatchDog = Nothing
        End If

        If Not _tmrFlashWatch Is Nothing Then
            _tmrFlashWatch.Stop()
            _tmrFlashWatch.Dispose()
            _tmrFlashWatch = Nothing
        End If

        If Not _tmrScreenCapture Is Nothing Then
            _tmrScreenCapture.Stop()
            _tmrScreenCapture.Dispose()
            _tmrScreenCapture = Nothing
        End If


        If Not _tmrScreenSaver Is Nothing Then
            _tmrScreenSaver.Stop()
            _tmrScreenSaver.Dispose()
            _tmrScreenSaver = Nothing
        End If

        If Not _tmrMoveMouse Is Nothing Then
            _tmrMoveMouse.Stop()
            _tmrMoveMouse.Dispose()
            _tmrMoveMouse = Nothing
        End If

        If Not _tmrImageSwitch Is Nothing Then
            _tmrImageSwitch.Stop()
            _tmrImageSwitch.Dispose()
            _tmrImageSwitch = Nothing
        End If

        If Not _tmrDataPointErrors Is Nothing Then
            _tmrDataPointErrors.Stop()
            _tmrDataPointErrors.Dispose()
            _tmrDataPointErrors = Nothing
        End If

        myLogging.LogDebug("Stopping viewer b")
        myLogging.LogDebug("StopDelPowerPoint")

        ' The order runs from slide shows, to presentations, to the application itself.
        ClosePowerPointSlideShows()
        ClosePowerPointPresentations()
        StopPowerPoint()

        StopInProgress = False
        myLogging.LogDebug("Stopping viewer b done")

    End Sub

    Private Sub ResetCursor()
        ' For example, ScreenXmax 1920 and ScreenYmax 1080 give (960, 540); CInt rounds halves to
        ' even, so 1921 / 2 = 960.5 becomes 960.
        Cursor.Position = New System.Drawing.Point(CInt(ScreenXmax / 2), CInt(ScreenYmax / 2))
    End Sub

    ''' <summary>
    ''' Creates a new instance for each timer field; because the fields are WithEvents, their
    ''' handlers attach to the new objects. Intervals are in milliseconds.
    ''' </summary>
    Private Sub SetTimers()
        'Set timers
        _tmrStop = New System.Timers.Timer
        ' A one-shot 100 ms timer, created disabled, so it runs only when started elsewhere.
        With _tmrStop
            .AutoReset = False
            .Interval = 100
            .Enabled = False
        End With
        _tmrWatchDog = New System.Timers.Timer
        ' A one-shot timer that fires after 30 seconds; with AutoReset False it fires once unless
        ' it is restarted.
        With _tmrWatchDog
            .AutoReset = False
            .Interval = 30000
            .Enabled = True
            .Start()
        End With
        _tmrScreenCapture = New System.Timers.Timer
        ' A one-shot timer that fires one second after Start.
        With _tmrScreenCapture
            .AutoReset = False
            .Interval = 1000
            .Enabled = True
            .Start()
        End With

        _tmrMoveMouse = New System.Timers.Timer
        With _tmrMoveMouse
            .AutoReset = True
            ' 5000 * 12 = 60000 ms, so the timer fires every minute and repeats.
            .Interval = 5000 * 12
            .Enabled = True
            .Start()
        End With

        _tmrMonitorEnergy = New System.Timers.Timer
        With _tmrMonitorEnergy
            .AutoReset = True
            ' 5000 * 10 = 50000 ms; Enabled True followed by Stop() leaves this timer created but
            ' not running.
            .Interval = (5000 * 10)
            .Enabled = True
            .Stop()
        End With
        _tmrScreenSaver = New System.Timers.Timer
        With _tmrScreenSaver
            .AutoReset = True
            .Interval = 100
            myLogging.LogDebug("ScreenSaverMode=" & myPlayer.ScreenSaverMode.ToString)
            ' A repeating 100 ms timer that runs only in screen-saver mode.
            .Enabled = myPlayer.ScreenSaverMode
            If .Enabled Then
                .Start()
            End If
        End With
        _tmrImageSwitch = New System.Timers.Timer
        ' A one-shot 10-second timer, created disabled.
        With _tmrImageSwitch
            .AutoReset = False
            .Interval = 10000
            .Enabled = False
        End With
        _tmrFlashWatch = New System.Timers.Timer
        ' A one-shot 25 ms timer, created disabled.
        With _tmrFlashWatch
            .AutoReset = False
            .Interval = 25
            .Enabled = False
        End With
        _tmrDataPointErrors = New System.Timers.Timer
        With _tmrDataPointErrors
            .AutoReset = True
            .Interval = 5000
            ' Repeats every five seconds; setting Enabled to True starts it without a Start call.
            .Enabled = True
        End With
    End Sub


End Class
