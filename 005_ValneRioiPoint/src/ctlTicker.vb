''' <summary>
''' A bar that scrolls its text in its colours, font, speed and direction.
''' </summary>
Public Class ctlTicker
    Inherits Control

    Public TickerText As String = ""
    Public TickerBackground As Color = Color.Black
    Public TickerForeGround As Color = Color.White
    Public FontFamily As String = "Arial"
    Public FontSize As Single = 24
    ''' <summary>
    ''' 0 middle, 1 top, 2 bottom of the bar.
    ''' </summary>
    Public TickerLocation As Integer
    ''' <summary>
    ''' Pixels per step of 30 ms.
    ''' </summary>
    Public Speed As Integer = 3
    ''' <summary>
    ''' 0 right to left, 1 left to right.
    ''' </summary>
    Public Direction As Integer
    Private _offset As Single
    Private WithEvents _timer As Timer

    Public Sub New()
        DoubleBuffered = True
    End Sub

    ''' <summary>
    ''' Animate(False) lays the bar out across the viewer in the ticker's font; Animate(True) sets the
    ''' text moving.
    ''' </summary>
    Public Sub Animate(ByVal Start As Boolean, ByVal Form As frmTicker)
        If Start Then
            _timer = New Timer With {.Interval = 30}
            _timer.Start()
            Exit Sub
        End If
        Font = New Font(FontFamily, FontSize)
        Height = CInt(Font.GetHeight * 1.6)
        Form.Width = ScreenXmax
        Width = Form.Width
        _offset = If(Direction = 1, -TextRenderer.MeasureText(TickerText, Font).Width, Width)
    End Sub

    Private Sub _timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _timer.Tick
        Dim textWidth As Integer = TextRenderer.MeasureText(TickerText, Font).Width
        If Direction = 1 Then
            _offset += Speed
            If _offset > Width Then _offset = -textWidth
        Else
            _offset -= Speed
            If _offset < -textWidth Then _offset = Width
        End If
        Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        e.Graphics.Clear(TickerBackground)
        Dim y As Single = (Height - Font.GetHeight) / 2
        If TickerLocation = 1 Then y = 0
        If TickerLocation = 2 Then y = Height - Font.GetHeight
        Using brush As New SolidBrush(TickerForeGround)
            e.Graphics.DrawString(TickerText, Font, brush, _offset, y)
        End Using
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso _timer IsNot Nothing Then _timer.Dispose()
        MyBase.Dispose(disposing)
    End Sub
End Class
