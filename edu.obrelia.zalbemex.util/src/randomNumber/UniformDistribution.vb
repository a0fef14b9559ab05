' Draws values spread evenly between mMin and mMax from one Random per instance, seeded from mSeed
' on the first call.
Namespace randomNumber
Public Class UniformDistribution
    Inherits Distribution
    Private mMin As Double
    Private mMax As Double
    Public Sub New(ByVal min As Double, ByVal max As Double)
        mMin = min
        mMax = max
    End Sub

    Public Sub New(ByVal min As Double, ByVal max As Double, ByVal seed As Long)
        Me.New(min, max)
        Me.mSeed = seed
    End Sub

    Public Overrides Function calLowerBound() As Double
        Return mMin
    End Function
    Public Overrides Function calUpperBound() As Double
        Return mMax
    End Function

    Public Overrides Function nextDouble() As Double
        Static rand As New Random(Me.mSeed)
        ' NextDouble lies in [0, 1), so results fall in [mMin, mMax); with 2 and 5, a draw of 0.5
        ' gives 3.5.
        Return mMin + (mMax - mMin) * rand.NextDouble
    End Function
End Class
End Namespace
