' Declares a plain holder of public fields: a corrosion rate, an Integer loop time, a Y value and
' one Double per named reaction or curve. It has no logic and an empty constructor.
Namespace postprocessing

    Public Class SteadyStateResult
        Public CorrosionRate As Double
        Public LoopTime As Integer
        Public YValue As Double
        Public IronDissolution As Double
        Public HPlusReduction As Double
        Public H2OReduction As Double
        Public H2CO3Reduction As Double
        Public HAcReduction As Double
        Public NetAnodicCurve As Double
        Public NetCathodicCurve As Double 'What is the difference between this and next parameter?
        Public SweepCurve As Double
        Public O2Reduction As Double
        Public H2SReduction As Double

        Public Sub New()

        End Sub
    End Class
End Namespace
