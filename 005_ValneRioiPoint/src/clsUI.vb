''' <summary>
''' The Windows taskbar, screen saver and monitor power, through the Windows API. Where that API is
''' missing each call is logged and fails quietly.
''' </summary>
Public Class clsUI
    ''' <summary>
    ''' The "A" aliases are the ANSI entry points of user32.
    ''' </summary>
    Private Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
    Private Declare Function ShowWindow Lib "user32" (ByVal hWnd As IntPtr, ByVal nCmdShow As Integer) As Boolean
    Private Declare Function SystemParametersInfo Lib "user32" Alias "SystemParametersInfoA" (ByVal uAction As Integer, ByVal uParam As Integer, ByVal lpvParam As IntPtr, ByVal fuWinIni As Integer) As Boolean
    Private Declare Function PostMessage Lib "user32" Alias "PostMessageA" (ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Boolean
    Private Const SW_HIDE As Integer = 0
    Private Const SW_SHOW As Integer = 5
    Private Const SPI_SETSCREENSAVEACTIVE As Integer = 17
    Private Const SPIF_SENDCHANGE As Integer = 2
    Private Const WM_SYSCOMMAND As Integer = &H112
    Private Const SC_MONITORPOWER As Integer = &HF170
    ''' <summary>
    ''' The handle 0xFFFF posts the message to all top-level windows.
    ''' </summary>
    Private ReadOnly HWND_BROADCAST As New IntPtr(&HFFFF)

    Public Sub HideTaskbar()
        ' Shell_TrayWnd is the window class of the taskbar. The result of ShowWindow is ignored.
        CallWindows("Hide taskbar", Sub() ShowWindow(FindWindow("Shell_TrayWnd", Nothing), SW_HIDE))
        ' The flag is set even when the Windows call failed.
        myPlayer.TaskbarWasHidden = True
    End Sub

    Public Sub ShowTaskBar()
        CallWindows("Show taskbar", Sub() ShowWindow(FindWindow("Shell_TrayWnd", Nothing), SW_SHOW))
    End Sub

    Public Sub DisableNormalScreenSaver(ByVal value As Boolean)
        ' True sends uParam 0, which turns the screen saver off. False sends 1, which turns it
        ' back on.
        CallWindows("Normal screen saver disabled: " & value, Sub() SystemParametersInfo(SPI_SETSCREENSAVEACTIVE, If(value, 0, 1), IntPtr.Zero, SPIF_SENDCHANGE))
    End Sub

    Public Sub TurnMonitorOff()
        ' For SC_MONITORPOWER, lParam 2 powers the monitor off, and -1 (below) powers it on.
        CallWindows("Monitor off", Sub() PostMessage(HWND_BROADCAST, WM_SYSCOMMAND, New IntPtr(SC_MONITORPOWER), New IntPtr(2)))
    End Sub

    Public Sub TurnMonitorOn()
        CallWindows("Monitor on", Sub() PostMessage(HWND_BROADCAST, WM_SYSCOMMAND, New IntPtr(SC_MONITORPOWER), New IntPtr(-1)))
    End Sub

    ''' <summary>
    ''' Exceptions such as a missing entry point are logged and swallowed. A call that only returns
    ''' False raises no exception, so it is not logged as failed.
    ''' </summary>
    Private Sub CallWindows(ByVal action As String, ByVal windowsCall As Action)
        myLogging.LogDebug(action)
        Try
            windowsCall()
        Catch ex As Exception
            myLogging.LogDebug(action & " failed: " & ex.Message)
        End Try
    End Sub
End Class
