' Declares a class with three private Double fields and an empty parameterless constructor.
Namespace postprocessing

    Public Class OtherResult


        Private temperature As Double

        Private simuTime As Double

        Private superSaturation As Double

        Public Sub New()


        End Sub

    End Class
End Namespace
