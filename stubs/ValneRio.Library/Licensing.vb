' Stand-in for the maker's licensing library (ValneRio.Library): only the members the licence tool
' calls. ShowAbout shows a plain About dialog with what it was given. Activation is always refused:
' WasiPointActivated and WasiPointDeactivated stay False and the add-on counts stay 0.
Public Class Application
    Public ReadOnly Licensing As New Licensing
End Class

Public Class Licensing
    Public password As String
    Public ProductCode As String
    Public ProductName As String
    Public ProductVersion As String
    Public Language As String
    Public IPointSchedulersKey As String
    Public IPointPlayersKey As String
    Public IPointDataPointKey As String
    Public SplashIcon As String
    Public ReadOnly WasiPointActivated As Boolean
    Public ReadOnly WasiPointDeactivated As Boolean
    Public ReadOnly IPointSchedulers As Double
    Public ReadOnly IPointPlayers As Double
    Public ReadOnly IPointDataPoint As Double

    Public Sub ShowAbout(ByVal Left As Integer, ByVal Top As Integer, ByVal Width As Integer, ByVal Height As Integer, ByVal Language As String, ByVal Title As String, ByVal ProductTitle As String, ByVal ImageFile As String, ByVal ShowWarranty As Boolean, ByVal ShowBuildVersion As Boolean, ByVal Www As Boolean, ByVal ShowActivation As Boolean, ByVal Copyright As String)
        Using dialog As New Form
            dialog.Name = "AboutDialog"
            dialog.Text = Title
            dialog.StartPosition = FormStartPosition.Manual
            dialog.SetBounds(Left, Top, Math.Max(Width, 420), Math.Max(Height, 300))
            If SplashIcon & "" <> "" Then dialog.Icon = New Icon(SplashIcon)
            Dim info As New Label With {.Name = "lblInfo", .Dock = DockStyle.Fill}
            info.Text = ProductTitle & " (" & ProductName & ", " & ProductCode & " " & ProductVersion & ", " & Language & ")" & vbCrLf & _
                "Schedulers key: " & IPointSchedulersKey & vbCrLf & "Players key: " & IPointPlayersKey & vbCrLf & "DataPoint key: " & IPointDataPointKey & vbCrLf & Copyright
            If ImageFile <> "" Then info.Image = Image.FromFile(ImageFile)
            Dim activate As New Button With {.Text = "Activate", .Dock = DockStyle.Bottom}
            AddHandler activate.Click, Sub() info.Text &= vbCrLf & "Activation refused."
            Dim ok As New Button With {.Text = "OK", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}
            dialog.Controls.AddRange(New Control() {info, activate, ok})
            dialog.AcceptButton = ok
            dialog.ShowDialog()
        End Using
    End Sub
End Class
