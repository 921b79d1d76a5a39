Option Explicit On 

Module Main
    <STAThread()> _
    Sub main(sArgs() As String)
        ' We need to wait some time to make windows booting up and mount our shares first
        ' Otherwise Windows kills us
        Randomize()
        ' Rnd returns a value in [0, 1), so the wait is 1000 to 1999 ms; for example, Rnd = 0.4567
        ' gives Int(456.7) + 1000 = 1456 ms, which spreads out the start times of machines that
        ' boot together.
        Threading.Thread.Sleep(Int(1000 * Rnd()) + 1000)

        Try
            Dim objCurrentProcess = Process.GetCurrentProcess
            For Each runningProcess In Process.GetProcesses
                If objCurrentProcess.Id <> runningProcess.Id Then
                    Dim x = runningProcess.Id
                End If
            Next
        Catch ex As Exception

        End Try


        ' All three paths start empty, and the update block and the launch block each rebuild
        ' their own path before using it.
        Dim sSourceFolder, sTargetFolder, sPlayerPath As String
        'Default Values
        sSourceFolder = ""
        sTargetFolder = ""
        sPlayerPath = ""

        Try
            ' A failure to write this first log entry is swallowed, so a missing event source
            ' cannot stop the launch.
            WriteToEventLog("Starting " & ccProgramName, ccProgramName, EventLogEntryType.Information, ccEventLogName)
        Catch ex As Exception

        End Try

        ' Any failure during the update step is logged in the Catch below, and startup still goes
        ' on to the registry and launch steps.
        Try

            WriteToEventLog("Checking for updates...", ccProgramName, EventLogEntryType.Information, ccEventLogName)
            'Let's do regularily updates

            sTargetFolder = System.Reflection.Assembly.GetExecutingAssembly.Location
            sTargetFolder = IO.Path.GetDirectoryName(sTargetFolder)
            ' The trailing backslash is required because SynchronizeFolder and SynchronizeFiles
            ' join names onto this path by plain concatenation, with no separator of their own.
            If Not sTargetFolder.EndsWith("\") Then sTargetFolder = sTargetFolder & "\"

            sSourceFolder = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
            ' The source path is AppData, then company, then the optional group, then the program
            ' name, then Upgrade, all joined with backslashes.
            sSourceFolder = sSourceFolder & "\" & ccProgramCompany
            ' The group segment is skipped when it is empty, which keeps a doubled backslash out
            ' of the path.
            If ccProgramFullGroupName <> "" Then
                sSourceFolder = sSourceFolder & "\" & ccProgramFullGroupName
            End If

            sSourceFolder = sSourceFolder & "\" & ccProgramName
            sSourceFolder = sSourceFolder & "\Upgrade"

            If Not (IO.Directory.Exists(sSourceFolder)) Then
                ' The folder is created on first run so updates have somewhere to be dropped;
                ' while it stays empty, the check below finds nothing to sync.
                IO.Directory.CreateDirectory(sSourceFolder)
            End If
            If Not sSourceFolder.EndsWith("\") Then sSourceFolder = sSourceFolder & "\"
            ' Sync runs only if the folder holds at least one file or subfolder. Files are moved
            ' rather than copied, so after a successful pass only leftover subfolders remain, and
            ' those alone still trigger a pass on each start.
            If IO.Directory.Exists(sSourceFolder) AndAlso (IO.Directory.GetDirectories(sSourceFolder).Length > 0 Or IO.Directory.GetFiles(sSourceFolder).Length > 0) Then
                WriteToEventLog("Updates found...", ccProgramName, EventLogEntryType.Information, ccEventLogName)
                'Now synchronize the 2 folders
                SynchronizeFolder(sSourceFolder, sTargetFolder)
            End If

        Catch ex As Exception
            ' Exceptions rethrown by SynchronizeFolder end up here; the launch still goes ahead
            ' with whatever files are already in the target folder.
            WriteToEventLog("Error while copying new version: " & ex.Message, ccProgramName, EventLogEntryType.Error, ccEventLogName)
        End Try

        ' Make sure that the blank PowerPoint slides are not loaded
        ' And also make sure that direct3d will be used instead of open GL
        Try
            ' These eight per-user writes run in sequence inside one Try, so the first failure
            ' skips all the writes after it and is logged once.
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Microsoft\Office\12.0\PowerPoint\Options", "SSEndOnBlankSlide", "0", Microsoft.Win32.RegistryValueKind.DWord)
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Microsoft\Office\14.0\PowerPoint\Options", "SSEndOnBlankSlide", "0", Microsoft.Win32.RegistryValueKind.DWord)
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Microsoft\Office\15.0\PowerPoint\Options", "SSEndOnBlankSlide", "0", Microsoft.Win32.RegistryValueKind.DWord)
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Microsoft\Office\16.0\PowerPoint\Options", "SSEndOnBlankSlide", "0", Microsoft.Win32.RegistryValueKind.DWord)
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Microsoft\Office\12.0\PowerPoint\Options", "SlideShowUseDirect3D", "1", Microsoft.Win32.RegistryValueKind.DWord)
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Microsoft\Office\14.0\PowerPoint\Options", "SlideShowUseDirect3D", "1", Microsoft.Win32.RegistryValueKind.DWord)
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Microsoft\Office\15.0\PowerPoint\Options", "SlideShowUseDirect3D", "1", Microsoft.Win32.RegistryValueKind.DWord)
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Microsoft\Office\16.0\PowerPoint\Options", "SlideShowUseDirect3D", "1", Microsoft.Win32.RegistryValueKind.DWord)
        Catch ex As Exception
            WriteToEventLog("Error while setting registry information: " & ex.Message, ccProgramName, EventLogEntryType.Error, ccEventLogName)
        End Try

        'Delay if needed
        Try


            ' The setting is in seconds, so a value of 5 waits 5000 ms; zero or a negative value
            ' means no wait.
            If My.Settings.StartupDelay > 0 Then
                Threading.Thread.Sleep(My.Settings.StartupDelay * 1000)
            End If
        Catch ex As Exception

        End Try

        Try
            WriteToEventLog("Starting player kernel.", ccProgramName, EventLogEntryType.Information, ccEventLogName)

            sPlayerPath = System.Reflection.Assembly.GetExecutingAssembly.Location
            ' The kernel executable is expected in the same folder as this launcher, which is also
            ' the folder the update step fills.
            sPlayerPath = IO.Path.GetDirectoryName(sPlayerPath) & "\PlayerKernel.EXE"

            If Not (IO.File.Exists(sPlayerPath)) Then
                ' The alternate name is tried only when the primary file is missing; if neither
                ' exists, sPlayerPath keeps the primary path, and the error names that path.
                Dim sAltPath As String = IO.Path.GetDirectoryName(sPlayerPath) & "\PowerSignPlayerKernel.EXE"
                If IO.File.Exists(sAltPath) Then
                    sPlayerPath = sAltPath
                End If
            End If

            If IO.File.Exists(sPlayerPath) Then
                'There is always 0 or 1 parameters...
                If sArgs.Length = 0 Then
                    Process.Start(sPlayerPath)
                Else
                    ' Only the first argument is passed on; any further arguments are dropped.
                    Process.Start(sPlayerPath, sArgs(0))
                End If
            Else
                ' This is caught just below and logged, so a missing kernel ends the program
                ' without an unhandled error.
                Throw New Exception("Could not locate and start file " & sPlayerPath & ".")
            End If
        Catch ex As Exception
            WriteToEventLog("Error while starting player kernel: " & ex.Message, ccProgramName, EventLogEntryType.Error, ccEventLogName)
        End Try

    End Sub

    ''' <summary>
    ''' This recursively mirrors the source tree into the target. SubFolderName is a relative path,
    ''' such as "A" at the first level or "A\B" deeper down. It is joined directly onto both roots,
    ''' which already end in a backslash, so source "C:\U\" with "A\B" gives "C:\U\A\B".
    ''' </summary>
    Private Sub SynchronizeFolder(ByVal SourceFolder As String, ByVal TargetFolder As String, Optional ByVal SubFolderName As String = "")
        Dim sSource, sTarget As String
        Dim alPossibleSubFolders As New ArrayList
        Try
            If SubFolderName = "" Then
                sSource = SourceFolder
                sTarget = TargetFolder
            Else
                sSource = SourceFolder & SubFolderName
                sTarget = TargetFolder & SubFolderName
            End If

            Dim SourceInfo As New IO.DirectoryInfo(sSource)
            If Not (IO.Directory.Exists(sTarget)) Then
                IO.Directory.CreateDirectory(sTarget)
                ' A newly created target folder takes the source folder's creation time.
                IO.Directory.SetCreationTimeUtc(sTarget, SourceInfo.CreationTimeUtc)
            End If
            'Synchronize this folder
            SynchronizeFiles(SourceInfo, TargetFolder, SubFolderName)
            'Now go get subfolders

            'Get directories already existing in targetfolder - delete these directories from the list so the result is a
            'list of folders that exists on the client but not on the clientserver
            Dim TargetInfo As New IO.DirectoryInfo(sTarget)
            Dim objClientdirs As IO.DirectoryInfo
            For Each objClientdirs In TargetInfo.GetDirectories
                alPossibleSubFolders.Add(objClientdirs.FullName)
            Next

            'Check for subfolders in source directory
            Dim objNewFolder As IO.DirectoryInfo
            For Each objNewFolder In SourceInfo.GetDirectories
                ' At the root, sTarget still ends in a backslash, so the child name is appended as
                ' it is. Deeper down, sTarget has no trailing backslash, so one is added. Without
                ' this, the names would never match the FullName entries collected above.
                If SubFolderName = "" Then
                    'This one goes for a subfolder of the root folder of the source
                    If (alPossibleSubFolders.Contains(sTarget & objNewFolder.Name)) Then
                        alPossibleSubFolders.Remove(sTarget & objNewFolder.Name)
                    End If
                    'Synchronize subfolder
                    SynchronizeFolder(SourceFolder, TargetFolder, objNewFolder.Name)
                Else
                    'This goes for subfolders deeper in the tree, also the first one is set via SubFolderName, but we need to add the \ at the end
                    If (alPossibleSubFolders.Contains(sTarget & "\" & objNewFolder.Name)) Then
                        alPossibleSubFolders.Remove(sTarget & "\" & objNewFolder.Name)
                    End If
                    'Synchronize subfolder
                    SynchronizeFolder(SourceFolder, TargetFolder, SubFolderName & "\" & objNewFolder.Name)
                End If
            Next

        Catch ex As Exception
            LogDebug("Upgrade error: " & ex.Message)
            ' Rethrowing as a plain Exception keeps only the message, and that message reaches the
            ' update Catch in main.
            Throw New Exception(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' For one folder level, each source file is moved into the target when the target has no file
    ''' of that name or its UTC last-write time differs in either direction. A file with an equal
    ''' timestamp is left in the source.
    ''' </summary>
    Private Sub SynchronizeFiles(ByVal SourceInfo As IO.DirectoryInfo, ByVal TargetFolder As String, ByVal SubFolderName As String)
        Try
            Dim objFile As IO.FileInfo
            Dim alPossibleFiles As New ArrayList
            Dim sTarget, sClientFileName As String

            If SubFolderName = "" Then
                sTarget = TargetFolder
            Else
                sTarget = TargetFolder & SubFolderName
            End If

            'Get files already existing in target folder
            Dim ClientInfo As New IO.DirectoryInfo(sTarget)
            For Each objFile In ClientInfo.GetFiles
                alPossibleFiles.Add(objFile.FullName)
            Next

            'Check for files in the source directory
            For Each objFile In SourceInfo.GetFiles
                'Construct the name of the file on the Clientserver
                If SubFolderName = "" Then
                    sClientFileName = TargetFolder & objFile.Name
                Else
                    ' The built name must match the FullName form gathered from ClientInfo for the
                    ' Contains check to remove it.
                    sClientFileName = TargetFolder & SubFolderName & "\" & objFile.Name
                End If
                If (alPossibleFiles.Contains(sClientFileName)) Then
                    alPossibleFiles.Remove(sClientFileName)
                End If
                If Not IO.File.Exists(sClientFileName) Then
                    Try
                        ' A failure on a single file is swallowed, so one locked file does not
                        ' stop the other files or subfolders from syncing.
                        SynchronizeFile(objFile, sClientFileName)
                    Catch ex As Exception
                    End Try
                    'Check for different timestamp
                ElseIf objFile.LastWriteTimeUtc <> IO.File.GetLastWriteTimeUtc(sClientFileName) Then
                    Try
                        SynchronizeFile(objFile, sClientFileName)
                    Catch ex As Exception

                    End Try
                End If
            Next

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Sub

    Private Sub SynchronizeFile(ByVal f As IO.FileInfo, ByVal ClientFileName As String)
        Try
            If IO.File.Exists(ClientFileName) Then
                ' The old copy is deleted first because File.Move throws when the destination file
                ' already exists.
                IO.File.Delete(ClientFileName)
            End If
            IO.File.Move(f.FullName, ClientFileName)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Sub

End Module
