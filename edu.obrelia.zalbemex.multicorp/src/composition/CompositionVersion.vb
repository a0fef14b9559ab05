' Records the name and version of the assembly that contains this code, read at construction, in
' the members inherited from AbstractVersion.
Option Explicit On
Option Strict On
Imports System.Reflection

Imports edu.obrelia.zalbemex.util


Namespace composition

    ''' <summary>
    ''' Holder for version of composition code.
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> Public Class CompositionVersion
        Inherits AbstractVersion
        Sub New()
            Name = Assembly.GetExecutingAssembly().GetName.Name
            Version = Assembly.GetExecutingAssembly().GetName.Version
        End Sub


    End Class
End Namespace
