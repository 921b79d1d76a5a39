Imports System.Drawing
Imports System.Text
Imports System.Threading
Imports ValneRio.IPoint
Imports ValneRio.iPoint.modVars

''' <summary>
''' The player kernel (005) with its layers, schedulers and services, on local data of each test's
''' own.
''' </summary>
Public Class PlayerKernelTests
    ''' <summary>
    ''' Each test instance gets its own media folder, so files made by one test never meet
    ''' another's.
    ''' </summary>
    Private ReadOnly Media As String = NewTempFolder()

    ''' <summary>
    ''' Copies the shipped test file of that name when there is one. Otherwise it writes 100 zero
    ''' bytes under the name, so the file exists whatever the kernel makes of its content.
    ''' </summary>
    Private Function MediaFile(ByVal name As String) As String
        Dim file As String = Path.Combine(Media, name)
        Dim shipped As String = Path.Combine(RepoRoot, "tests", "ValneRio.Tests", "data", name)
        If IO.File.Exists(shipped) Then
            IO.File.Copy(shipped, file, True)
        Else
            IO.File.WriteAllBytes(file, New Byte(99) {})
        End If
        Return file
    End Function

    ''' <summary>
    ''' The one id fills PlaylistID, AssignmentID and TickerID alike. Times go out to the second,
    ''' and more is added as raw attributes.
    ''' </summary>
    Private Shared Function Schedule(ByVal type As String, ByVal name As String, ByVal id As Integer, ByVal from As Date, ByVal until As Date, Optional ByVal more As String = "") As String
        Return String.Format("<schedule AssignmentType=""{0}"" Name=""{1}"" PlaylistID=""{2}"" AssignmentID=""{2}"" TickerID=""{2}"" TimeFrom=""{3:yyyy-MM-dd HH:mm:ss}"" TimeTo=""{4:yyyy-MM-dd HH:mm:ss}"" {5} />", type, name, id, from, until, more)
    End Function

    Private Shared Function Playlist(ByVal id As Integer, ByVal more As String, ByVal ParamArray files() As String) As String
        Return "<playlist DBID=""" & id & """ " & more & ">" & String.Join("", files.Select(Function(f) "<item>" & f & "</item>")) & "</playlist>"
    End Function

    ''' <summary>
    ''' Counts non-overlapping occurrences by the length removed. In abcab, ab is removed twice, so
    ''' (5-1)\2 = 2.
    ''' </summary>
    Private Shared Function Count(ByVal text As String, ByVal part As String) As Integer
        Return (text.Length - text.Replace(part, "").Length) \ part.Length
    End Function

    ''' <summary>
    ''' Now plus some seconds, to the whole second as the local data holds times.
    ''' </summary>
    Private Shared Function InSeconds(ByVal seconds As Integer) As Date
        ' Drops the fraction of a second, so 12:00:05.7 becomes 12:00:05 and a time written to the
        ' local data compares equal with the one read back.
        Dim time As Date = Now.AddSeconds(seconds)
        Return time.AddTicks(-(time.Ticks Mod TimeSpan.TicksPerSecond))
    End Function

    <Fact>
    Public Sub ViewerShowsCompanyUntilConnectedAndStopsOnExitAndClose()
        ' No server is started, so the kernel has to wait for one. The window bounds come from the
        ' config settings.
        Using k As New Kernel("<Company>Test Signs</Company><WindowLeft>10</WindowLeft><WindowTop>20</WindowTop><WindowWidth>640</WindowWidth><WindowHeight>480</WindowHeight><AdvancedLogging>1</AdvancedLogging>", "<player DisplayMonitor=""3"" />", withServer:=False)
            Dim viewer As frmViewer = myViewer
            Assert.True(Kernel.WaitFor(Function() viewer.Bounds = New Rectangle(10, 20, 640, 480), 10), "placed by the config")
            ' Five seconds without a server must still show the company name and the progress bar.
            Thread.Sleep(5000)
            Assert.Equal("© Test Signs", viewer.lblCompanyName.Text)
            Assert.True(viewer.lblCompanyName.Visible AndAlso viewer.ProgressBar1.Visible, "waits for the server")

            ' The server comes later. The kernel connects on its own, and its layers and
            ' schedulers start.
            k.StartServer()
            Assert.True(Kernel.WaitFor(Function() Not viewer.lblCompanyName.Visible AndAlso Not viewer.ProgressBar1.Visible, 20), "connected")
            Assert.True(k.WaitForLog("New layers from formuistartup"), "started")
            Assert.True(k.WaitForLog("_tmrPlaylists_Elapsed 1"), "the schedulers tick")
            ' The server process prints each call made on it, so Connect shows that the kernel
            ' reached it.
            Assert.Contains("Connect ", k.ServerOutput)

            ' The menu item is clicked on the viewer's thread. Afterwards the viewer is hidden,
            ' not running, and has dropped its layers.
            k.OnViewer(Sub() viewer.ExitToolStripMenuItem.PerformClick())
            Assert.False(viewer.Visible)
            Assert.False(viewer.Running)
            Assert.Null(viewer.VideoLayer)
            Assert.Null(viewer.TickerLayer)
            ' The message loop on the kernel's thread has to finish within ten seconds.
            Assert.True(k.Ended(10), "the kernel ends")
            Assert.True(viewer.CompletelyStopped)
        End Using
    End Sub

    <Fact>
    Public Sub PlaylistsPlayTheirItemsInOrderAndLoop()
        Dim image As String = MediaFile("rotated.jpg")
        Dim video As String = MediaFile("clip.mp4")
        Dim deck As String = MediaFile("deck.pptx")
        ' A path with no file behind it, which the playlist must log and skip.
        Dim missing As String = Path.Combine(Media, "missing.jpg")
        Dim data As String = "<player DisplayMonitor=""3"" LogUsage=""True"" />" &
            Playlist(1, "", image, video, deck, missing) & Playlist(2, "", MediaFile("one.wav"), MediaFile("two.mp3")) &
            Schedule("Video", "Show", 1, Now.AddHours(-1), Now.AddHours(1), "CopyLocal=""True""") & Schedule("Audio", "Music", 2, Now.AddHours(-1), Now.AddHours(1))
        ' Folder 99 names no playlist of the local data, and photos is not a playlist's folder at
        ' all. The clean-up must delete the first file and keep the second.
        Dim stale As String = Path.Combine(Path.GetTempPath, "ValneRio", "99", "stale.bin")
        Dim other As String = Path.Combine(Path.GetTempPath, "ValneRio", "photos", "keep.bin")
        Using k As New Kernel("", data)
            Dim viewer As frmViewer = myViewer
            Assert.True(Kernel.WaitFor(Function() viewer.PictureBox1.Image IsNot Nothing, 30), "the image shows")
            Dim first As Image = viewer.PictureBox1.Image
            ' rotated.jpg shows taller than wide once it is turned by its orientation tag.
            Assert.True(first.Height > first.Width, "turned by its EXIF orientation")
            Assert.False(viewer.wmAudio.Visible)

            ' Expected order: image, video, deck, then the image again, since the missing file is
            ' skipped and the playlist starts over.
            Dim usage As String = String.Join("|", {image, video, deck, image}.Select(Function(f) Path.GetFileName(f)))
            ' Picks the file names out of each Player Show (...) line the server printed, in
            ' order, and waits up to 60 s for them to begin with that sequence.
            Assert.True(Kernel.WaitFor(Function() String.Join("|", RegularExpressions.Regex.Matches(k.ServerOutput, "Player Show \(.*/([^/]+)\)").Cast(Of RegularExpressions.Match).Select(Function(m) m.Groups(1).Value)).StartsWith(usage), 60), "video layer order: " & k.ServerOutput)
            Assert.Contains("Could not locate file " & missing, k.Log)
            Assert.NotSame(first, viewer.PictureBox1.Image)
            ' The first image has been disposed, and a disposed GDI+ Image throws
            ' ArgumentException when Width is read.
            Assert.Throws(Of ArgumentException)(Function() first.Width)
            ' With CopyLocal, the deck plays from a copy in the temp folder, in a subfolder named
            ' after playlist id 1.
            Assert.Contains(">>>> PowerPoint Slideshow ended " & Path.Combine(Path.GetTempPath, "ValneRio", "1", "deck.pptx"), k.Log)
            Assert.Contains("Playlist info " & My.Computer.Name & ": playlist Show, playing " & video, k.ServerOutput)
            ' The audio playlist plays one.wav, then two.mp3, then one.wav again.
            Assert.Matches("Music \(.*one\.wav\)[\s\S]*Music \(.*two\.mp3\)[\s\S]*Music \(.*one\.wav\)", k.ServerOutput)
            ' With LogUsage, each played item goes to the usage log, with the schedule name and
            ' the file separated by tabs.
            Assert.Contains(vbTab & "Show" & vbTab & image, File.ReadAllText(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "ValneRio", "iPoint Player usage.log")))

            ' The 30-minute clean-up keeps the copies the playlist uses and folders that are not a playlist's.
            Directory.CreateDirectory(Path.GetDirectoryName(stale))
            Directory.CreateDirectory(Path.GetDirectoryName(other))
            File.WriteAllText(stale, "")
            File.WriteAllText(other, "")
            ' The private timer handler is called through reflection, on the video layer with null
            ' arguments, instead of waiting 30 minutes.
            GetType(frmViewer.clsPlayerLayer).GetMethod("tmrCleanUp_Elapsed", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(viewer.VideoLayer, {Nothing, Nothing})
            Assert.False(File.Exists(stale))
            Assert.True(File.Exists(other))
            ' The copy that the playing playlist uses survives the clean-up.
            Assert.True(File.Exists(Path.Combine(Path.GetTempPath, "ValneRio", "1", "clip.mp4")))
        End Using
    End Sub

    <Fact>
    Public Sub SinglePresentationLoopsUntilItsFileChanges()
        Dim deck As String = MediaFile("deck.pptx")
        ' Cut to the whole second, so the schedule change at start+12 s matches the times the
        ' local data holds.
        Dim start As Date = InSeconds(0)
        ' The presentation replaces an image playlist whose image is still showing.
        Dim data As String = "<player DisplayMonitor=""3"" />" & Playlist(1, "", deck) & Playlist(2, "", MediaFile("rotated.jpg")) &
            Schedule("Video", "Pictures", 2, start.AddHours(-1), start.AddSeconds(12)) & Schedule("Video", "Deck", 1, start.AddSeconds(12), start.AddHours(1))
        Using k As New Kernel("", data)
            Assert.True(k.WaitForLog("[Video] Playlist Deck started"))
            ' Eleven seconds after Deck started, the single-slide show must have shown slide 1 at
            ' least twice without ending.
            Thread.Sleep(11000)
            Assert.True(Count(k.Log, "PowerPoint Slideshow next slide 1") >= 2, "loops")
            Assert.True(myPowerPointSingleSlideShowMode)
            Assert.DoesNotContain("Slideshow ended", k.Log)

            ' A newer write time on the deck counts as a change, and the playlist starts a second
            ' time.
            File.SetLastWriteTime(deck, Now.AddMinutes(1))
            Assert.True(Kernel.WaitFor(Function() Count(k.Log, "[Video] Playlist Deck started") = 2, 20), "restarted after the change")
        End Using
    End Sub

    <Fact>
    Public Sub StatusNamesTheScheduleThatFollows()
        Dim start As Date = InSeconds(0)
        Dim video As String = MediaFile("clip.mp4")
        ' Morning, priority 2, ends at start+15 s. Fallback, priority 1, runs from an hour before
        ' start to an hour after.
        Dim data As String = "<player DisplayMonitor=""3"" />" & Playlist(1, "", video) & Playlist(2, "", MediaFile("rotated.jpg")) &
            Schedule("Video", "Morning", 1, start.AddHours(-1), start.AddSeconds(15), "Priority=""2""") &
            Schedule("Video", "Fallback", 2, start.AddHours(-1), start.AddHours(1), "Priority=""1""")
        Using k As New Kernel("", data)
            ' The status names Fallback as next with its own TimeFrom in sortable form, an hour
            ' before start, not the moment it takes over.
            Assert.True(Kernel.WaitFor(Function() k.ServerOutput.Contains("playlist Morning, playing " & video & ", next Fallback at " & start.AddHours(-1).ToString("s")), 30), k.ServerOutput)
            Assert.True(k.WaitForLog("[Video] Playlist Fallback started"), "Fallback plays after Morning")
            ' Fallback must not start before Morning's TimeTo.
            Assert.True(Now >= start.AddSeconds(15))
        End Using
    End Sub

    ''' <summary>
    ''' The colour a person sees at that point of the screen.
    ''' </summary>
    Private Shared Function Seen(ByVal point As Point) As Color
        ' Copies one pixel of the screen itself, so any window drawn over the point counts.
        Using shot As New Bitmap(1, 1)
            Using g As Graphics = Graphics.FromImage(shot)
                g.CopyFromScreen(point, Point.Empty, New Size(1, 1))
            End Using
            Return shot.GetPixel(0, 0)
        End Using
    End Function

    ''' <summary>
    ''' The ticker's form once it shows.
    ''' </summary>
    Private Shared Function ShownTicker() As frmTicker
        Dim ticker As frmTicker = Nothing
        Assert.True(Kernel.WaitFor(Function()
                                       ' The lambda stores the first visible ticker form in the
                                       ' outer variable, so it is returned once WaitFor succeeds.
                                       ticker = Application.OpenForms.OfType(Of frmTicker).FirstOrDefault(Function(f) f.Visible)
                                       Return ticker IsNot Nothing
                                   End Function, 30), "ticker shown")
        Return ticker
    End Function

    <Fact>
    Public Sub VideoTickerAndSlideShowsAreSeen()
        Dim data As String = "<player DisplayMonitor=""3"" />" & Playlist(1, "", MediaFile("clip.mp4"), MediaFile("rotated.jpg"), MediaFile("deck.pptx")) &
            Schedule("Video", "Show", 1, Now.AddHours(-1), Now.AddHours(1)) &
            Schedule("Ticker", "News", 2, Now.AddHours(-1), Now.AddHours(1), "TickerText=""Seen"" TickerBackColor=""Yellow""")
        Using k As New Kernel("", data)
            Dim viewer As frmViewer = myViewer
            Dim ticker As frmTicker = ShownTicker()
            ' One pixel inside the ticker's top-left corner.
            Dim bar As New Point(ticker.Left + 1, ticker.Top + 1)
            Assert.True(k.WaitForLog("VideoLoad: "))
            Thread.Sleep(1000)
            Assert.True(viewer.VideoPlayer.Visible, "the video shows")
            ' The ticker bar stays yellow on screen while the video plays, so the video does not
            ' cover it. The same holds for the image and the slideshow below.
            Assert.Equal(Color.Yellow.ToArgb, Seen(bar).ToArgb)

            Assert.True(Kernel.WaitFor(Function() viewer.PictureBox1.Visible AndAlso viewer.PictureBox1.Image IsNot Nothing, 10), "the image follows")
            Thread.Sleep(500)
            Assert.Equal(Color.Yellow.ToArgb, Seen(bar).ToArgb)
            Assert.True(k.WaitForLog("PowerPoint Slideshow next slide 2"))
            Assert.Equal(Color.Yellow.ToArgb, Seen(bar).ToArgb)
            Assert.True(k.WaitForLog("PowerPoint Slideshow ended"))
            ' The form titled after the deck must close within five seconds of the show's end.
            Assert.True(Kernel.WaitFor(Function() Not Application.OpenForms.Cast(Of Form).Any(Function(f) f.Text = "deck.pptx"), 5), "the ended show's window is gone")
        End Using
    End Sub

    <Fact>
    Public Sub SchedulesFollowTheClockAndTheMonitorSleepsWithoutThem()
        Dim start As Date = InSeconds(0)
        Dim data As String = "<player DisplayMonitor=""3"" MonitorEnergySaveMode=""True"" />" &
            Playlist(1, "", Path.Combine(Media, "gone1.jpg"), Path.Combine(Media, "gone2.jpg")) & Playlist(2, "", MediaFile("rotated.jpg")) & Playlist(3, "", MediaFile("clip.mp4")) &
            Schedule("Audio", "Silent", 1, start.AddHours(-1), start.AddHours(1)) &
            Schedule("Video", "Early", 2, start.AddHours(-1), start.AddSeconds(16)) & Schedule("Video", "Late", 3, start.AddSeconds(16), start.AddSeconds(24))
        Using k As New Kernel("", data)
            Assert.True(k.WaitForLog("Playlist Silent contains no files that can be played back at this time."))
            Assert.True(k.WaitForLog("[Video] Playlist Early started"))
            Assert.Contains("Monitor on", k.Log)
            ' The monitor timer is a private property. Its interval is cut to 300 ms so the check
            ' after the last schedule comes quickly.
            Dim energy As Timers.Timer = CType(GetType(frmViewer).GetProperty("_tmrMonitorEnergy", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(myViewer), Timers.Timer)
            energy.Interval = 300
            Assert.True(k.WaitForLog("[Video] Playlist Late started"))
            ' Late cannot start before its TimeFrom at start+16 s.
            Assert.True(Now >= start.AddSeconds(16), "not before its TimeFrom")
            ' While Late still plays, the monitor stays on.
            Assert.DoesNotContain("Monitor off", k.Log)
            Assert.True(k.WaitForLog("Monitor off"), "no playlist left after Late's TimeTo")
            ' Monitor off comes only after Late's TimeTo at start+24 s, when no schedule is left.
            Assert.True(Now >= start.AddSeconds(24))
        End Using
    End Sub

    ''' <summary>
    ''' The ticker, TV and stream schedules all end at until, so one wait covers their stop. The
    ''' channel and the stream URL vary per call.
    ''' </summary>
    Private Shared Function LayerSchedules(ByVal channel As Integer, ByVal stream As String, ByVal until As Date) As String
        Return "<player DisplayMonitor=""3"" />" &
            Schedule("Ticker", "News", 1, Now.AddHours(-1), until, "TickerText=""Hello ticker"" TickerBackColor=""Yellow"" TickerFontColor=""Navy"" TickerSize=""20"" TickerSpeed=""5"" TickerDirection=""1""") &
            Schedule("TV", "Sports", 2, Now.AddHours(-1), until, "TVChannel=""" & channel & """") &
            Schedule("MMS", "Live", 3, Now.AddHours(-1), until, "MMSChannel=""" & stream & """")
    End Function

    <Fact>
    Public Sub TickerTvAndStreamFollowTheirSchedules()
        ' 25 seconds leave time for the checks and for the change of local data below.
        Dim until As Date = InSeconds(25)
        Using k As New Kernel("", LayerSchedules(7, "mms://example.test/live", until))
            Dim viewer As frmViewer = myViewer
            Dim ticker As frmTicker = ShownTicker()
            Assert.Equal("Hello ticker", viewer.TickerText)
            ' The ticker lies along the viewer's bottom edge and spans its width.
            Assert.Equal(viewer.Bottom, ticker.Bottom)
            Assert.Equal(viewer.Width, ticker.Width)
            Assert.Equal(Color.Navy, ticker.Ticker1.TickerForeGround)
            Assert.Equal(Color.Yellow, ticker.Ticker1.TickerBackground)
            Assert.Equal(20.0F, ticker.Ticker1.Font.Size)
            ' The ticker's scroll position is a private field, read through reflection.
            Dim offset As Reflection.FieldInfo = GetType(ctlTicker).GetField("_offset", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            Dim before As Single = CSng(offset.GetValue(ticker.Ticker1))
            Thread.Sleep(300)
            ' After 300 ms the offset has grown, which is how the assert checks TickerDirection 1.
            Assert.True(CSng(offset.GetValue(ticker.Ticker1)) > before, "scrolls left to right")

            Assert.True(Kernel.WaitFor(Function() viewer.Television.Visible AndAlso viewer.Television.Pptv1.Text = "Channel 7", 20), "TV on its channel")
            ' The stream's URL stays the current media for as long as the playlist is not
            ' replaced, so this waits on it.
            Assert.True(Kernel.WaitFor(Function() viewer.MediaServer.Visible AndAlso viewer.MediaServer.wmMMS.currentMedia.sourceURL = "mms://example.test/live", 20), "stream plays")

            ' The local data file is rewritten with channel 9, another stream and the same end
            ' time. The kernel must pick this up while the layers run.
            File.WriteAllText(Path.ChangeExtension(k.ConfigFile, ".data.xml"), "<localdata>" & LayerSchedules(9, "mms://example.test/other", until) & "</localdata>")
            Assert.True(Kernel.WaitFor(Function() viewer.Television.Pptv1.Text = "Channel 9", 20), "TV retuned")
            Assert.True(Kernel.WaitFor(Function() viewer.MediaServer.wmMMS.currentMedia.sourceURL = "mms://example.test/other", 20), "stream restarted")

            ' Once until passes, the ticker is dropped, and its form, the TV and the stream are
            ' all hidden.
            Assert.True(Kernel.WaitFor(Function() viewer._ppTicker Is Nothing AndAlso Not ticker.Visible AndAlso Not viewer.Television.Visible AndAlso Not viewer.MediaServer.Visible, 30), "all stop at TimeTo")
            Assert.True(Now >= until)
        End Using
    End Sub

    <Fact>
    Public Sub PlaylistSignalsGoToTheSerialPort()
        Dim port As String = Path.Combine(Media, "ttyS0")
        Dim received As String = Path.Combine(Media, "received.bin")
        ' socat makes a pseudo-terminal linked at the port path and writes every byte it receives
        ' to received.bin, so the file shows what the serial device got.
        Using device As Process = Process.Start("socat", "-u pty,raw,echo=0,link=" & port & " OPEN:" & received & ",creat")
            Assert.True(Kernel.WaitFor(Function() File.Exists(port), 10), "pseudo-terminal ready")
            ' The player-wide signals are 11, 12 and 13. Playlist 5 has its own: A0 01 at begin,
            ' B1 at source and C3 at end, as hex bytes.
            Dim data As String = "<player DisplayMonitor=""3"" PlaylistSendSignals=""True"" PlaylistSignalCOMPort=""" & port & """ PlaylistSignalBegin=""11"" PlaylistSignalSource=""12"" PlaylistSignalEnd=""13"" />" &
                Playlist(5, "PlaylistSendSignals=""True"" PlaylistSignalCOMPort=""" & port & """ PlaylistSignalBegin=""A0 01"" PlaylistSignalSource=""B1"" PlaylistSignalEnd=""C3""", MediaFile("rotated.jpg")) &
                Playlist(7, "", MediaFile("clip.mp4")) &
                Schedule("Video", "Signals", 5, Now.AddHours(-1), Now.AddSeconds(16))
            Using k As New Kernel("", data)
                ' BitConverter gives the bytes as hex pairs joined by hyphens, for example
                ' A0-01-B1.
                Dim bytes As Func(Of String) = Function() BitConverter.ToString(File.ReadAllBytes(received))
                Assert.True(Kernel.WaitFor(Function() bytes() = "A0-01-B1", 30), "begin and source of the playlist")
                ' C3 arrives once the Signals schedule ends at +16 s.
                Assert.True(Kernel.WaitFor(Function() bytes() = "A0-01-B1-C3", 30), "end of the playlist at its stop")
                ' Playlist 7 has no signals of its own, so its start sends the player's 11 and 12.
                ' Stopping +5+7+ then sends C3 for playlist 5 and 13 for playlist 7.
                myViewer.SendStartCOM("7")
                myViewer.SendStopCOM("+5+7+")
                Assert.True(Kernel.WaitFor(Function() bytes() = "A0-01-B1-C3-11-12-C3-13", 10), "the player's signals for a playlist without its own: " & bytes())
            End Using
            ' socat keeps running until killed, so it is ended here.
            device.Kill()
        End Using
    End Sub

    <Fact>
    Public Sub ScreenSaverModeEndsWhenTheMouseMoves()
        ' ScreenSaverActive 1 in the config starts the kernel in screen-saver mode.
        Using k As New Kernel("<ScreenSaverActive>1</ScreenSaverActive>", "<player DisplayMonitor=""0"" />")
            Dim viewer As frmViewer = myViewer
            Assert.True(k.WaitForLog("ScreenSaverMode=True"))
            Assert.True(k.WaitForLog("New layers from formuistartup"), "started")
            Assert.True(viewer.Visible)
            ' A 50-pixel move up and to the left counts as the mouse moving.
            Cursor.Position = New Point(Cursor.Position.X - 50, Cursor.Position.Y - 50)
            Assert.True(Kernel.WaitFor(Function() Not viewer.Visible, 10), "stopped")
            Assert.Contains("Screen saver ended by mouse movement", k.Log)
            ' Ending the screen saver writes ScreenSaverActive 0 back to the config file.
            Assert.Equal("0", modConfigFile.GetConfigFileSetting(k.ConfigFile, "ScreenSaverActive"))
            Assert.True(k.Ended(10), "the kernel ends")
        End Using
    End Sub

    <Fact>
    Public Sub ThumbnailsDataPointErrorsAndSystemTimeRunBeside()
        ' The error store is a DataSet XML file with an .mdb name, under the user's
        ' application-data folder.
        Dim errors As String = FileIO.SpecialDirectories.CurrentUserApplicationData & "\ValneRio\DPRTERR.mdb"
        Directory.CreateDirectory(Path.GetDirectoryName(errors))
        Dim messages As New DataSet("database")
        messages.Tables.Add("tblmessages").Columns.Add("Message")
        messages.Tables(0).Columns.Add("Presentation")
        ' There are 105 messages so that, per the asserts below, one tick leaves some behind.
        For i As Integer = 1 To 105
            messages.Tables(0).Rows.Add("Broken link " & i, "show.pptx")
        Next
        messages.WriteXml(errors, XmlWriteMode.WriteSchema)
        ' Counts the rows still in the file.
        Dim left As Func(Of Integer) = Function()
                                          Dim ds As New DataSet
                                          ds.ReadXml(errors)
                                          Return ds.Tables(0).Rows.Count
                                      End Function
        Using k As New Kernel("<ThumbnailsEnabled>1</ThumbnailsEnabled><ThumbnailsInterval>1</ThumbnailsInterval>", "<player DisplayMonitor=""3"" />")
            Assert.True(Kernel.WaitFor(Function() left() < 105, 30), "first tick")
            ' The first tick takes 100 of the 105 rows, leaving 5, and the second takes the rest.
            Assert.Equal(5, left())
            Assert.True(Kernel.WaitFor(Function() left() = 0, 15), "second tick")
            Assert.Contains("DataPoint error: Broken link 105 at presentation show.pptx", k.Log)
            ' Every message is logged once, with its presentation.
            Assert.Equal(105, Count(k.Log, "DataPoint error: Broken link"))

            ' Thumbnails are 320 wide, with the height scaled to the viewer's shape. A 640 by 480
            ' viewer gives 320x240, since 320*480\640 = 240.
            Dim size As String = "320x" & 320 * myViewer.Height \ myViewer.Width
            ' With ThumbnailsInterval 1, at least two thumbnails reach the server.
            Assert.True(Kernel.WaitFor(Function() Count(k.ServerOutput, "Thumbnail " & My.Computer.Name & ": " & size) >= 2, 20), "thumbnails: " & k.ServerOutput)
            ' The system-time step runs as well, and its failure is logged.
            Assert.Contains("Failed to set new system time.", k.Log)
        End Using
    End Sub
End Class
