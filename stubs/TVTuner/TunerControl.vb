' Stand-in for the TV tuner device and its capture control: a control that implements the tuner
' interface LTMMLib declares (IltmmTVTuner) and shows the channel it was given.
Namespace TVTuner
    Public Class TunerControl
        Inherits Control
        Implements LTMMLib.IltmmTVTuner

        Private ReadOnly _inputTypes As New Dictionary(Of Integer, Integer)

        Public Sub New()
            BackColor = Color.Black
            ForeColor = Color.White
            Font = New Font(FontFamily.GenericSansSerif, 36)
        End Sub

        Public Sub SetChannel(ByVal Channel As Integer, ByVal VideoSubChannel As Integer, ByVal AudioSubChannel As Integer) Implements LTMMLib.IltmmTVTuner.SetChannel
            Text = "Channel " & Channel
            Invalidate()
        End Sub

        Public Sub Logon(ByVal hCurrentUser As Integer) Implements LTMMLib.IltmmTVTuner.Logon
        End Sub

        Public Sub Logout() Implements LTMMLib.IltmmTVTuner.Logout
        End Sub

        Public Function AutoTune(ByVal Channel As Integer) As Integer Implements LTMMLib.IltmmTVTuner.AutoTune
            SetChannel(Channel, -1, -1)
            Return Channel
        End Function

        Public Sub StoreAutoTune() Implements LTMMLib.IltmmTVTuner.StoreAutoTune
        End Sub

        Public Sub SetInputType(ByVal Index As Integer, ByVal InputType As Integer) Implements LTMMLib.IltmmTVTuner.SetInputType
            _inputTypes(Index) = InputType
        End Sub

        Public Function GetInputType(ByVal Index As Integer) As Integer Implements LTMMLib.IltmmTVTuner.GetInputType
            Dim inputType As Integer
            _inputTypes.TryGetValue(Index, inputType)
            Return inputType
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            TextRenderer.DrawText(e.Graphics, Text, Font, ClientRectangle, ForeColor, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
        End Sub
    End Class
End Namespace
