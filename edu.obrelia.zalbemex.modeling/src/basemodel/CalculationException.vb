' Gives calculation failures their own MulticorpException subtype, and NoIntersectionException
' narrows it further for finer catching.
Namespace basemodel
<Serializable()> Public Class CalculationException : Inherits MulticorpException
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
