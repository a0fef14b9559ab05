Namespace observer
''' <summary>
''' listen the actions required to show the localized model output in u
''' </summary>
''' <remarks></remarks>
Public Interface LocalizedCorrosionListener
    Inherits IListener
    ''' <summary>
    ''' draw the rectangle of certain brush color in the picure box with the rectangle area
    ''' </summary>
    ''' <param name="b"></param>
    ''' <param name="r"></param>
    ''' <remarks></remarks>
    Sub Draw(ByVal b As System.Drawing.Brush, ByVal r As System.Drawing.Rectangle)
    ''' <summary>
    ''' draw string at the point given with certain font and brush color
    ''' </summary>
    ''' <param name="s"></param>
    ''' <param name="p"></param>
    ''' <param name="f"></param>
    ''' <param name="b"></param>
    ''' <remarks></remarks>
    Sub DrawString(ByVal s As String, ByVal p As System.Drawing.Point, Optional ByVal f As System.Drawing.Font = Nothing, Optional ByVal b As System.Drawing.Brush = Nothing)

    '''<summary>
    ''' update this plot, adding the new point pr[t]
    '''</summary>
    '''<param name="pr"></param>
    '''<param name="t"></param>
    Sub UpdatePlot(ByVal pr As Double, ByVal t As Double)
    ''' <summary>
    ''' The sizes are Integers, matching the Rectangle and Point coordinates given to Draw and
    ''' DrawString.
    ''' </summary>
    Function getAnimationHeight() As Integer
    Function getAnimationWidth() As Integer
    Sub RefreshAnimation()
    ''' <summary>
    ''' Same name and signature as ThermocorpChartListener.clearChart, so one method can implement
    ''' both.
    ''' </summary>
    Sub clearChart()
End Interface
End Namespace
