''' <summary>
''' The start of the player kernel, PlayerKernel.EXE, which the launcher starts.
''' </summary>
Module modMain
    <STAThread()> _
    Public Sub Main(ByVal args() As String)
        Start(Path.Combine(Path.GetDirectoryName(Path.GetDirectoryName(My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData)), ccProgramName & ".xml"))
        Application.Run(myViewer)
    End Sub

    ''' <summary>
    ''' Creates the kernel's objects from the config file and the local data beside it
    ''' ((name).data.xml), and shows the viewer, which starts once it is shown.
    ''' </summary>
    Public Sub Start(ByVal ConfigFile As String)
        _configfile = ConfigFile
        myLogging = New clsLogging
        myLogging.LogDebug("Starting " & ccProgramName & " kernel with " & _configfile)
        myIO = New clsIO
        myUI = New clsUI
        myLocalDatabase = New clsLocalData(Path.ChangeExtension(_configfile, ".data.xml"))
        myPlayer = New clsPlayer With {.Player = myLocalDatabase.Player}
        myServer = New clsServerConnection
        myServer.Connect()

        myViewer = New frmViewer
        myViewer.Show()
        ' Stop(False) (the context menu's Exit, the end of screen-saver mode) stops the viewer for
        ' good and hides it; once that stop is done the kernel ends, as when the viewer is closed.
        Dim stopped As New System.Windows.Forms.Timer With {.Interval = 1000, .Enabled = True}
        AddHandler stopped.Tick, Sub() If Not myViewer.Visible AndAlso Not myViewer.Running AndAlso Not myViewer.CompletelyStopped Then myViewer.Close()
        ' Start waits for the server; it runs once the viewer has been shown and sized.
        myViewer.BeginInvoke(New MethodInvoker(AddressOf myViewer.Start))
    End Sub
End Module
