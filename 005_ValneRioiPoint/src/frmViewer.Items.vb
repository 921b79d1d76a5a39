Imports System.Threading
Imports Microsoft.Office.Core

''' <summary>
''' How the items of the video and audio layers follow each other, PowerPoint's start and stop, and
''' the viewer's window on other threads.
''' </summary>
Partial Public Class frmViewer
    Inherits System.Windows.Forms.Form

    Public Delegate Sub StopDel()
    Public Delegate Sub BringPowerPointToFrontDel(ByVal filename As String)
    Public Delegate Sub StartPowerPointDel()

    ''' <summary>
    ''' Stop hides the viewer from timer threads too; its own thread does that, as Windows passes
    ''' window messages to the thread that owns the window.
    ''' </summary>
    Protected Overrides Sub SetVisibleCore(ByVal value As Boolean)
        If InvokeRequired Then
            BeginInvoke(New Action(Of Boolean)(AddressOf SetVisibleCore), value)
        Else
            MyBase.SetVisibleCore(value)
        End If
    End Sub

    ''' <summary>
    ''' Windows paints no part of the viewer that a visible child covers, such as the video over the
    ''' whole window; X exposes it all the same.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        If Controls.Cast(Of Control).Any(Function(c) c.Visible AndAlso c.Bounds.Contains(e.ClipRectangle)) Then Exit Sub
        MyBase.OnPaint(e)
    End Sub

    ''' <summary>
    ''' On Windows the viewer stays below the topmost windows (the ticker, TV and stream) when it is
    ''' brought to the front or activated. Under X it goes above them (a window manager puts a
    ''' focused borderless window the size of the screen above all), so they are raised in its place
    ''' or after it. A viewer that has the focus already, as when a person clicked it, keeps it.
    ''' </summary>
    Public Shadows Sub BringToFront()
        If ActiveForm Is Me Then Exit Sub
        If Not RaiseTopMostForms() Then MyBase.BringToFront()
    End Sub

    Public Shadows Sub Activate()
        If ActiveForm Is Me Then Exit Sub
        MyBase.Activate()
        RaiseTopMostForms()
    End Sub

    ''' <summary>
    ''' False when no topmost window shows.
    ''' </summary>
    Private Function RaiseTopMostForms() As Boolean
        Dim forms As List(Of Form) = Application.OpenForms.Cast(Of Form).Where(Function(f) f IsNot Me AndAlso f.TopMost AndAlso f.Visible AndAlso f.IsHandleCreated).ToList
        For Each form As Form In forms
            form.BeginInvoke(New MethodInvoker(AddressOf form.BringToFront))
        Next
        Return forms.Count > 0
    End Function

    ''' <summary>
    ''' Starts the item looked up after the current one. The end of a presentation passes None or
    ''' Playlist, which stand for the video layer.
    ''' </summary>
    Public Sub NextItem(ByVal AssignmentType As Server.AssignmentType)
        If AssignmentType <> Server.AssignmentType.Audio Then AssignmentType = Server.AssignmentType.Video
        SyncLock PlaylistItemIndex
            Dim item As clsLocalDatabase.PlaylistItemDetail = NextPlaylistItem(AssignmentType)
            If item Is Nothing OrElse Stopping OrElse ItemPosition(AssignmentType, item) = 0 Then Exit Sub
            StartPlaylistItem(AssignmentType, item, PowerPointLoopUntilStopped(item))
            NextPlaylistItem(AssignmentType) = NextItemObject(AssignmentType)
        End SyncLock
    End Sub

    ''' <summary>
    ''' The first present item from position index on, going round to the start of the playlist.
    ''' Each missing file passed over is logged.
    ''' </summary>
    Private Overloads Function NextItemObject(ByVal AssignmentType As Server.AssignmentType, ByVal index As Double) As clsLocalDatabase.PlaylistItemDetail
        Dim items As Collection = CurrentPlaylistItems(AssignmentType)
        For i As Integer = 0 To items.Count - 1
            Dim item As clsLocalDatabase.PlaylistItemDetail = items(CInt((index - 1 + i) Mod items.Count) + 1)
            If item.Present Then Return item
            myLogging.LogEvent("Could not locate file " & item.RemoteFilename, EventLogEntryType.Error)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The 1-based position of the item in the layer's current items, 0 when it is not one of them.
    ''' </summary>
    Private Function ItemPosition(ByVal AssignmentType As Server.AssignmentType, ByVal item As clsLocalDatabase.PlaylistItemDetail) As Integer
        Dim items As Collection = CurrentPlaylistItems(AssignmentType)
        If items Is Nothing Then Return 0
        Return items.Cast(Of Object).ToList.IndexOf(item) + 1
    End Function

    ''' <summary>
    ''' Plays one item: audio in the hidden player; on the video layer an image for the image
    ''' interval, a video in the video player, or a presentation as a slide show. It runs on the
    ''' viewer's thread, which owns the players' windows.
    ''' </summary>
    Public Sub StartPlaylistItem(ByVal AssignmentType As Server.AssignmentType, ByVal item As clsLocalDatabase.PlaylistItemDetail, ByVal PowerPointLoop As Boolean)
        If InvokeRequired Then
            Invoke(New Action(Of Server.AssignmentType, clsLocalDatabase.PlaylistItemDetail, Boolean)(AddressOf StartPlaylistItem), AssignmentType, item, PowerPointLoop)
            Exit Sub
        End If
        PlaylistItemIndex(AssignmentType) = ItemPosition(AssignmentType, item)
        CurrentPlaylistItem(AssignmentType) = item
        If myPlayer.Player.LogUsage Then myLogging.UsageStart(CurrentPlaylist(AssignmentType).Name, AssignmentType, item.RemoteFilename)
        Dim cached As Boolean = item.LocalFilename <> item.RemoteFilename
        If AssignmentType = Server.AssignmentType.Audio Then
            AudioStart(item.RemoteFilename, item.LocalFilename, cached)
            Exit Sub
        End If
        ClosePowerPointPresentations()
        ' The image's timer advances the layer only while that image shows.
        _tmrImageSwitch.Stop()
        Select Case item.PlayerType
            Case clsLocalDatabase.PlaylistItemDetail.ePlayerType.Image
                VideoStop()
                ImageStart(item.RemoteFilename, item.LocalFilename, Server.PlaylistImageAnimation.NoAnimation, Server.PlaylistImageAnimationSpeed.Normal)
                _tmrImageSwitch.Start()
            Case clsLocalDatabase.PlaylistItemDetail.ePlayerType.PowerPoint
                If myPowerPoint Is Nothing Then StartPowerPointThread()
                Dim p As Microsoft.Office.Interop.PowerPoint.Presentation = myPowerPoint.Presentations.Open(item.LocalFilename, MsoTriState.msoTrue, MsoTriState.msoFalse, MsoTriState.msoFalse)
                SetiPointPPTFilename(p, item.RemoteFilename)
                ScanForSyncFiles(p)
                ResizePowerPointAspectRatio(p)
                StartPowerPointSlideShow(p, PowerPointLoop)
            Case Else
                VideoClear()
                VideoStart(item.RemoteFilename, item.LocalFilename, cached)
        End Select
    End Sub

    ''' <summary>
    ''' A presentation that is the only playable item loops until the playlist stops.
    ''' </summary>
    Public Function PowerPointLoopUntilStopped(ByVal item As clsLocalDatabase.PlaylistItemDetail) As Boolean
        Return item.PlayerType = clsLocalDatabase.PlaylistItemDetail.ePlayerType.PowerPoint AndAlso PlaylistItemPresentCount(Server.AssignmentType.Video) = 1
    End Function

    ''' <summary>
    ''' True when the item's file has been written since its playlist was built.
    ''' </summary>
    Public Function FileModified(ByVal AssignmentType As Server.AssignmentType, ByVal Schedule As clsLocalDatabase.Schedule, ByVal item As clsLocalDatabase.PlaylistItemDetail) As Boolean
        If Schedule Is Nothing OrElse item Is Nothing OrElse Not File.Exists(item.RemoteFilename) Then Return False
        Return File.GetLastWriteTime(item.RemoteFilename) <> item.LastModified
    End Function

    ''' <summary>
    ''' How many primary screens wide all monitors together are.
    ''' </summary>
    Public Function MonitorsHorizontal() As Double
        Return SystemInformation.VirtualScreen.Width / Screen.PrimaryScreen.Bounds.Width
    End Function

    ''' <summary>
    ''' How many primary screens high all monitors together are.
    ''' </summary>
    Public Function MonitorsVertical() As Double
        Return SystemInformation.VirtualScreen.Height / Screen.PrimaryScreen.Bounds.Height
    End Function

    Public Sub StartPowerPointDoit()
        Try
            If myPowerPoint Is Nothing Then
                myPowerPoint = CreateObject("PowerPoint.Application")
                myPowerpointRunning = True
                myLogging.LogDebug("PowerPoint started")
            End If
        Catch ex As Exception
            myLogging.LogEvent("Could not start PowerPoint: " & ex.Message, EventLogEntryType.Error)
        Finally
            StartPowerPointInProgress = False
        End Try
    End Sub

    Public Sub StopPowerPointDoIt()
        Try
            If myPowerPoint IsNot Nothing Then myPowerPoint.Quit()
        Catch ex As Exception
            myLogging.LogDebug("StopPowerPointDoIt: " & ex.Message)
        Finally
            myPowerPoint = Nothing
            myPowerpointRunning = False
            _PowerPointSlideShowRunning = False
        End Try
    End Sub

    Partial Public Class clsScheduler

        ''' <summary>
        ''' The files of the schedule's playlists in their order (at random when the schedule says
        ''' so), each marked present when its file exists. A playlist none of whose files exists has no
        ''' items.
        ''' </summary>
        Public Function BuildPlaylistItems(ByVal AssignmentType As Server.AssignmentType, ByVal Schedule As clsLocalDatabase.Schedule) As Collection
            Dim items As New Collection
            For Each filename As String In myLocalDatabase.PlaylistFiles(Schedule.PlaylistID)
                Dim item As New clsLocalDatabase.PlaylistItemDetail With {.RemoteFilename = filename, .LocalFilename = filename, .Present = File.Exists(filename)}
                If item.Present Then item.LastModified = File.GetLastWriteTime(filename)
                Select Case Path.GetExtension(filename).ToLower
                    Case ".jpg", ".jpeg", ".png", ".bmp", ".gif", ".tif", ".tiff"
                        item.PlayerType = clsLocalDatabase.PlaylistItemDetail.ePlayerType.Image
                    Case ".ppt", ".pptx", ".pptm", ".pps", ".ppsx", ".ppsm"
                        item.PlayerType = clsLocalDatabase.PlaylistItemDetail.ePlayerType.PowerPoint
                    Case Else
                        item.PlayerType = If(AssignmentType = Server.AssignmentType.Audio, clsLocalDatabase.PlaylistItemDetail.ePlayerType.Audio, clsLocalDatabase.PlaylistItemDetail.ePlayerType.Video)
                End Select
                items.Add(item)
            Next
            If Not items.Cast(Of clsLocalDatabase.PlaylistItemDetail).Any(Function(i) i.Present) Then Return New Collection
            Return myLocalDatabase.RandomizePlaylistItems(Schedule, items)
        End Function

        ''' <summary>
        ''' Copies a playlist's files to TempFolder\ValneRio\(PlaylistID) when CopyLocal is set, marks
        ''' the items whose file is there present, then hands the playlist to the viewer.
        ''' </summary>
        Public Class CopyFilesThread
            Public Parent As clsScheduler
            Public AssignmentType As Server.AssignmentType
            Public Schedule As clsLocalDatabase.Schedule
            Public PlaylistItems As Collection
            Public CopyLocal As Boolean

            Public Sub StartThread()
                Try
                    For Each item As clsLocalDatabase.PlaylistItemDetail In PlaylistItems
                        If CopyLocal AndAlso item.Present Then
                            Dim folder As String = Path.Combine(myIO.TempFolder, ccProgramCompany, Schedule.PlaylistID)
                            Directory.CreateDirectory(folder)
                            item.LocalFilename = Path.Combine(folder, Path.GetFileName(item.RemoteFilename))
                            If Not File.Exists(item.LocalFilename) OrElse File.GetLastWriteTime(item.LocalFilename) <> item.LastModified Then
                                File.Copy(item.RemoteFilename, item.LocalFilename, True)
                                File.SetLastWriteTime(item.LocalFilename, item.LastModified)
                            End If
                        End If
                        item.Present = File.Exists(item.LocalFilename)
                    Next
                    Parent.Downloading = False
                    If PlaylistItems.Count = 0 OrElse myViewer Is Nothing Then Exit Sub
                    myViewer.StopPlaylist(AssignmentType, False)
                    myViewer.CurrentPlaylist(AssignmentType) = Schedule
                    myViewer.CurrentPlaylistItems(AssignmentType) = PlaylistItems
                    myViewer.StartPlaylist(AssignmentType, Schedule)
                Catch ex As ThreadAbortException
                Catch ex As Exception
                    myLogging.LogEvent("Playlist " & Schedule.Name & " could not be started: " & ex.Message, EventLogEntryType.Error)
                End Try
            End Sub
        End Class
    End Class
End Class
