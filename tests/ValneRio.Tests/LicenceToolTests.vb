Imports ValneRio.IPoint

''' <summary>
''' The licence tool (001): frmLicense as the program shows it, with its database beside the exe.
''' </summary>
Public Class LicenceToolTests
    ''' <summary>
    ''' The tool looks for its database and site file beside the executable, so the test writes them
    ''' into the output folder and deletes them afterwards.
    ''' </summary>
    Private ReadOnly Database As String = Path.Combine(OutputFolder, "database.mdb")
    Private ReadOnly Site As String = Path.Combine(OutputFolder, "site.xml")

    ''' <summary>
    ''' Starts the tool; returns the text of the About dialog or message box it shows.
    ''' </summary>
    Private Function StartLicenceTool(Optional ByVal clickActivate As Boolean = False) As String
        Dim shown As String = Nothing
        Dim form As New frmLicense
        ' The handler gets whatever dialog the tool shows. An About dialog is known by its lblInfo
        ' label. Any other is read as a message box through its non-public msgbox_text field.
        ' Either way its text is kept and the dialog closed.
        ShowAnswering(form, Sub(dialog)
                                Dim info() As Control = dialog.Controls.Find("lblInfo", False)
                                If info.Length > 0 Then
                                    shown = info(0).Text
                                    ' The refusal that Activate gets must leave the stored code as
                                    ' it was, as the last asserts check.
                                    If clickActivate Then dialog.Controls.OfType(Of Button).First(Function(b) b.Text = "Activate").PerformClick()
                                Else
                                    shown = dialog.Text & ": " & CStr(dialog.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(dialog))
                                End If
                                dialog.Close()
                            End Sub)
        ' Once its dialog is closed, the tool's own form must not be showing.
        Assert.False(form.Visible)
        Return shown
    End Function

    Private Function Licences() As DataTable
        Dim ds As New DataSet
        ' The .mdb file is read as DataSet XML, and its licence rows are in table tbllicenses.
        ds.ReadXml(Database)
        Return ds.Tables("tbllicenses")
    End Function

    <Fact>
    Public Sub FirstStartWritesTrialAndLaterStartsShowStoredKeys()
        File.Copy(Path.Combine(RepoRoot, "001_ValneRioiPoint", "src", "database.mdb"), Database, True)
        File.WriteAllText(Site, "<site />")
        Try
            Dim firstAbout As String = StartLicenceTool()
            ' No key is stored yet, so the schedulers line ends straight after its label. The null
            ' check turns a missing dialog into a failing assert that shows the text.
            Assert.True(firstAbout IsNot Nothing AndAlso firstAbout.Contains("Schedulers key: " & vbCrLf), firstAbout)
            Dim rows As DataTable = Licences()
            Assert.Equal(1, rows.Rows.Count)
            Dim code As String = New clsLicense(Database).DecryptText(rows.Rows(0)("Code"))
            ' The decoded trial code starts with type 1, today, today plus 15 days, one scheduler
            ' and three players, in the layout LicenseTests builds.
            Assert.StartsWith("1 " & Today.ToString("yyyyMMdd") & " " & Today.AddDays(15).ToString("yyyyMMdd") & " 000001 000003 ", code)

            rows.Rows(0)("SchedulerKey") = "S-KEY"
            rows.Rows(0)("PlayerKey") = "P-KEY"
            ' The schema is written too, so the next ReadXml gets the same tables and columns.
            rows.DataSet.WriteXml(Database, XmlWriteMode.WriteSchema)
            Dim about As String = StartLicenceTool(clickActivate:=True)
            Assert.Contains("Schedulers key: S-KEY", about)
            Assert.Contains("Players key: P-KEY", about)
            Assert.Contains("Copyright © ValneRio", about)

            ' No second trial row, and the refused activation writes nothing back.
            Assert.Equal(1, Licences.Rows.Count)
            Assert.Equal(rows.Rows(0)("Code"), Licences.Rows(0)("Code"))
        Finally
            File.Delete(Database)
            File.Delete(Site)
        End Try
    End Sub

    <Fact>
    Public Sub MissingDatabaseIsReported()
        ' The expected message keeps the path with backslashes as the tool builds it. Any real
        ' database is moved aside first and put back in Finally.
        Dim common As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\ValneRio\iPoint Enterprise edition\database.mdb"
        Dim aside As String = common & ".aside"
        If File.Exists(common) Then File.Move(common, aside)
        Try
            Assert.Equal("iPoint Enterprise edition: Error occured: Could not locate database " & common, StartLicenceTool())
        Finally
            If File.Exists(aside) Then File.Move(aside, common)
        End Try
    End Sub
End Class
