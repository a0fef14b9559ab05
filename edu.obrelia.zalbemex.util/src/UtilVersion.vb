' Reports this executing assembly's name and version through the inherited Name and Version
' members.
Imports System.Reflection

Public Class UtilVersion
    Inherits AbstractVersion

    Public Sub New()
        MyBase.New()
        Name = Assembly.GetExecutingAssembly().GetName().Name
        Version = Assembly.GetExecutingAssembly().GetName().Version
    End Sub

End Class
