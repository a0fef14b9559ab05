' Base for the samplers: each subclass draws with nextDouble, reports its range, and builds its
' Random from mSeed on the first draw.
Namespace randomNumber
Public MustInherit Class Distribution
    Protected mSeed As Long

    Public MustOverride Function nextDouble() As Double
    Public MustOverride Function calUpperBound() As Double
    Public MustOverride Function calLowerBound() As Double
    Public Sub New()

    End Sub

    Public Sub setSeed(ByVal seed As Long)
        mSeed = seed
    End Sub

End Class
End Namespace
