''' <summary>
''' What the parts call on the iPoint Server through remoting (tcp://host:port/Connect).
''' </summary>
Public Interface IServer
    ''' <summary>
    ''' Server answers with the computer name it was given. clsServerConnection keeps that answer as
    ''' its client ID and sends it with every later usage report.
    ''' </summary>
    Function Connect(ByVal ComputerName As String) As String
    Function SystemTime() As Date
    Sub AddMail(ByVal UserGuid As String, ByVal Message As String)
    ''' <summary>
    ''' Player is serializable and not a MarshalByRefObject, so remoting sends the settings to the
    ''' server as a copy.
    ''' </summary>
    Sub UpdatePlaylistInfo(ByVal ClientID As String, ByVal Player As Player, ByVal PlaylistName As String, ByVal CurrentItemName As String, ByVal CurrentItemInfo As String, ByVal CurrentItemPosition As Double, ByVal NextPlaylistName As String, ByVal NextPlaylistFrom As DateTime)
    Sub UpdateThumbnail(ByVal ClientID As String, ByVal Image As Byte())
    ''' <summary>
    ''' AssignmentType is the enum nested in Server, so a caller names a layer as, for example,
    ''' Server.AssignmentType.Ticker.
    ''' </summary>
    Sub AddUsage(ByVal ClientID As String, ByVal Name As String, ByVal AssignmentType As Server.AssignmentType, ByVal Description As String, ByVal TimeFrom As DateTime, ByVal TimeTo As DateTime)
End Interface
