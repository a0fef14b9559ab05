Imports edu.obrelia.zalbemex
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.controller
Imports edu.obrelia.zalbemex.modeling.globalization
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.helper
Imports edu.obrelia.zalbemex.modeling.param
Imports System.Data
Imports Excel = Microsoft.Office.Interop.Excel

Public Class ModelingTests
    ' A registered case named as the default input's CorrosionCase model, in en-US.
    Private Class TestCase
        Inherits AggregateModel
        Sub New()
            mModelName = NameList.MODEL_TYPE_CORROSION_CASE : language = "en-US" : mFileManager = New InputFileManager()
            DataController.setCorrosionCase(Me)
            readDefaultValue(DataController.getDefaultXDoc, True)
        End Sub
        Public Overrides Sub setModel(n As String, m As AbstractModel) : End Sub
        Public Overrides Function getModel(n As String) As AbstractModel : End Function
        Public Overrides Function getCurrentSection() As ParamRow : End Function
        Public Overrides Function getCurrentPoint() As Integer : End Function
        Public Overrides Sub selectFlowType(t As Integer, e As Boolean) : End Sub
        Public Overrides Sub setCurrentSection(ByRef s As ParamRow) : End Sub
        Public Overrides Sub setCurrentPoint(ByRef p As Integer) : End Sub
        Public Overrides Function readyForLineModel() As Boolean : End Function
    End Class

    Sub New()
        MulticorpRunner.initialize()
    End Sub

    <Theory>
    <InlineData("-f")>
    <InlineData("-x 1")>
    <InlineData("-f /no/such/case.mcinput")>
    <InlineData("-b many")>
    Public Sub BadCommandLinePrintsUsage(line As String)
        Dim out As New StringWriter, keep = Console.Out
        Console.SetOut(out)
        Try
            Assert.NotEqual(0, MulticorpRunner.run(line.Split(" "c)))
        Finally
            Console.SetOut(keep)
        End Try
        Assert.Contains("-f: directory of case file", out.ToString())
    End Sub

    <Fact>
    Public Sub GoodCommandLineIsKept()
        Dim file = Path.GetTempFileName()
        ArgumentParser.parseInput({"-f", file, "-m", "linerun", "-b", "3"})
        Assert.Equal(file, ArgumentParser.CaseFile)
        Assert.Equal("linerun", ArgumentParser.RunMode)
        Assert.Equal(3, ArgumentParser.Batch)
    End Sub

    <Fact>
    Public Sub InitializeTwiceLoadsLanguageAndSettings()
        MulticorpRunner.initialize()
        Assert.NotNull(Translator.TranslationResourceManager.GetResourceSet(Globalization.CultureInfo.InvariantCulture, True, False))
        Assert.Equal("Temperature", Translator.lookupDict("Temperature"))
        Assert.Equal(3.0, DataController.getSettingValueByName(NameList.CURVE_UPDATE_INTERVAL))
        Assert.Equal(1.0, DataController.getSettingValueByName(NameList.DATA_RETRIVE_INTERVAL))
        Dim language As String = DataController.getAllSettings.getParameter(NameList.LANGUAGE).getStringValue()
        Assert.Contains(language, {Globalization.CultureInfo.CurrentCulture.Name, "en-US"})
    End Sub

    <Fact>
    Public Sub DefaultsGoToCaseXmlAndBack()
        Dim cc As New TestCase()
        Dim t As Parameter = cc.getParameter(NameList.TEMPERATURE)
        Assert.Equal(25.0, t.getDoubleValue())
        Assert.Throws(Of OutOfHardLimitsException)(Sub() t.setValue(300.0))
        Assert.Equal(25.0, t.getDoubleValue())
        t.setValue(60.5)
        cc.getParameter(NameList.CORROSION_TYPE).setValue(1)
        Dim doc As New XDocument(New XElement(NameList.TAG_NAME_MULTICORP_INPUT, cc.createXElement()))

        Dim back As New TestCase()
        back.readInputValue(doc)
        Assert.Equal(60.5, back.getParameter(NameList.TEMPERATURE).getDoubleValue())
        Assert.Equal(NameList.BLC_CORROSION, back.getParameter(NameList.CORROSION_TYPE).getStringValue())
        Assert.Equal(2.0, back.getParameter(NameList.TOTAL_PRESSURE).getDoubleValue())
    End Sub

    <Fact>
    Public Sub UnitConfigurationIsSavedAndApplied()
        For Each unitIndex In {1, 0}
            Dim t As Parameter = New TestCase().getParameter(NameList.TEMPERATURE)
            t.CurrentUnitIndex = unitIndex
            DataController.addParamToConfig(t)
            Dim root As New XElement("Configuration")
            DataController.createConfiguration(root)
            DataController.saveConfiguration(New XDocument(root))
            Assert.Equal(unitIndex, CType(New TestCase().getParameter(NameList.TEMPERATURE), Parameter).CurrentUnitIndex)
        Next
    End Sub

    <Fact>
    Public Sub TraceLogIsWrittenToItsFile()
        Dim cc As New TestCase()
        Trace.WriteLine("modeling trace check", TraceEventType.Information.ToString)
        DataController.TraceManager.SaveCollection()
        Dim log = cc.fileManager.mtempFolderPath & NameList.TRACE & NameList.MULTICORP_TRACE_FILE_EXT
        Assert.Contains("modeling trace check", File.ReadAllText(log))
    End Sub

    <Fact>
    Public Sub CsvWrittenAndReadBack()
        Dim ds As New DataSet
        ds.Tables.Add("t").Columns.Add("x")
        ds.Tables("t").Columns.Add("y")
        ds.Tables("t").Rows.Add("1", "a")
        ds.Tables("t").Rows.Add("2", "b")
        Dim file = Path.GetTempFileName()
        Call New CSVWriter().Write(file, ds, "t")
        Dim back = New CSVReader().read(file, "t", ",").Tables("t")
        Assert.Equal({"x", "y"}, back.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
        Assert.Equal({"1", "a", "2", "b"}, back.Rows.Cast(Of DataRow).SelectMany(Function(r) r.ItemArray.Cast(Of String)))
    End Sub

    <Fact>
    Public Sub ModelWrittenToExcelSheet()
        Dim cc As New TestCase()
        Dim book = New Excel.Application().Workbooks.Add()
        Assert.Equal({7, 2}, cc.writeInExcel(book.Sheets(1), 1, 1))
        Dim file = Path.GetTempFileName() & ".xlsx"
        book.SaveAs(file)
        book.Close()
        Dim sheet = New Excel.Application().Workbooks.Open(file).Sheets(1)
        Assert.Equal(NameList.MODEL_TYPE_CORROSION_CASE, sheet.Cells(1, 1).Value)
        Assert.Equal(NameList.CORROSION_TYPE, sheet.Cells(2, 2).Value)
        Assert.Equal(NameList.TO_SELECT, sheet.Cells(2, 3).Value)
        Assert.Equal(NameList.TEMPERATURE, sheet.Cells(6, 2).Value)
        Assert.Equal(25.0, sheet.Cells(6, 3).Value)
    End Sub
End Class
