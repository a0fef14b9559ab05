' Draws triangular values between mMin and mMax, peaking at mMode, by inverting the cumulative
' distribution of one uniform number.
Namespace randomNumber
Public Class TriangularDistribution
    Inherits Distribution

    Dim mMin As Double
    Dim mMax As Double
    Dim mMode As Double
    Sub New(ByVal min As Double, ByVal max As Double, ByVal mode As Double)
        mMin = min
        mMax = max
        mMode = mode
    End Sub

    Public Sub New(ByVal min As Double, ByVal max As Double, ByVal mode As Double, ByVal seed As Long)
        Me.New(min, max, mode)
        Me.mSeed = seed
    End Sub

    Public Overrides Function calLowerBound() As Double
        Return mMin
    End Function

    Public Overrides Function calUpperBound() As Double
        Return mMax
    End Function

    Public Overrides Function nextDouble() As Double
        Static d As Random = New Random(mSeed)
        Dim x As Double
        Dim result As Double
        x = d.NextDouble()
        ' The threshold is the share of area left of the mode; with min 0, max 10 and mode 2 it is
        ' 0.2, so x = 0.1 gives sqrt(2), about 1.41, and x = 0.6 gives 10 - sqrt(32), about 4.34.
        If x < (mMode - mMin) / (mMax - mMin) Then
            result = mMin + (Math.Sqrt((mMax - mMin) * (mMode - mMin) * x))
        Else
            result = mMax - (Math.Sqrt((mMax - mMin) * (mMax - mMode) * (1 - x)))
        End If
        Return result
    End Function
End Class
End Namespace
