' Event handlers and nested helper classes of the viewer form that run its playback layers:
' PowerPoint slide-show events, a scrolling ticker window, periodic draining of a local error
' database, and per-layer player objects that clean up temp files. Work such as advancing to the
' next item is handed to a new thread through small holder classes, whose public fields carry the
' arguments into a parameterless StartThread. The ticker is a separate top-most form. It is sized
' and placed from a Schedule's settings and the viewer's bounds, and it is stopped when the viewer
' resizes. Each clsPlayerLayer owns a clsScheduler for its assignment type; playlist and
' additional layers also get a self-rearming timer that deletes temp files no current playlist
' references.
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports System.IO
Partial Public Class frmViewer
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set to True once the form has first been shown.
    ''' </summary>
    Private bshown As Boolean

    ''' <summary>
    ''' Carries the form and assignment type into a thread, because a ThreadStart delegate takes no
    ''' arguments; set both fields before starting the thread.
    ''' </summary>
    Public Class NextItemThread
        Public Parent As frmViewer
        Public AssignmentType As ValneRio.IPoint.Server.AssignmentType
        Public Sub StartThread()
            Try
                ' NextItem runs only while the global viewer is set; any exception is swallowed so
                ' a failure on this worker thread cannot end the process.
                If myViewer IsNot Nothing Then
                    If AdvancedLogging() Then
                        myLogging.LogDebug("StartThread nextitemthread")
                    End If
                    Parent.NextItem(Me.AssignmentType)
                End If
            Catch ex As Exception

            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Same holder pattern as NextItemThread, passing a slide position to NextSlide on a worker
    ''' thread.
    ''' </summary>
    Public Class NextSlideThread
        Public Parent As frmViewer
        Public pos As Double
        Public Sub StartThread()
            Try
                If myViewer IsNot Nothing Then
                    Parent.NextSlide(pos)
                End If
            Catch ex As Exception

            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Owns one ticker form, whose look and text all come from Schedule; Schedule must be set
    ''' before Start, and the other members assume Start has created the form.
    ''' </summary>
    Public Class clsTicker
        Private _tickerForm As frmTicker
        Public Parent As frmViewer
        Public Schedule As clsLocalDatabase.Schedule
        Private _text As String

        ''' <summary>
        ''' Builds, places and styles the ticker form, then shows it modally; ShowDialog blocks, so
        ''' Start does not return until the form is closed or disposed.
        ''' </summary>
        Public Sub Start()
            _tickerForm = New frmTicker
            With _tickerForm
                .Left = 0
                .Top = 0
                .Width = 0
                .Height = 0
                .TopMost = True
                ' Monitor 1 takes the first entry of AllScreens and monitor 2 the second; any
                ' other value, or a second monitor that is absent, leaves the shared Screen values
                ' as they were. Xmax and Ymax receive a width and height, not a right edge: a
                ' second screen spanning Left 1920 to Right 3840 gives ScreenXmin 1920 and
                ' ScreenXmax 1920.
                Select Case myPlayer.Player.DisplayMonitor
                    Case 1
                        Dim MonitorCount As Double = 0
                        For Each scrn As Screen In System.Windows.Forms.Screen.AllScreens
                            MonitorCount += 1
                            If MonitorCount = 1 Then
                                ScreenXmin = scrn.Bounds.Left
                                ScreenYmin = scrn.Bounds.Top
                                ScreenXmax = scrn.Bounds.Right - scrn.Bounds.Left
                                ScreenYmax = scrn.Bounds.Bottom - scrn.Bounds.Top
                            End If
                        Next
                    Case 2
                        Dim MonitorCount As Double = 0
                        For Each scrn As Screen In System.Windows.Forms.Screen.AllScreens
                            MonitorCount += 1
                            If MonitorCount = 2 Then
                                ScreenXmin = scrn.Bounds.Left
                                ScreenYmin = scrn.Bounds.Top
                                ScreenXmax = scrn.Bounds.Right - scrn.Bounds.Left
                                ScreenYmax = scrn.Bounds.Bottom - scrn.Bounds.Top
                            End If
                        Next
                End Select
                ' On monitor 2, any non-empty WindowTop, WindowLeft, WindowWidth or WindowHeight
                ' setting replaces the screen value. Text goes through CDbl, which uses the
                ' current culture, then through CInt, which rounds half to even, so "1920.6"
                ' becomes 1921 and "1920.5" becomes 1920.
                If myPlayer.Player.DisplayMonitor = 2 Then
                    Dim _top As String = myLogging.GetConfigFileSetting(_configfile, "WindowTop")
                    If _top Is Nothing Then _top = ""
                    If _top <> "" Then
                        ScreenYmin = CInt(CDbl(_top))
                    End If
                    Dim _left As String = myLogging.GetConfigFileSetting(_configfile, "WindowLeft")
                    If _left Is Nothing Then _left = ""
                    If _left <> "" Then
                        ScreenXmin = CInt(CDbl(_left))
                    End If
                    Dim _width As String = myLogging.GetConfigFileSetting(_configfile, "WindowWidth")
                    If _width Is Nothing Then _width = ""
                    If _width <> "" Then
                        ScreenXmax = CInt(CDbl(_width))
                    End If
                    Dim _height As String = myLogging.GetConfigFileSetting(_configfile, "WindowHeight")
                    If _height Is Nothing Then _height = ""
                    If _height <> "" Then
                        ScreenYmax = CInt(CDbl(_height))
                    End If
                End If
                myLogging.LogDebug("ppTicker 1")
                ' Top is set here only for the log line; PrepareTicker later moves the form to the
                ' viewer's bottom edge.
                .Left = ScreenXmin
                .Top = ScreenYmin
                myLogging.LogDebug("ppTicker 2 Left " & .Left & "  " & .Top & " " & CInt(Schedule.TickerLocation))
                .ShowIcon = False
                .ShowInTaskbar = False
                .Icon = myViewer.Icon
                .Text = myViewer.Text
                .ContextMenuStrip = myViewer.ContextMenuStrip1
                myLogging.LogDebug("ppTicker 3")
                .Ticker1.ContextMenuStrip = myViewer.ContextMenuStrip1
                .Ticker1.TickerText = Schedule.TickerText
                myLogging.LogDebug("ppTicker 4")
                .Ticker1.TickerBackground = Schedule.TickerBackColor
                .Ticker1.TickerForeGround = Schedule.TickerFontColor
                myLogging.LogDebug("ppTicker 5")
                .Ticker1.FontFamily = Schedule.TickerFont
                .Ticker1.TickerLocation = Schedule.TickerLocation
                myLogging.LogDebug("ppTicker 6")
                .Ticker1.FontSize = Schedule.TickerSize
                .Ticker1.Speed = Schedule.TickerSpeed
                .Ticker1.Direction = Schedule.TickerDirection
                myLogging.LogDebug("ppTicker 7")
                ' Order matters: PrepareTicker sets the form height from the ticker control and
                ' positions the form, and only then does AnimateTicker start the movement.
                PrepareTicker()
                myLogging.LogDebug("ppTicker 8")
                AnimateTicker()
                myLogging.LogDebug("ppTicker 9")
                .BringToFront()
                .ShowDialog()
            End With
        End Sub

        ''' <summary>
        ''' Re-applies the visual settings from Schedule to a ticker that is already running; the
        ''' text is left unchanged. It does nothing until Start has created the form.
        ''' </summary>
        Public Sub ResetProperties()
            If Schedule IsNot Nothing AndAlso _tickerForm IsNot Nothing AndAlso _tickerForm.Ticker1 IsNot Nothing Then
                With _tickerForm
                    .Ticker1.TickerBackground = Schedule.TickerBackColor
                    .Ticker1.TickerForeGround = Schedule.TickerFontColor
                    .Ticker1.FontFamily = Schedule.TickerFont
                    .Ticker1.TickerLocation = Schedule.TickerLocation
                    .Ticker1.FontSize = Schedule.TickerSize
                    .Ticker1.Speed = Schedule.TickerSpeed
                    .Ticker1.Direction = Schedule.TickerDirection
                End With
            End If
        End Sub

        ''' <summary>
        ''' Errors are ignored, so this can be called whatever state the form is in.
        ''' </summary>
        Public Sub BringToFront()
            Try
                If _tickerForm IsNot Nothing Then
                    _tickerForm.BringToFront()
                End If
            Catch ex As Exception

            End Try


        End Sub

        ''' <summary>
        ''' Hides and disposes the form, which makes the blocking ShowDialog in Start return.
        ''' </summary>
        Public Sub [Stop]()
            If _tickerForm IsNot Nothing Then

                With _tickerForm
                    .Visible = False
                    .Hide()
                    .Dispose()
                End With
            End If
        End Sub

        ''' <summary>
        ''' Ticker1 is first called with Animate(False), and only after that is its Height read to
        ''' size the form. The form then sits flush with the viewer's bottom: a viewer Bottom of
        ''' 1080 and a ticker height of 40 give Top 1040. The control fills the form's width from
        ''' its top edge.
        ''' </summary>
        Private Sub PrepareTicker()
            With _tickerForm
                myLogging.LogDebug("ppTicker B1")
                .TopMost = True
                myLogging.LogDebug("ppTicker B2")
                .Ticker1.Animate(False, _tickerForm)
                myLogging.LogDebug("ppTicker B3")
                .Height = _tickerForm.Ticker1.Height
                myLogging.LogDebug("ppTicker B4")
                .Top = myViewer.Bottom - _tickerForm.Height
                myLogging.LogDebug("ppTicker B5")
                .Ticker1.Top = 0
                .Ticker1.Width = _tickerForm.Width
                myLogging.LogDebug("ppTicker B6")
            End With
        End Sub

        ''' <summary>
        ''' Starts the ticker movement; it needs the form that Start creates.
        ''' </summary>
        Public Sub AnimateTicker()
            _tickerForm.Ticker1.Animate(True, _tickerForm)
        End Sub

        ''' <summary>
        ''' Passes through to the ticker form, so it throws if Start has not run yet.
        ''' </summary>
        Public Property TickerText() As String
            Get
                Return _tickerForm.TickerText
            End Get
            Set(ByVal value As String)
                _tickerForm.TickerText = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' A slide show that ends on its own advances the playlist layer. The check on
    ''' _StoppingPlaylist keeps a deliberate stop from moving to the next item. NextItem runs on a
    ''' new thread, so this event handler returns without waiting for it.
    ''' </summary>
    Private Sub PowerPointSpecific_SlideShowEnded() Handles PowerPointSpecific.SlideShowEnded
        If Not _StoppingPlaylist Then
            myLogging.LogDebug("myPowerPoint_SlideShowEnd 1")
            Dim t As New NextItemThread
            t.Parent = Me
            t.AssignmentType = ValneRio.IPoint.Server.AssignmentType.Playlist
            Dim ns As New System.Threading.Thread(AddressOf t.StartThread)
            ns.Start()

            myLogging.LogDebug("myPowerPoint_SlideShowEnd 2")
        End If
    End Sub

    Private Sub PowerPointSpecific_SlideShowNextSlide(Position As Integer) Handles PowerPointSpecific.SlideShowNextSlide

    End Sub

    ''' <summary>
    ''' Any PowerPoint error reported by the wrapper shuts PowerPoint down; a failure while stopping
    ''' is only logged.
    ''' </summary>
    Private Sub PowerPointSpecific_ErrorsOnPowerPoint() Handles PowerPointSpecific.ErrorsOnPowerPoint
        Try
            myLogging.LogDebug("Event ErrorsOnPowerPoint ")
            StopPowerPoint()
        Catch ex As Exception
            myLogging.LogDebug("ErrorsOnPowerPoint: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The form size is re-applied on every repaint.
    ''' </summary>
    Private Sub frmViewer_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        SetFormSize()
    End Sub

#Region "Get Connectionstring"
    ''' <summary>
    ''' Runs the given SQL text on a new OLE DB connection and fills a DataTable that is renamed to
    ''' tablename. Failures are re-thrown as a plain Exception carrying only the original message.
    ''' </summary>
    Private Function GetDataText(ByVal connectionstring As String, ByVal tablename As String, ByVal text As String) As DataTable
        Dim dswdata As DataTable
        Dim dadpdata As OleDbDataAdapter

        Dim con As New OleDb.OleDbConnection(connectionstring)

        Try
            con.Open()
            dswdata = New DataTable
            Dim comdata As New OleDbCommand
            comdata.CommandType = CommandType.Text
            comdata.CommandText = text
            comdata.Connection = con
            dadpdata = New OleDbDataAdapter(comdata)
            dadpdata.Fill(dswdata)
            dswdata.TableName = tablename
            con.Close()
            Return dswdata
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            If dswdata IsNot Nothing Then dswdata.Dispose()
            If dadpdata IsNot Nothing Then dadpdata.Dispose()
            con.Dispose()

        End Try
    End Function
#End Region


    ''' <summary>
    ''' The static flag stops a second Elapsed event from running while a previous one is still
    ''' working, because System.Timers.Timer can raise events on several threads at once. The flag
    ''' is cleared on both the success path and the error path.
    ''' </summary>
    Private Sub _tmrDataPointErrors_Elapsed(sender As Object, e As System.Timers.ElapsedEventArgs) Handles _tmrDataPointErrors.Elapsed
        Static ActivityFlag As Boolean = False
        Try
            If ActivityFlag = True Then
                Exit Sub
            End If
            ActivityFlag = True
            ' Reads the per-user error database only if the file exists; a missing file makes the
            ' tick do nothing.
            Dim sDatabase As String = My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData & "\ValneRio\DPRTERR.mdb"
            Dim sDatabaseConnectionString As String
            If File.Exists(sDatabase) Then
                sDatabaseConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sDatabase & ";"

                'Starting connection
                Using oConnection As New OleDbConnection(sDatabaseConnectionString)
                    oConnection.Open()

                    Dim myAdapter As OleDbDataAdapter
                    Dim myCommand As OleDbCommand
                    Dim myTable As New DataTable
                    ' creating command
                    myCommand = New OleDbCommand
                    myCommand.CommandType = CommandType.Text
                    ' At most 100 messages are handled per tick, so a longer backlog drains over
                    ' later ticks.
                    myCommand.CommandText = "select top 100 * from tblmessages"
                    myCommand.Connection = oConnection
                    myAdapter = New OleDbDataAdapter(myCommand)
                    ' Command builder
                    Dim myCommandBuilder As New OleDbCommandBuilder(myAdapter)
                    myCommandBuilder.QuotePrefix = "["
                    myCommandBuilder.QuoteSuffix = "]"
                    'load data
                    myAdapter.Fill(myTable)
                    For Each myRow As DataRow In myTable.Rows
                        ' Only the wording differs by program group; VALNERIO and any unknown group get
                        ' the same text.
                        Select Case ccProgramGroupName.ToUpper
                            Case "VALNERIO"
                                myLogging.LogEvent("DataPoint error: " & myRow!Message & " at presentation " & myRow!Presentation, EventLogEntryType.Error)
                            Case "ALRALIX", "DORVIVIA"
                                myLogging.LogEvent("Presentation database error: " & myRow!Message & " at presentation " & myRow!Presentation, EventLogEntryType.Error)
                            Case Else
                                myLogging.LogEvent("DataPoint error: " & myRow!Message & " at presentation " & myRow!Presentation, EventLogEntryType.Error)
                        End Select
                        ' Each message is written to the event log first and then marked for
                        ' deletion, so it is reported only once.
                        myRow.Delete()
                    Next
                    ' Sends all the deletions back in one call.
                    myAdapter.Update(myTable)

                    ' Closing connection
                    oConnection.Close()
                End Using
            End If
            ActivityFlag = False
        Catch ex As Exception
            myLogging.LogDebug("DataPoint errors could not be read: " & ex.Message)
            ActivityFlag = False
        End Try
    End Sub

    ''' <summary>
    ''' Stops playback with False and then disables the timer, so it does not fire again.
    ''' </summary>
    Private Sub _tmrStop_Elapsed(sender As System.Object, e As System.Timers.ElapsedEventArgs) Handles _tmrStop.Elapsed
        myLogging.LogDebug("_tmrStop_Elapsed 1")
        [Stop](False)
        myLogging.LogDebug("_tmrStop_Elapsed 2")
        _tmrStop.Enabled = False
        myLogging.LogDebug("_tmrStop_Elapsed 3")
    End Sub

    ''' <summary>
    ''' The ticker's height and position come from the viewer's bounds in PrepareTicker, so a resize
    ''' stops the ticker layer through StopPlaylist. Errors are written to the event log.
    ''' </summary>
    Private Sub frmViewer_Resize(sender As Object, e As System.EventArgs) Handles MyBase.Resize
        Try
            If myLogging IsNot Nothing Then
                myLogging.LogDebug("Resize event viewer " & Width & " " & Height)
                'Resize Ticker
                If _ppTicker IsNot Nothing Then
                    myLogging.LogEvent("Viewer resized. Restarting ticker. ", EventLogEntryType.Information)
                    StopPlaylist(ValneRio.IPoint.Server.AssignmentType.Ticker, True)
                End If
            End If
        Catch ex As Exception
            myLogging.LogEvent("Error when resizing ticker: " & ex.Message, EventLogEntryType.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Errors are ignored here so that a sizing failure cannot interrupt showing the form.
    ''' </summary>
    Private Sub frmViewer_Shown(sender As Object, e As System.EventArgs) Handles MyBase.Shown
        On Error Resume Next
        bshown = True
        SetFormSize()
    End Sub

    ''' <summary>
    ''' One playback layer for a single assignment type. It holds the current and next schedules
    ''' with their items, flags that mark updates, and its own clsScheduler.
    ''' </summary>
    Public Class clsPlayerLayer
        Private _AssignmentType As ValneRio.IPoint.Server.AssignmentType
        Private _Scheduler As frmViewer.clsScheduler
        Public Playlist As clsLocalDatabase.Schedule
        Public PlaylistItems As Collection
        Public NextPlaylist As clsLocalDatabase.Schedule
        Public UpdatedPlaylist As Boolean
        Public UpdatedPlaylistItems As Boolean
        Private _TickerText As String
        ''' <summary>
        ''' Only Additional and Playlist layers get the cleanup timer. AutoReset is False, so the
        ''' timer fires once. The Elapsed handler restarts it at the end, so each run begins 30
        ''' minutes after the previous one finished and runs never overlap.
        ''' </summary>
        Public Sub New(AssignmentType As ValneRio.IPoint.Server.AssignmentType)
            myLogging.LogDebug("NEW clsPlayerLayer " & AssignmentType.ToString)
            _AssignmentType = AssignmentType
            _Scheduler = New frmViewer.clsScheduler(AssignmentType)
            If AssignmentType = ValneRio.IPoint.Server.AssignmentType.Additional Or AssignmentType = ValneRio.IPoint.Server.AssignmentType.Playlist Then
                myLogging.LogDebug("NEW clsPlayerLayer setting up cleanup procedure " & AssignmentType.ToString())
                tmrCleanUp = New System.Timers.Timer
                With tmrCleanUp
                    .AutoReset = False
                    ' 30 × 60 × 1000 = 1,800,000 ms, which is 30 minutes.
                    .Interval = 30 * 60 * 1000 ' * Minutes
                    .Enabled = True
                    .Start()
                End With
            End If
        End Sub

        Public Property Scheduler() As frmViewer.clsScheduler
            Get
                Return _Scheduler
            End Get
            Set(ByVal value As frmViewer.clsScheduler)
                _Scheduler = value
            End Set
        End Property

        ''' <summary>
        ''' SlideShowWindows is a 1-based PowerPoint collection. The Count check ensures window 1
        ''' exists before it is activated.
        ''' </summary>
        Public Sub ActivatePowerPoint()
            If myViewer.myPowerPoint IsNot Nothing AndAlso myPowerpointRunning AndAlso myViewer.myPowerPoint.SlideShowWindows.Count > 0 Then
                myViewer.myPowerPoint.SlideShowWindows(1).Activate()
            End If
        End Sub

        ''' <summary>
        ''' Only for PowerPoint players. If any process named DW20 is running, every POWERPNT and
        ''' DW20 process is killed and the running flag is cleared; otherwise nothing is killed.
        ''' Errors are ignored.
        ''' </summary>
        Public Sub KillPowerPoint()
            Try
                If myPlayer.Player Is Nothing Then Exit Sub
                If myPlayer.Player.ProgramType = ValneRio.IPoint.Player.ProgramTypes.PowerPoint Then
                    Dim requiresForcedClose As Boolean
                    For Each p As Process In Process.GetProcesses
                        If p.ProcessName = "DW20" Then
                            requiresForcedClose = True
                            Exit For
                        End If
                    Next
                    If requiresForcedClose Then
                        For Each p As Process In Process.GetProcesses
                            If p.ProcessName = "POWERPNT" Then
                                p.Kill()
                            ElseIf p.ProcessName = "DW20" Then
                                p.Kill()
                            End If
                        Next
                        myPowerpointRunning = False
                    End If
                End If
            Catch

            End Try
        End Sub

        ''' <summary>
        ''' Setting tmrCleanUp to Nothing matters beyond disposal: it unhooks the WithEvents
        ''' handler, and the Elapsed handler restarts the timer only while the field is not Nothing.
        ''' Errors are skipped so that both releases are attempted.
        ''' </summary>
        Public Sub Dispose()
            On Error Resume Next
            If _Scheduler IsNot Nothing Then
                _Scheduler.Dispose()
                _Scheduler = Nothing
            End If
            If tmrCleanUp IsNot Nothing Then
                tmrCleanUp.Stop()
                tmrCleanUp.Dispose()
                tmrCleanUp = Nothing
            End If
        End Sub

#Region "Timers"

        Private WithEvents tmrCleanUp As System.Timers.Timer

        ''' <summary>
        ''' Scans folders under the company temp folder whose names are numeric or start with "+".
        ''' For example, "123" and "+abc" are scanned, but "abc" is not. Files whose names start
        ''' with "~$" are kept. Any other file is deleted unless its full path matches, ignoring
        ''' case, a LocalFilename in the current Additional or Playlist items.
        ''' </summary>
        Private Sub tmrCleanUp_Elapsed(sender As Object, e As System.Timers.ElapsedEventArgs) Handles tmrCleanUp.Elapsed
            Try
                myLogging.LogDebug("tmrCleanUp Startup")
                Dim TempDirectory As String = myIO.TempFolder & "\" & ccProgramCompany
                If Directory.Exists(TempDirectory) Then
                    myLogging.LogDebug("tmrCleanUp Using folder " & TempDirectory)
                    Dim di1 As DirectoryInfo = New DirectoryInfo(TempDirectory)
                    Dim cdir As DirectoryInfo
                    For Each cdir In di1.GetDirectories()
                        ' Errors are caught per folder and per file, so one bad entry does not
                        ' stop the rest of the scan.
                        Try
                            ' Folders with numeric name
                            If IsNumeric(cdir.Name) Or cdir.Name.StartsWith("+") Then
                                myLogging.LogDebug("tmrCleanUp Using folder " & cdir.Name)

                                Dim cfile As FileInfo
                                For Each cfile In cdir.GetFiles()
                                    Try
                                        If Not Path.GetFileName(cfile.FullName).StartsWith("~$") Then
                                            myLogging.LogDebug("tmrCleanUp File " & cfile.FullName & " seen ")

                                            ' temp files
                                            If myViewer IsNot Nothing AndAlso myViewer.CurrentPlaylistItems(_AssignmentType) IsNot Nothing Then
                                                Dim bFound As Boolean = False
                                                If myViewer IsNot Nothing AndAlso myViewer.CurrentPlaylistItems IsNot Nothing AndAlso myViewer.CurrentPlaylistItems(ValneRio.IPoint.Server.AssignmentType.Additional) IsNot Nothing AndAlso myViewer.CurrentPlaylistItems(ValneRio.IPoint.Server.AssignmentType.Additional).Count > 0 Then
                                                    For Each item As clsLocalDatabase.PlaylistItemDetail In myViewer.CurrentPlaylistItems(ValneRio.IPoint.Server.AssignmentType.Additional)
                                                        If item.LocalFilename.ToLower = cfile.FullName.ToLower Then
                                                            bFound = True
                                                            Exit For ' Don't need to check further.
                                                        End If
                                                    Next
                                                End If
                                                If myViewer IsNot Nothing AndAlso myViewer.CurrentPlaylistItems IsNot Nothing AndAlso myViewer.CurrentPlaylistItems(ValneRio.IPoint.Server.AssignmentType.Playlist) IsNot Nothing AndAlso myViewer.CurrentPlaylistItems(ValneRio.IPoint.Server.AssignmentType.Playlist).Count > 0 Then
                                                    For Each item As clsLocalDatabase.PlaylistItemDetail In myViewer.CurrentPlaylistItems(ValneRio.IPoint.Server.AssignmentType.Playlist)
                                                        If item.LocalFilename.ToLower = cfile.FullName.ToLower Then
                                                            bFound = True
                                                            Exit For ' Don't need to check further.
                                                        End If
                                                    Next
                                                End If
                                                If bFound Then
                                                    myLogging.LogDebug("tmrCleanUp File " & cfile.FullName & " found in active playlist. Skipping file. ")
                                                    Continue For
                                                Else
                                                    ' A file may already be gone when its turn comes;
                                                    ' that case is only logged, and a failed delete is
                                                    ' ignored.
                                                    If File.Exists(cfile.FullName) Then
                                                        myLogging.LogDebug("tmrCleanUp File " & cfile.FullName & " not found in active playlist. Will be deleted. ")
                                                        Try
                                                            File.Delete(cfile.FullName)
                                                        Catch ex As Exception

                                                        End Try

                                                    Else
                                                        myLogging.LogDebug("tmrCleanUp File " & cfile.FullName & " does not exist. No delete needed. ")
                                                    End If

                                                End If


                                            End If
                                        End If
                                    Catch ex As Exception

                                    End Try


                                Next
                            End If
                        Catch ex As Exception

                        End Try

                    Next
                End If
            Catch ex As Exception

            Finally
                myLogging.LogDebug("tmrCleanUp Startup done")
                ' Re-arms the single-shot timer whether or not the scan succeeded. It stays
                ' stopped once Dispose has cleared the field.
                If tmrCleanUp IsNot Nothing Then tmrCleanUp.Start()
            End Try

        End Sub

        Private Sub tmrCleanUp_Disposed(sender As Object, e As System.EventArgs) Handles tmrCleanUp.Disposed

        End Sub

#End Region

        ''' <summary>
        ''' Passes through to the viewer's ticker text; with no viewer the getter returns Nothing
        ''' and the setter does nothing.
        ''' </summary>
        Public Property TickerText() As String
            Get
                If myViewer IsNot Nothing Then
                    Return myViewer.TickerText
                End If
            End Get
            Set(ByVal value As String)
                If myViewer IsNot Nothing Then
                    myViewer.TickerText = value
                End If
            End Set
        End Property

    End Class

    Partial Public Class clsScheduler
#Region "Timers"
        ''' <summary>
        ''' Timer of the scheduler that this layer creates and disposes.
        ''' </summary>
        Private WithEvents _tmrPlaylists As System.Timers.Timer
#End Region

#Region "Variables"
        ''' <summary>
        ''' Assignment type passed in through the clsScheduler constructor.
        ''' </summary>
        Private _AssignmentType As ValneRio.IPoint.Server.AssignmentType
        Private _DownloadThread As System.Threading.Thread

#End Region

    End Class

End Class
