' Separates name errors from other InputException cases; each constructor passes message and inner
' exception straight to the base.
Namespace basemodel
<Serializable()> Public Class InvalidNameException : Inherits InputException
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
