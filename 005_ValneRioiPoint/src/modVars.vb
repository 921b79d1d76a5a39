''' <summary>
''' The player kernel's shared objects and settings. Sub Main creates the objects.
''' </summary>
Public Module modVars
    Public myLogging As clsLogging
    Public myViewer As frmViewer
    Public myPlayer As clsPlayer
    Public myServer As clsServerConnection
    Public myUI As clsUI
    Public myLocalDatabase As clsLocalData
    Public myIO As clsIO

    ''' <summary>
    ''' The viewer's extents. After SetFormSize, Xmax and Ymax hold its width and height.
    ''' </summary>
    Public ScreenXmin, ScreenYmin, ScreenXmax, ScreenYmax As Integer

    ''' <summary>
    ''' The player's XML config file.
    ''' </summary>
    Public _configfile As String

    Public myPowerpointRunning As Boolean
    Public myPowerPointCounterPointRunning As Boolean
    Public myPowerPointSingleSlideShowMode As Boolean
    Public WithPowerPointViewer As Boolean
    Public WithWPF As Boolean

    Public Declare Function SetForegroundWindow Lib "user32" (ByVal hWnd As IntPtr) As Boolean
    Public Declare Function FindWindowString Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
    Private Declare Function NativeGetAsyncKeyState Lib "user32" Alias "GetAsyncKeyState" (ByVal vKey As Integer) As Short

    ''' <summary>
    ''' Where the Windows API is missing no key counts as pressed.
    ''' </summary>
    Public Function GetAsyncKeyState(ByVal vKey As Integer) As Short
        Try
            Return NativeGetAsyncKeyState(vKey)
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Config setting AdvancedLogging = 1 writes the detailed debug lines.
    ''' </summary>
    Public Function AdvancedLogging() As Boolean
        Return myLogging.GetConfigFileSetting(_configfile, "AdvancedLogging") = "1"
    End Function
End Module
