' Reports the executing assembly's name and version as this component's version information.
Imports edu.obrelia.zalbemex.util

<Serializable()>
Public Class CondensationVersion
    Inherits AbstractVersion

    Public Sub New()
        MyBase.Name = System.Reflection.Assembly.GetExecutingAssembly.GetName.Name
        MyBase.Version = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version
    End Sub

End Class
