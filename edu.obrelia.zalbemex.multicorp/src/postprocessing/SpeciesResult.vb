' Declares a class with two private Double arrays, a private string and an empty constructor.
Namespace postprocessing

    Public Class SpeciesResult

        Dim conc() As Double

        Dim flux() As Double

        Dim name As String

        Public Sub New()


        End Sub
    End Class
End Namespace
