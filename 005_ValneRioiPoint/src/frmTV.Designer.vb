<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTV
    Inherits System.Windows.Forms.Form

    Friend WithEvents Pptv1 As TVTuner.TunerControl

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Pptv1 = New TVTuner.TunerControl()
        Me.SuspendLayout()
        '
        'Pptv1
        '
        Me.Pptv1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Pptv1.Name = "Pptv1"
        '
        'frmTV
        '
        Me.Controls.Add(Me.Pptv1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmTV"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.TopMost = True
        Me.ResumeLayout(False)
    End Sub
End Class
