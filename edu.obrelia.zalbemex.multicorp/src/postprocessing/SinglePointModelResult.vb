' Loads a corrosion simulation output text file into a list of per-loop records and turns those
' records into plot series and a worksheet table. loadData reads tagged blocks: a species-name
' line, a layer-position line, and repeated loop blocks, each turned into a LoopResult held in
' dataOfLoops. The getters read that shared list together with speciesNames, mLayer and NFL. They
' produce either a time history at one position index or a spatial profile across positions for
' one loop, passing times and distances through converttoPostProcessingUnit. Most getters return
' Nothing on an empty list, but those keyed by species name need speciesNames filled by a load
' first.
Imports edu.obrelia.zalbemex.util.plot
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports System.IO
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.util.units
Imports edu.obrelia.zalbemex.modeling.globalresources

Namespace postprocessing
''' <summary>
''' &lt;Serializable()&gt; lets instances go through the runtime serializer. The parsed state lives
''' in fields such as dataOfLoops, speciesNames, mLayer and mHasData, which loadData fills and every
''' getter reads.
''' </summary>
<Serializable()> Public Class SinglePointModelResult
    Inherits CorrosionResult
    'Corrosion result file loaded 

    Public Property OutputPath As String
        Get
            Return _outputPath
        End Get
        Set(value As String)
            _outputPath = value
        End Set
    End Property

    ''' <summary>
    ''' NY holds the count of positions read from the #Layers line, but getNumOfLayers and the
    ''' profile getters use NFL instead.
    ''' </summary>
    Public NY As Integer = 0
    ''' <summary>
    ''' Profile getters walk positions 0 to NFL - 1 and pair each one with Layer(i), so Layer needs
    ''' at least NFL entries for a full profile.
    ''' </summary>
    Public NFL As Integer = 0  'Index of solution layer and flow layer
    Public scaleFactorForFlux As Integer = 1000000 'scale factor to convert from kmole/m^2/s to that in resultsAnalysisFrame
    Public scaleFactorForPorosity As Integer = 10000 'scale factor for porosity

    ''' <summary>
    ''' Load state follows the mHasData flag set by loadData, not the list count that hasData
    ''' checks, so after a failed load the two can disagree.
    ''' </summary>
    Public Overrides Function getLoadState() As AbstractModel.ModelState
        If mHasData = True Then
            Return ModelState.Complete
        Else
            Return ModelState.Incomplete
        End If
    End Function

    ''' <summary>
    ''' Reports Complete once the mIsDataSet flag, read through CorrosionResult, is True.
    ''' </summary>
    Public Overrides Function getParameterSelectionState() As AbstractModel.ModelState
        If CorrosionResult.mIsDataSet = True Then
            Return ModelState.Complete
        Else
            Return ModelState.Incomplete
        End If
    End Function

    Public Overrides Function getDisplayState() As AbstractModel.ModelState
        If CorrosionResult.mIsDisplayed = True Then
            Return ModelState.Complete
        Else
            Return ModelState.Incomplete
        End If
    End Function

    ''' <summary>
    ''' Setting Layer replaces the position array without changing NY or NFL, which were taken from
    ''' the file.
    ''' </summary>
    Public Property Layer As Double()
        Get
            Return mLayer
        End Get
        Set(value As Double())
            mLayer = value
        End Set
    End Property

    ''' <summary>
    ''' newClone uses the parameterless form, which leaves the case unset until newClone calls
    ''' setCorrosionCase.
    ''' </summary>
    Public Sub New()
        mCorrosionResultName = NameList.MODEL_NAME_SINGLE_POINT_MODEL_RESULT
        'output data parsing
        dataOfLoops = New ArrayList
    End Sub

    ''' <summary>
    ''' Both constructors set the result name and start with an empty list, so hasData is False
    ''' until a load succeeds in adding loops.
    ''' </summary>
    Public Sub New(ByVal cc As AbstractCase)
        MyBase.New(cc)
        mCorrosionResultName = NameList.MODEL_NAME_SINGLE_POINT_MODEL_RESULT
        dataOfLoops = New ArrayList
    End Sub

    Public Overrides Function hasData() As Boolean
        ' hasData counts parsed loops and ignores mHasData.
        If dataOfLoops.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Clears the loops and the flag but keeps speciesNames, mLayer, NY and NFL. A species lookup
    ''' therefore still finds its index and then returns Nothing from the empty-list check.
    ''' </summary>
    Public Overloads Sub unloadData()
        dataOfLoops.Clear()
        mHasData = False
    End Sub

    ''' <summary>
    ''' Reloads from OutputPath and does nothing when the path is Nothing or empty. Unlike
    ''' doLoadData(path), it neither notifies data listeners nor calls identifyState.
    ''' </summary>
    Public Overloads Sub doLoadData()
        If Me._outputPath IsNot Nothing AndAlso Me._outputPath.Length > 0 Then
            loadData(_outputPath)
        End If
    End Sub

    ''' <summary>
    ''' Set the File Path for Results Analysis
    ''' </summary>
    Public Overrides Sub doLoadData(ByVal newPath As String)
        ' Listeners are notified and the state is re-identified even when loadData failed, because
        ' loadData catches its own exceptions and only leaves mHasData False.
        loadData(newPath)
        'Notify listeners of load data
        notifyDataListener()
        identifyState()
    End Sub

    Private Sub loadData(ByVal newPath As String)
        ' A fixed en-US culture keeps parsing independent of the machine locale: the list
        ' separator is a comma and the decimal mark a period on every machine.
        Dim CI As New System.Globalization.CultureInfo("en-US")

        ' NS stays 0 if a #Loop block comes before any #Species Names line, and in that case no
        ' species rows are read for that block.
        Dim NS As Integer
        Try            
            'Reset dataOfTimes
            dataOfLoops.Clear()

            'File Parsing
            outputFileReader = New StreamReader(newPath)

            ' Lines that start with none of the three tags are skipped. The remaining lines of a
            ' loop block dropped by the cutoff are passed over the same way.
            While outputFileReader.Peek() >= 0
                Dim lineReader As String = outputFileReader.ReadLine()

                ' Each name keeps whatever spacing surrounds its comma, and the later
                ' Array.IndexOf lookups must match these strings exactly.
                If lineReader.StartsWith("#Species Names") Then
                    'info in the following line is species names
                    speciesNames = outputFileReader.ReadLine().Split(CI.TextInfo.ListSeparator)
                    ' NS sizes each loop's species rows below, so the names line must come before
                    ' the loop blocks it describes.
                    NS = speciesNames.Length
                ElseIf lineReader.StartsWith("#Layers") Then
                    'next line is the name of layers
                    mLayer = parseDoublesFromString(outputFileReader.ReadLine(), CI)
                    ' NY is taken from this line's count and is not checked against the lengths of
                    ' the porosity or species rows.
                    NY = mLayer.Length 'set the layer length
                ElseIf lineReader.StartsWith("#Loop") Then
                    ' A loop block is one scalar line, one porosity line and one pH line, then a
                    ' concentration line and a flux line for each species in turn. With 3 species
                    ' a block spans 1 + 2 + 6 = 9 lines after the tag.
                    Dim LoopData As LoopResult = New LoopResult

                    Dim strArr As String() = outputFileReader.ReadLine().Split(CI.TextInfo.ListSeparator)
                    ' The field count picks the layout. Five fields carry a single
                    ' supersaturation, six add one precipitation rate, and eight split both into
                    ' FeCO3 and FeS values. In every layout the last field is the time step. For
                    ' any other count no branch runs, so the species loop below reads the porosity
                    ' and pH lines as species rows.
                    If strArr.Count = 5 Then 'old version
                        LoopData.Simulation_Time = Double.Parse(strArr(0), CI.NumberFormat)
                        'Check for simulation cutoff time
                        If LoopData.Simulation_Time <= PointModel.SimCutOffTime Then
                            ' The loop is dropped when its time is at or below
                            ' PointModel.SimCutOffTime: with a cutoff of 10, a loop at 10 is
                            ' skipped and one at 10.5 is kept. Only the scalar line has been
                            ' consumed at this point.
                            Continue While
                        End If
                        LoopData.Corrosion_Rate = Double.Parse(strArr(1), CI.NumberFormat)
                        LoopData.Scaling_Tendency = Double.Parse(strArr(2), CI.NumberFormat)
                        LoopData.Super_Saturation = Double.Parse(strArr(3), CI.NumberFormat)
                        LoopData.Time_Step = Double.Parse(strArr(4), CI.NumberFormat)
                        ' Porosity and pH hold one value per position, and the profile getters
                        ' pair them with Layer(i).
                        LoopData.Porosity = parseDoublesFromString(outputFileReader.ReadLine(), CI)
                        LoopData.PHValue = parseDoublesFromString(outputFileReader.ReadLine(), CI)
                    ElseIf strArr.Count = 6 Then 'new version
                        LoopData.Simulation_Time = Double.Parse(strArr(0), CI.NumberFormat)
                        'Check for simulation cutoff time
                        If LoopData.Simulation_Time <= PointModel.SimCutOffTime Then
                            Continue While
                        End If
                        LoopData.Corrosion_Rate = Double.Parse(strArr(1), CI.NumberFormat)
                        LoopData.Scaling_Tendency = Double.Parse(strArr(2), CI.NumberFormat)
                        LoopData.Super_Saturation = Double.Parse(strArr(3), CI.NumberFormat)
                        LoopData.Precipitation_Rate = Double.Parse(strArr(4), CI.NumberFormat)
                        LoopData.Time_Step = Double.Parse(strArr(5), CI.NumberFormat)
                        LoopData.Porosity = parseDoublesFromString(outputFileReader.ReadLine(), CI)
                        LoopData.PHValue = parseDoublesFromString(outputFileReader.ReadLine(), CI)
                    ElseIf strArr.Count = 8 Then 'latest version
                        LoopData.Simulation_Time = Double.Parse(strArr(0), CI.NumberFormat)
                        'Check for simulation cutoff time
                        If LoopData.Simulation_Time <= PointModel.SimCutOffTime Then
                            Continue While
                        End If
                        LoopData.Corrosion_Rate = Double.Parse(strArr(1), CI.NumberFormat)
                        LoopData.Scaling_Tendency = Double.Parse(strArr(2), CI.NumberFormat)
                        ' In this layout Super_Saturation and Precipitation_Rate are not assigned,
                        ' so the combined series built from them do not get values from this
                        ' block.
                        LoopData.Super_Saturation_FeCO3 = Double.Parse(strArr(3), CI.NumberFormat)
                        LoopData.Super_Saturation_FeS = Double.Parse(strArr(4), CI.NumberFormat)
                        LoopData.Precipitation_Rate_FeCO3 = Double.Parse(strArr(5), CI.NumberFormat)
                        LoopData.Precipitation_Rate_FeS = Double.Parse(strArr(6), CI.NumberFormat)
                        LoopData.Time_Step = Double.Parse(strArr(7), CI.NumberFormat)
                        LoopData.Porosity = parseDoublesFromString(outputFileReader.ReadLine(), CI)
                        LoopData.PHValue = parseDoublesFromString(outputFileReader.ReadLine(), CI)
                    End If
                    'loop and read species information
                    Dim Concentration(NS - 1)() As Double
                    ' Concentration and Flux are jagged arrays indexed by species, then by
                    ' position, in the order of speciesNames.
                    Dim Flux(NS - 1)() As Double
                    For ns_index = 0 To NS - 1
                        ' Rows alternate per species: the concentration of species 0, the flux of
                        ' species 0, the concentration of species 1, and so on.
                        Concentration(ns_index) = parseDoublesFromString(outputFileReader.ReadLine(), CI)
                        Flux(ns_index) = parseDoublesFromString(outputFileReader.ReadLine(), CI)
                    Next
                    LoopData.Species_Concentration = Concentration
                    LoopData.Species_Flux = Flux
                    'add new data set for a loop of dataset
                    dataOfLoops.Add(LoopData)
                End If
            End While

            ' NFL is the number of values in the first species' concentration row of the first
            ' kept loop, not the number of layer positions. If no loop survives the cutoff, or no
            ' species names were read, this index throws and the catch below traces it.
            ' mHasData is then reset, while the loops read so far stay in dataOfLoops.
            NFL = DirectCast(dataOfLoops(0), LoopResult).Species_Concentration(0).Length()

            'Close file
            outputFileReader.Close()

            'Set the state
            mHasData = True
            ' These shared manager flags are cleared only after a successful load, so display and
            ' selection must be redone for the new data. A failed load leaves them as they were.
            CorrosionResultManager.getInstance.IsGraphDisplayed = False
            CorrosionResultManager.getInstance.IsDataSelected = False
        Catch ex As Exception
            ' The reader is closed on every failure path and the error is only traced, so callers
            ' see the failure through mHasData and getLoadState rather than an exception.
            If outputFileReader IsNot Nothing Then outputFileReader.Close()
            Trace.WriteLine("Failed to load output data", TraceEventType.Error.ToString)
            mHasData = False
        End Try        
    End Sub

    Public Sub selectAnalysisType(analysisType As ANALYSIS_TYPE)
        ' Dynamic is never stored, so CurrentAnalysisType keeps its previous value, yet listeners
        ' are still notified.
        If analysisType <> ANALYSIS_TYPE.Dynamic Then
            CurrentAnalysisType = analysisType
        End If

        notifyAnalysisTypeListener()
    End Sub

    Public Overloads Function getLoopResult(ByVal loopIndex As Integer) As LoopResult
        ' There is no range check, so an index outside 0 to getNumOfLoops() - 1 throws from the
        ' ArrayList.
        Return DirectCast(dataOfLoops(loopIndex), LoopResult)
    End Function

    Public Function getNumOfLoops() As Integer
        If dataOfLoops Is Nothing Then
            Return 0
        Else
            Return dataOfLoops.Count
        End If
    End Function

    ''' <summary>
    ''' Returns NFL rather than NY, and returns 0 only when no layer line has been read.
    ''' </summary>
    Public Function getNumOfLayers() As Integer
        If mLayer Is Nothing Then
            Return 0
        Else
            Return Me.NFL
        End If

    End Function

    ''' <summary>
    ''' History types give a time series at position indx, or at fixed positions 0, 1 and 2 for the
    ''' bulk, scale-surface and steel-surface names. Profile types give values across positions for
    ''' loop indx. Corrosion rate, allowance, overall rate, supersaturation and precipitation ignore
    ''' indx. Any other type or name falls through to Nothing.
    ''' </summary>
    Public Function getDataset(ByVal dataName As String, ByVal indx As Integer, ByVal type As ANALYSIS_TYPE,
                                 Optional ByVal specName As String = Nothing) As Series

        Select Case type
            Case ANALYSIS_TYPE.History
                Select Case dataName
                    Case NameList.CORROSION_RATE
                        Return getCorrosionRate()
                    Case NameList.PH_FROM_SIMULATION
                        Return getPHOnLayer(indx)
                    Case NameList.POROSITY
                        Return getPorosityOnLayer(indx)
                    Case NameList.CONCENTRATION
                        Return getConcentrationOnLayer(indx, specName)
                    Case NameList.FLUX
                        Return getFluxOnLayer(indx, specName)
                    Case NameList.CORROSION_ALLOWANCE
                        Return getCorrosionAllowance()
                    Case NameList.OVERALL_CORROSION_RATE
                        Return getOverallCR()
                    Case NameList.SUPER_SATURATION
                        Return getSuperSaturation()
                    Case NameList.PRECIPITATION_RATE
                        Return getPrecipitationRate()
                    Case NameList.SUPER_SATURATION_FeCO3
                        Return getSuperSaturation_FeCO3()
                    Case NameList.SUPER_SATURATION_FES
                        Return getSuperSaturation_FeS()
                    Case NameList.PRECIPITATION_RATE_FECO3
                        Return getPrecipitation_FeCO3()
                    Case NameList.PRECIPITATION_RATE_FES
                        Return getPrecipitation_FeS()
                    Case NameList.BULK_CONCENTRATION
                        Return getFreecorpConcentrationOnLayer(0, specName)
                    Case NameList.SCALE_SURFACE_CONCENTRATION
                        Return getFreecorpConcentrationOnLayer(1, specName)
                    Case NameList.STEEL_SURFACE_CONCENTRATION
                        Return getFreecorpConcentrationOnLayer(2, specName)
                End Select
            Case ANALYSIS_TYPE.Profile
                Select Case dataName
                    Case NameList.PH_FROM_SIMULATION
                        Return getPHOnLoop(indx)
                    Case NameList.POROSITY
                        Return getPorosityOnLoop(indx)
                    Case NameList.CONCENTRATION
                        Return getConcentrationOnLoop(indx, specName)
                    Case NameList.FLUX
                        Return getFluxOnLoop(indx, specName)
                End Select
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' Distances go from meters to micrometers and times from minutes to days through
    ''' Unit.convertFrom. Any other name returns the value unchanged.
    ''' </summary>
    Private Function converttoPostProcessingUnit(ByVal value As Double, ByVal dataName As String) As Double
        Dim baseUnit As Unit = Nothing
        Dim targetUnit As Unit = Nothing
        Select Case dataName
            Case NameList.DISTANCE
                baseUnit = Unit.METER
                targetUnit = Unit.MICROMETER
            Case NameList.TIME
                baseUnit = Unit.MINUTE
                targetUnit = Unit.DAY
        End Select
        ' Each handled case sets both units together, so this test only separates the two handled
        ' names from the rest.
        If baseUnit IsNot Nothing Or targetUnit IsNot Nothing Then
            Return targetUnit.convertFrom(value, baseUnit, False)
        Else
            Return value
        End If
    End Function

    ''' <summary>
    ''' -1 marks a missing list or an index outside the loaded loops. The returned time is not
    ''' converted, unlike the x values of the time series.
    ''' </summary>
    Public Function getSimulationTime(ByVal index As Integer) As Double
        If dataOfLoops Is Nothing Then
            Return -1
        ElseIf index < 0 Or index >= dataOfLoops.Count() Then
            Return -1
        End If
        Return DirectCast(dataOfLoops(index), LoopResult).Simulation_Time
    End Function


    ''' <summary>
    ''' Uses the same -1 convention as getSimulationTime, and a valid position is converted to
    ''' micrometers.
    ''' </summary>
    Public Function getDistance(ByVal index As Integer) As Double
        If Layer Is Nothing Then
            Return -1
        ElseIf index < 0 Or index >= Layer.Length Then
            Return -1
        End If
        Return converttoPostProcessingUnit(Layer(index), NameList.DISTANCE)
    End Function

    ''' <summary>
    ''' Every time-history getter follows this pattern: Nothing for an empty list, otherwise one
    ''' point per kept loop in file order, with the converted time as x and the loop's field as y.
    ''' </summary>
    Public Function getCorrosionRate() As Series
        If dataOfLoops Is Nothing Or dataOfLoops.Count = 0 Then
            Return Nothing
        End If

        Dim len As Integer = dataOfLoops.Count
        Dim points As ArrayList = New ArrayList

        For i As Integer = 0 To len - 1 Step 1
            Dim loopData As LoopResult = CType(dataOfLoops(i), LoopResult)
            points.Add(New Point2D(converttoPostProcessingUnit(loopData.Simulation_Time, NameList.TIME), loopData.Corrosion_Rate))
        Next
        Return New Series(points, NameList.CORROSION_RATE)
    End Function

    ''' <summary>
    ''' Reads the single supersaturation field, which only the 5- and 6-field layouts fill.
    ''' </summary>
    Private Function getSuperSaturation() As Series
        If dataOfLoops Is Nothing Or dataOfLoops.Count = 0 Then
            Return Nothing
        End If

        Dim len As Integer = dataOfLoops.Count
        Dim points As ArrayList = New ArrayList

        For i As Integer = 0 To len - 1 Step 1
            Dim loopData As LoopResult = CType(dataOfLoops(i), LoopResult)
            points.Add(New Point2D(converttoPostProcessingUnit(loopData.Simulation_Time, NameList.TIME), loopData.Super_Saturation))
        Next
        Return New Series(points, NameList.SUPER_SATURATION)
    End Function

    Private Function getSuperSaturation_FeCO3() As Series
        If dataOfLoops Is Nothing Or dataOfLoops.Count = 0 Then
            Return Nothing
        End If

        ' The Try makes any exception while building the series return Nothing instead of reaching
        ' the getDataset caller.
        Try
            Dim points As ArrayList = New ArrayList

            For i As Integer = 0 To dataOfLoops.Count - 1 Step 1
                Dim loopData As LoopResult = CType(dataOfLoops(i), LoopResult)
                points.Add(New Point2D(converttoPostProcessingUnit(loopData.Simulation_Time, NameList.TIME), loopData.Super_Saturation_FeCO3))
            Next
            Return New Series(points, NameList.SUPER_SATURATION_FeCO3)
        Catch e As Exception
            Return Nothing
        End Try        
    End Function

    Private Function getSuperSaturation_FeS() As Series
        If dataOfLoops Is Nothing Or dataOfLoops.Count = 0 Then
            Return Nothing
        End If

        Try
            Dim points As ArrayList = New ArrayList

            For i As Integer = 0 To dataOfLoops.Count - 1 Step 1
                Dim loopData As LoopResult = CType(dataOfLoops(i), LoopResult)
                points.Add(New Point2D(converttoPostProcessingUnit(loopData.Simulation_Time, NameList.TIME), loopData.Super_Saturation_FeS))
            Next
            Return New Series(points, NameList.SUPER_SATURATION_FES)
        Catch e As Exception
            Return Nothing
        End Try        
    End Function

    Private Function getPrecipitation_FeCO3() As Series
        If dataOfLoops Is Nothing Or dataOfLoops.Count = 0 Then
            Return Nothing
        End If

        Try
            Dim points As ArrayList = New ArrayList

            For i As Integer = 0 To dataOfLoops.Count - 1 Step 1
                Dim loopData As LoopResult = CType(dataOfLoops(i), LoopResult)
                points.Add(New Point2D(converttoPostProcessingUnit(loopData.Simulation_Time, NameList.TIME), loopData.Precipitation_Rate_FeCO3))
            Next
            Return New Series(points, NameList.PRECIPITATION_RATE_FECO3)
        Catch e As Exception
            Return Nothing
        End Try        
    End Function

    Private Function getPrecipitation_FeS() As Series
        If dataOfLoops Is Nothing Or dataOfLoops.Count = 0 Then
            Return Nothing
        End If

        Try
            Dim points As ArrayList = New ArrayList

            For i As Integer = 0 To dataOfLoops.Count - 1 Step 1
                Dim loopData As LoopResult = CType(dataOfLoops(i), LoopResult)
                points.Add(New Point2D(converttoPostProcessingUnit(loopData.Simulation_Time, NameList.TIME), loopData.Precipitation_Rate_FeS))
            Next
            Return New Series(points, NameList.PRECIPITATION_RATE_FES)
        Catch e As Exception
            Return Nothing
        End Try        
    End Function

    ''' <summary>
    ''' Precipitation_Rate is filled only by the 6-field layout.
    ''' </summary>
    Private Function getPrecipitationRate() As Series
        If dataOfLoops Is Nothing Or dataOfLoops.Count = 0 Then
            Return Nothing
        End If

        Dim len As Integer = dataOfLoops.Count
        Dim points As ArrayList = New ArrayList

        For i As Integer = 0 To len - 1 Step 1
            Dim loopData As LoopResult = CType(dataOfLoops(i), LoopResult)
            points.Add(New Point2D(converttoPostProcessingUnit(loopData.Simulation_Time, NameList.TIME), loopData.Precipitation_Rate))
        Next
        Return New Series(points, NameList.PRECIPITATION_RATE)
    End Function

    ''' <summary>
    ''' layerIndex is not range-checked, so an index past a loop's porosity row throws out of this
    ''' method.
    ''' </summary>
    Public Function getPorosityOnLayer(ByVal layerIndex As Integer) As Series
        If dataOfLoops Is Nothing Or dataOfLoops.Count = 0 Then
            Return Nothing
        End If

        Dim points As ArrayList = New ArrayList

        For i As Integer = 0 To dataOfLoops.Count - 1 Step 1
            Dim loopData As LoopResult = CType(dataOfLoops(i), LoopResult)
            points.Add(New Point2D(converttoPostProcessingUnit(loopData.Simulation_Time, NameList.TIME), loopData.Porosity(layerIndex)))
        Next
        Return New Series(points, NameList.POROSITY)
    End Function

    ''' <summary>
    ''' Profile getters take one loop and walk positions 0 to NFL - 1, with x taken from Layer in
    ''' micrometers. Here the Try turns a bad loopIndex, or a Layer or porosity row shorter than
    ''' NFL, into Nothing.
    ''' </summary>
    Public Function getPorosityOnLoop(ByVal loopIndex As Integer) As Series
        Try
            If dataOfLoops Is Nothing Or dataOfLoops.Count = 0 Then
                Return Nothing
            End If

            Dim points As ArrayList = New ArrayList

            Dim loopData As LoopResult = CType(dataOfLoops(loopIndex), LoopResult)
            For i As Integer = 0 To NFL - 1 Step 1
                points.Add(New Point2D(converttoPostProcessingUnit(Layer(i), NameList.DISTANCE), loopData.Porosity(i)))
            Next
            Return New Series(points, NameList.POROSITY)
        Catch e As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same time-history pattern, taking one pH value per loop at layerIndex without a range check.
    ''' </summary>
    Public Function getPHOnLayer(ByVal layerIndex As Integer) As Series
        If dataOfLoops Is Nothing Or dataOfLoops.Count = 0 Then
            Return Nothing
        End If

        Dim points As ArrayList = New ArrayList

        For i As Integer = 0 To dataOfLoops.Count - 1 Step 1
            Dim loopData As LoopResult = CType(dataOfLoops(i), LoopResult)
            points.Add(New Point2D(converttoPostProcessingUnit(loopData.Simulation_Time, NameList.TIME), loopData.PHValue(layerIndex)))
        Next
        Return New Series(points, NameList.PH_FROM_SIMULATION)
    End Function

    ''' <summary>
    ''' Same as the porosity profile: any indexing failure returns Nothing.
    ''' </summary>
    Public Function getPHOnLoop(ByVal loopIndex As Integer) As Series
        Try
            If dataOfLoops Is Nothing Or dataOfLoops.Count = 0 Then
                Return Nothing
            End If

            Dim points As ArrayList = New ArrayList

            Dim loopData As LoopResult = CType(dataOfLoops(loopIndex), LoopResult)
            For i As Integer = 0 To NFL - 1 Step 1
                points.Add(New Point2D(converttoPostProcessingUnit(Layer(i), NameList.DISTANCE), loopData.PHValue(i)))
            Next
            Return New Series(points, NameList.PH_FROM_SIMULATION)
        Catch e As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' The species name must match an entry of speciesNames exactly, and Array.IndexOf throws if no
    ''' names have been loaded. Each value is multiplied by the molecular weight for the trimmed
    ''' name and by 1000: 0.002 with a weight of 44 plots as 0.002 times 44 times 1000 = 88.
    ''' </summary>
    Public Function getConcentrationOnLayer(ByVal layerIndex As Integer, ByVal specName As String) As Series
        Dim specIndex As Integer = Array.IndexOf(speciesNames, specName)
        If specIndex = -1 Then
            Return Nothing
        End If

        If dataOfLoops Is Nothing Or dataOfLoops.Count = 0 Then
            Return Nothing
        End If

        Dim points As ArrayList = New ArrayList
        For i As Integer = 0 To dataOfLoops.Count - 1 Step 1
            Dim loopData As LoopResult = CType(dataOfLoops(i), LoopResult)
            Dim converted_concentration As Double = loopData.Species_Concentration(specIndex)(layerIndex) _
                                         * WaterSpecs.get_molecular_weight(Trim(specName)) * 1000
            points.Add(New Point2D(converttoPostProcessingUnit(loopData.Simulation_Time, NameList.TIME), converted_concentration))
        Next
        Return New Series(points, NameList.CONCENTRATION & ": " & specName)
    End Function

    ''' <summary>
    ''' Computes values the same way as getConcentrationOnLayer, but the label depends on
    ''' layerIndex. 0, 1 and 2 map to the bulk, scale-surface and steel-surface names, and any other
    ''' index returns Nothing after the points are built.
    ''' </summary>
    Public Function getFreecorpConcentrationOnLayer(ByVal layerIndex As Integer, ByVal specName As String) As Series
        Dim specIndex As Integer = Array.IndexOf(speciesNames, specName)
        If specIndex = -1 Then
            Return Nothing
        End If

        If dataOfLoops Is Nothing Or dataOfLoops.Count = 0 Then
            Return Nothing
        End If

        Dim points As ArrayList = New ArrayList
        For i As Integer = 0 To dataOfLoops.Count - 1 Step 1
            Dim loopData As LoopResult = CType(dataOfLoops(i), LoopResult)
            Dim converted_concentration As Double = loopData.Species_Concentration(specIndex)(layerIndex) _
            * WaterSpecs.get_molecular_weight(Trim(specName)) * 1000
            points.Add(New Point2D(converttoPostProcessingUnit(loopData.Simulation_Time, NameList.TIME), converted_concentration))
        Next
        Select Case layerIndex
            Case 0
                Return New Series(points, NameList.BULK_CONCENTRATION & ": " & specName)
            Case 1
                Return New Series(points, NameList.SCALE_SURFACE_CONCENTRATION & ": " & specName)
            Case 2
                Return New Series(points, NameList.STEEL_SURFACE_CONCENTRATION & ": " & specName)
        End Select
    End Function

    ''' <summary>
    ''' Unlike the porosity and pH profiles, no Try guards this loop, so a bad loopIndex or a Layer
    ''' shorter than NFL throws to the caller.
    ''' </summary>
    Public Function getConcentrationOnLoop(ByVal loopIndex As Integer, ByVal specName As String)
        Dim specIndex As Integer = Array.IndexOf(speciesNames, specName)
        If specIndex = -1 Then
            Return Nothing
        End If

        If dataOfLoops Is Nothing Or dataOfLoops.Count = 0 Then
            Return Nothing
        End If

        Dim points As ArrayList = New ArrayList
        Dim loopData As LoopResult = CType(dataOfLoops(loopIndex), LoopResult)
        For i As Integer = 0 To NFL - 1 Step 1
            Dim converted_concentration As Double = loopData.Species_Concentration(specIndex)(i) _
            * WaterSpecs.get_molecular_weight(Trim(specName)) * 1000
            points.Add(New Point2D(converttoPostProcessingUnit(Layer(i), NameList.DISTANCE), converted_concentration))
        Next
        Return New Series(points, NameList.CONCENTRATION & ": " & specName)
    End Function

    ''' <summary>
    ''' Flux is plotted as stored, without the molecular-weight scaling used for concentration.
    ''' </summary>
    Public Function getFluxOnLayer(ByVal layerIndex As Integer, ByVal specName As String) As Series
        Dim specIndex As Integer = Array.IndexOf(speciesNames, specName)
        If specIndex = -1 Then
            Return Nothing
        End If

        If dataOfLoops Is Nothing Or dataOfLoops.Count = 0 Then
            Return Nothing
        End If

        Dim points As ArrayList = New ArrayList

        For i As Integer = 0 To dataOfLoops.Count - 1 Step 1
            Dim loopData As LoopResult = CType(dataOfLoops(i), LoopResult)
            points.Add(New Point2D(converttoPostProcessingUnit(loopData.Simulation_Time, NameList.TIME),
                               loopData.Species_Flux(specIndex)(layerIndex)))
        Next
        Return New Series(points, NameList.FLUX & ": " & specName)
    End Function

    ''' <summary>
    ''' Builds the flux profile of one species across NFL positions. As with concentration, indexing
    ''' failures are not caught.
    ''' </summary>
    Public Function getFluxOnLoop(ByVal loopIndex As Integer, ByVal specName As String)
        Dim specIndex As Integer = Array.IndexOf(speciesNames, specName)
        If specIndex = -1 Then
            Return Nothing
        End If

        If dataOfLoops Is Nothing Or dataOfLoops.Count = 0 Then
            Return Nothing
        End If

        Dim points As ArrayList = New ArrayList

        Dim loopData As LoopResult = CType(dataOfLoops(loopIndex), LoopResult)
        For i As Integer = 0 To NFL - 1 Step 1
            points.Add(New Point2D(converttoPostProcessingUnit(Layer(i), NameList.DISTANCE), loopData.Species_Flux(specIndex)(i)))
        Next
        Return New Series(points, NameList.FLUX & ": " & specName)        
    End Function

    ''' <summary>
    ''' Corrosion_Allowance is not assigned in loadData, so this series shows whatever each
    ''' LoopResult holds for it.
    ''' </summary>
    Public Function getCorrosionAllowance() As Series
        If dataOfLoops Is Nothing Or dataOfLoops.Count = 0 Then
            Return Nothing
        End If

        Dim len As Integer = dataOfLoops.Count
        Dim points As ArrayList = New ArrayList

        For i As Integer = 0 To len - 1 Step 1
            Dim loopData As LoopResult = CType(dataOfLoops(i), LoopResult)
            points.Add(New Point2D(converttoPostProcessingUnit(loopData.Simulation_Time, NameList.TIME), loopData.Corrosion_Allowance))
        Next
        Return New Series(points, NameList.CORROSION_ALLOWANCE)
    End Function

    ''' <summary>
    ''' Overall_CorrosionRate is also not assigned in loadData, so this series plots the value each
    ''' LoopResult carries.
    ''' </summary>
    Public Function getOverallCR() As Series
        If dataOfLoops Is Nothing Or dataOfLoops.Count = 0 Then
            Return Nothing
        End If

        Dim len As Integer = dataOfLoops.Count
        Dim points As ArrayList = New ArrayList
        For i As Integer = 0 To len - 1 Step 1
            Dim loopData As LoopResult = CType(dataOfLoops(i), LoopResult)
            points.Add(New Point2D(converttoPostProcessingUnit(loopData.Simulation_Time, NameList.TIME), loopData.Overall_CorrosionRate))
        Next
        Return New Series(points, NameList.OVERALL_CORROSION_RATE)
    End Function

    ''' <summary>
    ''' Returns the value of the first loop whose time is strictly after simTime: with loops at 10,
    ''' 20 and 30, a simTime of 20 gives the loop at 30. If no loop is later, the function ends
    ''' without a Return and yields 0.
    ''' </summary>
    Public Function getScalingTendency(ByVal simTime As Double) As Double
        For i As Integer = 0 To dataOfLoops.Count - 1 Step 1
            Dim loopData As LoopResult = CType(dataOfLoops(i), LoopResult)
            If loopData.Simulation_Time > simTime Then
                Return loopData.Scaling_Tendency
            End If
        Next
    End Function

    ''' <summary>
    ''' Uses the same lookup for corrosion rate, while the overload without arguments returns the
    ''' whole series.
    ''' </summary>
    Public Function getCorrosionRate(ByVal simTime As Double) As Double
        For i As Integer = 0 To dataOfLoops.Count - 1 Step 1
            Dim loopData As LoopResult = CType(dataOfLoops(i), LoopResult)
            If loopData.Simulation_Time > simTime Then
                Return loopData.Corrosion_Rate
            End If
        Next
    End Function

    ''' <summary>
    ''' Returns the array itself, so a caller that changes it also changes the lookups in the
    ''' species getters.
    ''' </summary>
    Public Function getSpeciesNames() As String()
        Return Me.speciesNames
    End Function

    Public Overrides Function getDescId() As String
        Return NameList.SINGLE_POINT_MODEL_RESULT_DESC
    End Function

    ''' <summary>
    ''' Writes a header row at (row, column), a unit row beneath it, then one row per loop starting
    ''' at row + 2. Only time, corrosion rate and precipitation rate get unit labels. The returned
    ''' pair points at the unit row, not past the data.
    ''' </summary>
    Public Overrides Function writeInExcel(ByVal sheet As Microsoft.Office.Interop.Excel.Worksheet, ByVal row As Integer, ByVal column As Integer) As Integer()
        Dim outputIndx As Integer() = {row, column}
        If dataOfLoops Is Nothing Or dataOfLoops.Count = 0 Then
            Return outputIndx
        End If

        'add necessary infor
        sheet.Cells(outputIndx(0), outputIndx(1)).Value = NameList.SIMU_TIME
        sheet.Cells(outputIndx(0), outputIndx(1) + 1).Value = NameList.CORROSION_RATE
        sheet.Cells(outputIndx(0), outputIndx(1) + 2).Value = NameList.PH
        sheet.Cells(outputIndx(0), outputIndx(1) + 3).Value = NameList.SUPER_SATURATION
        sheet.Cells(outputIndx(0), outputIndx(1) + 4).Value = NameList.PRECIPITATION_RATE
        sheet.Cells(outputIndx(0), outputIndx(1) + 5).Value = NameList.POROSITY
        ' Heading 3 and Heading 4 are built-in Excel cell styles, applied here to the six columns
        ' of each header row.
        sheet.Range(sheet.Cells(outputIndx(0), outputIndx(1)), sheet.Cells(outputIndx(0), outputIndx(1) + 5)).Style = "Heading 3"

        outputIndx(0) += 1
        sheet.Cells(outputIndx(0), outputIndx(1)).Value = Unit.MINUTE.getName
        sheet.Cells(outputIndx(0), outputIndx(1) + 1).Value = Unit.MM_PER_YEAR.getName
        sheet.Cells(outputIndx(0), outputIndx(1) + 4).Value = Unit.KMOL_M2_S.getName
        sheet.Range(sheet.Cells(outputIndx(0), outputIndx(1)), sheet.Cells(outputIndx(0), outputIndx(1) + 5)).Style = "Heading 4"

        For i As Integer = 0 To dataOfLoops.Count - 1 Step 1
            Dim loopData As LoopResult = CType(dataOfLoops(i), LoopResult)
            sheet.Cells(outputIndx(0) + i + 1, outputIndx(1)).Value = loopData.Simulation_Time
            sheet.Cells(outputIndx(0) + i + 1, outputIndx(1) + 1).Value = loopData.Corrosion_Rate
            sheet.Cells(outputIndx(0) + i + 1, outputIndx(1) + 2).Value = loopData.PHValue
            sheet.Cells(outputIndx(0) + i + 1, outputIndx(1) + 3).Value = loopData.Super_Saturation
            sheet.Cells(outputIndx(0) + i + 1, outputIndx(1) + 4).Value = loopData.Precipitation_Rate
            sheet.Cells(outputIndx(0) + i + 1, outputIndx(1) + 5).Value = loopData.Porosity
        Next
        ' AutoFit always targets columns A to H, whatever column was passed in.
        sheet.Range("A1:H1").EntireColumn.AutoFit()

        Return outputIndx
    End Function

    ''' <summary>
    ''' used in optimization
    ''' </summary>
    Public Function getFinalCR() As Double
        ' Takes the last kept loop, and an empty list makes the index -1 so the ArrayList throws.
        Return DirectCast(dataOfLoops.Item(dataOfLoops.Count() - 1), LoopResult).Corrosion_Rate
    End Function


    Public Overrides Function newClone(ByRef parent As AbstractModel) As AbstractModel
        Dim clone As SinglePointModelResult = New SinglePointModelResult
        clone.setCorrosionCase(Me.getCorrosionCase())
        clone.outputFileReader = outputFileReader
        ' The result name is copied as a string, while the corrosion case goes to setCorrosionCase
        ' as the same reference.
        clone.mCorrosionResultName = CType(Me.mCorrosionResultName.Clone, String)
        clone.NFL = NFL
        If speciesNames IsNot Nothing Then
            clone.speciesNames = CType(speciesNames.Clone, String())
        End If
        If mLayer IsNot Nothing Then
            clone.mLayer = CType(mLayer.Clone, Double())
        End If
        ' ArrayList.Clone is a shallow copy, so the clone shares the same LoopResult objects, and
        ' the reader is shared too. speciesNames and mLayer are copied only when loaded.
        ' NY, OutputPath and mHasData are not copied.
        clone.dataOfLoops = CType(Me.dataOfLoops.Clone, ArrayList)
        clone.CurrentAnalysisType = Me.CurrentAnalysisType

        Return clone
    End Function

    Public Overrides Sub generateFlotoolsReport(ByVal path As String)
    End Sub

End Class
End Namespace
