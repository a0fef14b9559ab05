Imports edu.obrelia.zalbemex.util

Namespace licensing
''' <summary>
''' Name and version are read from the assembly containing this class, and activate and
''' validateSession pass that version to the control manager.
''' </summary>
<Serializable()> _
Public Class LicenseVersion
    Inherits AbstractVersion

    Sub New()
        MyBase.Name = Reflection.Assembly.GetExecutingAssembly().GetName().Name
        MyBase.Version = Reflection.Assembly.GetExecutingAssembly().GetName().Version
    End Sub

End Class
End Namespace
