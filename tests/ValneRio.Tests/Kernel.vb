Imports System.Net
Imports System.Text
Imports System.Threading
Imports ValneRio.iPoint

''' <summary>
''' The player kernel (005) run in this process as its Sub Main runs it, with a config file and
''' local data of the test's own, and the iPoint Server stand-in as a process beside it.
''' </summary>
Public Class Kernel
    Implements IDisposable

    Public ReadOnly Folder As String = NewTempFolder()
    Public ReadOnly ConfigFile As String = Path.Combine(Folder, "iPoint Player.xml")
    Public ReadOnly Port As Integer
    Private ReadOnly _serverOutput As New StringBuilder
    Private _server As Process
    Private ReadOnly _ui As Thread
    Private ReadOnly _logStart As Long

    Public Shared ReadOnly DebugLog As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "ValneRio", Path.GetFileNameWithoutExtension(AppDomain.CurrentDomain.FriendlyName) & ".log")

    ''' <summary>
    ''' settings go into the config file; data is the local data's content.
    ''' </summary>
    Public Sub New(ByVal settings As String, ByVal data As String, Optional ByVal withServer As Boolean = True)
        Dim listener As New Sockets.TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Port = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        File.WriteAllText(ConfigFile, "<settings><ServerPortNumber>" & Port & "</ServerPortNumber>" & settings & "</settings>")
        File.WriteAllText(Path.ChangeExtension(ConfigFile, ".data.xml"), "<localdata>" & data & "</localdata>")
        If withServer Then StartServer()
        _logStart = If(File.Exists(DebugLog), New FileInfo(DebugLog).Length, 0)
        _ui = New Thread(Sub()
                             modMain.Start(ConfigFile)
                             Application.Run(modVars.myViewer)
                         End Sub)
        _ui.SetApartmentState(ApartmentState.STA)
        _ui.Start()
        Assert.True(WaitFor(Function() modVars.myViewer IsNot Nothing AndAlso modVars.myViewer.Visible, 20), "viewer shown")
    End Sub

    Public Sub StartServer()
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(OutputFolder, "iPointServer.exe") & """ " & Port) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        _server = Process.Start(info)
        AddHandler _server.OutputDataReceived, Sub(sender, e)
                                                    SyncLock _serverOutput
                                                        _serverOutput.AppendLine(e.Data)
                                                    End SyncLock
                                                End Sub
        _server.BeginOutputReadLine()
        Assert.True(WaitFor(Function() ServerOutput.Contains("stand-in at"), 20), "server stand-in started")
    End Sub

    Public ReadOnly Property ServerOutput() As String
        Get
            SyncLock _serverOutput
                Return _serverOutput.ToString
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' What the kernel wrote to the debug log since it started.
    ''' </summary>
    Public ReadOnly Property Log() As String
        Get
            Using reader As New FileStream(DebugLog, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                reader.Position = _logStart
                Return New StreamReader(reader).ReadToEnd
            End Using
        End Get
    End Property

    Public Shared Function WaitFor(ByVal condition As Func(Of Boolean), ByVal seconds As Integer) As Boolean
        Dim until As Date = Now.AddSeconds(seconds)
        Do
            Try
                If condition() Then Return True
            Catch
            End Try
            Thread.Sleep(100)
        Loop While Now < until
        Return False
    End Function

    Public Function WaitForLog(ByVal text As String, Optional ByVal seconds As Integer = 30) As Boolean
        Return WaitFor(Function() Log.Contains(text), seconds)
    End Function

    ''' <summary>
    ''' Runs an action on the viewer's thread.
    ''' </summary>
    Public Sub OnViewer(ByVal action As Action)
        modVars.myViewer.Invoke(action)
    End Sub

    ''' <summary>
    ''' Whether the kernel's message loop, as Sub Main runs it, ends within the seconds given.
    ''' </summary>
    Public Function Ended(ByVal seconds As Integer) As Boolean
        Return _ui.Join(seconds * 1000)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            If modVars.myViewer IsNot Nothing AndAlso Not modVars.myViewer.IsDisposed Then OnViewer(AddressOf modVars.myViewer.Close)
            _ui.Join(30000)
        Finally
            If _server IsNot Nothing AndAlso Not _server.HasExited Then _server.Kill()
        End Try
    End Sub
End Class
