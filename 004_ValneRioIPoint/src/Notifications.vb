''' <summary>
''' Passes the server's messages on to whoever listens, such as a connected manager.
''' </summary>
Public Class Notifications
    Public Event MessageLogged(ByVal Client As Object, ByVal EventType As EventLogEntryType, ByVal Message As String)

    Public Sub LogServerMessage(ByVal Client As Object, ByVal EventType As EventLogEntryType, ByVal Message As String)
        RaiseEvent MessageLogged(Client, EventType, Message)
    End Sub
End Class
