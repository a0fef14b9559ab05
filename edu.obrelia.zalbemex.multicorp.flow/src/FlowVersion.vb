' Records the executing assembly's name and version as this object's version information.
Imports System.Reflection

<Serializable()>
Public Class FlowVersion
  Inherits edu.obrelia.zalbemex.util.AbstractVersion
  Public Sub New()
    MyBase.New()
    Name = Assembly.GetExecutingAssembly.GetName.Name
    Version = Assembly.GetExecutingAssembly.GetName.Version
  End Sub
End Class
