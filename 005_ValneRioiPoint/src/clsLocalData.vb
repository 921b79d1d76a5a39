Imports System.ComponentModel
Imports System.Reflection
Imports System.Xml

''' <summary>
''' The player's local data, read again whenever its XML file changes:
''' &lt;localdata&gt;
'''   &lt;player SoundVolume="50" LogUsage="True" ... /&gt;
'''   &lt;playlist DBID="1" PlaylistSendSignals="False" ...&gt;&lt;item&gt;/path/file&lt;/item&gt;...&lt;/playlist&gt;
'''   &lt;schedule AssignmentType="Video" Name="..." PlaylistID="1" TimeFrom="..." TimeTo="..." ... /&gt;
''' &lt;/localdata&gt;
''' Each attribute sets the field of the same name of Player, Server.Playlist or
''' clsLocalDatabase.Schedule.
''' </summary>
Public Class clsLocalData
    Private ReadOnly _file As String
    Private _loaded As DateTime
    Private _player As New Player
    Private _playlists As New List(Of Server.Playlist)
    Private _files As New Dictionary(Of Double, List(Of String))
    Private _schedules As New List(Of clsLocalDatabase.Schedule)

    Public Sub New(ByVal DataFile As String)
        _file = DataFile
        RefreshPlaylists(Server.AssignmentType.None)
    End Sub

    Public ReadOnly Property Player() As Player
        Get
            Return _player
        End Get
    End Property

    Public ReadOnly Property Playlists() As List(Of Server.Playlist)
        Get
            Return _playlists
        End Get
    End Property

    ''' <summary>
    ''' Reads the file again when it has changed since it was last read.
    ''' </summary>
    Public Sub RefreshPlaylists(ByVal AssignmentType As Server.AssignmentType)
        SyncLock Me
            If Not File.Exists(_file) OrElse File.GetLastWriteTimeUtc(_file) = _loaded Then Exit Sub
            _loaded = File.GetLastWriteTimeUtc(_file)
            Dim doc As New XmlDocument
            doc.Load(_file)
            Dim player As New Player
            Dim playlists As New List(Of Server.Playlist)
            Dim files As New Dictionary(Of Double, List(Of String))
            Dim schedules As New List(Of clsLocalDatabase.Schedule)
            For Each element As XmlElement In doc.DocumentElement.ChildNodes.OfType(Of XmlElement)()
                Select Case element.Name
                    Case "player"
                        Fill(player, element)
                    Case "playlist"
                        Dim playlist As New Server.Playlist
                        playlists.Add(Fill(playlist, element))
                        files(playlist.DBID) = element.SelectNodes("item").Cast(Of XmlNode).Select(Function(n) n.InnerText.Trim).ToList
                    Case "schedule"
                        schedules.Add(Fill(New clsLocalDatabase.Schedule, element))
                End Select
            Next
            _player = player
            _playlists = playlists
            _files = files
            _schedules = schedules
            If myPlayer IsNot Nothing Then myPlayer.Player = player
            myLogging.LogDebug("Local data read from " & _file & ": " & schedules.Count & " schedules")
        End SyncLock
    End Sub

    Private Shared Function Fill(Of T)(ByVal target As T, ByVal element As XmlElement) As T
        For Each attribute As XmlAttribute In element.Attributes
            Dim field As FieldInfo = GetType(T).GetField(attribute.Name)
            If field IsNot Nothing Then field.SetValue(target, TypeDescriptor.GetConverter(field.FieldType).ConvertFromInvariantString(attribute.Value))
        Next
        Return target
    End Function

    ''' <summary>
    ''' The schedule in force now on this layer.
    ''' </summary>
    Public Function Schedule(ByVal AssignmentType As Server.AssignmentType) As clsLocalDatabase.Schedule
        Return Schedule(AssignmentType, Now)
    End Function

    ''' <summary>
    ''' The schedule in force at that time on this layer: of those within their times, the one
    ''' with the highest priority.
    ''' </summary>
    Private Function Schedule(ByVal AssignmentType As Server.AssignmentType, ByVal Time As DateTime) As clsLocalDatabase.Schedule
        Return _schedules.Where(Function(s) s.AssignmentType = AssignmentType AndAlso s.TimeFrom <= Time AndAlso Time < s.TimeTo).OrderByDescending(Function(s) s.Priority).FirstOrDefault
    End Function

    ''' <summary>
    ''' The schedule that follows the one in force on this layer: the first other one in force when
    ''' a schedule starts or the one in force ends. It may have started already, as one of lower
    ''' priority within its times has.
    ''' </summary>
    Public Function NextPlaylist(ByVal AssignmentType As Server.AssignmentType) As clsLocalDatabase.Schedule
        Dim time As DateTime = Now
        Dim current As clsLocalDatabase.Schedule = Schedule(AssignmentType, time)
        Dim changes As IEnumerable(Of DateTime) = _schedules.Where(Function(s) s.AssignmentType = AssignmentType AndAlso s.TimeFrom > time).Select(Function(s) s.TimeFrom)
        If current IsNot Nothing Then changes = changes.Concat({current.TimeTo})
        Return changes.OrderBy(Function(t) t).Select(Function(t) Schedule(AssignmentType, t)).FirstOrDefault(Function(s) s IsNot Nothing AndAlso s IsNot current)
    End Function

    ''' <summary>
    ''' The files of the playlists that PlaylistID names (one DBID, or "+3+7+").
    ''' </summary>
    Public Function PlaylistFiles(ByVal PlaylistID As String) As List(Of String)
        Return _files.Where(Function(f) If(PlaylistID.Contains("+"), PlaylistID.Contains("+" & f.Key & "+"), Val(PlaylistID) = f.Key)).SelectMany(Function(f) f.Value).ToList
    End Function

    ''' <summary>
    ''' A random order when the schedule selects at random, else the same items.
    ''' </summary>
    Public Function RandomizePlaylistItems(ByVal Schedule As clsLocalDatabase.Schedule, ByVal Items As Collection) As Collection
        If Schedule.Selection <> Server.PlaylistSelection.Random Then Return Items
        Dim shuffled As New Collection
        Dim random As New Random
        For Each item As Object In Items.Cast(Of Object).OrderBy(Function(i) random.Next)
            shuffled.Add(item)
        Next
        Return shuffled
    End Function
End Class
