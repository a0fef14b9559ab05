Namespace basemodel
''' <summary>
''' Exception at the modeling level comes from unexpected agruments and calculation.  Exception coming from 
''' a data level will be handled at the data class and will perform a different action.
''' 
''' When access is restrected, exceptions will be thrown up to this level.
''' </summary>
''' <remarks></remarks>
<Serializable()> Public Class MulticorpException : Inherits Exception
    ''' <summary>
    ''' Root of every modeling exception in this namespace. Catching it catches all input and
    ''' calculation faults declared here.
    ''' </summary>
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
