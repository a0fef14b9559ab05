Imports edu.obrelia.zalbemex.modeling.controller
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.helper
Imports edu.obrelia.zalbemex.modeling.tracer
Imports System.Resources
Imports System.Reflection

Public Class MulticorpRunner

    ''' <summary>
    ''' Trace output written with Trace.Write (the usage text) reaches the console.
    ''' </summary>
    Shared Sub New()
        DataController.TraceManager.addTraceListener("MConsoleTraceListener", New MConsoleTraceListener())
    End Sub

    ''' <summary>
    ''' The program: set up, then the licence check; nothing runs past a refused check.
    ''' </summary>
    Public Shared Function Main(ByVal args As String()) As Integer
        initialize()
        If Not AbstractModel.licenseValid() Then
            Console.Error.WriteLine("This copy is not registered: the licence check refused it, so the program ends.")
            Return 1
        End If
        Return run(args)
    End Function

    Public Shared Sub initialize()
        DataController.setupUnitSystem()
        ' Texts come from the multicorpWindowShell resource file embedded in this assembly.
        Dim resourceManager As New ResourceManager("edu.obrelia.zalbemex.multicorpWindowShell", Assembly.GetExecutingAssembly())
        DataController.loadLanguageResources(resourceManager, True)
        DataController.loadSettings(Nothing)
    End Sub

    ''' <summary>
    ''' Reads the command line (-f case file, -o output file, -m run mode, -b batches). A bad one
    ''' prints the usage and gives 2; otherwise the values are kept in ArgumentParser and 0 is
    ''' returned.
    ''' </summary>
    Public Shared Function run(ByVal args As String()) As Integer
        Dim message As String = ArgumentParser.validataInput(args)
        If Not String.IsNullOrEmpty(message) Then
            Console.Error.WriteLine(message)
            ArgumentParser.printUsageHelp()
            Return 2
        End If
        ArgumentParser.parseInput(args)
        Return 0
    End Function
End Class
