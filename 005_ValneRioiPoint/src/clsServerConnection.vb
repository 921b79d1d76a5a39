Imports System.Runtime.Remoting.Channels
Imports System.Threading

''' <summary>
''' The player's connection to the iPoint Server, by remoting to tcp://host:port/Connect (config
''' ServerHostName and ServerPortNumber; this machine and 8000 when they are not set). It connects
''' in the background until the server answers.
''' </summary>
Public Class clsServerConnection
    ''' <summary>
    ''' Only the background thread sets this, once the server answers Connect. AddUsage sends
    ''' nothing until then.
    ''' </summary>
    Public Connected As Boolean
    Public _clientid As String
    Private _server As IServer

    Public Sub Connect()
        ' The fallback to localhost applies only when the setting is missing (Nothing).
        Dim host As String = If(myLogging.GetConfigFileSetting(_configfile, "ServerHostName"), "localhost")
        ' Val reads leading digits: "8000" gives 8000, while a missing or non-numeric value gives
        ' 0. The next line turns 0 into 8000.
        Dim port As Integer = CInt(Val(myLogging.GetConfigFileSetting(_configfile, "ServerPortNumber")))
        If port = 0 Then port = 8000
        ' A TCP channel is registered only when no channel exists yet, so a second call to Connect
        ' does not register another one.
        If ChannelServices.RegisteredChannels.Length = 0 Then ChannelServices.RegisterChannel(New Tcp.TcpChannel, False)
        ' GetObject only builds a proxy and does not contact the server. The first real call is
        ' Connect, made on the background thread.
        _server = CType(Activator.GetObject(GetType(Server), "tcp://" & host & ":" & port & "/Connect"), IServer)
        ' The thread is a background thread, so it does not keep the process running after the
        ' application exits.
        Dim connecting As New Thread(AddressOf ConnectUntilAnswered) With {.IsBackground = True}
        connecting.Start()
    End Sub

    Private Sub ConnectUntilAnswered()
        ' Connected is set before SystemTime is called. If SystemTime throws, the error is logged
        ' and the loop still ends.
        Do Until Connected
            Try
                _clientid = _server.Connect(My.Computer.Name)
                Connected = True
                myLogging.LogEvent("Connected to the iPoint Server", EventLogEntryType.Information)
                ServerSystemTime(_server.SystemTime)
            Catch ex As Exception
                myLogging.LogDebug("Waiting for the iPoint Server: " & ex.Message)
                Thread.Sleep(5000)
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' Sends a thumbnail of the window, then lets the viewer's capture timer go on.
    ''' </summary>
    Public Sub ScreenCapture(ByVal ClientID As String, ByVal hWnd As IntPtr)
        Try
            Dim bounds As Rectangle = Control.FromHandle(hWnd).Bounds
            ' The thumbnail is 320 pixels wide, and its height keeps the window's proportions:
            ' 1920x1080 gives 320*1080\1920 = 180. The Max keeps the height at least 1 for very
            ' wide windows.
            Using shot As New Bitmap(bounds.Width, bounds.Height), thumbnail As New Bitmap(320, Math.Max(1, 320 * bounds.Height \ bounds.Width)), jpeg As New MemoryStream
                Using g As Graphics = Graphics.FromImage(shot)
                    ' This copies pixels from the screen, so any window lying over the target is
                    ' captured as well.
                    g.CopyFromScreen(bounds.Location, Point.Empty, bounds.Size)
                End Using
                Using g As Graphics = Graphics.FromImage(thumbnail)
                    g.DrawImage(shot, New Rectangle(Point.Empty, thumbnail.Size))
                End Using
                thumbnail.Save(jpeg, Imaging.ImageFormat.Jpeg)
                _server.UpdateThumbnail(ClientID, jpeg.ToArray)
            End Using
        Finally
            ' This runs even when capturing or sending fails, so the viewer's capture timer always
            ' goes on.
            myViewer.ScreenCaptureDone()
        End Try
    End Sub

    Public Sub UpdatePlaylistInfo(ByVal ClientID As String, ByVal Player As Player, ByVal PlaylistName As String, ByVal CurrentItemName As String, ByVal CurrentItemInfo As String, ByVal CurrentItemPosition As Double, ByVal NextPlaylistName As String, ByVal NextPlaylistFrom As DateTime)
        ' Unlike AddUsage, this call has no Connected check and no catch, so remoting errors reach
        ' the caller.
        _server.UpdatePlaylistInfo(ClientID, Player, PlaylistName, CurrentItemName, CurrentItemInfo, CurrentItemPosition, NextPlaylistName, NextPlaylistFrom)
    End Sub

    Public Sub AddUsage(ByVal Name As String, ByVal AssignmentType As Server.AssignmentType, ByVal Description As String, ByVal TimeFrom As DateTime, ByVal TimeTo As DateTime)
        ' Usage that ends before the server answers is not sent. It exists only in clsLogging's
        ' local usage log.
        If Not Connected Then Exit Sub
        Try
            ' This sends the client ID the server returned at connection.
            _server.AddUsage(_clientid, Name, AssignmentType, Description, TimeFrom, TimeTo)
        Catch ex As Exception
            myLogging.LogDebug("Usage not sent: " & ex.Message)
        End Try
    End Sub
End Class
