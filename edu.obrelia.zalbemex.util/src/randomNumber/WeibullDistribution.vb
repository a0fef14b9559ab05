' Draws Weibull values with scale mBeta, shape mAlpha and shift mOffset by inverting the
' cumulative distribution.
Namespace randomNumber
Public Class WeibullDistribution
    Inherits Distribution
    Private mBeta As Double
    Private mAlpha As Double
    Private mOffset As Double
    Public Sub New(ByVal beta As Double, ByVal alpha As Double, ByVal offset As Double)
        mBeta = beta ' scale factor
        mAlpha = alpha ' shape factor
        mOffset = offset
    End Sub
    Public Sub New(ByVal beta As Double, ByVal alpha As Double, ByVal offset As Double, ByVal seed As Long)
        Me.New(beta, alpha, offset)
        Me.mSeed = seed
    End Sub

    Public Overrides Function calLowerBound() As Double
        ' The bounds are the quantiles at cumulative 0.0015 and 0.9985 under F = 1 - exp(-((x -
        ' offset) / beta) ^ alpha).
        Return mBeta * (-Math.Log(0.9985)) ^ (1 / mAlpha) + mOffset
    End Function

    Public Overrides Function calUpperBound() As Double
        Return mBeta * (-Math.Log(0.0015)) ^ (1 / mAlpha) + mOffset
    End Function

    Public Overrides Function nextDouble() As Double
        Static rand As New Random(Me.mSeed)
        ' Since 1 - U is uniform too, -ln(U) stands in for -ln(1 - U); beta 2, alpha 1 and U = 1/e
        ' give 2.
        Return mOffset + mBeta * (-Math.Log(rand.NextDouble())) ^ (1 / mAlpha)
    End Function

End Class
End Namespace
