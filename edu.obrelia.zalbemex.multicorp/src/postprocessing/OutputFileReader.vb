' Declares an empty class whose only member is a parameterless constructor.
Namespace postprocessing

    Public Class OutputFileReader

        Public Sub New()

        End Sub

    End Class
End Namespace
