<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTicker
    Inherits System.Windows.Forms.Form

    Friend WithEvents Ticker1 As ctlTicker

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Ticker1 = New ctlTicker()
        Me.SuspendLayout()
        '
        'Ticker1
        '
        Me.Ticker1.Location = New System.Drawing.Point(0, 0)
        Me.Ticker1.Name = "Ticker1"
        '
        'frmTicker
        '
        Me.Controls.Add(Me.Ticker1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmTicker"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.ResumeLayout(False)
    End Sub
End Class
