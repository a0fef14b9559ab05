Imports System.Reflection
Imports edu.obrelia.zalbemex.util

''' <summary>
''' Name and version of the multicorp base assembly (case, chemistry, flow and corrosion bases).
''' </summary>
<Serializable()> Public Class MulticorpVersion
    Inherits AbstractVersion

    Public Sub New()
        Name = Assembly.GetExecutingAssembly().GetName().Name
        Version = Assembly.GetExecutingAssembly().GetName().Version
    End Sub

End Class
