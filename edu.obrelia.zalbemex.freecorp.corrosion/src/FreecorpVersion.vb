Imports System.Reflection

''' <summary>
''' Holder for the version of the free-corrosion (steady-state and transient) code.
''' </summary>
<Serializable()>
Public Class FreecorpVersion
    Inherits edu.obrelia.zalbemex.util.AbstractVersion
    Public Sub New()
        MyBase.New()
        ' Name and version come from the assembly holding this class.
        Name = Assembly.GetExecutingAssembly.GetName.Name
        Version = Assembly.GetExecutingAssembly.GetName.Version
    End Sub
End Class
