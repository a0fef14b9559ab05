' Holds the results of a line model run and turns them into plots, an Excel table and a report
' file. doLoadData reads a delimited output file into allLineRunData, one PointResult per data
' row, and getSeries, getFlowPatterns and writeInExcel read from that list. pointResults is filled
' separately through clearPointResult and addPointResult, keyed by point number.
' writeFlotoolsReport combines the pipeline section geometry with values taken from each of those
' point results. The report is only written when there is at least one point result for every
' loaded row and the simulation mode option is not 0.
Imports System.IO
Imports System.Reflection
Imports edu.obrelia.zalbemex.util.units
Imports edu.obrelia.zalbemex.util.plot
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.observer
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.multicorp.basemodel

Namespace postprocessing
<Serializable()> Public Class LineModelResult
    Inherits MultiplexModelResult

    ''' <summary>
    ''' One PointResult per data row of the last loaded output file, in file order; hasData reports
    ''' True only when this list is non-empty.
    ''' </summary>
    Protected allLineRunData As ArrayList
    ''' <summary>
    ''' Per-point results keyed by the number given to addPointResult; the report reads one run per
    ''' key.
    ''' </summary>
    Protected pointResults As Dictionary(Of Integer, SinglePointModelResult)

    Public Sub New(ByVal cc As AggregateModel)
        MyBase.New(cc)
        pointResults = New Dictionary(Of Integer, SinglePointModelResult)
        allLineRunData = New ArrayList
    End Sub

    Public Function getLineRunData() As ArrayList
        Return allLineRunData
    End Function

    ''' <summary>
    ''' Answers from mHasData, which only a successful doLoadData sets, while hasData counts rows. A
    ''' file with headers but no data rows therefore gives DATA_LOADED here and False from hasData.
    ''' </summary>
    Public Overrides Function getLoadState() As AbstractModel.ModelState
        If mHasData Then
            Return AbstractModel.ModelState.DATA_LOADED
        Else
            Return AbstractModel.ModelState.DATA_UNLOADED
        End If
    End Function

    Public Overrides Function hasData() As Boolean
        If allLineRunData.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Reads the flag from CorrosionResult rather than from this object's own rows.
    ''' </summary>
    Public Overrides Function getParameterSelectionState() As AbstractModel.ModelState
        If CorrosionResult.mIsDataSet Then
            Return AbstractModel.ModelState.DATA_LOADED
        Else
            Return AbstractModel.ModelState.DATA_UNLOADED
        End If
    End Function

    Public Overrides Function getDisplayState() As AbstractModel.ModelState
        If CorrosionResult.mIsDisplayed Then
            Return AbstractModel.ModelState.DATA_LOADED
        Else
            Return AbstractModel.ModelState.DATA_UNLOADED
        End If
    End Function

    Public Overrides Function getDescId() As String
        Return NameList.POST_PROCESSING_LINE_MODEL_DESC
    End Function

    Public Function clearPointResult()
        pointResults.Clear()
    End Function

    Public Function addPointResult(ByVal pointCount As Integer, ByVal pointResult As SinglePointModelResult)
        ' Dictionary.Add throws on a key that is already present, so clearPointResult must run
        ' before the same point numbers are added again.
        pointResults.Add(pointCount, pointResult)
    End Function

    ''' <summary>
    ''' Blank lines are skipped. A "#Culture" line makes the next line the culture name used for
    ''' list separators and numbers from then on. Any other line starting with "#" makes the next
    ''' line the column header. Every remaining line is a data row parsed against the current header
    ''' and culture.
    ''' </summary>
    Public Overrides Sub doLoadData(ByVal newPath As String)
        ' set culture format to display numbers as non-american as well
        '  (avoid number format problems with french/german decimal points)
        Dim currentCulture As System.Globalization.CultureInfo = System.Globalization.CultureInfo.CurrentCulture
        Dim cultureString As String
        cultureString = currentCulture.Name
        ' If any step throws, the reader is closed and an error is traced. mHasData keeps its old
        ' value and no listener is told, but rows added before the failure stay in the list.
        Try
            outputFileReader = New StreamReader(newPath)

            ' Clearing first means a reload replaces the rows instead of appending to them.
            If (allLineRunData Is Nothing) Then
                allLineRunData = New ArrayList()
            Else
                allLineRunData.Clear()
            End If

            Dim tmp As PointResult
            Dim lineString As String = Nothing
            Dim value() As String = Nothing
            Dim tokens() As String
            While outputFileReader.Peek >= 0
                lineString = outputFileReader.ReadLine()
                If (lineString = "") Then
                    Continue While
                ElseIf (lineString.StartsWith("#Culture")) Then
                    ' If the name is not a valid culture, the constructor throws and the catch
                    ' leaves the previous culture in place. The loop then carries on with the
                    ' following line.
                    cultureString = outputFileReader.ReadLine()
                    Try
                        currentCulture = New System.Globalization.CultureInfo(cultureString)
                        Continue While
                    Catch ex As Exception

                    End Try
                ElseIf (lineString.StartsWith("#")) Then
                    ' The header is the line after the "#" marker, with every "#" removed. It is
                    ' kept in value and reused for every later data row until another header
                    ' appears.
                    lineString = outputFileReader.ReadLine()
                    lineString = lineString.Replace("#", "")
                    value = lineString.Split(CChar(currentCulture.TextInfo.ListSeparator))
                    Continue While
                Else
                    ' Only the first character of the culture's list separator is used. For
                    ' example, under de-DE the separator is ";", so "1,5;2,0" splits into "1,5"
                    ' and "2,0", and the decimal commas stay inside the fields.
                    tokens = lineString.Split(CChar(currentCulture.TextInfo.ListSeparator))
                    ' Each row is paired with the most recent header. A data row before any header
                    ' gets Nothing as its column names.
                    tmp = New PointResult(value, tokens, currentCulture)
                    allLineRunData.Add(tmp)
                End If
            End While
            outputFileReader.Close()
            mHasData = True

            ' Resets the manager's display and selection flags before listeners are notified, so
            ' views start without a stale graph or selection.
            CorrosionResultManager.getInstance().IsGraphDisplayed = False
            CorrosionResultManager.getInstance().IsDataSelected = False
            notifyDataListener()
            identifyState()
            Trace.WriteLine("Finished loading output data.", TraceEventType.Information.ToString)
        Catch ex As Exception
            If Not outputFileReader Is Nothing Then
                outputFileReader.Close()
            End If
            Trace.WriteLine("Failed to load data for current line model.", TraceEventType.Error.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one point per row in file order, with the x and y columns chosen by name, and names
    ''' the series after the y column.
    ''' </summary>
    Public Function getSeries(ByVal xName As String, ByVal yName As String) As Series
        Dim yValues As New ArrayList
        For Each tmp As PointResult In allLineRunData
            yValues.Add(tmp.getPoint(xName, yName))
        Next
        Dim s As New Series(yValues, yName)
        Return s
    End Function

    Public Function getFlowPatterns() As ArrayList
        Dim flowPatterns As New ArrayList
        For Each tmp As PointResult In allLineRunData
            flowPatterns.Add(tmp.getFlowPattern)
        Next
        Return flowPatterns
    End Function

    ''' <summary>
    ''' Writes a header row, then a units row, then one row per PointResult, starting at the given
    ''' row and column. The four extra columns 8 to 11 appear only when the case's corrosion type is
    ''' TLC. For example, with row 1 and column 1, the headers go in row 1, units in row 2 and the
    ''' first data row in row 3, and the method returns {2, 1}.
    ''' </summary>
    Public Overrides Function writeInExcel(ByVal sheet As Microsoft.Office.Interop.Excel.Worksheet, ByVal row As Integer, ByVal column As Integer) As Integer()
        ' row and column contain the first row and column for output
        Dim cur() As Integer = New Integer() {row, column}

        ' first write magnitude output
        Dim count As Integer = 0
        If (hasData()) Then
            ' set headline
            sheet.Cells(cur(0), cur(1)).Value = NameList.SECTION_NAME
            sheet.Cells(cur(0), cur(1) + 1).Value = NameList.SECTION_POINT
            sheet.Cells(cur(0), cur(1) + 2).Value = NameList.SECTION_LENGTH
            sheet.Cells(cur(0), cur(1) + 3).Value = NameList.CORROSION_RATE
            sheet.Cells(cur(0), cur(1) + 4).Value = NameList.PH
            sheet.Cells(cur(0), cur(1) + 5).Value = NameList.TEMPERATURE
            sheet.Cells(cur(0), cur(1) + 6).Value = NameList.TOTAL_PRESSURE
            sheet.Cells(cur(0), cur(1) + 7).Value = NameList.FLOW_PATTERN
            ' addRow is always 0 here, so the TLC columns always sit at offsets 8 to 11.
            Dim addRow As Integer = 0
            If getCorrosionCase().getParameter(NameList.CORROSION_TYPE).getStringValue().Equals(NameList.TLC_CORROSION) Then
                sheet.Cells(cur(0), cur(1) + 8 + addRow).Value = NameList.CONDENSATION_RATE
                sheet.Cells(cur(0), cur(1) + 9 + addRow).Value = NameList.MEG_CONTENT_TOP
                sheet.Cells(cur(0), cur(1) + 10 + addRow).Value = NameList.MEG_DEG
                sheet.Cells(cur(0), cur(1) + 11 + addRow).Value = NameList.MEG_CONDENSATION_RATE
            End If
            ' The heading style covers twelve columns even when only eight headers were written.
            sheet.Range(sheet.Cells(cur(0), cur(1)), sheet.Cells(cur(0), cur(1) + 11)).Style = "Heading 3"

            ' set units
            cur(0) += 1
            sheet.Cells(cur(0), cur(1) + 2).Value = Unit.length_units(0).ToString
            sheet.Cells(cur(0), cur(1) + 3).Value = Unit.corrosion_rate_units(0).ToString
            sheet.Cells(cur(0), cur(1) + 5).Value = Unit.temperature_units(0).ToString
            sheet.Cells(cur(0), cur(1) + 6).Value = Unit.pressure_units(0).ToString
            If getCorrosionCase().getParameter(NameList.CORROSION_TYPE).getStringValue().Equals(NameList.TLC_CORROSION) Then
                sheet.Cells(cur(0), cur(1) + 8 + addRow).Value = Unit.condensation_rate_units(0).ToString
                sheet.Cells(cur(0), cur(1) + 9 + addRow).Value = Unit.percentage_units(0).ToString
                sheet.Cells(cur(0), cur(1) + 10 + addRow).Value = Unit.percentage_units(0).ToString
                sheet.Cells(cur(0), cur(1) + 11 + addRow).Value = Unit.condensation_rate_units(0).ToString
            End If
            sheet.Range(sheet.Cells(cur(0), cur(1)), sheet.Cells(cur(0), cur(1) + 11)).Style = "Heading 4"


            ' write data
            For Each tmp As PointResult In allLineRunData

                ' count + 1 skips past the units row that cur(0) now points at.
                sheet.Cells(cur(0) + count + 1, cur(1)).Value = tmp.getNonGraphvalue(NameList.SECTION_NAME)
                sheet.Cells(cur(0) + count + 1, cur(1) + 1).Value = tmp.getNonGraphValue(NameList.SECTION_POINT)
                sheet.Cells(cur(0) + count + 1, cur(1) + 2).Value = tmp.getValue(NameList.SECTION_LENGTH)
                sheet.Cells(cur(0) + count + 1, cur(1) + 3).Value = tmp.getValue(NameList.CORROSION_RATE)
                sheet.Cells(cur(0) + count + 1, cur(1) + 4).Value = tmp.getValue(NameList.PH)
                sheet.Cells(cur(0) + count + 1, cur(1) + 5).Value = tmp.getValue(NameList.TEMPERATURE)
                sheet.Cells(cur(0) + count + 1, cur(1) + 6).Value = tmp.getValue(NameList.TOTAL_PRESSURE)
                sheet.Cells(cur(0) + count + 1, cur(1) + 7).Value = tmp.getNonGraphValue(NameList.FLOW_PATTERN)
                addRow = 0
                If getCorrosionCase().getParameter(NameList.CORROSION_TYPE).getStringValue().Equals(NameList.TLC_CORROSION) Then
                    sheet.Cells(cur(0) + count + 1, cur(1) + 8 + addRow).Value = tmp.getValue(NameList.CONDENSATION_RATE)
                    sheet.Cells(cur(0) + count + 1, cur(1) + 9 + addRow).Value = tmp.getValue(NameList.MEG_CONTENT_TOP)
                    sheet.Cells(cur(0) + count + 1, cur(1) + 10 + addRow).Value = tmp.getValue(NameList.MEG_DEG)
                    sheet.Cells(cur(0) + count + 1, cur(1) + 11 + addRow).Value = tmp.getValue(NameList.MEG_CONDENSATION_RATE)
                End If
                count += 1
            Next
            ' Column autofit always targets columns A to L, whatever start column was passed in.
            sheet.Range("A1:L1").EntireColumn.AutoFit()
        End If

        Return cur
    End Function

    ''' <summary>
    ''' Returns False when the simulation mode option exists and is set to 0. It also returns False
    ''' when there are no point results or fewer point results than loaded rows.
    ''' </summary>
    Public Function isFlotoolsReportPossible() As Boolean
        Dim opt As OptionParameter = getCorrosionCase.getModel(NameList.MODEL_TYPE_CORROSION_MODEL).getParameter(NameList.SIMULATION_MODE)
        If Not opt Is Nothing AndAlso opt.CurrentOption = 0 Then
            Return False
        End If

        If pointResults.Count < allLineRunData.Count Or pointResults.Count = 0 Then
            Return False
        End If
        Return True
    End Function

    Public Overrides Sub generateFlotoolsReport(ByVal path As String)
        If isFlotoolsReportPossible() Then
            writeFlotoolsReport(path)
        End If
    End Sub

    ''' <summary>
    ''' Writes a header, then METADATA, NETWORK geometry, CATALOG entries and PROFILES rows to path.
    ''' A log file is opened beside it in the same directory; when path has no backslash,
    ''' LastIndexOf gives -1 and the log lands in the working directory. Errors close both writers,
    ''' are traced and are rethrown to the caller.
    ''' </summary>
    Private Sub writeFlotoolsReport(ByVal path As String)
        Dim op As StreamWriter = Nothing
        Dim logOutput As StreamWriter = Nothing

        Try
            ' check for progress monitor
            If Not MyBase.mModelListener Is Nothing Then
                ' Only the first SimulationProgressListener found is used.
                For Each l As IListener In MyBase.mModelListener
                    If TypeOf l Is SimulationProgressListener Then
                        progress = CType(l, SimulationProgressListener)
                        Exit For
                    End If
                Next
            End If

            op = New StreamWriter(path)
            logOutput = New StreamWriter(path.Substring(0, path.LastIndexOf("\") + 1) + "flotoolsreport.log")

            ' write version information
            op.WriteLine("MULTICORP " + [Assembly].GetExecutingAssembly().GetName().Version().ToString())

            ' [METADATA]

            ' version number
            op.WriteLine("METADATA")
            ' write input filename
            op.WriteLine("INPUT FILE," + getCorrosionCase().fileManager.CaseName)
            ' date
            op.WriteLine("DATE," & Today() & " " & TimeOfDay())
            ' project
            op.WriteLine("PROJECT," + "")
            ' title
            op.WriteLine("TITLE,Pipe 1")
            ' author
            op.WriteLine("AUTHOR," + Environment.UserName)

            ' [NETWORK] definition
            op.WriteLine("NETWORK")
            ' there can be only one, so write it in every case
            op.WriteLine("1")
            ' also, there is only one branch, the pipeline
            op.WriteLine("BRANCH,Pipe 1")

            ' determine network geometry
            Dim sec() As ParamGroup = CType(getCorrosionCase.getModel(NameList.MODEL_TYPE_PIPELINE), AbstractPipeline).getAllSections
            ' For each section, x grows by one step length per step, and y is interpolated
            ' linearly from start y to end y. Only the last section adds a closing point at its
            ' end y. For example, one section with 2 steps, step length 5 and y from 0 to 10 gives
            ' the x values 0,5,10 and the y values 0,5,10, so the count is 3.
            Dim nofpoints As Integer = 0
            Dim xString As String = ""
            Dim yString As String = ""
            Dim currentX As Double = 0
            For i As Integer = 0 To sec.Length - 1
                Dim currentY As Double = 0

                Dim currentOrientation As Double = sec(i).getParameter(NameList.SECTION_INCLINATION).getDoubleValue
                Dim nofSteps As Integer = CInt(sec(i).getParameter(NameList.PIPESECTION_NUMBER_STEP).getDoubleValue)
                Dim yMax As Double = sec(i).getParameter(NameList.END_Y_PARAMETER).getDoubleValue
                ' Start y makes a round trip through a string formatted in the current culture
                ' before use.
                Dim yMin As Double = CDbl(sec(i).getParameter(NameList.START_Y_PARAMETER).getDoubleValue.ToString)
                Dim startY As Double = yMin

                For j As Integer = 0 To nofSteps - 1
                    ' At this point currentY holds the previous step's length, or 0 on a section's
                    ' first step, so x is advanced before the new y is computed.
                    currentX += currentY
                    currentY = yMin + j * ((yMax - yMin) / nofSteps)
                    xString += currentX.ToString + ","
                    yString += currentY.ToString + ","

                    currentY = sec(i).getParameter(NameList.STEP_LENGTH).getDoubleValue
                    nofpoints += 1
                Next
                ' Adds the length of the section's last step, so the next section starts where
                ' this one ends. A section with 0 steps adds nothing.
                currentX += currentY
                currentY = 0
                If i = sec.Length - 1 Then
                    xString += currentX & ","
                    yString += sec(i).getParameter(NameList.END_Y_PARAMETER).getDoubleValue.ToString + ","
                    nofpoints += 1
                End If
            Next
            op.WriteLine(nofpoints.ToString)
            op.WriteLine(xString.TrimEnd(","c))
            op.WriteLine(yString.TrimEnd(","c))

            ' [CATALOG] definition

            ' read all info from the first simulation
            Dim runData As SinglePointModelResult = Nothing
            ' Loads each point result in turn until one succeeds, and clones it as the template
            ' for the catalog. If none loads, the file is closed after the NETWORK section and the
            ' method returns.
            Dim firstrun As Boolean = True
            For Each pointResult As SinglePointModelResult In pointResults.Values
                pointResult.doLoadData()
                If pointResult.IsDataLoaded Then
                    runData = CType(pointResult.Clone, SinglePointModelResult)

                    firstrun = False
                    Exit For
                End If

                firstrun = True
                Continue For
            Next

            ' if data could not be loaded, abort
            If firstrun Then
                op.Close()
                logOutput.Close()
                Exit Sub
            End If

            op.WriteLine("CATALOG")

            ' magnitude profiles
            ' first count all parameters that should be stored in the catalog

            Dim catalogParams As New List(Of AbstractParameter)
            Dim catalogString As New ArrayList()
            ' The order in which parameters are gathered here, case first and then the chemistry,
            ' flow and condensation models, fixes the order of both the CATALOG and the PROFILES
            ' lines.
            catalogParams.AddRange(runData.getCorrosionCase().getAllParameters().Cast(Of AbstractParameter)().ToList().Where(Function(p) p.IsVisible And p.FlotoolsReport))
            catalogParams.AddRange(runData.getCorrosionCase().getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL).getAllParameters().Cast(Of AbstractParameter)().ToList().Where(Function(p As AbstractParameter) p.IsVisible And p.FlotoolsReport))
            catalogParams.AddRange(runData.getCorrosionCase().getModel(NameList.MODEL_TYPE_FLOW_MODEL).getAllParameters().Cast(Of AbstractParameter)().ToList().Where(Function(p As AbstractParameter) p.IsVisible And p.FlotoolsReport))
            catalogParams.AddRange(runData.getCorrosionCase().getModel(NameList.MODEL_TYPE_CONDENSATION).getAllParameters().Cast(Of AbstractParameter)().ToList().Where(Function(p As AbstractParameter) p.IsVisible And p.FlotoolsReport))

            For Each param As AbstractParameter In catalogParams
                ' The same filter was already applied when the list was built, so every entry
                ' passes.
                If param.IsVisible And param.FlotoolsReport Then
                    catalogString.Add(generateProfileParamString(param))
                End If
            Next
            ' After the parameters come corrosion rate, porosity, and one flux entry per species,
            ' in that order, matching the fixed rows written after the parameter profiles.
            catalogString.Add(generateTimeProfileParamString(NameList.CORROSION_RATE, Unit.MM_PER_YEAR.getName()))
            catalogString.Add(generateTimeProfileParamString(NameList.POROSITY, ""))

            Dim speciesName() As String = runData.getSpeciesNames
            ' A missing species list becomes an empty array so the species loops below simply do
            ' nothing. This makes the check on the next line always true.
            If speciesName Is Nothing Then speciesName = New String() {}
            If Not speciesName Is Nothing Then
                For Each speciesID As String In speciesName
                    ' The catalog label trims spaces from the species name, but the profile key
                    ' built later uses the name unchanged.
                    catalogString.Add(generateTimeProfileParamString("Flux of " & speciesID.Trim(" "), Unit.KMOL_M2_S.getName))
                Next
            End If
            op.WriteLine(catalogString.Count.ToString)
            For Each s In catalogString
                op.WriteLine(s)
            Next

            ' there are three possible profiles, multiple different movies
            ' first, store the profiles into a structured data format
            ' key1 contains the parameter name, key2 is the run number, value is the value of the profile.
            Dim allProfiles As New Dictionary(Of String, Dictionary(Of Integer, String))
            Dim runCount As Integer
            ' Progress starts at 10, then moves in equal shares per run; with 4 runs the updates
            ' are 25, 50, 75 and 100.
            progress.updateOnProgressChange(10.0, 100.0)
            For Each run As Integer In pointResults.Keys
                runCount += 1

                ' load magnitude params
                For Each param As AbstractParameter In catalogParams
                    If Not allProfiles.ContainsKey(param.ParamName) Then
                        allProfiles.Add(param.ParamName, New Dictionary(Of Integer, String))
                    End If
                    ' Replaces the template parameter with the same-named parameter of this run's
                    ' own case, so values come from each run. A parameter that is neither
                    ' Parameter nor StringParameter gets no entry for the run. String values are
                    ' wrapped in double quotes.
                    param = pointResults(run).getCorrosionCase().getParameter(param.ParamName)
                    If TypeOf (param) Is Parameter Then
                        allProfiles(param.ParamName).Add(run, CType(param, Parameter).getDoubleValue.ToString)
                    ElseIf TypeOf (param) Is StringParameter Then
                        allProfiles(param.ParamName).Add(run, """" & CType(param, StringParameter).getStringValue & """")
                    End If
                Next
                pointResults(run).doLoadData()
                If Not allProfiles.ContainsKey("CR") Then
                    allProfiles.Add("CR", New Dictionary(Of Integer, String))
                End If
                If Not allProfiles.ContainsKey("PR") Then
                    allProfiles.Add("PR", New Dictionary(Of Integer, String))
                End If


                For Each speciesID As String In speciesName
                    If Not allProfiles.ContainsKey("S-" & speciesID) Then
                        allProfiles.Add("S-" & speciesID, New Dictionary(Of Integer, String))
                    End If
                Next
                ' Each profile value is the last point of the run's corrosion rate series, its
                ' porosity on layer 0, and its flux per species on layer 0. A run whose data did
                ' not load gets 0 for all of them.
                If (pointResults(run).IsDataLoaded) Then
                    Dim cr As Series = pointResults(run).getCorrosionRate()
                    allProfiles("CR").Add(run, cr.getYValues()(cr.getNofPoints - 1))
                    Dim pr As Series = pointResults(run).getPorosityOnLayer(0)
                    allProfiles("PR").Add(run, pr.getYValues()(pr.getNofPoints - 1))

                    For Each speciesID As String In speciesName
                        Dim sr As Series = pointResults(run).getFluxOnLayer(0, speciesID)
                        allProfiles("S-" & speciesID).Add(run, sr.getYValues()(sr.getNofPoints - 1))
                    Next
                Else
                    allProfiles("CR").Add(run, "0")
                    allProfiles("PR").Add(run, "0")
                    For Each speciesID As String In speciesName
                        allProfiles("S-" & speciesID).Add(run, 0)
                    Next
                End If
                ' Data is unloaded after every run so only one run's results are held at a time.
                pointResults(run).unloadData()
                progress.updateOnProgressChange(runCount * 100 / pointResults.Count, 100.0)
            Next

            ' output the profiles in correct order
            op.WriteLine("PROFILES")
            For Each catalogParam As AbstractParameter In catalogParams
                ' Each line joins one profile's per-run values with commas, in the same order as
                ' the catalog entries.
                op.WriteLine(String.Join(",", allProfiles(catalogParam.ParamName).Values.ToArray))
            Next
            op.WriteLine(String.Join(",", allProfiles("CR").Values.ToArray))
            op.WriteLine(String.Join(",", allProfiles("PR").Values.ToArray))
            For Each speciesID As String In speciesName
                op.WriteLine(String.Join(",", allProfiles("S-" & speciesID).Values.ToArray))
            Next

            op.Close()
            logOutput.Close()
        Catch ex As Exception
            If Not op Is Nothing Then
                op.Close()
            End If
            If Not logOutput Is Nothing Then
                logOutput.Close()
            End If
            Trace.WriteLine("Error in writing flo report. " & ex.StackTrace, TraceEventType.Error.ToString)
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Builds a catalog entry "name,PROFILE,unit,name". For example, a StringParameter named X
    ''' gives "X,PROFILE,,X" because it has no unit.
    ''' </summary>
    Private Function generateProfileParamString(ByVal param As AbstractParameter)
        Dim paramString As String = ""
        paramString += param.ParamName & ","

        ' next part is the word "PROFILE" and the unit id
        paramString += "PROFILE,"
        If TypeOf (param) Is Parameter Then
            paramString += CType(param, Parameter).getBaseUnitName & ","
        Else
            paramString += ","
        End If

        ' last part is the name of the parameter
        paramString += param.ParamName

        Return paramString
    End Function

    ''' <summary>
    ''' Same layout as generateProfileParamString, with the name and unit given directly; an empty
    ''' unit gives "name,PROFILE,,name".
    ''' </summary>
    Private Function generateTimeProfileParamString(ByVal name As String, ByVal unit As String)
        Dim paramString As String = ""
        paramString += name & ","

        ' next part is the word "PROFILE" and the unit id
        paramString += "PROFILE,"
        paramString += unit & ","

        ' last part is the name of the parameter
        paramString += name

        Return paramString
    End Function

    ''' <summary>
    ''' Writes one line per point index across all series, padding series that are shorter than the
    ''' longest with 0. For series A with 3 points and B with 2, the lines are "a0,b0", "a1,b1" and
    ''' "a2,0". Exceptions are only traced and are not rethrown.
    ''' </summary>
    Private Sub writeTimeProfileValues(ByRef op As StreamWriter, ByVal seriesList As List(Of Series))
        Try
            Dim allEntries As New List(Of String)

            ' determine maximum number of points
            Dim nofPoints As Integer = 0
            Dim nofSeries As Integer = 0
            For Each s As Series In seriesList
                If s.getNofPoints > nofPoints Then
                    nofPoints = s.getNofPoints
                End If
            Next

            While nofSeries < nofPoints
                ' Each entry starts as an empty string, one per point of the longest series.
                allEntries.Add("".ToCharArray)
                nofSeries += 1
            End While

            nofSeries = 0
            While nofSeries < nofPoints
                For Each s As Series In seriesList
                    If nofSeries < s.getNofPoints Then
                        allEntries(nofSeries) += s.getYValues()(nofSeries).ToString + ","
                    Else
                        allEntries(nofSeries) += "0,"
                    End If
                Next
                nofSeries += 1
            End While

            For Each out As String In allEntries
                op.WriteLine(out.TrimEnd(","))
            Next

        Catch ex As Exception
            Trace.WriteLine("Exception " & ex.Message)
        End Try
    End Sub
End Class
End Namespace
