' Groups input errors under MulticorpException; InvalidNameException and both limits exceptions
' derive from it, so one catch covers them.
Namespace basemodel
<Serializable()> Public Class InputException : Inherits MulticorpException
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
