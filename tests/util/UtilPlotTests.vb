Imports edu.obrelia.zalbemex.util.plot

Public Class UtilPlotTests
    <Fact>
    Public Sub PanelPaintsTwoSeriesWithAxesAndLegend()
        Dim a As New ArrayList, b As New ArrayList
        For i = 0 To 10
            a.Add(New Point2D(i, i * i))
            b.Add(New Point2D(i, 100 - 5 * i))
        Next
        Dim plot As New ScatterPlot(New Series() {New Series(a, "square"), New Series(b, "falling")}, "x / m", "y / bar")
        Dim host As New Panel With {.Size = New Size(200, 100)}
        Dim panel As New Draw2DPanel(Nothing, False, False, True, True, GraphicToolBar.NO_BUTTONS)
        host.Controls.Add(panel)
        panel.PanelContainer = host
        panel.setTarget(New List(Of Drawable2D) From {plot})
        ' The host is enlarged only after the target is set, so this checks that the canvas
        ' follows the resize: the 200 by 100 starting size could not pass the assert below, which
        ' needs a canvas wider than 500 pixels.
        host.Size = New Size(640, 480)

        Dim canvas As Draw2DCanvas = panel.getGraph()
        Dim bmp As New Bitmap(canvas.Width, canvas.Height)
        canvas.DrawToBitmap(bmp, New Rectangle(0, 0, bmp.Width, bmp.Height))
        ' Pixels are sampled on a 2-pixel grid. Inked counts anything not pure white, and red
        ' counts strongly red pixels (R above 200, G and B below 80).
        Dim inked = 0, red = 0
        For x = 0 To bmp.Width - 1 Step 2
            For y = 0 To bmp.Height - 1 Step 2
                Dim c = bmp.GetPixel(x, y)
                If c.ToArgb() <> Color.White.ToArgb() Then inked += 1
                If c.R > 200 AndAlso c.G < 80 AndAlso c.B < 80 Then red += 1
            Next
        Next
        ' The message reports all three counts, so a failure shows which threshold was missed.
        Assert.True(canvas.Width > 500 AndAlso inked > 500 AndAlso red > 20, $"{canvas.Width} px, {inked} inked, {red} red")
        ' The legend frame's top edge (y = 15) is drawn, not covered by its white fill.
        Assert.True(Enumerable.Range(0, bmp.Width).Count(Function(x) bmp.GetPixel(x, 15).R < 100) > 40)
    End Sub
End Class
