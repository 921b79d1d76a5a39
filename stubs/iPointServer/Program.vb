' Stand-in for the iPoint Server, the Windows service that commands the players: it hosts the shared
' ValneRio.IPoint.Server object at tcp://localhost:<port>/Connect (port from the first argument,
' 8000 by default) and prints each call the parts make on it.
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels

Module Program
    Sub Main(ByVal args() As String)
        Dim port As Integer = If(args.Length > 0, CInt(args(0)), 8000)
        ChannelServices.RegisterChannel(New Tcp.TcpChannel(port), False)
        Dim server As New ValneRio.IPoint.Server
        AddHandler server.Received, Sub(message) Console.WriteLine(Now.ToString("HH:mm:ss") & " " & message)
        RemotingServices.Marshal(server, "Connect")
        Console.WriteLine("iPoint Server stand-in at tcp://localhost:" & port & "/Connect")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
