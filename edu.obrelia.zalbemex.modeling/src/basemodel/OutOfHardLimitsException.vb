' Gives the hard-limits case its own InputException subtype; a handler can catch it apart from
' soft limits.
Namespace basemodel
<Serializable()> Public Class OutOfHardLimitsException : Inherits InputException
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
