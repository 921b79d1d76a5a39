' Stand-in for the Windows Media Player ActiveX control (AxWMPLib.AxWindowsMediaPlayer) and its
' interop types (WMPLib): only the members the player kernel calls. play() "plays" the first item of
' the current playlist: PlayStateChange 3 (Playing), then after PlaySeconds 8 (MediaEnded) and
' 1 (Stopped). A stream (a URL that is not a file) plays until the playlist is changed. A file that
' does not exist raises ErrorEvent. Changing the playlist stops playing without events. The control
' shows the name of what it plays.
Imports System.Threading.Tasks

Namespace WMPLib
    Public Class IWMPMedia
        Public ReadOnly sourceURL As String

        Friend Sub New(ByVal sourceURL As String)
            Me.sourceURL = sourceURL
        End Sub
    End Class

    Public Class IWMPPlaylist
        Friend ReadOnly Items As New List(Of IWMPMedia)

        Public ReadOnly Property count() As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Public Sub appendItem(ByVal newItem As IWMPMedia)
            Items.Add(newItem)
        End Sub

        Public Sub clear()
            Items.Clear()
        End Sub
    End Class

    Public Class IWMPSettings
        Public mute As Boolean
        Public volume As Integer = 50
        Friend ReadOnly Modes As New Dictionary(Of String, Boolean)

        ''' <summary>
        ''' Modes are only stored here and change nothing, unlike the real control, where a mode
        ''' such as loop or shuffle alters playback.
        ''' </summary>
        Public Sub setMode(ByVal bstrMode As String, ByVal varfMode As Boolean)
            Modes(bstrMode) = varfMode
        End Sub
    End Class

    Public Class IWMPControls
        Private ReadOnly _player As AxWMPLib.AxWindowsMediaPlayer

        Friend Sub New(ByVal player As AxWMPLib.AxWindowsMediaPlayer)
            _player = player
        End Sub

        Public Sub play()
            _player.Play()
        End Sub
    End Class

    Public Class IWMPErrorItem
        Public ReadOnly errorDescription As String

        Friend Sub New(ByVal errorDescription As String)
            Me.errorDescription = errorDescription
        End Sub
    End Class

    Public Class IWMPError
        Friend ReadOnly Items As New List(Of IWMPErrorItem)

        Default Public ReadOnly Property Item(ByVal dwIndex As Integer) As IWMPErrorItem
            Get
                Return Items(dwIndex)
            End Get
        End Property
    End Class
End Namespace

Namespace AxWMPLib
    Public Class _WMPOCXEvents_PlayStateChangeEvent
        Public newState As Integer

        Public Sub New(ByVal newState As Integer)
            Me.newState = newState
        End Sub
    End Class

    Public Delegate Sub _WMPOCXEvents_PlayStateChangeEventHandler(ByVal sender As Object, ByVal e As _WMPOCXEvents_PlayStateChangeEvent)

    Public Class AxWindowsMediaPlayer
        Inherits Control

        ''' <summary>
        ''' Every file here counts as played after these 3 seconds, whatever its length. The real
        ''' control plays a file for its own duration.
        ''' </summary>
        Private Const PlaySeconds As Integer = 3
        Public Event PlayStateChange As _WMPOCXEvents_PlayStateChangeEventHandler
        Public Event ErrorEvent As EventHandler
        Public ReadOnly settings As New WMPLib.IWMPSettings
        Public ReadOnly Ctlcontrols As WMPLib.IWMPControls
        Public ReadOnly [Error] As New WMPLib.IWMPError
        Private _playlist As New WMPLib.IWMPPlaylist
        Private _current As WMPLib.IWMPMedia
        Private _playing As Integer

        Public Sub New()
            Ctlcontrols = New WMPLib.IWMPControls(Me)
            BackColor = Color.Black
            ForeColor = Color.White
        End Sub

        ''' <summary>
        ''' Both arguments are ignored in this stub and the playlist comes back empty. The real
        ''' newPlaylist names the playlist and, given a URL, loads it from there.
        ''' </summary>
        Public Function newPlaylist(ByVal bstrName As String, ByVal bstrURL As String) As WMPLib.IWMPPlaylist
            Return New WMPLib.IWMPPlaylist
        End Function

        Public Function newMedia(ByVal bstrURL As String) As WMPLib.IWMPMedia
            Return New WMPLib.IWMPMedia(bstrURL)
        End Function

        Public Property currentPlaylist() As WMPLib.IWMPPlaylist
            Get
                Return _playlist
            End Get
            Set(ByVal value As WMPLib.IWMPPlaylist)
                Threading.Interlocked.Increment(_playing)
                _playlist = value
            End Set
        End Property

        Public ReadOnly Property currentMedia() As WMPLib.IWMPMedia
            Get
                Return _current
            End Get
        End Property

        Friend Sub Play()
            Dim playing As Integer = Threading.Interlocked.Increment(_playing)
            If _playlist.count = 0 Then Return
            ' Only the first item ever plays here. The real control goes on to the next item when
            ' one ends.
            _current = _playlist.Items(0)
            Invalidate()
            Dim url As String = _current.sourceURL
            If url.Contains("://") AndAlso Not url.StartsWith("file:") Then
                Later(0, playing, 3)
            ElseIf File.Exists(url) Then
                Later(0, playing, 3)
                Later(PlaySeconds * 1000, playing, 8, 1)
            Else
                [Error].Items.Insert(0, New WMPLib.IWMPErrorItem("Cannot play " & url & ": the file does not exist."))
                Task.Delay(0).ContinueWith(Sub(t) RaiseEvent ErrorEvent(Me, EventArgs.Empty))
            End If
        End Sub

        Private Sub Later(ByVal milliseconds As Integer, ByVal playing As Integer, ByVal ParamArray states() As Integer)
            Task.Delay(milliseconds).ContinueWith(Sub(t)
                                                      For Each state As Integer In states
                                                          If playing = _playing Then RaiseEvent PlayStateChange(Me, New _WMPOCXEvents_PlayStateChangeEvent(state))
                                                      Next
                                                  End Sub)
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            If _current IsNot Nothing Then e.Graphics.DrawString(_current.sourceURL, Font, Brushes.White, 10, 10)
        End Sub
    End Class
End Namespace
