' Holds two shared Boolean flags naming the view and target mouse modes.
Namespace plot
Public Class MouseModes
    Public Shared MODIFY_VIEW As Boolean = False
    Public Shared MODIFY_TARGET As Boolean = True

    Public Sub New()


    End Sub

End Class
End Namespace
