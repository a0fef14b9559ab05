Namespace randomNumber
''' <summary>
''' This class generates random measurement errors using the "Polar Form of the Box-Muller Transform".
''' The equations for generating the errors using this method are given in multiple locations in the literature.
''' One example is "Numerical Recipes in C, Second Edition,"
''' William H. Press, et al., Cambridge University Press, 1992, pg 288.
''' </summary>
Public Class NormalDistribution
    Inherits Distribution
    'these represent parameters being set.
    Dim mMean As Double
    Dim mSD As Double
    ''' <summary>
    ''' The seed stays 0 unless the three-argument constructor or setSeed supplies one.
    ''' </summary>
    Public Sub New(ByVal mean As Double, ByVal sd As Double)
        mMean = mean
        mSD = sd
    End Sub

    Public Sub New(ByVal mean As Double, ByVal sd As Double, ByVal seed As Long)
        Me.New(mean, sd)
        Me.mSeed = seed
    End Sub

    ''' <summary>
    ''' Typically, the lower bound is given by the mean 3 sigma
    ''' </summary>
    Public Overrides Function calLowerBound() As Double
        ' Bounds are mean ± 3 sd. For example, mean 10 and sd 2 give 4 to 16.
        Return mMean - 3.0 * mSD
    End Function
    Public Overrides Function calUpperBound() As Double
        Return mMean + 3.0 * mSD
    End Function

    Public Overrides Function nextDouble() As Double
        ' The generator is seeded from mSeed on the first call and kept, so repeated calls walk
        ' one sequence. mSeed must fit in an Integer or the conversion throws.
        Static rand As New Random(mSeed)
        Dim x1 As Double
        Dim x2 As Double
        Dim w As Double = 3
        ' w starts at 3 to force one pass. Points are redrawn until they fall strictly inside the
        ' unit circle, as the polar transform requires. Only x1 feeds the result.
        While (w >= 1)
            'Uses two random #'s to get one error
            x1 = -1.0 + 2.0 * rand.NextDouble()
            x2 = -1.0 + 2.0 * rand.NextDouble()
            w = x1 * x1 + x2 * x2
        End While
        Return mMean + mSD * x1 * Math.Sqrt(-2.0 * Math.Log(w) / w)
    End Function
End Class
End Namespace
