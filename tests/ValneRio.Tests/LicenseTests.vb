Imports ValneRio.IPoint

''' <summary>
''' clsLicense (004) on a copy of the shipped licence database.
''' </summary>
Public Class LicenseTests
    ''' <summary>
    ''' xUnit makes a new instance for every test, so each test works on its own copy of the shipped
    ''' database in a new temporary folder.
    ''' </summary>
    Private ReadOnly Database As String = Path.Combine(NewTempFolder(), "database.mdb")

    Public Sub New()
        File.Copy(Path.Combine(RepoRoot, "001_ValneRioiPoint", "src", "database.mdb"), Database)
    End Sub

    ''' <summary>
    ''' Builds the plain licence code. For example, Code(2, from, to, 2, 5, 42) gives 2, both dates
    ''' as yyyyMMdd, 000002, 000005 and 0000000042, separated by spaces.
    ''' </summary>
    Private Function Code(ByVal type As Integer, ByVal fromDate As Date, ByVal toDate As Date, ByVal schedulers As Integer, ByVal players As Integer, ByVal serial As Long) As String
        Return type & " " & fromDate.ToString("yyyyMMdd") & " " & toDate.ToString("yyyyMMdd") & " " & schedulers.ToString("000000") & " " & players.ToString("000000") & " " & serial.ToString("0000000000")
    End Function

    ''' <summary>
    ''' Clears the licence table and stores each code, encrypted, as the first column of a new row.
    ''' </summary>
    Private Sub StoreCodes(ByVal ParamArray codes() As String)
        Dim ds As New DataSet
        ds.ReadXml(Database)
        Dim crypt As New clsLicense(Database)
        ds.Tables("tbllicenses").Rows.Clear()
        For Each c As String In codes
            ds.Tables("tbllicenses").Rows.Add(crypt.EncryptText(c))
        Next
        ds.WriteXml(Database, XmlWriteMode.WriteSchema)
    End Sub

    <Fact>
    Public Sub EmptyTableStartsFifteenDayTrial()
        ' With the shipped table unchanged, the licence falls back to a trial: demo, not licensed,
        ' ending 15 days from today, with 1 scheduler and 3 players.
        Dim lic As New clsLicense(Database)
        Assert.True(lic.IsDemo)
        Assert.False(lic.IsLicensed)
        Assert.Equal(Today.AddDays(15), lic.EndDate)
        Assert.Equal(1.0, lic.MaxSchedulers)
        Assert.Equal(3.0, lic.MaxPlayers)
    End Sub

    <Fact>
    Public Sub OnlyCodesForThisMachineInTheirPeriodCount()
        Dim serial As Long = New clsLicense(Database).SerialNumber
        ' Only the first two codes count. Schedulers 2+1 give 3, players 5+1 give 6, and the later
        ' end date, one year on, wins. The third code belongs to another serial and the fourth has
        ' ended.
        StoreCodes(Code(2, Today.AddYears(-1), Today.AddYears(1), 2, 5, serial),
                   Code(1, Today.AddDays(-1), Today.AddDays(10), 1, 1, serial),
                   Code(2, Today.AddDays(-1), Today.AddYears(2), 7, 70, serial + 1),
                   Code(2, Today.AddYears(-2), Today.AddYears(-1), 9, 90, serial))
        Dim lic As New clsLicense(Database)
        Assert.True(lic.IsLicensed)
        Assert.False(lic.IsDemo)
        Assert.Equal(3.0, lic.MaxSchedulers)
        Assert.Equal(6.0, lic.MaxPlayers)
        Assert.Equal(Today.AddYears(1), lic.EndDate)
    End Sub

    <Fact>
    Public Sub ExpiredCodeLeavesNoLicence()
        ' A stored code that has ended gives neither a licence nor the trial, so the player count
        ' drops to 0.
        StoreCodes(Code(1, Today.AddDays(-30), Today.AddDays(-15), 1, 3, New clsLicense(Database).SerialNumber))
        Dim lic As New clsLicense(Database)
        Assert.False(lic.IsDemo)
        Assert.False(lic.IsLicensed)
        Assert.Equal(0.0, lic.MaxPlayers)
    End Sub

    <Fact>
    Public Sub SetWritesLicensedCodeThatDecodesBack()
        Dim lic As New clsLicense(Database)
        ' Set leaves exactly one row, as checked below, and a new clsLicense reads its end date
        ' and counts back.
        lic.Set(False, True, #12/31/9999#, 2, 10, 1)
        Dim again As New clsLicense(Database)
        Assert.True(again.IsLicensed)
        Assert.Equal(#12/31/9999#, again.EndDate)
        Assert.Equal(2.0, again.MaxSchedulers)
        Assert.Equal(10.0, again.MaxPlayers)
        Dim ds As New DataSet
        ds.ReadXml(Database)
        Assert.Equal(1, ds.Tables("tbllicenses").Rows.Count)
    End Sub
End Class
