Imports edu.obrelia.zalbemex.modeling.controller
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.helper
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.modeling.tracer
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.multicorp.corrcase
Imports edu.obrelia.zalbemex.multicorp.factory
Imports edu.obrelia.zalbemex.multicorp.thermocorp
Imports System.Resources
Imports System.Reflection
Imports Excel = Microsoft.Office.Interop.Excel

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
    ''' The run behind the licence check. Reads the command line (-f case file, -o output file,
    ''' -m run mode, -b batches): a bad one prints the usage and gives 2. Then the case: the case
    ''' file (.mcinput or the case archive) opened, older versions converted, or without -f a new
    ''' case with default values. The run mode is a simulation type of the case's option list (a
    ''' disabled one is refused: 3) or a thermocorp chart; without -m the case's own simulation
    ''' type runs. A simulation runs the pre-calculations (chemistry, flow, condensation), then the
    ''' corrosion model with the console view listening, until it is done. The output file gets
    ''' the case with its results (case archive), the report workbook (.xlsx) or the chart image.
    ''' -b is kept for a parametric run.
    ''' </summary>
    Public Shared Function run(ByVal args As String()) As Integer
        Dim message As String = ArgumentParser.validataInput(args)
        If Not String.IsNullOrEmpty(message) Then
            Console.Error.WriteLine(message)
            ArgumentParser.printUsageHelp()
            Return 2
        End If
        ArgumentParser.parseInput(args)

        Dim cc As CorrosionCase
        If ArgumentParser.CaseFile Is Nothing Then
            cc = CType(CaseFactory.getCaseFactory().createModel(), CorrosionCase)
        Else
            Dim file As String = IO.Path.GetFullPath(ArgumentParser.CaseFile)
            cc = CType(CaseFactory.getCaseFactory().createModel(IO.Path.GetFileName(file), IO.Path.GetDirectoryName(file) & IO.Path.DirectorySeparatorChar), CorrosionCase)
        End If

        ' The run mode by name, spaces and case aside ("Transient Model", "transientmodel", "slice").
        Dim chart As Integer = -1
        If ArgumentParser.RunMode IsNot Nothing Then
            Dim mode As String = modeKey(ArgumentParser.RunMode)
            chart = Array.FindIndex([Enum].GetNames(GetType(ThermocorpFactory.ThermocorpChartType)), Function(n) modeKey(n) = mode)
            If chart < 0 Then
                Dim index As Integer = Array.FindIndex(NameList.SIMU_TYPE_OPTIONS, Function(o) modeKey(o) = mode)
                If index <= 0 Then
                    Console.Error.WriteLine("Unknown run mode: " & ArgumentParser.RunMode)
                    ArgumentParser.printUsageHelp()
                    Return 2
                End If
                ' The option list offers its enabled options only and counts positions among them.
                Dim simuType As OptionParameter = CType(cc.getParameter(NameList.SIMU_TYPE), OptionParameter)
                Dim position As Integer = Array.IndexOf(simuType.getOptions(), NameList.SIMU_TYPE_OPTIONS(index))
                If position < 0 Then
                    Console.Error.WriteLine(NameList.SIMU_TYPE_OPTIONS(index) & " is not a valid option, so cannot be set")
                    Return 3
                End If
                If simuType.getIntegerValue() <> index Then cc.selectSimulationType(position, False)
            End If
        End If

        If chart >= 0 Then
            Dim model As PourbaixModel = ThermocorpFactory.getThermocorpFactory().createModel(cc, chart)
            ' As the case's other models, the chart model takes the values of the case file's Model
            ' element of its name.
            If ArgumentParser.CaseFile IsNot Nothing Then model.readInputValue(CaseFactory.getCaseFactory().InputXML)
            Dim image As String = If(ArgumentParser.OutputFile, [Enum].GetName(GetType(ThermocorpFactory.ThermocorpChartType), chart).ToLowerInvariant() & ".png")
            Dim view As New ThermocorpChartView(model, image)
            model.doCalculation()
            Return 0
        End If

        cc.preCalculate()
        Dim corrosion As CorrosionModel = TryCast(cc.getModel(NameList.MODEL_TYPE_CORROSION_MODEL), CorrosionModel)
        If corrosion Is Nothing Then
            Console.WriteLine("The case has no corrosion model for its corrosion and simulation types: pre-calculations only.")
        Else
            Dim view As New ConsoleSimulationView(corrosion)
            corrosion.startSimulation()
            If Not view.waitForFinish(TimeSpan.FromMinutes(30)) Then
                Console.Error.WriteLine("The simulation did not finish.")
                Return 4
            End If
        End If

        If ArgumentParser.OutputFile IsNot Nothing Then writeOutput(cc, IO.Path.GetFullPath(ArgumentParser.OutputFile))
        Return 0
    End Function

    Private Shared Function modeKey(ByVal name As String) As String
        Return name.Replace(" ", "").Replace("-", "").Replace("_", "").ToLowerInvariant()
    End Function

    ''' <summary>
    ''' A case archive path gets the case with its results; an .xlsx path the report workbook.
    ''' </summary>
    Private Shared Sub writeOutput(ByVal cc As CorrosionCase, ByVal path As String)
        If path.EndsWith(NameList.MULTICORP_ARCHIVE_FILE_EXT, StringComparison.OrdinalIgnoreCase) Then
            cc.fileManager.setFileStructure(IO.Path.GetFileNameWithoutExtension(path), IO.Path.GetDirectoryName(path) & IO.Path.DirectorySeparatorChar)
            cc.save(False, True, False)
        ElseIf path.EndsWith(".xlsx", StringComparison.OrdinalIgnoreCase) Then
            Dim book As Excel.Workbook = New Excel.Application().Workbooks.Add()
            cc.fileManager.ExcelBook = book
            cc.writeInExcel(CType(book.Worksheets(1), Excel.Worksheet), 1, 1)
            book.SaveAs(path)
            book.Close()
        Else
            Console.Error.WriteLine("Output file not written (a " & NameList.MULTICORP_ARCHIVE_FILE_EXT & " or .xlsx path is expected): " & path)
            Return
        End If
        Console.WriteLine("Written to " & path)
    End Sub
End Class
