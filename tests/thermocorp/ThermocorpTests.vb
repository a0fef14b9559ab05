Imports edu.obrelia.zalbemex
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.multicorp.thermocorp
Imports edu.obrelia.zalbemex.util.units

Public Class ThermocorpTests
    ' The chart model of a new case, as the program makes it (0 Pourbaix, 1 slice).
    Private Shared Function Make(ByVal chart As Integer) As PourbaixModel
        Return ThermocorpFactory.getThermocorpFactory().createModel(AppTests.newCase(), chart)
    End Function

    Private Shared Function Run(ByVal m As PourbaixModel, ByVal png As String) As HashSet(Of String)
        Dim view As New ThermocorpChartView(m, Path.Combine(Path.GetTempPath(), png))
        m.doCalculation()
        Assert.Equal(400, m.mSeriesList.Count)
        ' Every point is coloured by a species of the legend.
        Dim colours = m.getLegends().Select(Function(s) s.SpeciesColor.ToArgb()).ToList()
        Assert.All(m.mSeriesList.SelectMany(Function(s) s.Points), Sub(p) Assert.Contains(p.MarkerColor.ToArgb(), colours))
        Return New HashSet(Of String)(m.getLegends().Select(Function(s) s.SpeciesName))
    End Function

    ' Potential at pH 2 (column 342) where iron (crimson) starts, from the top.
    Private Shared Function IronEdge(ByVal m As PourbaixModel) As Double
        Return m.mSeriesList.Select(Function(s) s.Points(342)).First(Function(p) p.MarkerColor = Color.Crimson).YValues(0)
    End Function

    <Fact>
    Public Sub PourbaixOfCo2WaterAtTwoTemperatures()
        Dim edges As New List(Of Double)
        For Each fahrenheit In {77.0, 176.0} ' 25 and 80 °C, entered in °F
            Dim m = Make(0)
            Dim t = CType(m.getParameter("Temperature"), Parameter)
            t.CurrentUnitIndex = Array.IndexOf(t.getParameterUnits(), Unit.FAHRENHEIT)
            t.setValue(fahrenheit, Unit.FAHRENHEIT, False)
            Dim species = Run(m, "pourbaix.png")
            Assert.Contains("FeCO3", species)
            Assert.Contains("Fe2+", species)
            edges.Add(IronEdge(m))
        Next
        ' Fe / Fe2+ with 1 ppm(w) Fe2+ (1.79e-5 M) at 25 °C: -0.474 V + RT/2F ln(1.79e-5) = -0.615 V.
        Assert.InRange(edges(0), -0.622, -0.61)
        ' Hotter, the line falls (about 25 mV at 80 °C).
        Assert.True(edges(1) < edges(0) - 0.015, String.Join(" ", edges))

        ' No CO2: no siderite; the chart image holds the colours of the species.
        Dim noCo2 = Make(0)
        noCo2.getParameter(NameList.CO2_GAS_CONTENT_THERMOCORP).setValue(0.0, False)
        Dim found = Run(noCo2, "pourbaix-noco2.png")
        Assert.DoesNotContain("FeCO3", found)
        Assert.Contains("Fe", found)
        Using img As New Bitmap(Path.Combine(Path.GetTempPath(), "pourbaix-noco2.png"))
            Dim seen As New HashSet(Of Integer)
            For x = 0 To img.Width - 1 Step 5
                For y = 0 To img.Height - 1 Step 5
                    seen.Add(img.GetPixel(x, y).ToArgb())
                Next
            Next
            For Each s In noCo2.getLegends()
                Assert.Contains(s.SpeciesColor.ToArgb(), seen)
            Next
        End Using

        ' No Fe2+ at all: a zero becomes 1e-20 (not ln 0, which would leave Fe2+ alone everywhere).
        Dim noFe = Make(0)
        noFe.getParameter(NameList.FE2PLUS).setValue(0.0, False)
        Assert.Contains("Fe203", Run(noFe, "pourbaix-nofe.png"))
    End Sub

    ''' <summary>A Pourbaix chart through the run from a saved case holding the given PourbaixModel element.</summary>
    Private Shared Function ChartOfCase(ByVal name As String, ByVal model As String) As String
        Dim doc = AppTests.saved()
        If model IsNot Nothing Then doc.Descendants("Model").First().AddFirst(XElement.Parse(model))
        Dim file = AppTests.caseFile(doc, name & ".mcinput")
        Assert.Equal(0, MulticorpRunner.run({"-f", file, "-m", "pourbaix", "-o", Path.ChangeExtension(file, ".png")}))
        Return Path.ChangeExtension(file, ".png")
    End Function

    ' The top of iron (crimson) at pH 2 in a chart image, in pixel rows.
    Private Shared Function IronRow(ByVal png As String) As Integer
        Using img As New Bitmap(png)
            Return Enumerable.Range(0, img.Height).First(Function(y) img.GetPixel(150, y).ToArgb() = Color.Crimson.ToArgb())
        End Using
    End Function

    <Fact>
    Public Sub PourbaixChartFromCaseFile()
        Dim element = "<Model name=""PourbaixModel""><Parameter name=""Temperature"" currentValue=""{0}"" unitIndex=""0"" /><Parameter name=""Fe2+"" currentValue=""{1}"" unitIndex=""0"" /></Model>"
        Dim plain = ChartOfCase("chart-plain", Nothing)
        ' Fe2+ 100 ppm(w) lifts the Fe / Fe2+ line by RT/2F ln 100 = 59 mV: 15 rows of the 2 V in 500.
        Assert.InRange(IronRow(plain) - IronRow(ChartOfCase("chart-fe", String.Format(element, 25, 100))), 13, 17)
        Assert.NotEqual(File.ReadAllBytes(plain), File.ReadAllBytes(ChartOfCase("chart-hot", String.Format(element, 90, 1))))
    End Sub

    <Fact>
    Public Sub SliceOverH2SAndPh()
        Dim m = Make(1)
        CType(m.getParameter(NameList.X_AXIS_PARAMETER), OptionParameter).setValue(Array.IndexOf(NameList.SLICE_PARAMETERS, NameList.H2S_GAS_CONTENT), False)
        CType(m.getParameter(NameList.Y_AXIS_PARAMETER), OptionParameter).setValue(Array.IndexOf(NameList.SLICE_PARAMETERS, NameList.PH), False)
        m.getParameter(NameList.PYRRHOTITE).setValue(CheckState.Checked, False)
        ' The fixed H2S content stays 0: on an axis, H2S counts by its axis values.
        Dim species = Run(m, "slice.png")
        Assert.Contains("Pyrrhotite", species)
        Assert.Contains("Fe2+", species)
        Assert.Equal(NameList.H2S_GAS_CONTENT, m.getXAxisLabel())
        Dim pts = m.mSeriesList.SelectMany(Function(s) s.Points).ToList()
        Assert.Equal(m.getXAxisMin(), pts.Min(Function(p) p.XValue), 9)
        Assert.Equal(m.getYAxisMax(), pts.Max(Function(p) p.YValues(0)), 9)
    End Sub
End Class
