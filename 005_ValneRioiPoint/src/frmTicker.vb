''' <summary>
''' The ticker layer's window on the viewer's bottom edge.
''' </summary>
Public Class frmTicker
    Public Property TickerText() As String
        Get
            Return Ticker1.TickerText
        End Get
        Set(ByVal value As String)
            Ticker1.TickerText = value
            Ticker1.Invalidate()
        End Set
    End Property
End Class
