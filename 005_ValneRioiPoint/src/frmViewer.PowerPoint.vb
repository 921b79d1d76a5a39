' Keeps a PowerPoint automation instance usable as a display surface. It brings the presentation's
' window and running slide show to the front, then raises the ticker, Television and MediaServer
' forms above it again. It marks presentations with an aspect-ratio tag and rescales shapes. It
' repoints linked media and pictures to matching copies under the player's local sync folder:
' ScanForSyncFiles picks the shapes, ScanForSyncFilesShape builds candidate path tails, and
' ScanForFile searches for them recursively. It also stops or force-kills PowerPoint and its
' viewer, clears PowerPoint's resiliency registry keys, and exits slide shows with retries. These
' routines share the form state myPowerPoint, Stopping, PowerPointManualOperation and
' myPowerpointRunning.
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Partial Public Class frmViewer
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Finds the PowerPoint process whose window title names the file. The four checks run from
    ''' most to least specific. For example, "C:\shows\demo.pptx" gives filename "demo.pptx" and
    ''' shortFilename "demo". The title "demo.pptx - PowerPoint" fails the two bracketed checks and
    ''' matches the third.
    ''' </summary>
    Private Sub BringPowerPointToFront(ByVal filename As String)
        Dim myProcess As Process
        Try
            myLogging.LogDebug("BringPowerPointToFront: " & filename)

            Dim i As Long
            Dim blnFound As Boolean = False
            ' Titles show only the file name, so the directory is dropped before comparing.
            filename = System.IO.Path.GetFileName(filename)

            For Each myProcess In Process.GetProcesses()
                ' Background processes have an empty MainWindowTitle and are skipped before the
                ' name test.
                If (myProcess.MainWindowTitle.Length > 0) Then
                    If myProcess.ProcessName = "POWERPNT" Then
                        myLogging.LogDebug("BringPowerPointToFront. PowerPoint process found. ")
                        Dim shortFilename As String = System.IO.Path.GetFileNameWithoutExtension(filename)
                        myLogging.LogDebug(myProcess.MainWindowTitle & " *** " & filename & "***" & shortFilename)
                        ' Could be [filename.pptx]  or temp-filename [presentation.pptx]
                        If (myProcess.MainWindowTitle.Contains("[" & filename)) Then
                            blnFound = True
                        ElseIf (myProcess.MainWindowTitle.Contains("[" & shortFilename)) Then
                            blnFound = True
                        ElseIf (myProcess.MainWindowTitle.Contains(filename)) Then
                            blnFound = True
                        ElseIf (myProcess.MainWindowTitle.Contains(shortFilename)) Then
                            blnFound = True
                        End If

                        If (blnFound) Then
                            myLogging.LogDebug("BringPowerPointToFront. Process located. " & myProcess.MainWindowTitle.ToString)
                            ' The result of this lookup is discarded; the handle actually used
                            ' comes from MainWindowHandle.
                            FindWindowString(vbNullString, myProcess.MainWindowTitle.ToString)

                            ' A zero handle means the process has no main window, so focus is only
                            ' requested for a positive value.
                            i = myProcess.MainWindowHandle.ToInt32
                            If (i > 0) Then
                                i = SetForegroundWindow(i)
                                myLogging.LogDebug("BringPowerPointToFront done")
                                ' SetForegroundWindow puts PowerPoint over everything, so the
                                ' overlay forms are raised again to stay visible above it.
                                Try
                                    If (Not _ppTicker Is Nothing) Then
                                        myLogging.LogDebug("ppTicker frmviewer.BringPowerPointToFront2 ")
                                        _ppTicker.BringToFront()
                                    End If
                                    If (Not Television Is Nothing) Then
                                        Television.BringToFront()
                                    End If
                                    If (Not MediaServer Is Nothing) Then
                                        MediaServer.BringToFront()
                                    End If
                                Catch ex As Exception
                                    myLogging.LogDebug("BringPowerPointToFront error 1: " & ex.Message)
                                End Try
                            End If
                        End If
                    End If
                End If
            Next
            ' Runs whether or not a matching process was found: the first slide show window is
            ' activated through COM, and a paused show is set back to running.
            Try
                Try
                    Try
                        ' AndAlso stops SlideShowWindows from being read when there is no
                        ' instance.
                        If myPowerPoint IsNot Nothing AndAlso myPowerPoint.SlideShowWindows.Count > 0 Then
                            myPowerPoint.SlideShowWindows(1).Activate()
                            myLogging.LogDebug("BringPowerPointToFront activated")
                            If myPowerPoint.SlideShowWindows(1).View.State = PowerPoint.PpSlideShowState.ppSlideShowPaused Then
                                myPowerPoint.SlideShowWindows(1).View.State = PowerPoint.PpSlideShowState.ppSlideShowRunning
                                myLogging.LogDebug("BringPowerPointToFront set to running")
                            End If
                        End If
                    Catch ex As Exception
                        myLogging.LogEvent("Error while activating active slideshow: " & ex.Message, EventLogEntryType.Error)
                        ' Rethrowing sends the failure to the catch below, so it is logged both as
                        ' an event and as "error 2", and the overlay raise that follows still
                        ' runs.
                        Throw New Exception(ex.Message)
                    End Try
                Catch ex As Exception
                    myLogging.LogDebug("BringPowerPointToFront error 2: " & ex.Message)
                End Try

                Try
                    If (Not _ppTicker Is Nothing) Then
                        _ppTicker.BringToFront()
                    End If
                    If (Not Television Is Nothing) Then
                        Television.BringToFront()
                    End If
                    If (Not MediaServer Is Nothing) Then
                        MediaServer.BringToFront()
                    End If
                Catch ex As Exception
                    myLogging.LogDebug("BringPowerPointToFront error 3: " & ex.Message)
                End Try

            Catch
            End Try

            ' Raises the overlays once more, after the slide show window was activated, so they
            ' end up on top in every path that reaches here.
            Try
                If (Not _ppTicker Is Nothing) Then
                    _ppTicker.BringToFront()
                End If
                If (Not Television Is Nothing) Then
                    Television.BringToFront()
                End If
                If (Not MediaServer Is Nothing) Then
                    MediaServer.BringToFront()
                End If
            Catch ex As Exception
                myLogging.LogDebug("BringPowerPointToFront error 4: " & ex.Message)
            End Try

        Catch ex As Exception
            myLogging.LogDebug("BringPowerPointToFront error 5: " & ex.Message)
        Finally
            myLogging.LogDebug("BringPowerPointToFront done MB ")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the marker tag that AspectRatioSet looks for. On Error Resume Next means a failed Add
    ''' leaves the presentation unmarked without any notice.
    ''' </summary>
    Private Sub SetAspectRatio(ByRef p As PowerPoint.Presentation)
        On Error Resume Next
        p.Tags.Add("IPOINT ASPECTRATIO", "1")
    End Sub


    ''' <summary>
    ''' Walks the tags by their 1-based index and reports True on the first tag named exactly like
    ''' the marker written by SetAspectRatio.
    ''' </summary>
    Private Function AspectRatioSet(ByRef p As PowerPoint.Presentation) As Boolean
        On Error Resume Next

        Dim i As Integer
        For i = 1 To p.Tags.Count
            If p.Tags.Name(i) = "IPOINT ASPECTRATIO" Then
                Return True
            End If
        Next i
        Return False
    End Function

    Private Sub SetAspectRatio(ByRef p As PowerPoint.Presentation, ByRef sh As PowerPoint.Shape)
        On Error Resume Next

        ' Slide width in points is divided by screen width in pixels, and the shape is rescaled
        ' from that ratio. Because gv equals 1 - pw, width becomes Width * pw and left becomes
        ' Left * (2 - pw). For example, w=720 and screenw=1920 give pw=0.375 and gv=0.625, so Left
        ' 100, Width 400 becomes Left 162.5, Width 150.
        Dim w As Integer = p.PageSetup.SlideWidth
        Dim screenw As Integer = modVars.ScreenXmax
        Dim pw As Double
        pw = w / screenw
        Dim neww As Double
        neww = sh.Width * (1 - pw)
        Dim gv As Double = 0
        ' A zero-width shape keeps gv at 0, so neither its position nor its width changes.
        If sh.Width > 0 Then
            gv = neww / sh.Width
        End If
        sh.Left = sh.Left + (sh.Left * gv)
        sh.Width = sh.Width * (1 - gv)
    End Sub

    ''' <summary>
    ''' Works only when the player has folder synchronization on and both folders are non-empty.
    ''' Title master shapes are checked first, then every slide's shapes. Only media and linked
    ''' pictures are handed to ScanForSyncFilesShape.
    ''' </summary>
    Private Sub ScanForSyncFiles(ByRef p As PowerPoint.Presentation)
        Dim sh As Microsoft.Office.Interop.PowerPoint.Shape
        Try
            If (Not modVars.myPlayer Is Nothing AndAlso Not modVars.myPlayer.Player Is Nothing) Then
                If (modVars.myPlayer.Player.FolderSynchronization = True) Then
                    If (modVars.myPlayer.Player.RemoteFolder.Length > 0 And modVars.myPlayer.Player.LocalFolder.Length > 0) Then
                        ' Scan mastertext
                        If p.HasTitleMaster Then
                            Dim el As Integer = p.TitleMaster.Shapes.Count
                            Dim er As Integer
                            For er = 1 To el
                                sh = p.TitleMaster.Shapes(er)
                                ' Only these shape types are passed on; ScanForSyncFilesShape
                                ' reads their LinkFormat. A master's shape is on no slide, so
                                ' none is passed for recreating it.
                                If (sh.Type = MsoShapeType.msoMedia Or sh.Type = MsoShapeType.msoLinkedPicture) Then
                                    ScanForSyncFilesShape(Nothing, sh)
                                End If
                            Next
                        End If

                        ' Scan slides.
                        Dim j, i As Integer

                        j = p.Slides.Count
                        For i = 1 To j
                            Dim k As Integer
                            ' The shape count is read once, when this loop starts.
                            For k = 1 To p.Slides(i).Shapes.Count
                                sh = p.Slides(i).Shapes(k)
                                If (sh.Type = MsoShapeType.msoMedia Or sh.Type = MsoShapeType.msoLinkedPicture) Then
                                    ScanForSyncFilesShape(p.Slides(i), sh)
                                End If
                            Next
                        Next
                    End If
                End If
            End If
            ' Only the last shape reference is released explicitly. The double collect/wait lets
            ' the runtime finalize the COM wrappers from earlier iterations, whose finalizers run
            ' in the first pass.
            Try
                If (Not sh Is Nothing) Then
                    Marshal.ReleaseComObject(sh)
                    sh = Nothing
                End If
                GC.Collect()
                GC.WaitForPendingFinalizers()
                GC.Collect()
                GC.WaitForPendingFinalizers()
            Catch ex As Exception
            End Try
        Catch ex As Exception
            ' While stopping, PowerPoint is being torn down and COM calls fail, so those errors
            ' are not reported.
            If Not Stopping Then
                myLogging.LogEvent("Could not scan for synchronization folders. " & ex.Message, EventLogEntryType.Error)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Turns the link path into a relative one and tries ever-shorter tails of it. For example,
    ''' "\\server\media\clips\a.mp4" becomes "server\media\clips\a.mp4" and is split into four
    ''' parts. The tails tried are "\server\media\clips\a.mp4", "\media\clips\a.mp4", "\clips\a.mp4"
    ''' and "\a.mp4". The first tail found under the local folder wins.
    ''' </summary>
    Private Sub ScanForSyncFilesShape(ByRef sl As PowerPoint.Slide, ByRef sh As PowerPoint.Shape)
        Try
            myLogging.LogDebug("ScanForSyncFilesShape 1 ")
            If sh.LinkFormat.SourceFullName <> "" Then
                myLogging.LogDebug("ScanForSyncFilesShape 2 ")
                ' Locate file on local sync folder.
                Dim s As String = sh.LinkFormat.SourceFullName
                Dim l As String = modVars.myPlayer.Player.LocalFolder
                ' \\server === \media\...
                s = s.Replace("\\", "")
                ' c: === \media\...
                If s.Length >= 2 Then
                    ' A drive path such as "C:\media\a.mp4" loses its first three characters and
                    ' becomes "media\a.mp4".
                    If (s.Substring(1, 1) = ":") Then
                        s = s.Substring(3, Len(s) - 3)
                    End If
                End If
                ' \media\...
                myLogging.LogDebug("ScanForSyncFilesShape 3 ")
                ' Each tail is rebuilt with a leading backslash, so ScanForFile matches only at a
                ' folder boundary. "\a.mp4" does not match "...\ba.mp4".
                Dim st() As String = Split(s, "\")
                myLogging.LogDebug("ScanForSyncFilesShape 4 ")
                Dim i, j As Integer
                j = st.GetUpperBound(0)
                For i = st.GetLowerBound(0) To j
                    myLogging.LogDebug("ScanForSyncFilesShape 6 ")
                    Dim a As String = ""
                    Dim k, m As Integer
                    k = i
                    m = st.GetUpperBound(0)
                    For k = i To m
                        myLogging.LogDebug("ScanForSyncFilesShape 7 ")
                        a = a & "\" & st(k)
                    Next
                    myLogging.LogDebug("ScanForSyncFilesShape 8 ")
                    ' If the local folder is missing, no tail can match and the loop ends without
                    ' changing the link.
                    If System.IO.Directory.Exists(l) Then
                        myLogging.LogDebug("ScanForSyncFilesShape 9 ")
                        Dim di As New System.IO.DirectoryInfo(l)
                        Dim psFile As String = ScanForFile(a, di)
                        myLogging.LogDebug("ScanForSyncFilesShape 10 ")
                        If (Not (psFile Is Nothing)) Then
                            myLogging.LogEvent("Updating linked file from " & sh.LinkFormat.SourceFullName & " to " & psFile, EventLogEntryType.Information)
                            Try
                                myLogging.LogDebug("ScanForSyncFilesShape 11 ")
                                ' Relinking in place is tried first; if PowerPoint refuses, the
                                ' shape is rebuilt instead.
                                sh.LinkFormat.SourceFullName = psFile
                                myLogging.LogDebug("ScanForSyncFilesShape 12 ")
                            Catch ex As Exception
                                ' The rebuild needs the owning slide. Master shapes arrive with sl
                                ' as Nothing, so for them this attempt throws and ends in the
                                ' outer "Could not update link" log.
                                Try
                                    myLogging.LogEvent("Could not update link: " & ex.Message & ". Trying to recreate.", EventLogEntryType.Information)
                                    Dim mediaShape As Microsoft.Office.Interop.PowerPoint.Shape
                                    ' The replacement keeps the old shape's position and size. The
                                    ' old shape is deleted only after the new one exists and has
                                    ' its effect added.
                                    mediaShape = sl.Shapes.AddMediaObject(psFile, sh.Left, sh.Top, sh.Width, sh.Height)

                                    PowerPointSpecific.AddEffect(sl, mediaShape)

                                    sh.Delete()
                                    If (Not mediaShape Is Nothing) Then
                                        Marshal.ReleaseComObject(mediaShape)
                                    End If
                                    Try
                                        If (Not mediaShape Is Nothing) Then
                                            Marshal.ReleaseComObject(mediaShape)
                                            mediaShape = Nothing
                                            GC.Collect()
                                            GC.WaitForPendingFinalizers()
                                            GC.Collect()
                                            GC.WaitForPendingFinalizers()
                                        End If
                                    Catch
                                    End Try
                                Catch ex2 As Exception
                                    Throw New Exception(ex2.Message)
                                End Try
                            End Try
                            ' Stops at the first tail that was found, so shorter tails are not
                            ' tried even if the relink failed and was logged.
                            Exit Sub
                        End If
                    End If
                Next i
            End If
            ' Also reached when the shape has no link source or when no tail was found.
            myLogging.LogDebug("ScanForSyncFilesShape 99 ")
        Catch ex As Exception
            myLogging.LogEvent("Could not update link. " & ex.Message, EventLogEntryType.Error)
        End Try
    End Sub


    ''' <summary>
    ''' Depth-first search: the files in this folder are checked first, then each subfolder in the
    ''' order GetDirectories returns. The match is a case-insensitive EndsWith on the full path.
    ''' Errors inside a subfolder only skip that subfolder, but a failing GetFiles on the top folder
    ''' reaches the caller. Returns Nothing when nothing matches.
    ''' </summary>
    Private Function ScanForFile(ByVal s As String, ByVal di As IO.DirectoryInfo) As String 'returns fullpath if file is found

        Dim dItem As IO.FileInfo
        For Each dItem In di.GetFiles()
            Try
                If (dItem.FullName.ToUpper.EndsWith(s.ToUpper)) Then
                    Return dItem.FullName
                End If
            Catch ex As Exception
            End Try
        Next

        Dim mydir As IO.DirectoryInfo

        For Each mydir In di.GetDirectories
            Try
                Dim x As String = ScanForFile(s, mydir)
                If Not x Is Nothing Then
                    myLogging.LogDebug("return t " & x)
                    Return x
                End If
            Catch ex As Exception
            End Try
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Does nothing while stopping or when the viewer is in use. The log line reads myPowerPoint
    ''' right after StartPowerPointDoit, so that call must leave it set or this throws.
    ''' </summary>
    Private Sub StartPowerPoint()
        If Stopping Then Exit Sub
        If (WithPowerPointViewer = False) Then
            StartPowerPointDoit()
            myLogging.LogDebug("startpowerpoint: " & myPowerPoint.Presentations.Count)
        End If
    End Sub

    ''' <summary>
    ''' Public so that code outside StartPowerPointThread can end its wait by setting this to False.
    ''' </summary>
    Public StartPowerPointInProgress As Boolean
    ''' <summary>
    ''' Runs StartPowerPointDoit on a thread-pool thread and blocks the caller, polling every 100
    ''' ms, until StartPowerPointInProgress becomes False. This method never clears it, so the
    ''' wait lasts as long as it stays True.
    ''' </summary>
    Public Sub StartPowerPointThread()
        Dim d As StartPowerPointDel
        d = New StartPowerPointDel(AddressOf StartPowerPointDoit)
        ' Set before BeginInvoke so the wait loop cannot see a stale False and return before the
        ' worker has begun.
        StartPowerPointInProgress = True
        ' No callback or state is passed, so the polling loop below is the only thing that ends
        ' the wait.
        d.BeginInvoke(Nothing, Nothing)
        While (StartPowerPointInProgress = True)
            System.Threading.Thread.Sleep(100)
        End While
    End Sub

    ''' <summary>
    ''' Removes the DisabledItems subkey under Resiliency, but only when the DocumentRecovery subkey
    ''' also exists. The existence checks use read-only keys, and a second, writable open does the
    ''' delete. If DisabledItems is missing, DeleteSubKeyTree throws and the error is only logged.
    ''' </summary>
    Private Sub DeletePowerPointDisabledSettings(ByVal version As String)
        Try
            If My.Computer.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\" & version & "\PowerPoint\Resiliency") Is Nothing = False Then
                If My.Computer.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\" & version & "\PowerPoint\Resiliency\DocumentRecovery") Is Nothing = False Then
                    Using RegistryKey As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\" & version & "\PowerPoint\Resiliency", True)
                        If (RegistryKey Is Nothing = False) Then
                            RegistryKey.DeleteSubKeyTree("DisabledItems")
                            ' Flush writes the deletion to the hive immediately instead of when
                            ' the key is closed.
                            My.Computer.Registry.CurrentUser.Flush()

                            myLogging.LogDebug("PowerPoint document recovery settings removed.")
                        End If
                    End Using
                End If
            End If

        Catch ex As Exception
            myLogging.LogDebug("Failed to delete document recovery settings " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as DeletePowerPointDisabledSettings, but here the key checked for is the one
    ''' deleted, so the delete only runs when DocumentRecovery is present.
    ''' </summary>
    Private Sub DeletePowerPointDocumentRecoverySettings(ByVal version As String)
        Try
            If My.Computer.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\" & version & "\PowerPoint\Resiliency") Is Nothing = False Then
                If My.Computer.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\" & version & "\PowerPoint\Resiliency\DocumentRecovery") Is Nothing = False Then
                    Using RegistryKey As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\" & version & "\PowerPoint\Resiliency", True)
                        If (RegistryKey Is Nothing = False) Then
                            RegistryKey.DeleteSubKeyTree("DocumentRecovery")
                            My.Computer.Registry.CurrentUser.Flush()

                            myLogging.LogDebug("PowerPoint document recovery settings removed.")
                        End If
                    End Using
                End If
            End If

        Catch ex As Exception
            myLogging.LogDebug("Failed to delete document recovery settings " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Each viewer process is first asked to close its main window. It gets up to 5000 ms, and is
    ''' killed only if still running. Errors are swallowed per process, so one failure does not stop
    ''' the rest.
    ''' </summary>
    Public Sub KillPowerPointViewer()
        Try
            Dim myProcess As Process
            For Each myProcess In Process.GetProcesses()
                If (myProcess.ProcessName.ToUpper = "PPTVIEW" Or myProcess.ProcessName.ToUpper = "PPTVIEW.EXE") Then
                    Try
                        myProcess.CloseMainWindow()
                        myProcess.WaitForExit(5000)

                        If (myProcess.HasExited = False) Then
                            myProcess.Kill()
                        End If
                    Catch ex As Exception
                    End Try
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Stopping is set before the shutdown work, so StartPowerPoint and the sync scan see it while
    ''' that work runs. Nothing here clears it again.
    ''' </summary>
    Public Sub StopPowerPoint()
        Stopping = True
        StopPowerPointDoIt()
    End Sub


    Public Sub KillPowerPoint()
        Try


            If Not (myLogging Is Nothing) Then
                myLogging.LogDebug("Kill PowerPoint function ")
            End If

            ' With no player configured, nothing is killed.
            If (myPlayer.Player Is Nothing) Then
                myLogging.LogDebug("KillPowerPoint 1 ")
                Exit Sub
            End If
            myLogging.LogDebug("KillPowerPoint 2 ")
            myLogging.LogDebug("KillPowerPoint 3 ")

            ' Only the PowerPoint program type is handled. PowerPoint is killed only while a DW20
            ' process is running, and then every POWERPNT and DW20 process on the machine is killed,
            ' not only this player's instance.
            If (myPlayer.Player.ProgramType = ValneRio.IPoint.Player.ProgramTypes.PowerPoint) Then
                myLogging.LogDebug("KillPowerPoint 4 ")
                Dim myProcess As Process
                Dim requiresForcedClose As Boolean
                ' The first pass only detects whether any DW20 process exists, and stops at the
                ' first one.
                For Each myProcess In Process.GetProcesses()
                    If myProcess.ProcessName = "DW20" Then
                        myLogging.LogDebug("KillPowerPoint 5 ")
                        requiresForcedClose = True
                        Exit For
                    End If
                Next
                myLogging.LogDebug("KillPowerPoint 6 ")
                If (requiresForcedClose) Then
                    For Each myProcess In Process.GetProcesses()
                        If myProcess.ProcessName = "POWERPNT" Then
                            myLogging.LogDebug("KillPowerPoint 7 ")
                            myProcess.Kill()
                        ElseIf (myProcess.ProcessName = "DW20") Then
                            myLogging.LogDebug("KillPowerPoint 8 ")
                            myProcess.Kill()
                        End If
                    Next
                    myLogging.LogDebug("KillPowerPoint 9 ")
                    ' The instance reference and running flag are cleared, so other code treats
                    ' PowerPoint as not started.
                    myPowerpointRunning = False
                    myPowerPoint = Nothing
                    myLogging.LogDebug("myPowerPoint = Nothing 3")
                End If
            Else
                myLogging.LogDebug("KillPowerPoint 10 ")
            End If
            myLogging.LogDebug("KillPowerPoint 11 ")
        Catch
        End Try
    End Sub


    ''' <summary>
    ''' Exits every running slide show, retrying up to 600 times 100 ms apart when a COM call on the
    ''' instance fails. The first attempt that completes ends the loop. PowerPointManualOperation
    ''' stays True for the whole call and is cleared in Finally even on error.
    ''' </summary>
    Public Sub ClosePowerPointSlideShows()

        Try
            If Not (myLogging Is Nothing) Then
                myLogging.LogDebug("ClosePowerPointSlideShows 1x " & (myPowerPoint Is Nothing))
            End If
            PowerPointManualOperation = True
            If (myPowerPoint Is Nothing) Then
            Else
                Dim ti As Integer

                ' Attempt counter. An attempt that fails with RPC_E_SERVERCALL_RETRYLATER does not
                ' count, because ti is stepped back by one.
                For ti = 1 To 600
                    Try
                        myLogging.LogDebug("ClosePowerPointSlideShows 1aa ")
                        ' The value is only logged, but a failing read here already sends the
                        ' attempt into the retry path.
                        Dim ppcnt As Double = myPowerPoint.Presentations.Count
                        myLogging.LogDebug("ClosePowerPointSlideShows 1bb ")
                        If (Not (myLogging Is Nothing)) Then
                            myLogging.LogDebug("ClosePowerPointSlideShows 1a " & ppcnt)
                        End If
                        Dim i As Integer

                        ' Windows are closed from last to first, because exiting a show removes
                        ' its window from the collection and would shift the indexes still to
                        ' visit.
                        For i = myPowerPoint.SlideShowWindows.Count To 1 Step -1
                            If (Not (myLogging Is Nothing)) Then
                                myLogging.LogDebug("ClosePowerPointSlideShows 1b " & ppcnt)
                            End If

                            Try
                                If Not myPowerPoint Is Nothing Then
                                    myPowerPoint.SlideShowWindows(i).View.Exit()
                                    ' Lets this form handle its own messages while PowerPoint
                                    ' tears down the show.
                                    System.Windows.Forms.Application.DoEvents()
                                End If
                            Catch ex As Exception
                                myLogging.LogDebug("ClosePowerPointSlideShows 5 " & ex.Message)

                            End Try
                        Next i
                        Exit For
                    Catch ex As Exception
                        System.Threading.Thread.Sleep(100)
                        ' The restart check comes before the RETRYLATER step-back. So if 599
                        ' attempts fail and the 600th also fails, the instance is restarted,
                        ' whatever that last error says.
                        If ti = 600 Then
                            Try
                                If Not (myLogging Is Nothing) Then
                                    myLogging.LogDebug("Restart PowerPoint Playlist 2 " & ex.Message)
                                End If
                                If Not Stopping Then
                                    ' The flag is set before the stop and start so code running
                                    ' during the restart can tell it apart from a normal stop.
                                    RestartingPowerPointAfterError = True

                                    StopPowerPoint()

                                    If Not VideoLayer Is Nothing Then
                                        ' Clearing the video layer's playlist before restarting
                                        ' means the restarted instance does not continue from it.
                                        VideoLayer.Playlist = Nothing
                                    End If
                                    StartPowerPoint()

                                End If

                                ' Leaves the retry loop after the restart, or at once when already
                                ' stopping. The Throw below is reached only if the restart code
                                ' itself throws, and the outer catch then logs it.
                                Exit For
                            Catch
                            End Try

                            Throw New System.Exception(ex.Message)
                        End If
                        If ex.Message.Contains("(RPC_E_SERVERCALL_RETRYLATER)") Then
                            ti = ti - 1

                        End If

                        If Not (myLogging Is Nothing) Then
                            myLogging.LogDebug("(warning) ClosePowerPointSlideShows " & ti & " " & ex.Message)
                        End If

                    End Try

                Next ti
            End If
        Catch ex As Exception
            myLogging.LogDebug("ClosePowerPointSlideShows error: " & ex.Message)

        Finally
            If Not (myLogging Is Nothing) Then
                myLogging.LogDebug("Exit ClosePowerPointSlideShows")
            End If
            ' Always reset, even when the loop ends with an error.
            PowerPointManualOperation = False
        End Try
    End Sub


End Class
