''' <summary>
''' The ticker layer's window on the viewer's bottom edge. It runs on a thread of its own.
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

    ''' <summary>
    ''' Shown as a dialog on a thread of its own, the ticker leaves the other windows usable, as on
    ''' Windows, where a dialog disables only its own thread's windows; Mono disables them all.
    ''' </summary>
    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        For Each other As Form In Application.OpenForms.Cast(Of Form).ToList
            If other IsNot Me AndAlso other.IsHandleCreated Then other.BeginInvoke(New MethodInvoker(Sub() other.Enabled = True))
        Next
    End Sub

    ''' <summary>
    ''' Hiding or disposing the ticker from another thread is passed to the ticker's own thread, as
    ''' Windows passes window messages to the thread that owns the window.
    ''' </summary>
    Protected Overrides Sub SetVisibleCore(ByVal value As Boolean)
        If InvokeRequired Then
            BeginInvoke(New Action(Of Boolean)(AddressOf SetVisibleCore), value)
        Else
            MyBase.SetVisibleCore(value)
        End If
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso InvokeRequired Then
            BeginInvoke(New Action(Of Boolean)(AddressOf Dispose), disposing)
        Else
            MyBase.Dispose(disposing)
        End If
    End Sub
End Class
