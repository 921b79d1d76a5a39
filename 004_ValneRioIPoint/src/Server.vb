''' <summary>
''' The iPoint Server object the parts reach by remoting. Each call it receives is handed on
''' through Received.
''' </summary>
Public Class Server
    Inherits MarshalByRefObject
    Implements IServer

    ''' <summary>
    ''' Several names share each value. ToString on a value such as 1 may return any of its names,
    ''' so the text AddUsage logs need not match the name the caller wrote.
    ''' </summary>
    Public Enum AssignmentType
        None = 0
        atVideo = 1
        Video = 1
        Player = 1
        Playlist = 1
        atAudio = 2
        Audio = 2
        Additional = 2
        atTicker = 3
        Ticker = 3
        Tickers = 3
        atTelevision = 4
        TV = 4
        Television = 4
        atMMS = 5
        MMS = 5
        ''' <summary>
        ''' SmartFolder is the one value with a single name.
        ''' </summary>
        SmartFolder = 6
    End Enum

    Public Enum PlaylistImageAnimation
        NoAnimation = 0
        FadeIn = 1
    End Enum

    Public Enum PlaylistImageAnimationSpeed
        Slowest = 0
        Slower = 1
        Normal = 2
        Faster = 3
        Fastest = 4
    End Enum

    Public Enum PlaylistSelection
        Sequential = 0
        Random = 1
        Slideshow = 2
    End Enum

    ''' <summary>
    ''' clsLocalData fills these fields by name from a playlist element. DBID keys that playlist's
    ''' file list, and a schedule's PlaylistID refers to that DBID.
    ''' </summary>
    <Serializable()> _
    Public Class Playlist
        Public DBID As Double
        Public PlaylistSendSignals As Boolean
        Public PlaylistSignalCOMPort As String
        Public PlaylistSignalBegin As String
        Public PlaylistSignalSource As String
        Public PlaylistSignalEnd As String
        Public PlaylistSignalWait As Double
    End Class

    ''' <summary>
    ''' Every call except SystemTime raises this event with one line of text. The host learns
    ''' nothing else about the calls.
    ''' </summary>
    Public Event Received(ByVal Message As String)

    ''' <summary>
    ''' Keeps the object alive for as long as the host runs.
    ''' </summary>
    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function

    Public Function Connect(ByVal ComputerName As String) As String Implements IServer.Connect
        RaiseEvent Received("Connect " & ComputerName)
        ' The computer name becomes the client ID, so two computers with the same name share one
        ' ID.
        Return ComputerName
    End Function

    Public Function SystemTime() As Date Implements IServer.SystemTime
        ' This is UTC, while the player's schedules compare against local Now. clsServerConnection
        ' passes this value to ServerSystemTime.
        Return Date.UtcNow
    End Function

    Public Sub AddMail(ByVal UserGuid As String, ByVal Message As String) Implements IServer.AddMail
        RaiseEvent Received("Mail to " & UserGuid & ": " & Message)
    End Sub

    Public Sub UpdatePlaylistInfo(ByVal ClientID As String, ByVal Player As Player, ByVal PlaylistName As String, ByVal CurrentItemName As String, ByVal CurrentItemInfo As String, ByVal CurrentItemPosition As Double, ByVal NextPlaylistName As String, ByVal NextPlaylistFrom As DateTime) Implements IServer.UpdatePlaylistInfo
        ' The "s" format gives a sortable local time such as yyyy-MM-ddTHH:mm:ss. The Player,
        ' CurrentItemInfo and position arguments are not part of the text.
        RaiseEvent Received("Playlist info " & ClientID & ": playlist " & PlaylistName & ", playing " & CurrentItemName & ", next " & NextPlaylistName & " at " & NextPlaylistFrom.ToString("s"))
    End Sub

    Public Sub UpdateThumbnail(ByVal ClientID As String, ByVal Image As Byte()) Implements IServer.UpdateThumbnail
        ' Decoding checks the bytes. If they are not an image, FromStream throws, the remote
        ' caller gets the error, and no event is raised.
        Using img As System.Drawing.Image = System.Drawing.Image.FromStream(New MemoryStream(Image))
            RaiseEvent Received("Thumbnail " & ClientID & ": " & img.Width & "x" & img.Height)
        End Using
    End Sub

    Public Sub AddUsage(ByVal ClientID As String, ByVal Name As String, ByVal AssignmentType As AssignmentType, ByVal Description As String, ByVal TimeFrom As DateTime, ByVal TimeTo As DateTime) Implements IServer.AddUsage
        RaiseEvent Received("Usage " & ClientID & ": " & AssignmentType.ToString & " " & Name & " (" & Description & ") " & TimeFrom.ToString("s") & " - " & TimeTo.ToString("s"))
    End Sub
End Class
