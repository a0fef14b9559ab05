Imports edu.obrelia.zalbemex.util.plot

''' <summary>
''' Opens a window with a Draw2DPanel holding a ScatterPlot of two series. Left-drag pans, the
''' toolbar zooms, pans and refits, and the right-click menu changes the style or hides the legend.
''' </summary>
Module PlotExample
    Sub Main()
        Dim rising As New ArrayList, wave As New ArrayList
        For i As Integer = 0 To 40
            Dim x As Double = i / 4
            rising.Add(New Point2D(x, x * x / 10))
            wave.Add(New Point2D(x, 5 + 3 * Math.Sin(x)))
        Next
        Dim plot As New ScatterPlot(New Series() {New Series(rising, "x^2 / 10", Series.SeriesStyle.Connected_Points),
                                                  New Series(wave, "5 + 3 sin x")}, "x / m", "y / bar")

        Dim panel As New Draw2DPanel(Nothing, False, False, False, True, GraphicToolBar.ALL_BUTTONS)
        panel.setTarget(New List(Of Drawable2D) From {plot})
        ' The panel follows its container's size; docking the container into the form sizes it.
        Dim host As New Panel With {.Dock = DockStyle.Fill}
        host.Controls.Add(panel)
        panel.PanelContainer = host

        Dim form As New Form With {.Text = "Draw2DPanel example", .ClientSize = New Size(800, 600)}
        form.Controls.Add(host)
        Application.Run(form)
    End Sub
End Module
