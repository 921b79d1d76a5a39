' Shows a license dialog when the form loads, saves its outcome and then closes the form. Load
' finds the activation database, reads stored module keys from the first row of tbllicenses,
' passes them to the licensing object and shows its About dialog. The database sits beside the
' executable when site.xml and database.mdb are both there, and under common application data
' otherwise. If the dialog reports an activation or deactivation, the new keys are written back,
' the license record is set through clsLicense and the Windows service is restarted. TouchServer
' reads a port from an XML setting and builds a remoting URL to the local server.
Imports ValneRio
Imports System.IO
Imports System.ServiceProcess

Public Class frmLicense

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Application As New ValneRio.Library.Application
        Dim ProductCode As String = "IP10ENT"
        Dim Imagefile As String = ""
        Dim ShowWarranty As Boolean
        Dim ShowBuildVersion As Boolean
        Dim Www As Boolean
        Dim DefaultLanguage As String = "EN"
        Dim ProductVersion As String
        Dim ActivationSQLiteFullName As String
        Dim ActivationDatabaseConnectionString As String
        Try
            Dim MyAssembly As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly
            ' The product version comes from server.exe if it exists, and from PowerSignServer.exe
            ' otherwise. If neither file exists, VersionInfo stays Nothing and the licensing block
            ' below skips ProductVersion.
            Dim MyFilename As String = Path.GetDirectoryName(MyAssembly.Location) & "\server.exe"
            Dim VersionInfo As FileVersionInfo

            ' At this moment, you don't know what the servicename will be to determine if the file server.exe exists.
            If File.Exists(MyFilename) Then
                VersionInfo = FileVersionInfo.GetVersionInfo(MyFilename)
            Else
                MyFilename = Path.GetDirectoryName(MyAssembly.Location) & "\PowerSignServer.exe"
                If File.Exists(MyFilename) Then
                    VersionInfo = FileVersionInfo.GetVersionInfo(MyFilename)
                End If
            End If

            ' Default path is CommonApplicationData\ValneRio\iPoint Enterprise edition\database.mdb
            ' when ccProgramName is not empty.
            ActivationSQLiteFullName = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\ValneRio"
            If ccProgramName <> "" Then
                ActivationSQLiteFullName = ActivationSQLiteFullName & "\iPoint Enterprise edition"
            End If
            ActivationSQLiteFullName = ActivationSQLiteFullName & "\database.mdb"

            ModServer._EnvironmentVariable_ExecutingAssemblyLocation = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
            ' The database beside the executable is used only when site.xml is there too. With
            ' database.mdb alone, the common application data path is kept.
            If File.Exists(ModServer._EnvironmentVariable_ExecutingAssemblyLocation & "\site.xml") AndAlso File.Exists(ModServer._EnvironmentVariable_ExecutingAssemblyLocation & "\database.mdb") Then
                ActivationSQLiteFullName = ModServer._EnvironmentVariable_ExecutingAssemblyLocation & "\database.mdb"
            End If

            ActivationDatabaseConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & ActivationSQLiteFullName & ";"
            ' A missing file throws here. The outer Catch turns that into a message box, and then
            ' Finally closes the form.
            If System.IO.File.Exists(ActivationSQLiteFullName) = False Then
                Throw New Exception("Could not locate database " & ActivationSQLiteFullName)
            End If
            Dim clsLic As New clsLicense(ActivationSQLiteFullName)

            ' TouchServer runs before the table is read. Any exception from it ends the load
            ' through the outer Catch, such as a port setting that cannot convert to Integer.
            TouchServer()

            Dim OleDbConnection As New System.Data.OleDb.OleDbConnection(ActivationDatabaseConnectionString)
            Dim SQLCommand As New System.Data.OleDb.OleDbCommand
            Dim mDataAdapter As New System.Data.OleDb.OleDbDataAdapter
            Dim mCommandBuilder As New System.Data.OleDb.OleDbCommandBuilder
            Dim mDataTable As New DataTable
            SQLCommand.CommandText = "select * from tbllicenses"
            SQLCommand.Connection = OleDbConnection
            mDataAdapter = New System.Data.OleDb.OleDbDataAdapter(SQLCommand)
            ' The builder derives insert and update commands from the select, and the Update call
            ' after activation relies on them. The brackets quote column names in those generated
            ' statements.
            Dim aCommandBuilder As New System.Data.OleDb.OleDbCommandBuilder(mDataAdapter)
            aCommandBuilder.QuotePrefix = "["
            aCommandBuilder.QuoteSuffix = "]"
            mDataTable = New DataTable

            mDataAdapter.Fill(mDataTable)

            ' Read iPoint keys from table,  maybe additional items are bought
            Dim Key_Scheduler As String = ""
            Dim Key_Player As String = ""
            Dim Key_DataPoint As String = ""
            ' Only the first row holds keys. Appending an empty string turns DBNull into an empty
            ' string, so an empty table or a null column leaves that key empty.
            If mDataTable.Rows.Count > 0 Then
                Key_Scheduler = mDataTable.Rows(0)("SchedulerKey") & ""
                Key_Player = mDataTable.Rows(0)("PlayerKey") & ""
                Key_DataPoint = mDataTable.Rows(0)("DataPointKey") & ""
            End If

            With Application.Licensing
                .password = "<LICENSING_PASSWORD>"
                .ProductCode = ProductCode
                .ProductName = ccProgramGroupName  'VERY IMPORTANT, do not modify this: that is the name of the product in the webshop
                If Not IsNothing(VersionInfo) Then
                    .ProductVersion = VersionInfo.ProductVersion
                End If
                .Language = DefaultLanguage
                ' A nonzero Length converts to True, so empty keys leave the licensing properties
                ' untouched.
                If Key_Scheduler.Length Then .IPointSchedulersKey = Key_Scheduler
                If Key_Player.Length Then .IPointPlayersKey = Key_Player
                If Key_DataPoint.Length Then .IPointDataPointKey = Key_DataPoint

                Dim FullFilename As String = Reflection.Assembly.GetExecutingAssembly.Location
                FullFilename = Path.GetDirectoryName(FullFilename) & "\icon.ico"
                If File.Exists(FullFilename) Then
                    .SplashIcon = FullFilename
                End If
            End With

            ' With the group name unchanged this block is skipped, which leaves Imagefile empty
            ' and ShowWarranty False. Otherwise about.bmp beside the executable is used when it
            ' exists.
            If Not (ccProgramGroupName = "iPoint") Then
                ' In case of a reseller, use his own about image
                Imagefile = Path.GetDirectoryName(MyAssembly.Location) & "\about.bmp"
                If Not File.Exists(Imagefile) Then
                    Imagefile = ""
                End If
                ' On resellers, don't show trademarked information in About dialog
                ShowWarranty = True
            End If

            ' The form's bounds are passed along with the flags. ShowBuildVersion and Www are
            ' never assigned, so both pass False.
            Application.Licensing.ShowAbout(Me.Left, Me.Top, Me.Width, Me.Height, DefaultLanguage, ccProgramName, ccProgramName, Imagefile, ShowWarranty, ShowBuildVersion, Www, False, "Copyright © " & My.Application.Info.CompanyName)
            ' Either flag leads to the same write-back and restart. When neither is set, the form
            ' just closes.
            If Application.Licensing.WasiPointActivated Or Application.Licensing.WasiPointDeactivated Then

                ' An existing first row is overwritten. On an empty table a new row is added
                ' instead, so Update issues an insert rather than an update.
                If mDataTable.Rows.Count > 0 Then
                    mDataTable.Rows(0)("SchedulerKey") = Application.Licensing.IPointSchedulersKey & ""
                    mDataTable.Rows(0)("PlayerKey") = Application.Licensing.IPointPlayersKey & ""
                    mDataTable.Rows(0)("DataPointKey") = Application.Licensing.IPointDataPointKey & ""
                Else
                    Dim row As DataRow = mDataTable.NewRow()
                    row("SchedulerKey") = Application.Licensing.IPointSchedulersKey & ""
                    row("PlayerKey") = Application.Licensing.IPointPlayersKey & ""
                    row("DataPointKey") = Application.Licensing.IPointDataPointKey & ""
                    mDataTable.Rows.Add(row)
                End If
                Dim ChangeCount As Integer = mDataAdapter.Update(mDataTable)

                ' After the activation, remove the demo-mode

                Dim client As New clsLicense(ActivationSQLiteFullName)
                Dim FullVersion As Boolean = True

                ' Any nonzero module count marks a partial license. For example, IPointPlayers = 5
                ' gives FullVersion False, so Set receives False and then True. FullVersion stays
                ' True only when all three counts are zero.
                If Application.Licensing.IPointSchedulers > 0 Or Application.Licensing.IPointPlayers > 0 Or Application.Licensing.IPointDataPoint > 0 Then
                    ' Upgrade player only, no iPoint manager transfered
                    FullVersion = False
                End If

                ' #12/31/9999# is the latest date a Date can hold.
                client.Set(FullVersion, Not (FullVersion), #12/31/9999#, Application.Licensing.IPointSchedulers, Application.Licensing.IPointPlayers, Application.Licensing.IPointDataPoint)

                ' Restart Windows service iPoint Server after activation

                Dim mService As New ServiceController(ccServiceName)
                Try
                    ' The service is stopped only when it is running, and each wait is capped at
                    ' 30 seconds. A timeout or any service error drops to the message below rather
                    ' than to the outer handler.
                    If mService.Status = ServiceProcess.ServiceControllerStatus.Running Then
                        mService.Stop()
                        mService.WaitForStatus(ServiceProcess.ServiceControllerStatus.Stopped, New System.TimeSpan(0, 0, 30))
                    End If
                    mService.Start()
                    mService.WaitForStatus(ServiceProcess.ServiceControllerStatus.Running, New System.TimeSpan(0, 0, 30))
                Catch ex As Exception
                    MsgBox("Could not automatically restart service " & ccServiceName & ". A manual restart of this service is required! ", MsgBoxStyle.Information, ccProgramName)
                End Try
            End If

        Catch ex As Exception
            MsgBox("Error occured: " & ex.Message, MsgBoxStyle.Critical, ccProgramName)
        Finally
            ' Finally closes the form on every path, including errors, so the form never stays
            ' open after the dialog.
            Me.Close()
        End Try
    End Sub
    Private Sub TouchServer()


        Dim HostName As String = "localhost"
        Dim Server As ValneRio.IPoint.IServer

        Dim Server_PortNumber As Integer = "8000"
        ' The settings file is the program name plus .xml, two directories above the all-users
        ' application data folder. Its ServerPortNumber string is converted to Integer implicitly.
        Server_PortNumber = GetConfigFileSetting(Path.GetDirectoryName(Path.GetDirectoryName(My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData)) & "\" & ccProgramName & ".xml", "ServerPortNumber")
        ' A zero port falls back to 8000.
        If Server_PortNumber = 0 Then
            Server_PortNumber = 8000
        End If
        ' A channel is registered only when none exists, so calling this more than once in a
        ' process does not register a second one.
        If Runtime.Remoting.Channels.ChannelServices.RegisteredChannels.Length = 0 Then
            Dim Channel As New System.Runtime.Remoting.Channels.Tcp.TcpChannel
            System.Runtime.Remoting.Channels.ChannelServices.RegisterChannel(Channel, False)
        End If

        Dim tcp As String = "tcp://" & HostName & ":" & CType(Server_PortNumber, String) & "/Connect"
        Server = System.Activator.GetObject(GetType(ValneRio.IPoint.Server), tcp)

    End Sub

End Class
