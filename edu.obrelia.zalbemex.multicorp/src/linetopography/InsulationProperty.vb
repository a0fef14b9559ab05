' Declares an empty class whose only member is a parameterless constructor.
Namespace linetopography

    Public Class InsulationProperty

        Public Sub New()

        End Sub

    End Class

End Namespace
