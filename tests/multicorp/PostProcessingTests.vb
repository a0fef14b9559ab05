Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.multicorp.postprocessing
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' Each test writes a small output file in one result format, loads it into the matching result
''' type and checks the series that come back.
''' </summary>
Public Class PostProcessingTests

    Private Shared Function sheet() As Excel.Worksheet
        ' Each call starts a new Excel instance and returns sheet 1 of a new workbook.
        Return New Excel.Application().Workbooks.Add().Sheets(1)
    End Function

    <Fact>
    Public Sub SinglePointOutputFileIsRead()
        Dim result As New SinglePointModelResult(AppTests.newCase())
        ' The result is registered with the manager before its data is loaded.
        CorrosionResultManager.setCorrosionResult(result)
        Dim f As String = Path.GetTempFileName()
        ' Two loops of the 8-field format, two species on two layers (a concentration and a flux line each).
        File.WriteAllLines(f, {"#Species Names", "Fe2+,H+", "#Layers", "0,0.00001",
            "#Loop", "1440,1.5,0.2,3,0,1E-09,0,30", "1,0.9", "5.5,6", "0.001,0.002", "1E-06,2E-06", "1E-05,1E-06", "3E-06,4E-06",
            "#Loop", "2880,1.2,0.3,4,0,2E-09,0,30", "1,0.8", "5.6,6.1", "0.001,0.003", "1E-06,2E-06", "1E-05,1E-06", "3E-06,4E-06"})
        result.doLoadData(f)
        Assert.Equal(2, result.getNumOfLoops())
        Assert.Equal(2, result.getNumOfLayers())
        ' Time in days against corrosion rate; concentrations come back in ppm (mol/L * M * 1000).
        Assert.Equal(New Object() {1.0, 2.0}, result.getCorrosionRate().getXValues().ToArray())
        Assert.Equal(New Object() {1.5, 1.2}, result.getCorrosionRate().getYValues().ToArray())
        ' Loop index 1 is the second loop, whose pH line "5.6,6.1" gives 6.1 on layer 1.
        Assert.Equal(6.1, result.getLoopResult(1).PHValue(1))
        ' The second loop's Fe2+ concentration on layer 1 is 0.003. The expected 168 = 0.003 x 56
        ' x 1000, which puts M at 56.
        Assert.Equal(168.0, CDbl(result.getConcentrationOnLayer(1, "Fe2+").getYValues()(1)), 6)
    End Sub

    <Fact>
    Public Sub LineRunOutputFileIsRead()
        Dim result As New LineModelResult(AppTests.newCase())
        CorrosionResultManager.setCorrosionResult(result)
        Dim f As String = Path.GetTempFileName()
        ' The de-DE culture makes "1,5" read as 1.5, and fields are separated by semicolons.
        File.WriteAllLines(f, {"#Culture", "de-DE", "#",
            NameList.SECTION_NAME & ";" & NameList.SECTION_POINT & ";" & NameList.SECTION_LENGTH & ";" & NameList.CORROSION_RATE & ";" & NameList.FLOW_PATTERN,
            "Section 0;0;0;1,5;Stratified", "Section 0;1;100;2,25;Slug"})
        result.doLoadData(f)
        Assert.Equal(2, result.getLineRunData().Count)
        ' Corrosion rate is plotted against section length, one point per row.
        Assert.Equal(New Object() {1.5, 2.25}, result.getSeries(NameList.SECTION_LENGTH, NameList.CORROSION_RATE).getYValues().ToArray())
        Assert.Equal("Slug", result.getFlowPatterns()(1))
    End Sub

    <Fact>
    Public Sub ParametricOutputFileIsRead()
        Dim result As New MultiplexModelResult(AppTests.newCase())
        CorrosionResultManager.setCorrosionResult(result)
        Dim f As String = Path.GetTempFileName()
        ' The rows (1, 12) and (11, 2) join to the same text without a separator.
        File.WriteAllLines(f, {"#Culture", "en-US", "#", NameList.TEMPERATURE & "{1/11}," & NameList.TOTAL_PRESSURE & "{2/12}," & NameList.CORROSION_RATE,
            "1,2,1.5", "11,2,2.5", "1,12,3.5", "11,12,4.5"})
        ' The braces in the header list each input's values.
        result.doLoadData(f)
        Dim sets = result.getDataSet({NameList.TEMPERATURE, NameList.TOTAL_PRESSURE})
        ' The sets split by pressure: set 0 holds pressure 2 at temperatures 1 and 11 (1.5 and
        ' 2.5), and set 1 holds pressure 12 (3.5 and 4.5).
        Assert.Equal(New Object() {1.5, 2.5}, sets(0).getYValues().ToArray())
        Assert.Equal(New Object() {3.5, 4.5}, sets(1).getYValues().ToArray())
    End Sub

    <Fact>
    Public Sub TransientResultGoesToSeriesAndSheet()
        Dim result As New FreePostProcessingResult(AppTests.newCase())
        result.setSpecies({"Fe2+"})
        Dim rows As New ArrayList
        For Each t In {60.0, 120.0}
            ' The rate is t / 60, so 60 and 120 give 1.0 and 2.0. Each loop carries three layers.
            rows.Add(New LoopResult With {.Simulation_Time = t, .Corrosion_Rate = t / 60, .PHValue = {5, 5.5, 6}, .Porosity = {1, 1, 1},
                                          .Species_Concentration = {New Double() {0.1, 0.2, 0.3}}})
        Next
        result.setData(rows)
        Assert.Equal(New Object() {1.0, 2.0}, result.getCorrosionRate().getYValues().ToArray())
        Dim ws = sheet()
        ' Written from cell (1, 1), the second loop lands on row 5 with its time in column 1. Its
        ' last pH (6) is in column 5, the species name heads column 9, and its last Fe2+ value
        ' (0.3) is in column 11.
        result.writeInExcel(ws, 1, 1)
        Assert.Equal("Fe2+", CStr(ws.Cells(1, 9).Value))
        Assert.Equal(120.0, CDbl(ws.Cells(5, 1).Value))
        Assert.Equal(6.0, CDbl(ws.Cells(5, 5).Value))
        Assert.Equal(0.3, CDbl(ws.Cells(5, 11).Value))
    End Sub
End Class
