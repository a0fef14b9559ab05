' Narrows CalculationException to its own type so callers can catch it separately; constructors
' only forward to the base.
Namespace basemodel
<Serializable()> Public Class NoIntersectionException : Inherits CalculationException
    Public Sub New()
    End Sub
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub
End Class
End Namespace
