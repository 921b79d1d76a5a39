''' <summary>
''' The kinds of rows of the player's local data.
''' </summary>
Public Class clsLocalDatabase

    ''' <summary>
    ''' A playlist scheduled on one layer from TimeFrom to TimeTo.
    ''' </summary>
    Public Class Schedule
        Public AssignmentType As Server.AssignmentType
        Public Name As String
        ''' <summary>
        ''' One playlist's DBID, or several as "+3+7+".
        ''' </summary>
        Public PlaylistID As String = "-1"
        Public AssignmentID As Double
        ''' <summary>
        ''' Of the schedules in force, the one with the highest priority plays.
        ''' </summary>
        Public Priority As Double
        Public TimeFrom As DateTime
        Public TimeTo As DateTime
        Public Selection As Server.PlaylistSelection
        Public Pause As Integer
        Public CopyLocal As Boolean
        Public TickerID As Double
        Public TickerText As String
        ''' <summary>
        ''' Where the text runs in the ticker bar: 0 middle, 1 top, 2 bottom.
        ''' </summary>
        Public TickerLocation As Integer
        Public TickerBackColor As Color = Color.Black
        Public TickerFontColor As Color = Color.White
        Public TickerFont As String = "Arial"
        Public TickerSize As Single = 24
        ''' <summary>
        ''' Pixels the text moves every 30 ms.
        ''' </summary>
        Public TickerSpeed As Integer = 3
        ''' <summary>
        ''' 0 right to left, 1 left to right.
        ''' </summary>
        Public TickerDirection As Integer
        Public TVChannel As Integer
        Public MMSChannel As String
    End Class

    ''' <summary>
    ''' A file of a playlist as the player plays it.
    ''' </summary>
    Public Class PlaylistItemDetail
        Public Enum ePlayerType
            Video = 0
            Image = 1
            Audio = 2
            PowerPoint = 3
        End Enum

        Public RemoteFilename As String
        Public LocalFilename As String
        Public Present As Boolean
        Public LastModified As Date
        Public PlayerType As ePlayerType
    End Class
End Class
