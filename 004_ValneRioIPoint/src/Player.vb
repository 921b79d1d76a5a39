''' <summary>
''' A player's settings, as the player kernel reads them from its local data.
''' </summary>
<Serializable()> _
Public Class Player
    ''' <summary>
    ''' There are only two program types, and a new Player starts as PowerPoint.
    ''' </summary>
    Public Enum ProgramTypes
        None = 0
        PowerPoint = 1
    End Enum

    ''' <summary>
    ''' clsLocalData sets each field from the player element's attribute of the same name, found by
    ''' reflection. Renaming a field makes it stop being read without any error.
    ''' </summary>
    Public ProgramType As ProgramTypes = ProgramTypes.PowerPoint
    Public BackColor As System.Drawing.Color = System.Drawing.Color.Black
    Public DisplayMonitor As Integer
    Public SoundEnabled As Boolean = True
    Public SoundVolume As Integer = 50
    Public LogUsage As Boolean
    Public MonitorEnergySaveMode As Boolean
    Public FolderSynchronization As Boolean
    ''' <summary>
    ''' The two folders start as empty strings, but the signal strings below start as Nothing.
    ''' </summary>
    Public RemoteFolder As String = ""
    Public LocalFolder As String = ""
    Public PlaylistSendSignals As Boolean
    Public PlaylistSignalCOMPort As String
    Public PlaylistSignalBegin As String
    Public PlaylistSignalSource As String
    Public PlaylistSignalEnd As String
    Public PlaylistSignalWait As Double
End Class
