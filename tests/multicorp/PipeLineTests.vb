Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.multicorp.linetopography
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' Each test starts from the line of a new case and checks section editing, geometry derivation or
''' import through the line's public calls.
''' </summary>
Public Class PipeLineTests

    ''' <summary>The line of a new case, as its PipeLineFactory made it: one default section.</summary>
    Private Shared Function newLine() As PipeLine
        ' Every call makes a new case, so edits in one test never reach another.
        Return AppTests.newCase().getModel(NameList.MODEL_TYPE_PIPELINE)
    End Function

    Private Shared Function value(s As PipeSection, name As String) As Double
        Return s.getParameter(name).getDoubleValue()
    End Function

    <Fact>
    Public Sub SectionsAreAddedRenamedRemovedAndKeepTheirGeometry()
        Dim line = newLine()
        ' After this call the line holds "Section 0" and the new "Section 1".
        line.addSection()
        Assert.Equal(2, line.getAllSections().Length)
        ' Renaming changes only DisplayName: the section is still found under its model name
        ' "Section 1".
        line.changeSectionName("Section 1", "Riser")
        Dim s0 = line.getSection(0), s1 = line.getSection("Section 1")
        Assert.Equal("Riser", s1.DisplayName)
        ' 100 m at 30 degrees ends at (86.6, 50); the next section starts there.
        s0.getParameter(NameList.SECTION_INCLINATION).setValue(30.0, False)
        ' Inputs and outputs are set up before the calculation, which derives the end point. 100 x
        ' cos 30 = 86.603 and 100 x sin 30 = 50.
        s0.setInputsAndOutputs()
        s0.doCalculation()
        Assert.Equal(86.603, value(s0, NameList.END_X_PARAMETER), 3)
        Assert.Equal(50.0, value(s0, NameList.END_Y_PARAMETER), 6)
        ' Given by its end point, the riser gets its length and inclination.
        CType(s1.getParameter(NameList.SECTION_INPUT_TYPE), OptionParameter).setOption(1)
        s1.setInputsAndOutputs()
        s1.getParameter(NameList.END_X_PARAMETER).setValue(86.603, False)
        s1.getParameter(NameList.END_Y_PARAMETER).setValue(150.0, False)
        s1.doCalculation()
        Assert.Equal(100.0, value(s1, NameList.SECTION_LENGTH), 3)
        Assert.Equal(90.0, value(s1, NameList.SECTION_INCLINATION), 3)
        ' A moved end point gives the new length, which the step length follows.
        s1.getParameter(NameList.END_Y_PARAMETER).setValue(250.0, False)
        s1.doCalculation()
        Assert.Equal(200.0 / value(s1, NameList.PIPESECTION_NUMBER_STEP), value(s1, NameList.STEP_LENGTH), 3)
        line.removeSection(s1)
        line.removeSection(s0)
        ' After both sections are removed, the line is expected to still hold one section.
        Assert.Equal(1, line.getAllSections().Length)
    End Sub

    <Fact>
    Public Sub SectionsAreAddedBeforeAndAfterTheSelectedOne()
        Dim line = newLine()
        ' Names follow creation order, not position. With Section 0 selected, "after" inserts
        ' Section 2 behind it and "before" inserts Section 3 ahead of it, giving the order 3, 0,
        ' 2, 1.
        line.addSection()
        line.setSelectedPipeSection("Section 0")
        line.addSectionAfter()
        line.addSectionBefore()
        Assert.Equal({"Section 3", "Section 0", "Section 2", "Section 1"}, line.getAllSections().Select(Function(s) s.ModelName).ToArray())
    End Sub

    ''' <summary>
    ''' Three section rows. Bend has the non-numeric inclination "steep" and Topside has the
    ''' environment "Space"; a backslash separates the insulation layers of one section.
    ''' </summary>
    Private Shared ReadOnly rows()() As String = {
        New String() {"Flowline", "Length and Inclination", "0", "1000", "20", "", "", "0.2", "45", "0.012", "45", "Sea", "5", "0.5", "50", "1", "1.5", "Coating\Concrete", "0.005\0.05", "0.3\1.5"},
        New String() {"Bend", "Length and Inclination", "steep", "50", "5", "", "", "0.2", "45", "0.012", "45", "Sea", "5", "0.5", "50", "1", "1.5", "Coating", "0.005", "0.3"},
        New String() {"Topside", "Coordinates", "", "", "10", "1100", "200", "0.15", "30", "0.01", "45", "Space", "15", "3", "0", "0", "1", "Coating", "0.005", "0.3"}}

    Private Shared Sub checkImport(line As PipeLine, errors As List(Of String))
        Assert.Equal({"Flowline", "Bend", "Topside"}, line.getAllSections().Select(Function(s) s.DisplayName).ToArray())
        Dim flowline As PipeSection = line.getSection(0)
        Assert.Equal(1000.0, value(flowline, NameList.SECTION_LENGTH))
        ' The row's roughness of 45 comes back as 0.000045, a factor of 1E-6.
        Assert.Equal(0.000045, value(flowline, NameList.PIPE_ROUGHNESS), 12)
        Assert.Equal(0.5, value(flowline, NameList.BURIAL_RATIO))
        Dim insulation = CType(flowline.getParamGroup(NameList.INSULATION), ParamTable)
        ' "0.005\0.05" gives two insulation rows, and the last row has a thickness of 0.05.
        Assert.Equal(2, insulation.getNumberOfRow())
        Assert.Equal(0.05, insulation.getLastRow().getParameter(NameList.INSULATION_THICKNESS).getDoubleValue())
        ' Topside is given by coordinates, so its end x is taken directly from the row.
        Assert.Equal(1100.0, value(line.getSection(2), NameList.END_X_PARAMETER))
        Assert.Equal("Sea", flowline.getParameter(NameList.ENVIRONMENT_TYPE).getStringValue())
        ' All three rows still become sections, but each bad row adds one error that names its
        ' offending value in quotes.
        Assert.Equal(2, errors.Count)
        Assert.Contains("""Bend""", errors(0))
        Assert.Contains("""Space""", errors(1))
    End Sub

    <Fact>
    Public Sub SectionsAreImportedFromCsvWithBadRowsReported()
        Dim f As String = Path.GetTempFileName()
        ' A comment line starting with # comes before the comma-joined rows.
        File.WriteAllLines(f, {"# name, input type, ..."}.Concat(rows.Select(Function(r) String.Join(",", r))))
        Dim line = newLine(), errors As New List(Of String)
        line.ImportCSV(f, errors, True)
        checkImport(line, errors)
    End Sub

    <Fact>
    Public Sub SectionsAreImportedFromXls()
        Dim f As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".xlsx")
        Dim book = New Excel.Application().Workbooks.Add()
        Dim sheet As Excel.Worksheet = book.Sheets(1)
        ' Two header rows come first, so data starts at sheet row 3. Excel cells are 1-based,
        ' hence r + 3 and c + 1.
        sheet.Cells(1, 1).Value = "Line" : sheet.Cells(2, 1).Value = "Name"
        For r = 0 To rows.Length - 1
            For c = 0 To rows(r).Length - 1
                sheet.Cells(r + 3, c + 1).Value = rows(r)(c)
            Next
        Next
        book.SaveAs(f)
        Dim line = newLine(), errors As New List(Of String)
        line.ImportXLS(f, errors, True)
        ' The same checks as the CSV import, so both formats must give identical sections and
        ' errors.
        checkImport(line, errors)
    End Sub
End Class
