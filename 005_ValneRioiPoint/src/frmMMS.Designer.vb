<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMMS
    Inherits System.Windows.Forms.Form

    Friend WithEvents wmMMS As AxWMPLib.AxWindowsMediaPlayer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.wmMMS = New AxWMPLib.AxWindowsMediaPlayer()
        Me.SuspendLayout()
        '
        'wmMMS
        '
        Me.wmMMS.Dock = System.Windows.Forms.DockStyle.Fill
        Me.wmMMS.Name = "wmMMS"
        '
        'frmMMS
        '
        Me.Controls.Add(Me.wmMMS)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmMMS"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.TopMost = True
        Me.ResumeLayout(False)
    End Sub
End Class
