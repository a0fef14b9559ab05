Imports edu.obrelia.zalbemex.util.randomNumber

Public Class UtilDistributionTests
    <Fact>
    Public Sub BoundsHoldTheDrawsAndDrawsVary()
        ' The expected bounds are exp(0 ∓ 1.5) + 1, about 1.223 and 5.482, which is three times
        ' the 0.5 argument either side of 0, shifted up by 1.
        Dim ln As New LognormalDistribution(0, 0.5, 1, 7)
        Assert.Equal(Math.Exp(-1.5) + 1, ln.calLowerBound(), 9)
        Assert.Equal(Math.Exp(1.5) + 1, ln.calUpperBound(), 9)
        For Each d As Distribution In New Distribution() {New NormalDistribution(10, 2, 7), ln,
                New UniformDistribution(2, 6, 7), New TriangularDistribution(0, 10, 2, 7), New WeibullDistribution(1, 2, 0, 7)}
            Dim draws = Enumerable.Range(0, 20).Select(Function(i) d.nextDouble()).ToList()
            ' More than 15 distinct values in 20 draws allows a few coincidences but fails a
            ' generator stuck on one value or a short cycle.
            Assert.True(draws.Distinct().Count() > 15, d.GetType().Name & " repeats its draws")
            Assert.All(draws, Sub(x) Assert.InRange(x, d.calLowerBound(), d.calUpperBound()))
        Next
        ' The same seed gives the same sequence.
        Assert.Equal(New UniformDistribution(2, 6, 7).nextDouble(), New UniformDistribution(2, 6, 7).nextDouble())
    End Sub
End Class
