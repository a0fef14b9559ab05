Namespace randomNumber
''' <summary>
''' This class generates random measurement errors using the "Polar Form of the Box-Muller Transform".
''' The equations for generating the errors using this method are given in multiple locations in the literature.
''' One example is "Numerical Recipes in C, Second Edition,"
''' William H. Press, et al., Cambridge University Press, 1992, pg 288.
''' </summary>
''' <remarks>the random value is usually given in the units of the parameter being sampled. It is directly added to the result </remarks>
Public Class LognormalDistribution
    Inherits Distribution

    Dim mLogMean As Double
    Dim mLogSD As Double
    Dim mOffset As Double
    ''' <summary>
    ''' logMean and logSD describe the natural log of (value - offset), not the value itself.
    ''' </summary>
    Public Sub New(ByVal logMean As Double, ByVal logSD As Double, ByVal offset As Double)
        mLogMean = logMean
        mLogSD = logSD
        mOffset = offset
    End Sub

    Public Sub New(ByVal logMean As Double, ByVal logSD As Double, ByVal offset As Double, ByVal seed As Long)
        Me.New(logMean, logSD, offset)
        Me.mSeed = seed
    End Sub

    ''' <summary>
    ''' Typically, the lower bound is given by the mean 3 sigma
    ''' </summary>
    Public Overrides Function calLowerBound() As Double
        Return Math.Exp(mLogMean - 3.0 * mLogSD) + mOffset
    End Function
    Public Overrides Function calUpperBound() As Double
        Return Math.Exp(mLogMean + 3.0 * mLogSD) + mOffset
    End Function

    Public Overrides Function nextDouble() As Double
        Static rand As New Random(mSeed)  'seeded once, so a given seed gives the same sequence every run
        Dim x1 As Double
        Dim x2 As Double
        Dim w As Double = 3
        ' Same rejection loop as NormalDistribution: w starts above 1 to force a pass, and only x1
        ' is used.
        While (w >= 1)
            'Uses two random #'s to get one error
            x1 = -1.0 + 2.0 * rand.NextDouble()
            x2 = -1.0 + 2.0 * rand.NextDouble()
            w = x1 * x1 + x2 * x2
        End While

        Dim logValue As Double = mLogMean + mLogSD * x1 * Math.Sqrt(-2.0 * Math.Log(w) / w)
        ' exp keeps every sample above mOffset. For example, logMean 0, logSD 1, offset 5 and a
        ' standard draw of 0 give 6.
        Return mOffset + Math.Exp(logValue)
    End Function
End Class
End Namespace
