' Declares Archive, a class with only an empty parameterless constructor.
Imports edu.obrelia.zalbemex.util
Imports System.Runtime.Serialization.Formatters.Binary

Namespace Global.edu.obrelia.zalbemex

Public Class Archive

    Public Sub New()

    End Sub

End Class

End Namespace
