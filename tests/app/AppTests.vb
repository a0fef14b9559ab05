Imports System.Globalization
Imports System.Xml
Imports ClosedXML.Excel
Imports edu.obrelia.zalbemex
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.multicorp.corrcase
Imports edu.obrelia.zalbemex.multicorp.factory
Imports Ionic.Zip

''' <summary>
''' The program's jobs through MulticorpRunner.run, the part of Main behind the licence check.
''' Results are read from the files the runs write (case archive, report, chart).
''' </summary>
Public Class AppTests
    ''' <summary>
    ''' All inputs and outputs go to one fixed folder under the user's temp path. Names are reused
    ''' from run to run, so a file may already exist from an earlier run; the tests that check a
    ''' file's presence or absence delete it first.
    ''' </summary>
    Private Shared ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "apptests")
    ''' <summary>
    ''' Set once new.fcorp has been written, so saved() runs the default case at most once per test
    ''' process and later calls only reread the archive.
    ''' </summary>
    Private Shared newSaved As Boolean

    ''' <summary>
    ''' Runs once, before the first use of any shared member. That covers the tests here and also
    ''' newCase called from CondensationTests, so the folder exists and the runner is initialized
    ''' before either is used.
    ''' </summary>
    Shared Sub New()
        Directory.CreateDirectory(Dir)
        MulticorpRunner.initialize()
    End Sub

    ''' <summary>A new case with default values, as the program makes one.</summary>
    Friend Shared Function newCase() As CorrosionCase
        Return CaseFactory.getCaseFactory().createModel()
    End Function

    Private Shared Function f(ByVal name As String) As String
        Return Path.Combine(Dir, name)
    End Function

    ''' <summary>
    ''' Runs the program with command-line arguments and requires exit code 0. A refused mode
    ''' returns 3 instead, as DisabledModeRefused checks.
    ''' </summary>
    Private Shared Sub ok(ParamArray args As String())
        Assert.Equal(0, MulticorpRunner.run(args))
    End Sub

    ''' <summary>The case file inside a case archive.</summary>
    Private Shared Function caseOf(ByVal archive As String) As XDocument
        ' The first entry whose name ends in .mcinput is extracted into memory and rewound before
        ' parsing. DTD processing is switched on because XmlReader otherwise refuses a document
        ' that carries a DOCTYPE.
        Using z = ZipFile.Read(f(archive)), s As New MemoryStream()
            z.Entries.First(Function(e) e.FileName.EndsWith(".mcinput")).Extract(s)
            s.Position = 0
            Return XDocument.Load(XmlReader.Create(s, New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Parse}))
        End Using
    End Function

    ''' <summary>A new case (default values) run and saved.</summary>
    Friend Shared Function saved() As XDocument
        ' Only the first call runs the default case. Every call still parses the archive again, so
        ' a caller may change the returned document without affecting later callers.
        If Not newSaved Then ok("-o", f("new.fcorp"))
        newSaved = True
        Return caseOf("new.fcorp")
    End Function

    ''' <summary>
    ''' Takes the first Model whose name attribute matches, then the first Parameter anywhere below
    ''' it with the given name. First throws if either is missing, which fails the test.
    ''' </summary>
    Friend Shared Function p(ByVal doc As XDocument, ByVal model As String, ByVal name As String) As XElement
        Return doc.Descendants("Model").First(Function(m) m.@name = model).Descendants("Parameter").First(Function(e) e.@name = name)
    End Function

    ''' <summary>
    ''' Parses currentValue with the invariant culture, so it fits only files written with decimal
    ''' points; the German test parses its values with de-DE instead.
    ''' </summary>
    Private Shared Function v(ByVal doc As XDocument, ByVal model As String, ByVal name As String) As Double
        Return Double.Parse(p(doc, model, name).@currentValue, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Sets case parameters (name, value, ...) and writes the case file.</summary>
    Friend Shared Function caseFile(ByVal doc As XDocument, ByVal name As String, ParamArray sets As String()) As String
        ' sets holds name/value pairs: index i is a CorrosionCase parameter name and i+1 its
        ' value. A parameter that has currentSelection gets the value as its selection index, and
        ' any other gets it as currentValue; ("Flow Type", "3") sets selection 3. An odd count
        ' throws on i+1.
        For i = 0 To sets.Length - 1 Step 2
            Dim e = p(doc, "CorrosionCase", sets(i))
            e.SetAttributeValue(If(e.@currentSelection Is Nothing, "currentValue", "currentSelection"), sets(i + 1))
        Next
        ' The caller's document is changed in place and saved as a loose case file, which the
        ' runner then opens with -f.
        doc.Save(f(name))
        Return f(name)
    End Function

    <Fact>
    Public Sub NewCaseGivesReport()
        ok("-o", f("new.xlsx"))
        Using book As New XLWorkbook(f("new.xlsx"))
            Dim sheet = book.Worksheet(1), sim = book.Worksheet("SIM DATA")
            ' Under the report head, the case's own parameters (name, value), then its models'.
            Assert.Equal({"CorrosionCase", "Corrosion Type", "BLC", "Temperature", "25"},
                         {sheet.Cell(5, 1), sheet.Cell(6, 2), sheet.Cell(6, 3), sheet.Cell(10, 2), sheet.Cell(10, 3)}.Select(Function(c) c.GetString()))
            ' The rate is found by its label, not its position: the first used cell reading
            ' "Corrosion Rate", then the cell to its right, parsed with the invariant culture.
            Dim rate = sheet.CellsUsed().First(Function(c) c.GetString() = "Corrosion Rate").CellRight()
            Assert.InRange(Double.Parse(rate.GetString(), CultureInfo.InvariantCulture), 0.1, 10)
            ' The polarisation curves of the steady-state model, side by side: 600 potentials.
            Assert.Equal(NameList.STEADYSTATE_OPTION_NODE_NET_ANODIC_CURVE, sim.Cell(1, 22).GetString())
            ' More than 600 used rows means the 600 potentials plus the header row that holds the
            ' curve names.
            Assert.True(sim.LastRowUsed().RowNumber() > 600)
        End Using
    End Sub

    <Fact>
    Public Sub SavedCaseReopenedWithOtherTemperature()
        ' saved() returns a fresh copy. Only Temperature is changed on it, so its steady-state
        ' Corrosion Rate is still the 25 C result compared at the end.
        Dim doc = saved()
        p(doc, "CorrosionCase", "Temperature").@currentValue = "60"
        ' Only the .mcinput entry is replaced with the edited XML. The other entries are carried
        ' into hot.fcorp, and new.fcorp stays as it was because Save writes to another path.
        Using z = ZipFile.Read(f("new.fcorp"))
            z.UpdateEntry(z.Entries.First(Function(e) e.FileName.EndsWith(".mcinput")).FileName, doc.ToString())
            z.Save(f("hot.fcorp"))
        End Using
        ok("-f", f("hot.fcorp"), "-o", f("hot2.fcorp"))
        Dim hot = caseOf("hot2.fcorp")
        Assert.Equal(60.0, v(hot, "CorrosionCase", "Temperature"))
        ' At 60 C the rate must be more than 1.3 times the 25 C rate; a baseline of 1.0 needs more
        ' than 1.3.
        Assert.True(v(hot, "SteadyStateModel", "Corrosion Rate") > 1.3 * v(doc, "SteadyStateModel", "Corrosion Rate"))
    End Sub

    <Fact>
    Public Sub TransientRunSavedAndReopened()
        ' -m picks the mode by its option text. The saved archive then holds the transient model
        ' under the name FreecorpModel.
        ok("-m", "Transient Model", "-o", f("tr.fcorp"))
        ' Reopened, the case keeps its own (transient) model, not the new case's steady-state one.
        ok("-f", f("tr.fcorp"), "-o", f("tr2.fcorp"))
        Dim doc = caseOf("tr2.fcorp")
        Dim hours = v(doc, "FreecorpModel", "Simulation Duration")
        ' The run must have reached its set duration: the current time lies between the duration
        ' and 10% above it, so 10 to 11 for a duration of 10.
        Assert.InRange(v(doc, "FreecorpModel", "Current Simulation Time"), hours, hours * 1.1)
        Assert.InRange(v(doc, "FreecorpModel", "Corrosion Rate"), 0.1, 10)
        Assert.DoesNotContain(doc.Descendants("Model"), Function(m) m.@name = "SteadyStateModel")
    End Sub

    <Fact>
    Public Sub TopOfLineCaseGivesCondensation()
        ' Corrosion type 2 and flow type 3 are selection indexes written through caseFile, the
        ' same top-of-line, gas-water case that CondensationTests builds.
        ok("-f", caseFile(saved(), "tlc.mcinput", "Corrosion Type", "2", "Flow Type", "3", "Total Pressure", "10", "Temperature", "60"), "-o", f("tlc.fcorp"))
        Dim doc = caseOf("tlc.fcorp")
        Assert.Contains(doc.Descendants("Model"), Function(m) m.@name = "GasLiquidFlow")
        ' The bounds are half a degree inside the 60 C gas temperature and above 10, so the
        ' interface must be cooler than the gas.
        Assert.InRange(v(doc, "CondensationModel", "Interface Temperature"), 10.5, 59.5)
        Assert.True(v(doc, "CondensationModel", "Water Condensation Rate") > 0)
        ' The regime is stored as its option text, and that text must be one of the listed regime
        ' options.
        Assert.Contains(p(doc, "CondensationModel", NameList.CONDENSATION_REGIME).@currentValue, NameList.CONDENSATION_REGIME_OPTIONS)
        ' The largest droplet is of the capillary length of water, about a millimetre.
        Assert.InRange(v(doc, "CondensationModel", NameList.MAX_DROPLET), 0.0002, 0.005)
    End Sub

    <Fact>
    Public Sub OilWaterAndGasOilWaterFlows()
        ' Each entry packs the flow-type index and the name of the model it adds, split at the
        ' space. "2 LiquidLiquidFlow" gives index 2 and the model LiquidLiquidFlow, which names
        ' both the files and the model that is looked up.
        For Each t In {"2 LiquidLiquidFlow", "4 ThreePhaseFlow"}
            Dim flow = t.Split(" "c)
            ok("-f", caseFile(saved(), flow(1) & ".mcinput", "Flow Type", flow(0), "Total Pressure", "10"), "-o", f(flow(1) & ".fcorp"))
            Dim doc = caseOf(flow(1) & ".fcorp")
            Assert.EndsWith("Flow", p(doc, flow(1), "Flow Pattern").@currentValue)
            Assert.InRange(v(doc, "SteadyStateModel", "Corrosion Rate"), 0.1, 10)
        Next
    End Sub

    ''' <summary>The text right of a name in a report sheet.</summary>
    Private Shared Function reportValue(ByVal sheet As IXLWorksheet, ByVal name As String) As IXLCell
        ' Takes the first used cell whose text is exactly the name, so a label that appears twice
        ' gives its first occurrence.
        Return sheet.CellsUsed().First(Function(c) c.GetString() = name).CellRight()
    End Function

    <Fact>
    Public Sub GasWaterCaseGivesReport()
        ok("-f", caseFile(saved(), "gwr.mcinput", "Flow Type", "3", "Total Pressure", "10"), "-o", f("gw.xlsx"))
        Using book As New XLWorkbook(f("gw.xlsx"))
            Dim sheet = book.Worksheet(1)
            Assert.EndsWith("Flow", reportValue(sheet, "Flow Pattern").GetString())
            ' The deposition rate the flow model leaves undefined shows as Excel's #NUM!.
            Assert.Equal(XLError.NumberInvalid, reportValue(sheet, "Rate of Droplet Deposition").Value.GetError())
        End Using
    End Sub

    <Fact>
    Public Sub TopOfLineCaseGivesReport()
        ok("-f", caseFile(saved(), "tlcr.mcinput", "Corrosion Type", "2", "Flow Type", "3", "Total Pressure", "10", "Temperature", "50"), "-o", f("tlc.xlsx"))
        Using book As New XLWorkbook(f("tlc.xlsx"))
            ' No corrosion model, so no result sheet.
            Assert.Equal(1, book.Worksheets.Count)
            ' The gas is at 50 C here, so the interface must be at least half a degree cooler and
            ' above 10.5.
            Assert.InRange(Double.Parse(reportValue(book.Worksheet(1), "Interface Temperature").GetString(), CultureInfo.InvariantCulture), 10.5, 49.5)
        End Using
    End Sub

    <Fact>
    Public Sub CaseWrittenUnderGermanIsReadInGerman()
        ' The new case as a German machine writes it: language de-DE, decimal commas.
        Dim de = New CultureInfo("de-DE"), doc = saved()
        ' Only the first Model's language attribute is changed. Numeric values are then rewritten
        ' in German form; for example, 4.5E-05 becomes 4,5E-05. Option selections are stored in
        ' currentSelection and are left alone.
        doc.Descendants("Model").First().@language = de.Name
        Dim number As Double
        For Each e In doc.Descendants("Parameter")
            If Double.TryParse(e.@currentValue, NumberStyles.Float, CultureInfo.InvariantCulture, number) Then e.@currentValue = number.ToString(de)
        Next
        ' The case-language parameter is set to the index of de-DE within the language options, so
        ' the selection agrees with the language attribute.
        ok("-f", caseFile(doc, "de.mcinput", NameList.CASE_LANGUAGE, Array.IndexOf(NameList.LANGUAGE_OPTIONS, de.Name).ToString()), "-o", f("de.fcorp"))
        ' The same default case, run unchanged, gives the English reference rate, which is
        ' compared to 9 decimal places.
        ok("-f", caseFile(saved(), "en.mcinput"), "-o", f("en.fcorp"))
        ' Saved again in the case's own language, and with the values of the English case.
        Dim again = caseOf("de.fcorp")
        Assert.Equal(de.Name, again.Descendants("Model").First().@language)
        Assert.Equal(4.5E-05, Double.Parse(p(again, "FreeFlowModel", "Pipe Roughness").@currentValue, de))
        Assert.Equal(v(caseOf("en.fcorp"), "SteadyStateModel", "Corrosion Rate"), Double.Parse(p(again, "SteadyStateModel", "Corrosion Rate").@currentValue, de), 9)
    End Sub

    <Fact>
    Public Sub OlderCaseFileIsConverted()
        ok("-f", caseFile(saved(), "gw.mcinput", "Flow Type", "3", "Total Pressure", "10"), "-o", f("gw.fcorp"))
        ' As 5.3.2 wrote it: the flow model under the name "FlowModel".
        Dim old = caseOf("gw.fcorp")
        ' The version comment is replaced with 5.3.2, so the file counts as older than the build.
        ' The renamed model and its velocity of 3 must come through under GasLiquidFlow.
        old.Nodes.OfType(Of XComment).First().Value = vbLf & "Multicorp Xml Input File" & vbLf & "5.3.2" & vbLf
        old.Descendants("Model").First(Function(m) m.@name = "GasLiquidFlow").@name = "FlowModel"
        p(old, "FlowModel", "Superficial Gas Velocity").@currentValue = "3"
        ok("-f", caseFile(old, "old.mcinput"), "-o", f("old.fcorp"))
        Dim doc = caseOf("old.fcorp")
        Assert.Equal(3.0, v(doc, "GasLiquidFlow", "Superficial Gas Velocity"))
        ' After conversion, the leading comment of the saved case carries the current build
        ' version.
        Assert.Contains(New ModelingVersion().BuildVersion, doc.Nodes.OfType(Of XComment).First().Value)
    End Sub

    <Fact>
    Public Sub OnlyOlderVersionsAreConverted()
        For Each ver In {New ModelingVersion().BuildVersion, "5.5.1"}
            ' A minimal file with only a version comment and one option parameter set to 0.
            ' convertfile reads the original and writes into the copy.
            Dim doc = XDocument.Parse("<!--" & vbLf & "Multicorp Xml Input File" & vbLf & ver & vbLf & "--><MulticorpInput><Parameter name=""Run Multiflash"" currentSelection=""0""/></MulticorpInput>")
            Dim conv As New XDocument(doc)
            CaseFactory.getCaseFactory().convertfile(doc, conv)
            ' Only 5.5.1 has Run Multiflash turned to 1. A file at the current build version keeps
            ' 0.
            Assert.Equal(If(ver = "5.5.1", "1", "0"), conv.Descendants("Parameter").First().@currentSelection)
        Next
    End Sub

    <Fact>
    Public Sub PourbaixAndSliceCharts()
        For Each mode In {"pourbaix", "slice"}
            ' Deleted first, so the bitmap that is checked was written by this run and not left
            ' from an earlier one.
            File.Delete(f(mode & ".png"))
            ok("-m", mode, "-o", f(mode & ".png"))
            Using img As New Bitmap(f(mode & ".png"))
                Assert.True(img.Width > 500)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub DisabledModeRefused()
        ' Standard error is captured so the refusal message can be checked. Finally restores it
        ' even if run throws.
        Dim out As New StringWriter(), keep = Console.Error
        Console.SetError(out)
        Try
            File.Delete(f("line.xlsx"))
            ' ok cannot be used here because it requires exit code 0, and a mode the program
            ' rejects returns 3.
            Assert.Equal(3, MulticorpRunner.run({"-m", "Line Run", "-o", f("line.xlsx")}))
        Finally
            Console.SetError(keep)
        End Try
        ' The file was deleted before the run, so its absence shows that the refused run wrote
        ' nothing.
        Assert.False(File.Exists(f("line.xlsx")))
        Assert.Contains("Line Run is not a valid option", out.ToString())
    End Sub
End Class
