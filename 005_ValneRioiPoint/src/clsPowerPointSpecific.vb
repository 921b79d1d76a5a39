Imports Microsoft.Office.Interop

''' <summary>
''' What is particular to the PowerPoint in use: the effect that plays a media shape, and the check
''' of a slide show just started.
''' </summary>
Public Class clsPowerPointSpecific
    Public Event SlideShowEnded()
    Public Event SlideShowNextSlide(ByVal Position As Integer)
    Public Event ErrorsOnPowerPoint()

    ''' <summary>
    ''' A show that has no window left ended without PowerPoint saying so; one PowerPoint does not
    ''' answer for has failed.
    ''' </summary>
    Public Sub PowerPointSlideShowStarted()
        Try
            If myViewer.myPowerPoint.SlideShowWindows.Count = 0 Then
                RaiseEvent SlideShowEnded()
            Else
                RaiseEvent SlideShowNextSlide(myViewer.myPowerPoint.SlideShowWindows(1).View.CurrentShowPosition)
            End If
        Catch ex As Exception
            myLogging.LogDebug("PowerPointSlideShowStarted: " & ex.Message)
            RaiseEvent ErrorsOnPowerPoint()
        End Try
    End Sub

    ''' <summary>
    ''' Plays a media shape together with its slide.
    ''' </summary>
    Public Sub AddEffect(ByVal Slide As PowerPoint.Slide, ByVal Shape As PowerPoint.Shape)
        Slide.TimeLine.MainSequence.AddEffect(Shape, PowerPoint.MsoAnimEffect.msoAnimEffectMediaPlay, , PowerPoint.MsoAnimTriggerType.msoAnimTriggerWithPrevious)
    End Sub
End Class
