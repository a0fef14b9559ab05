Imports edu.obrelia.zalbemex.modeling.controller
Imports System.Resources
Imports System.Reflection

Public Class MulticorpRunner

    Public Shared Sub initialize()
        DataController.setupUnitSystem()
        ' Texts come from the multicorpWindowShell resource file embedded in this assembly.
        Dim resourceManager As New ResourceManager("edu.obrelia.zalbemex.multicorpWindowShell", Assembly.GetExecutingAssembly())
        DataController.loadLanguageResources(resourceManager, True)
        DataController.loadSettings(Nothing)
    End Sub
End Class
