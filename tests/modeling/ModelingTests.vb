Imports edu.obrelia.zalbemex
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.controller
Imports edu.obrelia.zalbemex.modeling.globalization
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.helper
Imports edu.obrelia.zalbemex.modeling.param
Imports System.Data

''' <summary>
''' xUnit makes a new instance for each test, so initialize runs before every test here.
''' </summary>
Public Class ModelingTests
    Sub New()
        MulticorpRunner.initialize()
    End Sub

    <Fact>
    Public Sub StartStopsAtTheRefusedLicence()
        ' With no arguments Main returns 1 at the licence check. The register form it leaves open
        ' is closed on its own thread through Invoke.
        Assert.Equal(1, MulticorpRunner.Main({}))
        Dim form = LicenseTests.openForm("RegisterForm")
        Assert.NotNull(form)
        form.Invoke(Sub() form.Close())
    End Sub

    <Theory>
    <InlineData("-f")>
    <InlineData("-x 1")>
    <InlineData("-f /no/such/case.mcinput")>
    <InlineData("-b many")>
    Public Sub BadCommandLinePrintsUsage(line As String)
        ' Console output is redirected so the printed usage can be checked. The Finally block puts
        ' the old writer back even if the run throws.
        Dim out As New StringWriter, keep = Console.Out
        Console.SetOut(out)
        Try
            ' The line is split on single spaces, so "-x 1" becomes two arguments. Every bad line
            ' must give a non-zero result.
            Assert.NotEqual(0, MulticorpRunner.run(line.Split(" "c)))
        Finally
            Console.SetOut(keep)
        End Try
        Assert.Contains("-f: directory of case file", out.ToString())
    End Sub

    <Fact>
    Public Sub GoodCommandLineIsKept()
        ' GetTempFileName creates the file, so the -f path exists when it is parsed.
        Dim file = Path.GetTempFileName()
        ArgumentParser.parseInput({"-f", file, "-m", "linerun", "-b", "3"})
        Assert.Equal(file, ArgumentParser.CaseFile)
        Assert.Equal("linerun", ArgumentParser.RunMode)
        ' The batch argument "3" comes back as the integer 3.
        Assert.Equal(3, ArgumentParser.Batch)
    End Sub

    <Fact>
    Public Sub InitializeTwiceLoadsLanguageAndSettings()
        ' This is a second initialize on top of the constructor's; the checks below must still
        ' pass after the repeat.
        MulticorpRunner.initialize()
        Assert.NotNull(Translator.TranslationResourceManager.GetResourceSet(Globalization.CultureInfo.InvariantCulture, True, False))
        Assert.Equal("Temperature", Translator.lookupDict("Temperature"))
        Assert.Equal(3.0, DataController.getSettingValueByName(NameList.CURVE_UPDATE_INTERVAL))
        Assert.Equal(1.0, DataController.getSettingValueByName(NameList.DATA_RETRIVE_INTERVAL))
        Dim language As String = DataController.getAllSettings.getParameter(NameList.LANGUAGE).getStringValue()
        ' The language setting is accepted either as the current culture or as en-US.
        Assert.Contains(language, {Globalization.CultureInfo.CurrentCulture.Name, "en-US"})
    End Sub

    <Fact>
    Public Sub UnitConfigurationIsSavedAndApplied()
        ' Index 1 is saved first and index 0 last. Each pass checks that a new case picks up the
        ' unit index that was just saved.
        For Each unitIndex In {1, 0}
            Dim t As Parameter = AppTests.newCase().getParameter(NameList.TEMPERATURE)
            t.CurrentUnitIndex = unitIndex
            DataController.addParamToConfig(t)
            Dim root As New XElement("Configuration")
            DataController.createConfiguration(root)
            DataController.saveConfiguration(New XDocument(root))
            Assert.Equal(unitIndex, CType(AppTests.newCase().getParameter(NameList.TEMPERATURE), Parameter).CurrentUnitIndex)
        Next
    End Sub

    ''' <summary>Temperature is held in C with hard limits 0 to 250 C; 400 F is 204.4 C, 500 F is 260 C.</summary>
    <Fact>
    Public Sub ValueInAnotherUnitIsCheckedAgainstLimitsInBaseUnit()
        Dim cc = AppTests.newCase()
        Dim t As Parameter = cc.getParameter(NameList.TEMPERATURE)
        ' (400 - 32) x 5 / 9 = 204.44 C, which lies within the limits.
        t.setValue(400.0, util.units.Unit.FAHRENHEIT, False)
        Assert.Equal(204.44, t.getDoubleValue(), 2)
        ' (500 - 32) x 5 / 9 = 260 C, which is above the 250 C limit, so the set throws.
        Assert.Throws(Of OutOfHardLimitsException)(Sub() t.setValue(500.0, util.units.Unit.FAHRENHEIT, False))
        t.CurrentUnitIndex = 1
        ' With the current unit switched to index 1, a range from 400 to 400 must validate without
        ' throwing.
        Call New LinearRangeParameter(cc, t, 400.0, 400.0, 0).ValidateRange()
    End Sub

    <Fact>
    Public Sub TraceLogIsWrittenToItsFile()
        Dim cc = AppTests.newCase()
        Trace.WriteLine("modeling trace check", TraceEventType.Information.ToString)
        ' Saving the collection writes the trace to the case's temp folder. It is then checked
        ' both as raw text and as deserialized items.
        DataController.TraceManager.SaveCollection()
        Dim log = cc.fileManager.mtempFolderPath & NameList.TRACE & NameList.MULTICORP_TRACE_FILE_EXT
        Assert.Contains("modeling trace check", File.ReadAllText(log))
        Dim reader As New modeling.tracer.TraceCollectionWriter()
        reader.Deserialize()
        Assert.Contains(reader.Items, Function(m) m.Message = "modeling trace check")
    End Sub

    <Fact>
    Public Sub CsvWrittenAndReadBack()
        Dim ds As New DataSet
        ds.Tables.Add("t").Columns.Add("x")
        ds.Tables("t").Columns.Add("y")
        ds.Tables("t").Rows.Add("1", "a")
        ds.Tables("t").Rows.Add("2", "b")
        Dim file = Path.GetTempFileName()
        ' This file is written before the third row is added, so it holds only two data rows.
        Call New CSVWriter().Write(file, ds, "t")
        ds.Tables("t").Rows.Add("3", "c, ""d""")
        Dim quoted = Path.GetTempFileName()
        Call New CSVWriter().Write(quoted, ds, "t")
        ' A field that contains a comma or quotes is wrapped in quotes and its inner quotes are
        ' doubled: c, "d" is written as "c, ""d""".
        Assert.Equal("3,""c, """"d""""""", IO.File.ReadAllLines(quoted).Last())
        Dim back = New CSVReader().read(file, "t", ",").Tables("t")
        Assert.Equal({"x", "y"}, back.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
        ' The read-back cells come back as strings in row order.
        Assert.Equal({"1", "a", "2", "b"}, back.Rows.Cast(Of DataRow).SelectMany(Function(r) r.ItemArray.Cast(Of String)))
    End Sub
End Class
