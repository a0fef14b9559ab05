' Models a pipeline as a set of pipe sections stored as parameter groups in the pipeline
' control-panel table. Callers can build that set by hand, by copying a section, or by importing
' rows from a comma-separated file or the first sheet of an Excel workbook; every imported row
' goes through createSection. Adding, copying and removing sections mark the model modified, clear
' the calculation flag and notify pipeline change listeners, and that notification refreshes the
' model state. Calculation runs each section in turn and then the case's corrosion model. A walk
' along the line keeps its place in currentRunSection: resetPipeLine sets it to zero,
' getNextSection advances it, and getCurrentLength and isLastSection read it.
Imports System.Math

Imports edu.obrelia.zalbemex.modeling
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.modeling.controller
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.observer
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.util
Imports edu.obrelia.zalbemex.util.plot
Imports edu.obrelia.zalbemex.util.units

Namespace linetopography

    ''' <summary>
    ''' 
    ''' Outputs: none
    ''' Inputs: PipeSection
    ''' Assumptions: PipeLine contains 1+ PipeSections
    ''' 
    ''' </summary>
    <Serializable> _
    Partial Public Class PipeLine
        Inherits AbstractPipeline

        ''' <summary>
        ''' The section that the selection-based actions work on: insulation add and remove,
        ''' copySelectedSection, addSectionBefore, addSectionAfter and removeSelectedSection. It is
        ''' set by setSelectedPipeSection and stays Nothing until then.
        ''' </summary>
        Private mSelectedSection As PipeSection

        ''' <summary>
        ''' Index for name 
        ''' </summary>
        Private currentNameIndex As Integer = 0
        ''' <summary>
        ''' Position, in the array from getAllSections, of the section that a run is currently on.
        ''' resetPipeLine sets it to 0, getNextSection advances it, and getCurrentLength and
        ''' isLastSection read it.
        ''' </summary>
        Private currentRunSection As Integer = 0

        ''' <summary>
        ''' Flag indicates if section 1 (i.e., default section) has already been added. 
        ''' 
        ''' NOTE: The user may reset process from GUI. We are only allowed to delete the first section 
        ''' during an import operation even though section 1 exists and no other section exists.
        ''' 
        ''' </summary>
        Private section1Added As Boolean = False

        ''' <summary>
        ''' Attaches the model to the given case under the pipeline model name, then works out the
        ''' initial state straight away.
        ''' </summary>
        Public Sub New(ByRef cc As AbstractCase)
            MyBase.New(cc, NameList.MODEL_NAME_PIPELINE)
            identifyState()
        End Sub

        ''' <summary>
        ''' Only sets the model and display names and attaches no case; newClone uses this form and
        ''' then attaches a case itself.
        ''' </summary>
        Public Sub New()
            MyBase.mModelName = NameList.MODEL_NAME_PIPELINE
            MyBase.mDisplayName = NameList.MODEL_TYPE_PIPELINE
        End Sub

        ''' <summary>
        ''' Both flags must be set: input counts as complete when at least one section exists (see
        ''' updateState), and the calculation must have succeeded.
        ''' </summary>
        Public Overrides Function areSubProcsDone() As Boolean
            Return MyBase.mIsInputCompleted And MyBase.mIsCalculationDone
        End Function

        ''' <summary>
        ''' The pipeline has no preprocessing step, so this check always passes.
        ''' </summary>
        Public Overrides Function arePreprocsDone() As Boolean
            Return True
        End Function

        Public Overrides Function getModelType() As String
            Return NameList.MODEL_TYPE_PIPELINE
        End Function

        Public Overrides Function getPlotTitle() As String
            Return NameList.TABNAME_PIPELINE
        End Function

        Public Overrides Function getPlotXAxisName() As String
            Return "Length / (m)"
        End Function

        ''' <summary>
        ''' The table is keyed by section model name, such as "Section 2"; genSectionName,
        ''' removeSection, copySection and the lookups by name all use it.
        ''' </summary>
        Public Overrides Function getSectionTable() As System.Collections.Hashtable
            Return getParamGroup(NameList.PIPELINE_CONTROL_PANEL).getParamGroupTable
        End Function

        Public Overrides Function getPlotYAxisName() As String
            Return "Elevation / (m)"
        End Function

        ''' <summary>
        ''' Both axis parameters come from the first section's start point, while the plotted data
        ''' itself covers every section through getPlotSeries.
        ''' </summary>
        Public Overrides Function getPlotXAxisParam() As param.AbstractParameter
            Return getSection(0).getParameter(NameList.START_X_PARAMETER)
        End Function

        Public Overrides Function getPlotYAxisParam() As param.AbstractParameter
            Return getSection(0).getParameter(NameList.START_Y_PARAMETER)
        End Function


        ''' <summary>
        ''' Get the series of pipe sections for plotting
        ''' 
        ''' </summary>
        Public Overrides Function getPlotSeries() As System.Collections.ArrayList

            ' Each section becomes its own series. If reading any section fails, the error is
            ' traced and the series built up to that point are returned, so the plot can be
            ' partial.
            Dim allSeries As ArrayList = New ArrayList

            Try

                Dim pv1 As ArrayList
                Dim x1 As Double
                Dim y1 As Double
                Dim x2 As Double
                Dim y2 As Double
                Dim section As PipeSection

                For Each section In getAllSections()

                    ' Points are read from the Start Point and End Point groups of the section, so
                    ' each section plots as one straight segment labelled with its display name.
                    pv1 = New ArrayList

                    ' The starting point
                    x1 = section.getParameter("Start Point", NameList.START_X_PARAMETER).getDoubleValue
                    y1 = section.getParameter("Start Point", NameList.START_Y_PARAMETER).getDoubleValue
                    pv1.Add(New Point2D(x1, y1))

                    ' The ending points
                    x2 = section.getParameter("End Point", NameList.END_X_PARAMETER).getDoubleValue
                    y2 = section.getParameter("End Point", NameList.END_Y_PARAMETER).getDoubleValue
                    pv1.Add(New Point2D(x2, y2))

                    ' Create a point series and set the line thickness to 4
                    Dim series As Series = New Series(pv1, section.DisplayName)
                    series.LineThickness = 4

                    allSeries.Add(series)

                Next

            Catch ex As Exception
                Trace.WriteLine("ERROR: Failed to get pipe section plot information!", TraceEventType.Error.ToString)
            End Try

            Return allSeries

        End Function


        ''' <summary>
        ''' Generate an unique neat section name by using the index count
        ''' 
        '''  -- Sections are added sequentially.
        '''  -- Pipeline has sections.
        ''' 
        ''' </summary>
        Public Overrides Function genSectionName() As String

            Try

                Dim compName As String

                ' A counter of 0 restarts numbering from the number of existing sections. For
                ' example, with "Section 0" and "Section 1" present it starts at 2 and returns
                ' "Section 2" if that key is free; otherwise it steps up until a free key is
                ' found. With an empty table the result is "Section 0" and the counter stays 0.
                ' The counter is not advanced after returning, so two calls with no section added
                ' in between give the same name.
                If currentNameIndex = 0 Then
                    currentNameIndex = getSectionTable.Values.Count
                End If

                ' Get the name from the index
                compName = "Section " & currentNameIndex.ToString()

                ' Make sure that the name is unique
                Do Until (getSectionTable().ContainsKey(compName) = False)
                    currentNameIndex += 1
                    compName = "Section " & currentNameIndex.ToString
                Loop

                Return compName

            Catch ex As Exception
                Trace.WriteLine("ERROR: Failed to generate an unique section name!", TraceEventType.Error.ToString)
                ' When name generation fails, callers get an empty name rather than an exception.
                genSectionName = ""
            End Try

        End Function

        ''' <summary>
        ''' Loading defaults can change which sections exist, so the input and calculation state is
        ''' refreshed afterwards.
        ''' </summary>
        Public Overrides Sub readDefaultValue()
            MyBase.readDefaultValue()
            updateState()
        End Sub


        ''' <summary>
        ''' The sections read from the document may differ from the ones held before, so the state
        ''' is refreshed after the base class has read them.
        ''' </summary>
        Public Overrides Sub readSubModels(ByVal inputDoc As System.Xml.Linq.XDocument)
            MyBase.readSubModels(inputDoc)
            updateState()
        End Sub

        Protected Overrides Sub generateParamsOfNode(ByVal xNode As System.Xml.Linq.XElement)
            MyBase.generateParamsOfNode(xNode)
        End Sub

        ''' <summary>
        ''' Adds the full length of every section before the running one to the current length
        ''' reached inside the running section. For example, with section lengths 100 and 200,
        ''' currentRunSection at 1 and a current length of 50 in section 1, the result is 100 + 50 =
        ''' 150.
        ''' </summary>
        Public Overrides Function getCurrentLength() As Double
            Dim len As Double
            For i = 0 To currentRunSection - 1
                len += getSection(i).getLength
            Next
            len += getSection(currentRunSection).getCurrentLength

            Return len

        End Function

        ''' <summary>
        ''' The sections are the parameter groups of the control-panel table. getSection(i),
        ''' currentRunSection and removeSelectedSection all index this array by position.
        ''' </summary>
        Public Overrides Function getAllSections() As ParamGroup()
            Return getParamGroup(NameList.PIPELINE_CONTROL_PANEL).getParamGroups
        End Function


        ''' <summary>
        ''' Change the display name of a pipe section
        ''' </summary>
        Public Overrides Sub changeSectionName(ByVal modelName As String, ByVal displayName As String)
            Try
                ' The section is looked up by model name in the section table. An unknown name
                ' makes the assignment fail, which is traced below, and nothing is renamed.
                CType(getPipeSection(modelName), PipeSection).DisplayName = displayName
            Catch ex As Exception
                Trace.WriteLine("Failed to change section name " & ex.Message, TraceEventType.Error.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' An index outside the array raises an exception that is traced here, and the caller
        ''' receives Nothing instead; getNextSection relies on this once it moves past the last
        ''' section.
        ''' </summary>
        Public Overrides Function getSection(ByVal index As Integer) As PipeSection

            Dim pipeSections = getAllSections()

            Try
                Return pipeSections(index)
            Catch ex As Exception
                Trace.WriteLine("Unable to find section " & index & ": " & ex.Message)
                getSection = Nothing
            End Try

        End Function

        ''' <summary>
        ''' Matches on ModelName, not DisplayName. The first match wins, and Nothing is returned
        ''' when no section matches; addSection uses this to find the default "Section 0".
        ''' </summary>
        Overloads Function getSection(ByVal name As String) As PipeSection
            For Each sec As PipeSection In getAllSections()
                If sec.ModelName = name Then
                    getSection = sec
                    Exit Function
                End If
            Next
            getSection = Nothing
        End Function

        ''' <summary>
        ''' The argument is not consulted; the answer depends only on the run position. For example,
        ''' with three sections it is True once currentRunSection reaches 2.
        ''' </summary>
        Public Overrides Function isLastSection(ByRef section As PipeSection) As Boolean
            If getAllSections.Count = currentRunSection + 1 Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Each remaining line becomes one section through createSection, so a bad row is reported
        ''' in errors and the other rows still import. Failures outside createSection, such as a
        ''' file that cannot be opened, are only traced and are not added to errors.
        ''' </summary>
        Sub ImportCSV(ByVal path As String, ByRef errors As List(Of String), ByVal isOverWritten As Boolean)
            Try
                ' Open the comma delimited file
                Using csvParser As Microsoft.VisualBasic.FileIO.TextFieldParser = _
                    New Microsoft.VisualBasic.FileIO.TextFieldParser(path)

                    csvParser.TextFieldType = Microsoft.VisualBasic.FileIO.FieldType.Delimited
                    csvParser.SetDelimiters(",")
                    ' The parser skips lines that begin with #.
                    csvParser.CommentTokens = New String(0) {"#"}
                    ' Reset for every import so that, when overwriting, only the first row of this
                    ' file may take over the default section.
                    section1Added = False

                    ' Fields is a string()
                    While Not csvParser.EndOfData
                        Dim Fields = csvParser.ReadFields()

                        createSection(Fields, errors, isOverWritten)

                    End While
                End Using
            Catch ex As Exception
                Trace.WriteLine("Failed to import line from """ & IO.Path.GetFileName(path) & """! " & ex.Message, TraceEventType.Error.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' Reads the first worksheet through Excel automation. Each row of the used range becomes a
        ''' string array of its cell values and is passed to createSection, so it expects the same
        ''' column layout as the CSV import.
        ''' </summary>
        Sub ImportXLS(ByVal path As String, ByRef errors As List(Of String), ByVal isOverWritten As Boolean)

            ' Declarations
            Dim ExcelObj As New Microsoft.Office.Interop.Excel.Application
            Dim ExcelWb As Microsoft.Office.Interop.Excel.Workbook = Nothing

            Try

                ' Open the workbook.
                ExcelWb = ExcelObj.Workbooks.Open(path)

                ' Create a worksheet object.
                Dim ExcelWs As Microsoft.Office.Interop.Excel.Worksheet = ExcelWb.Sheets(1)
                Dim xlRange As Microsoft.Office.Interop.Excel.Range = ExcelWs.UsedRange()
                section1Added = False

                Dim rowCnt As Integer
                For rowCnt = 1 To xlRange.Rows.Count

                    ' Rows 1 and 2 of the used range are skipped; data starts at row 3.
                    If rowCnt >= 3 Then

                        Dim compItemList As List(Of String) = New List(Of String)
                        Dim colCnt As Integer

                        For colCnt = 1 To xlRange.Columns.Count
                            ' Cells are addressed by sheet row and column number, and Value2
                            ' returns the raw cell value without number or date formatting.
                            compItemList.Add(ExcelWs.Cells(rowCnt, colCnt).Value2)
                        Next

                        createSection(compItemList.ToArray(), errors, isOverWritten)
                    End If

                Next

            Catch ex As Exception
                Trace.WriteLine("Failed to import line from """ & IO.Path.GetFileName(path) & """! " & ex.Message, TraceEventType.Error.ToString)
            Finally
                ' Runs after success and failure alike, so the workbook is closed without saving
                ' and the Excel application is told to quit.
                If ExcelWb IsNot Nothing Then ExcelWb.Close(False)
                ExcelObj.Quit()
            End Try

        End Sub

        ''' <summary>
        ''' Builds one section from an import row. The columns by index are: 0 name, 1 input type, 2
        ''' inclination, 3 length, 4 number of steps, 5 end X, 6 end Y, 7 diameter, 8 roughness, 9
        ''' pipe thickness, 10 pipe conductivity, 11 environment type, 12 outside temperature, 13
        ''' wind velocity, 14 burial ratio, 15 soil thickness, 16 soil conductivity, and 17 to 19
        ''' insulation types, thicknesses and conductivities. Any exception stops this row; it is
        ''' traced and added to errors together with the section name.
        ''' </summary>
        Sub createSection(ByVal sectionInfo As Object(), ByRef errors As List(Of String), ByVal isOverWritten As Boolean)

            Try

                ' 1.1 Create a section {section 1}
                If (isOverWritten) Then
                    ' When overwriting and only the default section exists, the first row renames
                    ' "Section 0" instead of adding a new section. addSection turns a "Section 0"
                    ' request into a rename when that section exists. section1Added is reset at
                    ' the start of each import, so later rows add sections.
                    If getAllSections().Count = 1 And (section1Added = False) Then
                        addSection("Section 0", sectionInfo(0))
                        section1Added = True
                    Else
                        addSection(genSectionName(), sectionInfo(0))
                    End If
                Else
                    addSection(genSectionName(), sectionInfo(0))
                End If

                ' 1.2 Assign variables from the input file {section 1}
                Dim section As PipeSection = getAllSections().Last
                section.DisplayName = sectionInfo(0)

                ' The input type decides which columns are read. Option 0 uses inclination and
                ' length (columns 2 and 3), option 1 uses the end coordinates (columns 5 and 6),
                ' and the other pair is ignored. Matching ignores case, and an unknown type is
                ' reported while the rest of the row is still read.
                Select Case sectionInfo(1).ToLower
                    Case NameList.SECTION_INPUT_TYPES(0).ToLower
                        Dim inputType As OptionParameter = section.getParameter(NameList.SECTION_INPUT_TYPE)
                        inputType.setOption(0)
                        section.getParameter(NameList.SECTION_INCLINATION).setValue(CDbl(sectionInfo(2)), False, True)
                        section.getParameter(NameList.SECTION_LENGTH).setValue(CDbl(sectionInfo(3)), False, True)
                    Case NameList.SECTION_INPUT_TYPES(1).ToLower
                        Dim inputType As OptionParameter = section.getParameter(NameList.SECTION_INPUT_TYPE)
                        inputType.setOption(1)

                        section.getParameter(NameList.END_X_PARAMETER).setValue(sectionInfo(5), False, True)
                        section.getParameter(NameList.END_Y_PARAMETER).setValue(sectionInfo(6), False, True)
                    Case Else
                        unrecognizedValueError(NameList.SECTION_INPUT_TYPE, sectionInfo(1), sectionInfo(0), errors)
                End Select


                section.getParameter(NameList.PIPESECTION_NUMBER_STEP).setValue(sectionInfo(4), False, True)
                section.getParameter(NameList.SECTION_DIAMETER).setValue(sectionInfo(7), False, True)
                ' Roughness is given in micrometres in the file and stored in metres, so 45
                ' becomes 0.000045.
                CType(section.getParameter(NameList.PIPE_ROUGHNESS), Parameter).setValue(Unit.METER.convertFrom(Double.Parse(sectionInfo(8)), Unit.MICROMETER), False, True)
                section.getParameter(NameList.PIPE_THICKNESS).setValue(sectionInfo(9), False, True)
                section.getParameter(NameList.PIPE_CONDUCTIVITY).setValue(sectionInfo(10), False, True)

                Dim envtype As OptionParameter = section.getParameter(NameList.ENVIRONMENT_TYPE)

                ' The environment type is matched against three options without regard to case. An
                ' unknown value is reported and leaves the option as it was.
                Select Case sectionInfo(11).ToLower()
                    Case NameList.ENVIRONMENT_TYPE_OPTIONS(0).ToLower
                        envtype.setOption(0)
                    Case NameList.ENVIRONMENT_TYPE_OPTIONS(1).ToLower
                        envtype.setOption(1)
                    Case NameList.ENVIRONMENT_TYPE_OPTIONS(2).ToLower
                        envtype.setOption(2)
                    Case Else
                        unrecognizedValueError(NameList.ENVIRONMENT_TYPE, sectionInfo(11), sectionInfo(0), errors)
                End Select

                section.getParameter(NameList.OUTSIDE_TEMPERATURE).setValue(sectionInfo(12), False, True)
                section.getParameter(NameList.CURRENT_WIND_VELOCITY).setValue(sectionInfo(13), False, True)
                ' The burial ratio is given as a percentage and stored as a fraction, so 50
                ' becomes 0.5.
                section.getParameter(NameList.BURIAL_RATIO).setValue(Double.Parse(sectionInfo(14)) / 100, False, True)
                section.getParameter(NameList.SOIL_THICKNESS).setValue(sectionInfo(15), False, True)
                section.getParameter(NameList.SOIL_CONDUCTIVITY).setValue(sectionInfo(16), False, True)

                ' The insulation columns hold backslash-separated lists with one entry per layer.
                ' For example, types "a\b" with thicknesses "0.05\0.1" describe two layers.
                Dim occurranceArray() As String = sectionInfo(17).Split("\")
                Dim thicknessArray() As String = sectionInfo(18).Split("\")
                Dim conductivityArray() As String = sectionInfo(19).Split("\")

                Dim n As Integer = 0
                ' Existing layers are removed first, so the imported list replaces them instead of
                ' being added to them.
                For cnt = CType(section.getParamGroup(NameList.INSULATION), ParamTable).getNumberOfRow To 1 Step -1
                    section.removeInsulationLayer()
                Next
                For Each occurrance As String In occurranceArray
                    ' Add one insulation layer each loop
                    section.addInsulationLayer()
                    Dim insulationRow As ParamRow = CType(section.getParamGroup(NameList.INSULATION), ParamTable).getLastRow
                    Select Case occurrance.Trim().ToLower
                        Case NameList.INSULATION_TYPE_OPTIONS(0).ToLower
                            CType(insulationRow.getParameter(NameList.INSULATION_TYPE), OptionParameter).setOption(0)
                        Case NameList.INSULATION_TYPE_OPTIONS(1).ToLower
                            CType(insulationRow.getParameter(NameList.INSULATION_TYPE), OptionParameter).setOption(1)
                        Case Else
                            ' An unrecognized type leaves the layer just added without its type,
                            ' thickness or conductivity set. n is not advanced in that case, so it
                            ' counts only recognized layers.
                            unrecognizedValueError(NameList.INSULATION_TYPE, occurrance, sectionInfo(0), errors)
                            Continue For
                    End Select
                    ' Thicknesses pair with types by position only when both lists have the same
                    ' length; otherwise the first thickness goes to every layer. For example, two
                    ' types with thickness "0.05" give 0.05 to both layers. Conductivity follows
                    ' the same rule.
                    If thicknessArray.Count = occurranceArray.Count Then
                        insulationRow.getParameter(NameList.INSULATION_THICKNESS).setValue(thicknessArray(n), False, True)
                    Else
                        insulationRow.getParameter(NameList.INSULATION_THICKNESS).setValue(thicknessArray(0), False, True)
                    End If
                    If conductivityArray.Count = occurranceArray.Count Then
                        insulationRow.getParameter(NameList.INSULATION_CONDUCTIVITY).setValue(conductivityArray(n), False, True)
                    Else
                        insulationRow.getParameter(NameList.INSULATION_CONDUCTIVITY).setValue(conductivityArray(0), False, True)
                    End If

                    n += 1

                Next

                ' {section 1}
                doCalculation()

            Catch ex As Exception
                ' The message names the section so the failing row can be found in the file.
                Dim myMessage = "Section: """ + sectionInfo(0).ToString() + """ -> Error: " + ex.Message.ToString()
                Trace.WriteLine(myMessage, TraceEventType.Error.ToString)
                errors.Add(myMessage)
            End Try

        End Sub

        ''' <summary>
        ''' Reports a value that matches none of the known options, for example: Unrecognized
        ''' environment type "x" in section "S1". The message goes into the caller's error list and,
        ''' as a warning, to the ArchiveListener trace listener; the caller then carries on with the
        ''' row.
        ''' </summary>
        Private Sub unrecognizedValueError(ByVal name As String, ByVal value As String, ByVal sectionName As String, ByRef errors As List(Of String))
            Dim msg = "Unrecognized " & name.ToLower() & " """ & value & """ in section """ & sectionName & """"
            errors.Add(msg)
            DataController.TraceManager.getTraceListener("ArchiveListener").WriteLine(msg, TraceEventType.Warning.ToString)
        End Sub

        ''' <summary>
        ''' Must run before walking the line with getNextSection. It sets every section's point
        ''' counter and the run position back to their start.
        ''' </summary>
        Public Overrides Sub resetPipeLine()
            For Each pipeSec As PipeSection In getAllSections()
                pipeSec.currentPoint = 0
            Next
            currentRunSection = 0
        End Sub

        ''' <summary>
        ''' The argument is ignored and the next section is chosen by position. Past the end,
        ''' getSection returns Nothing.
        ''' </summary>
        Public Overrides Function getNextSection(ByRef section As PipeSection) As PipeSection
            currentRunSection += 1
            Return getSection(currentRunSection)
        End Function

        ''' <summary>
        ''' Sections whose DisplayOrder is 0 are kept, and removeSection also refuses "Section 0".
        ''' The others are removed without individual notices; listeners then get a single Clear
        ''' notice, and numbering restarts because currentNameIndex is set to 0.
        ''' </summary>
        Public Overrides Sub removeAllSections()

            Dim braches As ParamGroup() = getAllSections()

            If braches.Length > 0 Then
                For Each branch As PipeSection In braches
                    If branch.DisplayOrder <> 0 Then
                        removeSection(branch, False)
                    End If
                Next

                notifyListenerOnPipeSectionChanged(Nothing, PipeLine.PipeLineChange.Clear)
                currentNameIndex = 0

                Trace.WriteLine("All pipe sections were removed.", TraceEventType.Information.ToString())
            Else
                Trace.WriteLine("WARNING: No sections were found to remove!", TraceEventType.Error.ToString())
            End If

        End Sub

        ''' <summary>
        ''' The case's flow model is auto-calculated before this pipeline runs its own calculation.
        ''' </summary>
        Overrides Sub autoCalculate()
            DataController.getCorrosionCase.getModel(NameList.MODEL_TYPE_FLOW_MODEL).autoCalculate()
            calculating()
        End Sub

        Public Overrides Sub calculating()
            Trace.WriteLine(String.Format(Messages.TRACE_MODEL_CALCULATION_STARTED, NameList.MODEL_NAME_PIPELINE), TraceEventType.Start.ToString)
            ' Sections are calculated and state updated before the corrosion model runs. The
            ' corrosion model is skipped when the case has none or a section failed.
            mIsCalculationDone = calculate()
            updateState()

            Dim corrosionModel As CorrosionModel = DataController.getCorrosionCase.getModel(NameList.MODEL_TYPE_CORROSION_MODEL)

            If corrosionModel IsNot Nothing AndAlso mIsCalculationDone Then
                corrosionModel.calculating()
            End If

            ' The completion message is written twice, once as a Stop event and once as an
            ' Information event.
            Dim msg = String.Format(Messages.TRACE_MODEL_CALCULATION_DONE, Me.DisplayName)
            Trace.WriteLine(msg, TraceEventType.Stop.ToString)
            Trace.WriteLine(msg, TraceEventType.Information.ToString)
        End Sub


        ''' <summary>
        ''' Do a calculation on section after filling boundary values and other modeling values
        ''' </summary>
        ''' <example>
        ''' Fills values such as Mass Flow Rate, Pressure, Velocity, Air temperatue, etc.
        ''' runs a branch calulation.
        ''' </example>
        Private Function calculate() As Boolean
            Try
                ' Each section gets its inputs and outputs set just before its own calculation. A
                ' failure stops the remaining sections, is traced, not rethrown, and gives False.
                For i As Integer = 0 To getAllSections.Count - 1
                    getSection(i).setInputsAndOutputs()
                    getSection(i).calculating()
                Next
                Return True
            Catch ex As Exception

                Trace.WriteLine("ERROR: " & NameList.MODEL_TYPE_PIPELINE & " calculation failed!", TraceEventType.Error.ToString)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Starts at 1 and adds each section's step count. For example, sections with 10 and 20
        ''' steps give 31. The step counts are read as doubles, so the total is a Double.
        ''' </summary>
        Public Overrides Function getTotalPointCount() As Double
            Dim allcnt As Double = 1
            For i As Integer = 0 To getAllSections.Count - 1
                allcnt += getSection(i).getParameter(NameList.PIPESECTION_NUMBER_STEP).getDoubleValue
            Next
            Return allcnt
        End Function


        ''' <summary>
        ''' Copies whichever section is selected; with none selected, copySection only logs a
        ''' warning.
        ''' </summary>
        Public Sub copySelectedSection()
            copySection(getSelectionPipeSection)
        End Sub

        ''' <summary>
        ''' Clones the section, gives the clone a fresh model name, places it directly after the
        ''' original in display order, and adds it to the section table. Listeners get an Add notice
        ''' and the calculation flag is cleared. Failures are traced and not rethrown.
        ''' </summary>
        Public Overrides Sub copySection(ByVal selectedSec As PipeSection)

            If selectedSec Is Nothing Then
                DataController.TraceManager.getTraceListener("ArchiveListener").WriteLine("No section is selected for copy", TraceEventType.Warning.ToString)
                Return
            End If

            Try
                Dim toPrefix As String = "Copy of "
                Dim copyPipeSec As PipeSection = selectedSec.Clone(Me, True)
                copyPipeSec.ModelName = genSectionName()

                ' Incease display order by 1 for the sections after the selectedSec
                Dim pipeSecs() As ParamGroup = getAllSections()
                ' Sections after the original by array position move down one display place. If
                ' the original is not found, IndexOf gives -1, so the loop starts at 0 and every
                ' section shifts.
                Dim clonedPipeSecIndex = Array.IndexOf(pipeSecs, selectedSec) + 1

                For i = clonedPipeSecIndex To pipeSecs.Count - 1
                    Dim pipeSec = pipeSecs(i)
                    pipeSec.DisplayOrder += 1
                Next

                ' Set cloned element disp order right after the original one
                copyPipeSec.DisplayOrder = selectedSec.DisplayOrder + 1

                ' Any existing prefix is removed before it is added again, so copying "Copy of A"
                ' gives "Copy of A" and not "Copy of Copy of A".
                copyPipeSec.DisplayName = toPrefix & selectedSec.DisplayName.Replace(toPrefix, "")

                ' The copy goes straight into the section table rather than through addSection.
                getSectionTable().Add(copyPipeSec.ModelName, copyPipeSec)

                Trace.WriteLine("Line section [" & selectedSec.DisplayName & "] was copied successfully.", TraceEventType.Information.ToString)
                setModified(True)
                mIsCalculationDone = False
                notifyListenerOnPipeSectionChanged(copyPipeSec, PipeLine.PipeLineChange.Add)

            Catch ex As Exception
                Trace.WriteLine("ERROR: Failed to copy line section [" & selectedSec.DisplayName & "]!", TraceEventType.Error.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' With no section selected, the new section is appended as addSection() would do, because
        ''' the placement only applies when a section is given.
        ''' </summary>
        Sub addSectionBefore()
            addSection(genSectionName(), getSelectionPipeSection, ParamTable.Placement.before)
        End Sub

        Sub addSectionAfter()
            addSection(genSectionName(), getSelectionPipeSection, ParamTable.Placement.after)
        End Sub

        Overrides Sub addSection()
            addSection(genSectionName())
        End Sub

        ''' <summary>
        ''' Appends a new section at the end, because no section is passed to place it against.
        ''' </summary>
        Overrides Sub addSection(ByVal modelName As String, Optional ByVal displayName As String = Nothing)
            addSection(modelName, Nothing, ParamTable.Placement.Last, displayName)
        End Sub

        Overloads Sub addSection(ByVal modelName As String, ByVal selectedSec As PipeSection, ByVal pos As ParamTable.Placement, _
            Optional ByVal displayName As String = Nothing)

            Dim precedSelectedSec As PipeSection

            precedSelectedSec = selectedSec

            Try
                Dim prt As ParamTable

                ' Check if "Section 0" exists, if "Yes", do not addSection it
                If modelName = "Section 0" Then
                    ' A "Section 0" request with a display name only renames the existing default
                    ' section and refreshes listeners. Without a display name, or when that
                    ' section does not exist, a new row is added under the name.
                    Dim section0 As PipeSection = getSection("Section 0")
                    If section0 IsNot Nothing And displayName IsNot Nothing Then
                        changeSectionName("Section 0", displayName)
                        notifyListenerOnPipeSectionChanged(section0, PipeLine.PipeLineChange.Refresh)
                        Return
                    End If
                End If

                prt = Nothing
                ' CASE: if selected section is nothing, get PipeSection param table [Browser -> create new]
                If (precedSelectedSec Is Nothing) Then

                    prt = getParamGroup(NameList.PIPELINE_CONTROL_PANEL)
                    precedSelectedSec = prt.addNewRow(modelName)
                Else
                    ' The new section takes the selected one's place (before) or the next place
                    ' (after), and the sections from that place on move down one place.
                    Dim order As Integer = selectedSec.DisplayOrder + If(pos = ParamTable.Placement.After, 1, 0)
                    For Each sec As ParamGroup In getAllSections()
                        If sec.DisplayOrder >= order Then sec.DisplayOrder += 1
                    Next
                    prt = getParamGroup(NameList.PIPELINE_CONTROL_PANEL)
                    precedSelectedSec = prt.addNewRow(modelName)
                    precedSelectedSec.DisplayOrder = order
                End If

                ' Set display name
                If displayName IsNot Nothing Then
                    precedSelectedSec.DisplayName = displayName
                End If

                ' A new row that has no parent model is parented to the control-panel table.
                If Not (precedSelectedSec.hasParentModel) Then
                    precedSelectedSec.setParent(prt)  ' Set the parent
                End If

                Trace.WriteLine("Line section [" & precedSelectedSec.DisplayName & "] was added successfully.", TraceEventType.Information.ToString)
                setModified(True)
                mIsCalculationDone = False
                notifyListenerOnPipeSectionChanged(precedSelectedSec, PipeLine.PipeLineChange.Add)
            Catch ex As Exception
                ' Failures are only traced and never reach the caller.
                Trace.WriteLine("ERROR: Failed to add line section [" & modelName & "]!", TraceEventType.Error.ToString)
            End Try
        End Sub

        Sub removeSelectedSection(Optional ByVal notify As Boolean = True)

            If mSelectedSection Is Nothing Then
                DataController.TraceManager.getTraceListener("ArchiveListener").WriteLine("WARNING: No pipe sections were removed. Please select a pipe section then delete it.", TraceEventType.Warning.ToString)
                Return
            Else
                Dim index As Integer = Array.IndexOf(getAllSections(), mSelectedSection)
                removeSection(mSelectedSection)
                If index > 0 Then
                    mSelectedSection = getSection(index - 1)
                Else
                    mSelectedSection = Nothing
                End If

            End If
        End Sub

        ''' <summary>
        ''' An unknown name resolves to Nothing, which removeSection ignores.
        ''' </summary>
        Overloads Sub removeSection(ByVal name As String)
            removeSection(getSection(name))
        End Sub

        ''' <summary>
        ''' Remove a pipe section from table by name. 
        ''' </summary>
        Overrides Sub removeSection(ByVal p As PipeSection, Optional ByVal notify As Boolean = True)

            Try
                If p Is Nothing Then
                    Return
                End If

                ' The default section can never be removed. Instead its display name is set back
                ' to "Section 0" and listeners are told to refresh.
                If p.ModelName = "Section 0" Then
                    changeSectionName("Section 0", "Section 0")
                    notifyListenerOnPipeSectionChanged(p, PipeLine.PipeLineChange.Refresh)

                    Trace.WriteLine("WARNING: No pipe sections were removed. First section can not be deleted.", TraceEventType.Information.ToString)
                    Return
                End If

                getSectionTable().Remove(p.ModelName)

                ' Once the table is empty, numbering restarts, so the next generated name is
                ' counted from the table again.
                If getSectionTable().Count = 0 Then
                    currentNameIndex = 0
                End If

                setModified(True)
                mIsCalculationDone = False
                ' Callers that remove several sections, such as removeAllSections, pass False and
                ' send one notice themselves.
                If notify Then
                    notifyListenerOnPipeSectionChanged(p, PipeLine.PipeLineChange.Remove)
                End If
                Trace.WriteLine("Line section [" & p.DisplayName & "] was deleted successfully.", TraceEventType.Information.ToString)
            Catch ex As Exception
                Dim s As String = ""
                If p IsNot Nothing Then
                    s = " [" & p.DisplayName & "]"
                End If
                Trace.WriteLine("ERROR: Failed to delete line section" & s & "!", TraceEventType.Error.ToString)
            End Try

        End Sub

        ''' <summary>
        ''' Notify listener when add section, remove section is triggered!
        ''' </summary>
        Sub notifyListenerOnPipeSectionChanged(ByVal p As PipeSection, ByVal change As PipeLine.PipeLineChange)

            ' Only listeners of type PipeLineChangeListener are told about the change. State is
            ' refreshed only when a listener collection exists.
            If (mModelListener IsNot Nothing) Then
                For Each listener As IListener In mModelListener
                    If TypeOf listener Is PipeLineChangeListener Then
                        CType(listener, PipeLineChangeListener).onPipeSectionChanged(p, change)
                    End If
                Next
                updateState()
            End If

        End Sub

        ''' <summary>
        ''' Input counts as complete whenever at least one section exists. State 2 is set only when
        ''' input is complete and the calculation is done; otherwise CurrentState is left as it is
        ''' before identifyState runs. State listeners are told last.
        ''' </summary>
        Overrides Sub updateState()
            If getAllSections().Length > 0 Then
                mIsInputCompleted = True
            Else
                mIsInputCompleted = False
            End If

            If mIsCalculationDone And mIsInputCompleted Then
                CurrentState = 2
            End If

            identifyState()
            notifyStateListeners()

        End Sub

        Overrides Sub setSelectedPipeSection(ByVal secName As String)
            ' The lookup uses the Hashtable indexer, so an unknown name selects Nothing.
            mSelectedSection = getSectionTable().Item(secName)
        End Sub

        Overrides Function getSelectionPipeSection() As PipeSection
            Return mSelectedSection
        End Function

        Overrides Function getPipeSection(ByVal secName As String) As ParamGroup
            Return getSectionTable().Item(secName)
        End Function

        Overrides Sub addInsulationLayer()

            ' Adding a layer changes the section's inputs, so the calculation flag is cleared and
            ' the state refreshed.
            If Not (mSelectedSection Is Nothing) Then
                mSelectedSection.addInsulationLayer()
                mIsCalculationDone = False
                updateState()
            Else
                Dim msg = "WARNING: No insulation layer was added. Please select a pipe section before adding the layer to it!"
                DataController.TraceManager.getTraceListener("ArchiveListener").WriteLine(msg, TraceEventType.Warning.ToString)
            End If

        End Sub

        Overrides Sub removeInsulationLayer()
            ' Removing a layer also clears the calculation flag and refreshes the state; with no
            ' section selected, only a warning is logged.
            If Not (mSelectedSection Is Nothing) Then
                mSelectedSection.removeInsulationLayer()
                mIsCalculationDone = False
                updateState()
            Else
                Dim msg = "WARNING: No insulation layer was removed. Please select a pipe section before removing the layer from it!"
                DataController.TraceManager.getTraceListener("ArchiveListener").WriteLine(msg, TraceEventType.Warning.ToString)
            End If
        End Sub

        Public Overrides Function getDescId() As String
            Return NameList.PIPELINE_LINE_RUN_DESC
        End Function

        Public Overrides Sub onModelStateChanged(ByVal sender As edu.obrelia.zalbemex.modeling.basemodel.AbstractModel)
            MyBase.onModelStateChanged(sender)
        End Sub

        ''' <summary>
        ''' Writes the model name as a heading at the given cell, then each section on the following
        ''' rows one column to the right. It returns the cell position where writing ended.
        ''' </summary>
        Overrides Function writeInExcel(ByVal sheet As Microsoft.Office.Interop.Excel.Worksheet, ByVal row As Integer, ByVal column As Integer) As Integer()

            Dim cellLoc As Integer() = {row, column}

            If getAllSections.Count > 0 Then

                sheet.Cells(cellLoc(0), cellLoc(1)).value = Me.ModelName
                sheet.Cells(cellLoc(0), cellLoc(1)).style = "Heading 4"
                cellLoc(1) += 1
                ' The section column is remembered so that every section starts in the same
                ' column, below the row where the previous section stopped.
                Dim cl As Short = cellLoc(1)

                For Each zd As ParamGroup In getAllSections()
                    Dim row2 As ParamRow = CType(zd, ParamRow)
                    cellLoc(0) += 1
                    ' Each section writes itself and returns where it stopped; only the row from
                    ' that position is kept.
                    cellLoc = row2.writeInExcel(sheet, cellLoc(0), cellLoc(1))
                    cellLoc(1) = cl
                Next

            End If

            ' With no sections, nothing is written and the starting cell is returned unchanged.
            Return cellLoc
        End Function

        ''' <summary>
        ''' Builds an empty pipeline through the parameterless constructor and attaches it to the
        ''' given parent, or to this model's case when no parent is given. It then carries over the
        ''' selection, name counter and run position; the selected section is the same object that
        ''' the original refers to.
        ''' </summary>
        Public Overrides Function newClone(ByRef parent As AbstractModel) As AbstractModel
            Dim pl As New PipeLine
            If (parent Is Nothing) Then
                pl.setCorrosionCase(getCorrosionCase) ' Set the parent to the current corrosion case
            Else
                pl.setCorrosionCase(parent)
            End If

            pl.mSelectedSection = Me.mSelectedSection
            pl.currentNameIndex = Me.currentNameIndex
            pl.currentRunSection = Me.currentRunSection

            Return pl
        End Function
    End Class
End Namespace
