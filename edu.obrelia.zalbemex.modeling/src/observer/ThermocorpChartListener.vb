' Chart callbacks: refresh, update the X or other axis, add a series, clear, switch to picture.
Namespace observer
Public Interface ThermocorpChartListener
    Inherits IListener
    Sub updateChart()
    Sub updateAxis(ByVal isXAxis As Boolean)
    Sub addSeries()
    Sub clearChart()
    Sub switchToPicture()
End Interface
End Namespace
