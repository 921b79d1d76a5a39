''' <summary>
''' The player's settings (from its local data) and the modes the config file sets.
''' </summary>
Public Class clsPlayer
    Public Player As Player
    Public TaskbarWasHidden As Boolean

    Public Sub SoundEnabled(ByVal value As Boolean)
        Player.SoundEnabled = value
        If myViewer IsNot Nothing Then myViewer.AudioReset()
    End Sub

    Public Sub SoundVolume(ByVal value As Integer)
        Player.SoundVolume = value
        If myViewer IsNot Nothing Then myViewer.AudioReset()
    End Sub

    ''' <summary>
    ''' Config ScreenSaverActive = 1; the viewer writes 0 back when the mode ends.
    ''' </summary>
    Public ReadOnly Property ScreenSaverMode() As Boolean
        Get
            Return myLogging.GetConfigFileSetting(_configfile, "ScreenSaverActive") = "1"
        End Get
    End Property

    Public ReadOnly Property ThumbnailsEnabled() As Boolean
        Get
            Return myLogging.GetConfigFileSetting(_configfile, "ThumbnailsEnabled") = "1"
        End Get
    End Property

    ''' <summary>
    ''' Seconds between thumbnails, 60 when the config does not say.
    ''' </summary>
    Public ReadOnly Property ThumbnailsInterval() As Double
        Get
            Dim seconds As Double = Val(myLogging.GetConfigFileSetting(_configfile, "ThumbnailsInterval"))
            Return If(seconds > 0, seconds, 60)
        End Get
    End Property
End Class
