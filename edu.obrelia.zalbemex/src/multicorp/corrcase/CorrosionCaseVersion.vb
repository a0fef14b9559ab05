Imports System.Reflection
Imports edu.obrelia.zalbemex.util

Namespace multicorp.corrcase
''' <summary>
''' Name and version of the application assembly that holds the corrosion case.
''' </summary>
<Serializable()> Public Class CorrosionCaseVersion
    Inherits AbstractVersion

    Public Sub New()
        Name = Assembly.GetExecutingAssembly().GetName().Name
        Version = Assembly.GetExecutingAssembly().GetName().Version
    End Sub

End Class
End Namespace
