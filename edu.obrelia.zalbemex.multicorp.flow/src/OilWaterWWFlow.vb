' Models oil-water pipe flow: from fluid properties, geometry and velocity inputs it decides
' whether water wets the wall, by which mechanism and in which flow pattern, then sets pressure
' gradient, holdup, water layer thickness and wall shear stress. calculating() splits on water cut
' versus the inversion point, and both sides run droplet helpers inside bisection searches for
' critical mixture velocities, with the phase arguments swapped for oil-in-water. Stratified cases
' solve the layer height through a Solver that calls getFunctionValue, which runs llMomentum and
' leaves its results in shared fields. getPlotSeries sweeps water cut through the same searches to
' draw a flow map, cached per map style.
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.observer
Imports edu.obrelia.zalbemex.util.units
Imports edu.obrelia.zalbemex.util.plot
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.multicorp.linetopography

''' <summary>
''' The class OilWaterFlow models the dispersed oil-water flow
''' and calulates the terminal velocity of staying liquid water. 
''' </summary>
<Serializable()> Public Class OilWaterWWFlow
    Inherits AbstractLiquidFlowModel
    Implements ParameterValueChangeListener, Solvable

    ''' <summary>
    ''' Options for the pressure drop/rise input. setLogicOfPressureDropRise acts only on Dissmiss,
    ''' which makes the pressure drop/rise value an output; for Input it leaves that value's state
    ''' alone.
    ''' </summary>
    Enum pressureDropRiseOptions
        Dissmiss = 0
        Input = 1
    End Enum

    ''' <summary>
    ''' calcDragCoefficient and calcDragCoefficient2 compare the OIL_TYPE parameter with Crude_Oil
    ''' to pick the 24/Re-based drag law; Condensate and Refined_Oil both take the branch that
    ''' depends on the viscosity ratio.
    ''' </summary>
    Enum OilType
        Crude_Oil = 0
        Condensate = 1
        Refined_Oil = 2
    End Enum

    ''' <summary>
    ''' Axis layouts of the flow regime map, also used as the key of the flowMaps cache. OilWater
    ''' plots superficial water velocity against superficial oil velocity; Mixture plots water cut
    ''' in percent against mixture velocity.
    ''' </summary>
    Enum FlowMapStyle
        OilWater = 0
        Mixture = 1
    End Enum


    ''' <summary>
    ''' Both constructors only tag the model with its name; when a case is given, it is handed to
    ''' the base class.
    ''' </summary>
    Public Sub New(ByVal c As AbstractCase)
        MyBase.New(c)
        mModelName = NameList.MODEL_NAME_OIL_WATER_WW_FLOW
    End Sub

    Public Sub New()
        MyBase.New()
        mModelName = NameList.MODEL_NAME_OIL_WATER_WW_FLOW
    End Sub
    Public Overrides Function getFlowType() As Integer
        getFlowType = 2
    End Function

    ''' <summary>
    ''' Layer results shared between methods. llMomentum writes the in-situ water and oil velocities
    ''' and the wall shear stresses for a trial layer height, and calculating reads them after its
    ''' own llMomentum call. The dispersed branches of calculating overwrite UW and TauW directly.
    ''' </summary>
    Dim UW, UO, TauW, TauO As Double
    ''' <summary>
    ''' Pressure gradient of the stratified two-layer balance (friction plus water weight). It is
    ''' valid only for the height passed to the most recent llMomentum call.
    ''' </summary>
    Dim DPtotal_stratified As Double
    ''' <summary>
    ''' Water area fraction aw/ad from the latest llMomentum call. The oil-in-water branches of
    ''' calculating report it as holdup, and the dispersed one first sets it to one minus the oil
    ''' holdup. Methods that declare their own Ew parameter or local hide this field.
    ''' </summary>
    Dim Ew As Double
    ''' <summary>
    ''' Momentum residual of the two-layer model, set by llMomentum. getFunctionValue returns it so
    ''' the Solver can drive it to zero over the layer height.
    ''' </summary>
    Dim funcF As Double
    ''' <summary>
    ''' Inclination limit in degrees. It is always converted to radians and compared with the
    ''' absolute section inclination, so -88 degrees counts as above it. Above the limit, churn
    ''' patterns replace stratified ones, the deformation criterion is dropped, and the flow map
    ''' fills the churn series.
    ''' </summary>
    Private inclinationStratifiedChurn As Double = 85
    ''' <summary>
    ''' Upper bracket, in the velocity unit of the inputs, for the bisections in
    ''' calcCritMixVelTurbulent, calcCritMixVelConc and calcCritMixVelDef. A root above this value
    ''' cannot be found.
    ''' </summary>
    Private SolverUmUpbound As Double = 100

    ''' <summary>
    ''' Current flow map style. The plot name, axis and series methods all read it, so changing it
    ''' switches both the axes and which cached series getPlotSeries returns.
    ''' </summary>
    Private mFlowMapStyle As FlowMapStyle = FlowMapStyle.OilWater
    Public Property FlowMapType() As FlowMapStyle
        Get
            FlowMapType = mFlowMapStyle
        End Get
        Set(ByVal value As FlowMapStyle)
            mFlowMapStyle = value
        End Set
    End Property


    ''' <summary>
    ''' Volume-weighted by getWaterCut, so it follows whichever velocity input type is active. For
    ''' example, water cut 0.3, oil 850 and water 1000 kg/m3 give 0.7*850 + 0.3*1000 = 895.
    ''' </summary>
    Public Overrides Function getMixtureDensity() As Double
        Dim OilDensity As Double = getParameter(NameList.OIL_DENSITY).getDoubleValue()
        Dim WaterDensity As Double = getParameter(NameList.WATER_DENSITY).getDoubleValue()
        getMixtureDensity = (1.0 - getWaterCut()) * OilDensity + getWaterCut() * WaterDensity
    End Function

    ''' <summary>
    ''' The base class sets its input/output flags first; the inversion point logic runs after it,
    ''' so the option decides that parameter's role.
    ''' </summary>
    Public Overrides Sub setInputsAndOutputs()
        MyBase.setInputsAndOutputs()
        setLogicOfInversionPoint()
    End Sub

    ''' <summary>
    ''' Option 0 makes the inversion point a user input. Option 1 makes it an output, which
    ''' calculating then fills from calcPhaseInversion. Any other option value leaves the
    ''' parameter's state untouched.
    ''' </summary>
    Private Sub setLogicOfInversionPoint()
        Dim pip As OptionParameter = getParameter("Inversion Point Input")
        Dim ip As Parameter = getParameter(NameList.OIL_WATER_INVERSION_POINT)
        Select Case (pip.getIntegerValue)
            Case 0
                ip.setAsInput()
            Case 1
                ip.setAsOutput(True)
        End Select
    End Sub

    Private Sub setLogicOfPressureDropRise()
        '' the pressure dropr input option
        Dim usOpt As OptionParameter = getParameter(NameList.PRESSURE_DROPRISE_UPSTREAM)
        Dim DPvalue As Parameter = getParameter(NameList.PRESSURE_DROPRISE_VALUE)
        Select Case (usOpt.getIntegerValue)
            Case pressureDropRiseOptions.Dissmiss
                DPvalue.setAsOutput(True)
        End Select
    End Sub

    ''' <summary>
    ''' Keeps the four velocity parameters consistent with whichever pair is the input. In mixture
    ''' mode, Um 2 and cut 0.25 give Usw 0.5 and Uso 1.5. In superficial mode, Usw 0.5 and Uso 1.5
    ''' give cut 0.25 and Um 2. If both superficial velocities are zero, the cut becomes 0/0, which
    ''' is NaN for doubles.
    ''' </summary>
    Private Sub syncVelocityRelateParameters()
        Select Case (getParameter(NameList.VELOCITY_INPUT_TYPE).getIntegerValue())
            Case VelTypes.MIXTURE_VEL  ' WOR + Um -> Uso + Usw
                getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).setValue(getParameter(NameList.MIXTURE_VELOCITY).getDoubleValue * getParameter(NameList.WATER_CUT).getDoubleValue, True, True, False, False)
                getParameter(NameList.SUPERFICIAL_OIL_VELOCITY).setValue(getParameter(NameList.MIXTURE_VELOCITY).getDoubleValue * (1 - getParameter(NameList.WATER_CUT).getDoubleValue), True, True, False, False)
            Case VelTypes.OIL_WATER_VEL  'Uso + Usw -> WOR + Um
                getParameter(NameList.WATER_CUT).setValue(getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue / (getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue + getParameter(NameList.SUPERFICIAL_OIL_VELOCITY).getDoubleValue), True, True, False, False)
                getParameter(NameList.MIXTURE_VELOCITY).setValue(getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue + getParameter(NameList.SUPERFICIAL_OIL_VELOCITY).getDoubleValue, True, True, False, False)
        End Select
    End Sub

    ''' <summary>
    ''' Derives the cut from the active input pair rather than from the stored WATER_CUT alone, so
    ''' the result follows the inputs even before the parameters are synced. Any other input type
    ''' leaves the function's default result of 0.
    ''' </summary>
    Public Overrides Function getWaterCut() As Double
        Select Case (getParameter(NameList.VELOCITY_INPUT_TYPE).getIntegerValue())
            Case VelTypes.MIXTURE_VEL
                getWaterCut = getParameter(NameList.WATER_CUT).getDoubleValue
            Case VelTypes.OIL_WATER_VEL
                Dim VSW As Double = getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue
                Dim VSO As Double = getParameter(NameList.SUPERFICIAL_OIL_VELOCITY).getDoubleValue()
                getWaterCut = VSW / (VSO + VSW)
        End Select
    End Function

    ''' <summary>
    ''' Uses the same selection as getWaterCut: the stored mixture velocity in mixture mode, the sum
    ''' of the superficial velocities in superficial mode, and 0 for any other input type.
    ''' </summary>
    Public Function getMixtureVelocity() As Double
        Select Case (getParameter(NameList.VELOCITY_INPUT_TYPE).getIntegerValue())
            Case VelTypes.MIXTURE_VEL
                getMixtureVelocity = getParameter(NameList.MIXTURE_VELOCITY).getDoubleValue
            Case VelTypes.OIL_WATER_VEL
                getMixtureVelocity = getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue + getParameter(NameList.SUPERFICIAL_OIL_VELOCITY).getDoubleValue
        End Select
    End Function

    ''' <summary>
    ''' In mixture mode this is the water share of the mixture velocity, so Um 3 and cut 0.2 give
    ''' 0.6. In superficial mode it is the stored value.
    ''' </summary>
    Public Overrides Function getSuperficialWaterVelocity() As Double
        Select Case (getParameter(NameList.VELOCITY_INPUT_TYPE).getIntegerValue())
            Case VelTypes.MIXTURE_VEL
                getSuperficialWaterVelocity = getParameter(NameList.MIXTURE_VELOCITY).getDoubleValue * getParameter(NameList.WATER_CUT).getDoubleValue
            Case VelTypes.OIL_WATER_VEL
                getSuperficialWaterVelocity = getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue

        End Select
    End Function

    ''' <summary>
    ''' The oil share, complementing getSuperficialWaterVelocity: Um 3 and cut 0.2 give 2.4.
    ''' </summary>
    Public Overrides Function getSuperficialOilVelocity() As Double
        Select Case (getParameter(NameList.VELOCITY_INPUT_TYPE).getIntegerValue())
            Case VelTypes.MIXTURE_VEL
                getSuperficialOilVelocity = getParameter(NameList.MIXTURE_VELOCITY).getDoubleValue * (1 - getParameter(NameList.WATER_CUT).getDoubleValue)
            Case VelTypes.OIL_WATER_VEL
                getSuperficialOilVelocity = getParameter(NameList.SUPERFICIAL_OIL_VELOCITY).getDoubleValue
        End Select
    End Function

    ''' <summary>
    ''' Computes the inversion point from the viscosity ratio. Equal viscosities give 0.5, and oil
    ''' ten times as viscous as water gives 0.5 - 0.1088*log10(10) = 0.3912. A more viscous oil
    ''' therefore lowers the water cut at which calculating switches to the oil-in-water branch.
    ''' </summary>
    Public Function calcPhaseInversion() As Double
        calcPhaseInversion = 0.5 - 0.1088 * Math.Log10(CDbl(getParamValue(NameList.OIL_VISCOSITY)) / CDbl(getParamValue(NameList.WATER_VISCOSITY)))
    End Function

    Private Sub calFlowCharacteristic()
        ' CType throws InvalidCastException if the case's current section is not a PipeSection.
        Me.mFlowCharacteristics = New SinglePhaseCharacteristics(Me, CType(Me.mCorrosionCase.getCurrentSection, PipeSection))
    End Sub

    'This Function should be played by DPFlowModel class
    Private Sub calFlowPattern()
        ' Sets a stratified pattern with water wetting, whatever the inputs are.
        getParameter(NameList.FLOW_PATTERN).setValue(NameList.FLOW_PATTERN_STRATIFIED, True, True, False, False)
        getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_WATERWETTING, True, True, False, False)
    End Sub

    ''' <summary>
    ''' First pushes the four velocity values into their parameters, so the axis parameters and the
    ''' operating point match the active input type. A cached series list for the current style is
    ''' returned as is. Otherwise the map is computed; an empty result, which is what a stopped
    ''' calculation returns, is handed back without caching, so the next request recomputes. State
    ''' listeners are notified on every path.
    ''' </summary>
    Public Overrides Overloads Function getPlotSeries() As ArrayList
        getParameter(NameList.SUPERFICIAL_OIL_VELOCITY).setValue(getSuperficialOilVelocity, True, True, False, False)
        getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).setValue(getSuperficialWaterVelocity, True, True, False, False)
        getParameter(NameList.WATER_CUT).setValue(getWaterCut, True, True, False, False)
        getParameter(NameList.MIXTURE_VELOCITY).setValue(getMixtureVelocity, True, True, False, False)

        If (flowMaps.ContainsKey(FlowMapType)) Then
            notifyStateListeners()
            Return flowMaps(FlowMapType)
        Else
            Dim ss As ArrayList = getPlotSeriesforFlowMap(mFlowMapStyle)
            If ss.Count = 0 Then
                notifyStateListeners()
                Return ss
            End If
            ' Assigning through the indexer replaces an existing entry; Add is used only when the
            ' key is absent.
            If (flowMaps.ContainsKey(FlowMapType)) Then
                flowMaps(FlowMapType) = ss
            Else
                flowMaps.Add(FlowMapType, ss)
            End If
            notifyStateListeners()
            Return ss
        End If
    End Function

    ''' <summary>
    ''' The title names the two plotted quantities of the current style as y versus x, for example
    ''' mixture velocity vs. water cut for Mixture.
    ''' </summary>
    Public Overrides Function getPlotName() As String
        If mFlowMapStyle = FlowMapStyle.Mixture Then
            getPlotName = NameList.FLOW_REGIME_MAP & " (" & NameList.MIXTURE_VELOCITY & " vs. " & NameList.WATER_CUT & ")"
        Else
            getPlotName = NameList.FLOW_REGIME_MAP & " (" & NameList.SUPERFICIAL_OIL_VELOCITY & " vs. " & NameList.SUPERFICIAL_WATER_VELOCITY & ")"
        End If
    End Function

    ''' <summary>
    ''' The axis labels and axis parameters below all follow the same rule. Mixture puts water cut
    ''' (in percent) on x and mixture velocity on y; OilWater puts superficial water velocity on x
    ''' and superficial oil velocity on y, both in m/s.
    ''' </summary>
    Public Overrides Function getPlotXAxisName() As String
        If mFlowMapStyle = FlowMapStyle.Mixture Then
            getPlotXAxisName = getParameter(NameList.WATER_CUT).toCommentsString(Unit.PERCENTAGE)
        Else
            getPlotXAxisName = getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).toCommentsString(Unit.METER_PER_SECOND)
        End If
    End Function

    Public Overrides Function getPlotYAxisName() As String
        If mFlowMapStyle = FlowMapStyle.Mixture Then
            getPlotYAxisName = getParameter(NameList.MIXTURE_VELOCITY).toCommentsString(Unit.METER_PER_SECOND)
        Else
            getPlotYAxisName = getParameter(NameList.SUPERFICIAL_OIL_VELOCITY).toCommentsString(Unit.METER_PER_SECOND)
        End If
    End Function

    ''' <summary>
    ''' Returns the parameter object rather than its value, so the plot reads the current operating
    ''' value itself.
    ''' </summary>
    Public Overrides Function getPlotXAxisParam() As AbstractParameter
        If mFlowMapStyle = FlowMapStyle.Mixture Then
            getPlotXAxisParam = getParameter(NameList.WATER_CUT)
        Else
            getPlotXAxisParam = getParameter(NameList.SUPERFICIAL_WATER_VELOCITY)
        End If
    End Function

    Public Overrides Function getPlotYAxisParam() As AbstractParameter
        If mFlowMapStyle = FlowMapStyle.Mixture Then
            getPlotYAxisParam = getParameter(NameList.MIXTURE_VELOCITY)
        Else
            getPlotYAxisParam = getParameter(NameList.SUPERFICIAL_OIL_VELOCITY)
        End If
    End Function



    ''' <summary>
    ''' Sweeps water cut below the inversion point for water-in-oil boundaries and above it for
    ''' oil-in-water boundaries, turning each critical mixture velocity into a map point. It then
    ''' adds a line at the inversion point and the operating point. A stop request aborts with an
    ''' empty list. Series are appended in a fixed order and only when they have points; the
    ''' operating point always comes last.
    ''' </summary>
    Private Function getPlotSeriesforFlowMap(ByVal fms As FlowMapStyle) As ArrayList
        Dim ss As New ArrayList

        Dim p_WiO_FSD As New ArrayList
        Dim p_WiO_SSD As New ArrayList
        Dim p_WiO_SD As New ArrayList

        Dim p_WiO_CD As New ArrayList
        Dim p_OiW As New ArrayList
        Dim p_lineIP As New ArrayList
        Dim p_OiW_C As New ArrayList

        ' The inversion point splits the sweep. It is read from the parameter, so when it is an
        ' output it holds whatever calculating last wrote there.
        Dim IP As Double = getParameter(NameList.OIL_WATER_INVERSION_POINT).getDoubleValue()
        Dim inclination As Double = getParameter(NameList.SECTION_INCLINATION).getDoubleValue() * Math.PI / 180
        Dim aveUm, aveUmOiWSemi As Double
        ' Velocity ceiling of the map: boundary points above it are dropped, and the inversion
        ' point line is drawn up to it.
        Dim NoPointOiW As Double = 8
        ' First water cut of the water-in-oil sweep. uxStep and ewStep are the cut increments of
        ' the two sweeps.
        Dim xxStep As Double = 0.0025
        Dim uxStep As Double = 0.01
        Dim ewStep As Double = 0.01

        Trace.WriteLine("Calculation of phase wetting bound in oil-water flow has started", TraceEventType.Information.ToString())

        ' Water cuts run from 0.0025 to IP - 0.0025 in steps of 0.01. With IP 0.4 that is 0.0025,
        ' 0.0125, ..., 0.3925, i.e. 40 points, and each point runs several nested bisections.
        For xx As Double = xxStep To IP - 0.0025 Step uxStep
            ' The shared stop flag is reset before returning, so the next map request runs; the
            ' empty list tells getPlotSeries not to cache.
            If FlowModel.StopFlowMapCalculation Then
                FlowModel.StopFlowMapCalculation = False
                notifyFlowMapStatusListenerToShow("Flow map calculation is stopped! Choose a Flow map to recalculate.", 0)
                Trace.Write("Flow map calculation is stopped! Choose a Flow map to recalculate.", TraceEventType.Warning.ToString())
                Return New ArrayList
            End If
            ' Progress is reported as the current water cut out of 1; the update after both sweeps
            ' sets it to complete.
            notifyFlowMapProgressListenerToUpdate(xx, 1)
            notifyFlowMapStatusListenerToShow("Calculating phase wetting and flow pattern bounds for water cut" & xx.ToString, 0)
            ' Wetting boundary for this cut. calculating uses the same function to produce
            ' CRITICAL_MIXTURE_VELOCITY.
            aveUm = calcCritMixVel_WiO(xx, IP)
            ' Near-vertical sections get a single churn boundary series. Each point is (cut*100,
            ' Um) in Mixture style or (cut*Um, (1-cut)*Um) in OilWater style; for example, cut 0.2
            ' and Um 2 give (20, 2) or (0.4, 1.6).
            If Math.Abs(inclination) > inclinationStratifiedChurn * Math.PI / 180 Then
                If aveUm <= NoPointOiW Then
                    If mFlowMapStyle = FlowMapStyle.Mixture Then
                        p_WiO_CD.Add(New Point2D(xx * 100, aveUm))
                    Else : p_WiO_CD.Add(New Point2D(xx * aveUm, (1 - xx) * aveUm))
                    End If

                End If
            Else
                ' If the semi-dispersed pattern boundary lies below the wetting boundary, both are
                ' plotted: the pattern line goes into p_WiO_FSD and the wetting line into
                ' p_WiO_SSD. Otherwise only the wetting line goes into p_WiO_SD. Points above
                ' NoPointOiW are skipped in every case.
                aveUmOiWSemi = calcCritMixVel_WiOSemi(xx, IP)
                '' plot the flow pattern transition line even it is in the semi-dispersed regime
                If aveUmOiWSemi < aveUm And aveUmOiWSemi <= NoPointOiW Then
                    If mFlowMapStyle = FlowMapStyle.Mixture Then
                        p_WiO_FSD.Add(New Point2D(xx * 100, aveUmOiWSemi))
                        '' plot the wetting transition line only when it is in the observe range
                        If aveUm <= NoPointOiW Then p_WiO_SSD.Add(New Point2D(xx * 100, aveUm))
                    Else
                        p_WiO_FSD.Add(New Point2D(xx * aveUmOiWSemi, (1 - xx) * aveUmOiWSemi))
                        '' plot the wetting transition line only when it is in the observe range
                        If aveUm <= NoPointOiW Then p_WiO_SSD.Add(New Point2D(xx * aveUm, (1 - xx) * aveUm))
                    End If
                Else
                    '' plot the wetting transition only when it is in the observe range
                    If aveUm <= NoPointOiW Then
                        If mFlowMapStyle = FlowMapStyle.Mixture Then
                            p_WiO_SD.Add(New Point2D(xx * 100, aveUm))
                        Else : p_WiO_SD.Add(New Point2D(xx * aveUm, (1 - xx) * aveUm))
                        End If
                    End If
                End If

            End If

        Next

        ' Oil-in-water sweep from IP + 0.005 to 0.995 in steps of 0.01, about 60 cuts for IP 0.4.
        ' It uses the same stop handling as the first loop.
        For xx As Double = IP + 0.005 To 0.995 Step ewStep
            If FlowModel.StopFlowMapCalculation Then
                FlowModel.StopFlowMapCalculation = False
                notifyFlowMapStatusListenerToShow("Flow map calculation is stopped! Choose a Flow map to recalculate.", 0)
                Trace.Write("Flow map calculation is stopped! Choose a Flow map to recalculate.", TraceEventType.Warning.ToString())
                Return New ArrayList
            End If
            notifyFlowMapProgressListenerToUpdate(xx, 1)
            notifyFlowMapStatusListenerToShow("Calculating flow pattern bound for water cut" & xx.ToString, 0)
            ' Only the dispersion boundary is computed above the inversion point, where
            ' calculating always sets water wetting. Near-vertical sections put it in the churn
            ' series p_OiW_C, others in p_OiW.
            aveUmOiWSemi = calcCritMixVel_OiWSemi(xx, IP)
            If Math.Abs(inclination) > inclinationStratifiedChurn * Math.PI / 180 Then
                If aveUmOiWSemi <= NoPointOiW Then
                    If mFlowMapStyle = FlowMapStyle.Mixture Then
                        p_OiW_C.Add(New Point2D(xx * 100.0, aveUmOiWSemi))
                    Else : p_OiW_C.Add(New Point2D(xx * aveUmOiWSemi, (1 - xx) * aveUmOiWSemi))
                    End If

                End If
            Else
                If aveUmOiWSemi <= NoPointOiW Then

                    If mFlowMapStyle = FlowMapStyle.Mixture Then
                        p_OiW.Add(New Point2D(xx * 100.0, aveUmOiWSemi))
                    Else : p_OiW.Add(New Point2D(xx * aveUmOiWSemi, (1 - xx) * aveUmOiWSemi))
                    End If


                End If
            End If
        Next
        '' the e line when inclination changes

        For aveUm = 0.1 To NoPointOiW Step 0.2
            ' The enclosing loop steps the mixture velocity through 0.1, 0.3, ..., 7.9 and reuses
            ' aveUm as its counter. The resulting line is vertical at IP*100 in Mixture style, and
            ' in OilWater style it is a ray from the origin with slope (1-IP)/IP.
            If mFlowMapStyle = FlowMapStyle.Mixture Then
                p_lineIP.Add(New Point2D(IP * 100.0, aveUm))
            Else : p_lineIP.Add(New Point2D(IP * aveUm, (1 - IP) * aveUm))
            End If
        Next
        notifyFlowMapProgressListenerToUpdate(1, 1)

        ' Each boundary series gets a fixed colour, so the legend stays the same across maps;
        ' empty series are left out.
        If p_WiO_SSD.Count > 0 Then
            Dim WiO_SSD As New Series(p_WiO_SSD, CStr(NameList.W_IN_O_SDD), Series.SeriesStyle.Discrete_Points)
            WiO_SSD.LineColor = System.Drawing.Color.HotPink
            ss.Add(WiO_SSD)
        End If

        If p_WiO_FSD.Count > 0 Then
            Dim WiO_FSD As New Series(p_WiO_FSD, CStr(NameList.W_IN_O_SSD), Series.SeriesStyle.Discrete_Points)
            WiO_FSD.LineColor = System.Drawing.Color.Green
            ss.Add(WiO_FSD)
        End If

        If p_WiO_SD.Count > 0 Then
            Dim WiO_SD As New Series(p_WiO_SD, CStr(NameList.W_IN_O_SD), Series.SeriesStyle.Discrete_Points)
            WiO_SD.LineColor = System.Drawing.Color.Red
            ss.Add(WiO_SD)
        End If

        If p_WiO_CD.Count > 0 Then
            Dim WiO_CD As New Series(p_WiO_CD, CStr(NameList.W_IN_O_CD), Series.SeriesStyle.Discrete_Points)
            WiO_CD.LineColor = System.Drawing.Color.Brown
            ss.Add(WiO_CD)
        End If

        If p_OiW.Count > 0 Then
            Dim OiW As New Series(p_OiW, CStr(NameList.O_IN_W), Series.SeriesStyle.Discrete_Points)
            OiW.LineColor = System.Drawing.Color.Gray
            ss.Add(OiW)
        End If

        If p_OiW_C.Count > 0 Then
            Dim OiW_C As New Series(p_OiW_C, CStr(NameList.O_IN_W_C), Series.SeriesStyle.Discrete_Points)
            OiW_C.LineColor = System.Drawing.Color.Orange
            ss.Add(OiW_C)
        End If

        If p_lineIP.Count > 0 Then
            Dim IPline As New Series(p_lineIP, CStr(NameList.O_IN_W_W_IN_O), Series.SeriesStyle.Discrete_Points)
            IPline.LineColor = System.Drawing.Color.Blue
            ss.Add(IPline)
        End If

        ' The operating point uses the style passed in, which getPlotSeries sets to mFlowMapStyle,
        ' so it shares the axes of the boundary curves. It is added even when every boundary
        ' series is empty.
        Dim ocpList As New ArrayList
        Dim ocp As Series
        If fms = FlowMapStyle.OilWater Then
            ocpList.Add(New Point2D(getSuperficialWaterVelocity(), getSuperficialOilVelocity()))
        Else : ocpList.Add(New Point2D(getWaterCut() * 100.0, getMixtureVelocity()))
        End If
        ocp = New Series(ocpList, CStr(NameList.OPERATING_CONDITION), Series.SeriesStyle.Discrete_Points)
        ocp.LineColor = System.Drawing.Color.Black
        ss.Add(ocp)

        getPlotSeriesforFlowMap = ss
    End Function

    ''' <summary>
    ''' Two-layer stratified momentum balance for a water layer of height h at the bottom of the
    ''' pipe. It works out the geometry, in-situ velocities, hydraulic diameters, Reynolds numbers
    ''' and shear stresses. It returns nothing; instead it stores the layer velocities, wall shear
    ''' stresses, area fraction, pressure gradient and residual funcF in fields, so every reader
    ''' must call it first.
    ''' </summary>
    Private Sub llMomentum(ByVal h As Double)
        Dim SectionD As Double = getParamValue(NameList.SECTION_DIAMETER)
        Dim inclination As Double = getParamValue(NameList.SECTION_INCLINATION) * Math.PI / 180
        Dim Uso As Double = getSuperficialOilVelocity()
        Dim Usw As Double = getSuperficialWaterVelocity()
        Dim rhoo As Double = getParamValue(NameList.OIL_DENSITY)
        Dim muo As Double = getParamValue(NameList.OIL_VISCOSITY)
        Dim rhow As Double = getParamValue(NameList.WATER_DENSITY)
        Dim muw As Double = getParamValue(NameList.WATER_VISCOSITY)

        ' s is the wall length wetted by water, D times the half-angle acos(1-2h/D); sw is the
        ' wall length wetted by oil, si the interface chord and aw the water segment area. For h =
        ' D/2 the half-angle is pi/2, so s = pi*D/2, si = D and aw = pi*D^2/8, which gives Ew =
        ' 0.5.
        Dim s As Double = SectionD * Math.Acos(1.0 - 2 * h / SectionD)
        Dim sw As Double = Math.PI * SectionD - s
        Dim si As Double = SectionD * Math.Sin(s / SectionD)
        Dim ad As Double = Math.PI * SectionD ^ 2 / 4.0
        Dim aw As Double = SectionD ^ 2 / 4 * (s / SectionD - Math.Cos(s / SectionD) * Math.Sin(s / SectionD))
        Dim ao As Double = ad - aw
        Ew = aw / ad

        ' In-situ velocity is the superficial velocity divided by the phase's area fraction; for
        ' example, Usw 0.3 with Ew 0.5 gives UW 0.6. A height of exactly 0 or D makes one area
        ' zero and the velocity infinite, and calcWaterLayerThickness keeps h between 0.00001 and
        ' 0.99999 D.
        UW = Usw * ad / aw
        UO = Uso * ad / ao
        Dim DW, [DO] As Double
        ' Hydraulic diameters: when one layer is more than 10% faster, the interface is added to
        ' that layer's perimeter and not to the slower one's. Within 10%, both use wall perimeter
        ' only. For example, UW 1.0 and UO 0.8 count the interface for water.
        If UW > UO * 1.1 Then
            DW = 4 * aw / (s + si)
            [DO] = 4 * ao / sw
        ElseIf UO > UW * 1.1 Then
            DW = 4 * aw / s
            [DO] = 4 * ao / (sw + si)
        Else
            DW = 4 * aw / s
            [DO] = 4 * ao / sw
        End If
        ' Hydraulic diameters are capped at the pipe diameter before they enter the Reynolds
        ' numbers.
        If DW > SectionD Then DW = SectionD
        If [DO] > SectionD Then [DO] = SectionD

        ' Each layer's Reynolds number uses its own density, velocity, hydraulic diameter and
        ' viscosity, and feeds the inherited friction factor.
        Dim ReW As Double = rhow * UW * DW / muw
        Dim ReO As Double = rhoo * UO * [DO] / muo
        Dim fw As Double = calcFrictionFactor(ReW)
        Dim fo As Double = calcFrictionFactor(ReO)
        ' Each layer's wall shear stress is 0.5*rho*f*U^2; for example, rho 1000, f 0.005 and U 1
        ' give 2.5 Pa.
        TauW = 0.5 * rhow * fw * UW ^ 2
        TauO = 0.5 * rhoo * fo * UO ^ 2
        Dim fi As Double
        Dim TauI As Double
        ' Interfacial shear uses the faster layer's density and friction factor and takes its sign
        ' from UO - UW. It is zero when the two velocities are within 10% of each other.
        If UW > UO * 1.1 Then
            fi = fw
            TauI = 0.5 * rhow * fi * (UO - UW) * Math.Abs(UO - UW)
        ElseIf UO > UW * 1.1 Then
            fi = fo
            TauI = 0.5 * rhoo * fi * (UO - UW) * Math.Abs(UO - UW)
        Else
            TauI = 0
        End If

        ' Axial buoyancy term from the density difference; it is zero in a horizontal section.
        Dim gi As Double = (rhoo - rhow) * GRAVACCELERATION * Math.Sin(inclination)
        ' Pressure gradient from the water layer alone: its wall and interfacial shear divided by
        ' its area, plus the weight of water along the axis.
        Dim DPFrict As Double = -(TauW * s - TauI * si) / aw
        Dim DPGrav As Double = -rhow * GRAVACCELERATION * Math.Sin(inclination)
        DPtotal_stratified = DPFrict + DPGrav

        ' Residual of the combined layer balances with the pressure gradient eliminated; its zero
        ' gives the equilibrium height. The Solver sees this value only through getFunctionValue.
        funcF = TauO * sw / ao + TauI * si * (1 / ao + 1 / aw) - TauW * s / aw + gi
    End Sub

    ''' <summary>
    ''' Solves funcF(h) = 0 for the stratified water layer height, with Solver calling
    ''' getFunctionValue for each trial h. Below FlowBoundary.cutoffInclination, the single bracket
    ''' from 0.00001 to 0.99999 D is searched directly. In steeper sections, that range is first
    ''' scanned in steps of D/1000, the first root interval the scan reports is kept, and the root
    ''' is solved inside it. Afterwards, the shared llMomentum fields belong to the last trial
    ''' height.
    ''' </summary>
    Public Function calcWaterLayerThickness() As Double
        Dim rootSolver As New Solver(Me)
        Dim D As Double = getParamValue(NameList.SECTION_DIAMETER)
        Dim inclination As Double = getParamValue(NameList.SECTION_INCLINATION) * Math.PI / 180

        Dim y As Double
        Dim result() As Double
        If (Math.Abs(inclination) >= 0 And Math.Abs(inclination) < FlowBoundary.cutoffInclination / 180 * Math.PI) Then
            rootSolver.lowbound = 0.00001
            rootSolver.upbound = 0.99999 * D
            y = rootSolver.getSingleSolution()
        Else
            rootSolver.NofMaxSolutions = 1
            rootSolver.RootFinderStepIncrement = D / 1000
            rootSolver.lowbound = 0.00001
            rootSolver.upbound = 0.99999 * D
            rootSolver.findNumberofSolutions(result, "Nothing", "Nothing")
            rootSolver.lowbound = rootSolver.LowIntervals(0)
            rootSolver.upbound = rootSolver.HighIntervals(0)
            y = rootSolver.getSingleSolution()
        End If
        Return y
    End Function

    ''' <summary>
    ''' Viscosity of the continuous-phase mixture. Option 0 scales the oil viscosity by (1-Ew)^-2.5,
    ''' about 1.75 times for Ew 0.2, and grows without bound as Ew nears 1. Any other option returns
    ''' the plain oil viscosity. When the caller swaps phases, muo is the continuous water's
    ''' viscosity.
    ''' </summary>
    Public Function calcMixViscosity(ByVal Ew As Double, ByVal muo As Double) As Double
        Dim calMethod As Integer = CType(getParameter(NameList.EMULSION_VISCOSITY_CALCULATION), OptionParameter).CurrentOption
        Select Case calMethod
            Case 0
                Return muo * (1 - Ew) ^ -2.5
            Case Else
                Return muo

        End Select
    End Function

    ''' <summary>
    ''' Homogeneous pressure gradient. Holdup from calcWaterHoldup sets the mixture density and
    ''' viscosity, and the mixture Reynolds number picks the friction factor. The result is
    ''' -2*rhom*f*Um^2/D from friction plus -rhom*g*sin(Beta) from weight. Oil-in-water callers pass
    ''' the oil cut and swap the phase properties, so "oil" then means the continuous water.
    ''' </summary>
    Public Function calcPressureDrop2(ByVal Um As Double, ByVal Ews As Double, ByVal IP As Double, ByVal rhoo As Double, ByVal muo As Double, ByVal rhow As Double, ByVal muw As Double, ByVal Beta As Double) As Double
        Dim g As Double = GRAVACCELERATION
        Dim m As Double
        Dim DPg As Double
        Dim DPm As Double
        Dim D As Double = getParamValue(NameList.SECTION_DIAMETER)
        Dim pr As Double = getParamValue(NameList.PIPE_ROUGHNESS)
        Dim Tsi As Double = getParameter(NameList.OIL_WATER_INTERFACIAL_TENSION).getDoubleValue()
        Dim Ew As Double = calcWaterHoldup(Um, Ews, IP, rhoo, muo, rhow, muw)
        Dim rhom As Double = rhoo * (1 - Ew) + rhow * Ew
        Dim mixViscosity As Double = calcMixViscosity(Ew, muo)
        Dim [ReM] As Double = rhom * Um * D / mixViscosity
        DPm = -2 * rhom * calcFrictionFactor2([ReM], pr) * Um ^ 2 / D
        DPg = -rhom * g * Math.Sin(Beta)
        m = DPm + DPg

        Return m
    End Function

    ''' <summary>
    ''' Wall shear stress of the same homogeneous mixture, 0.5*rhom*f*Um^2. It equals minus the
    ''' friction part of calcPressureDrop2 times D/4.
    ''' </summary>
    Public Function calcWSS(ByVal Um As Double, ByVal Ews As Double, ByVal IP As Double, ByVal rhoo As Double, ByVal muo As Double, ByVal rhow As Double, ByVal muw As Double) As Double
        Dim D As Double = getParamValue(NameList.SECTION_DIAMETER)
        Dim pr As Double = getParamValue(NameList.PIPE_ROUGHNESS)
        Dim Tsi As Double = getParameter(NameList.OIL_WATER_INTERFACIAL_TENSION).getDoubleValue()
        Dim Ew As Double = calcWaterHoldup(Um, Ews, IP, rhoo, muo, rhow, muw)
        Dim rhom As Double = rhoo * (1 - Ew) + rhow * Ew
        Dim mixViscosity As Double = calcMixViscosity(Ew, muo)
        Dim [ReM] As Double = rhom * Um * D / mixViscosity
        Dim wss As Double
        wss = 0.5 * rhom * calcFrictionFactor2([ReM], pr) * Um ^ 2
        Return wss
    End Function

    ''' <summary>
    ''' Drag coefficient of a drop at particle Reynolds number Reps. Crude oil uses
    ''' 24/Re*(1+0.15*Re^0.687), about 1.09 at Re 100. Other oils blend by viscosity ratio for Re of
    ''' 3 or more and use 8/Re*(3muw+2muo)/(muw+muo) below that. A Reps of 0 divides by zero and
    ''' gives infinity.
    ''' </summary>
    Public Function calcDragCoefficient(ByVal Reps As Double, ByVal muo As Double, ByVal muw As Double, ByVal Mo As Double, ByVal Bo As Double) As Double
        Dim I_oilType As Integer = getParameter(NameList.OIL_TYPE).getIntegerValue
        If I_oilType = OilType.Crude_Oil Then
            calcDragCoefficient = 24 / Reps * (1 + 0.15 * Reps ^ 0.687)
        Else
            If Reps >= 3 Then
                calcDragCoefficient = 1 / (1 + muw / muo) * (muw / muo * (24 / Reps + 4 / Reps ^ (1 / 3)) + 14.9 / Reps ^ 0.78)
            Else
                calcDragCoefficient = 8 / Reps * (3 * muw + 2 * muo) / (muw + muo)
            End If
        End If
        ' This deformation test overrides every branch above. The threshold of 7 is the same one
        ' that calcCritMixVelDef and calcDdef solve for; the replacement is the crude-oil law
        ' times 1.275*sqrt(Bo), capped at 8/3.
        If (Reps * Mo ^ (1 / 6) > 7) Then
            calcDragCoefficient = 24 / Reps * (1 + 0.15 * Reps ^ 0.687) * 1.275 * Bo ^ 0.5
            If calcDragCoefficient > 8 / 3 Then calcDragCoefficient = 8 / 3
        End If
    End Function

    ''' <summary>
    ''' Same drag laws as calcDragCoefficient but without the deformation override, so it needs no
    ''' Mo or Bo. calcSettlingVel2 and calcCritDropSizeGravity use it.
    ''' </summary>
    Public Function calcDragCoefficient2(ByVal Reps As Double, ByVal muo As Double, ByVal muw As Double) As Double
        Dim I_oilType As Integer = getParameter(NameList.OIL_TYPE).getIntegerValue
        If I_oilType = OilType.Crude_Oil Then
            calcDragCoefficient2 = 24 / Reps * (1 + 0.15 * Reps ^ 0.687)
        Else
            If Reps >= 3 Then
                calcDragCoefficient2 = 1 / (1 + muw / muo) * (muw / muo * (24 / Reps + 4 / Reps ^ (1 / 3)) + 14.9 / Reps ^ 0.78)
            Else
                calcDragCoefficient2 = 8 / Reps * (3 * muw + 2 * muo) / (muw + muo)
            End If
        End If
    End Function

    ''' <summary>
    ''' Fanning-type friction factor: 16/Re when laminar, 0.046*Re^-0.2 for a zero roughness
    ''' argument, and otherwise an explicit rough-pipe formula in which Epr is divided by the
    ''' section diameter. For a smooth pipe, Re 100000 gives 0.0046 and Re 1000 gives 0.016. An Re
    ''' of 0 makes 16/Re infinite.
    ''' </summary>
    Public Function calcFrictionFactor2(ByVal Re As Double, ByVal Epr As Double) As Double   ' (Epr = Eps / D: relative roughness)
        Dim D As Double = getParameter(NameList.SECTION_DIAMETER).getDoubleValue()
        Dim fl As Double
        Dim ft As Double
        Dim fi As Double 'friction factor in transition region
        fl = 16 / Re
        If Epr = 0 Then
            ft = 0.046 / Re ^ 0.2   'default correlation listed in program code
        Else
            ft = (1 / (-2 * Math.Log10(Epr / D / 3.7 - 4.518 / Re * Math.Log10(6.9 / Re + (Epr / D / 3.7) ^ 1.11)))) ^ 2 / 4
        End If

        ' Between 1900 and 2200 the two laws are joined linearly in Re, with both evaluated at the
        ' actual Re: at 1900 the expression reduces to fl, and at 2200 to fl + (ft - fl) = ft.
        If Re < 1900 Then
            calcFrictionFactor2 = fl
        ElseIf Re > 2200 Then
            calcFrictionFactor2 = ft
        Else
            fi = (ft - fl) / 300 * Re - ((ft - fl) / 300 * 1900 - fl)
            calcFrictionFactor2 = fi
        End If
    End Function

    ''' <summary>
    ''' Mean energy dissipation per unit mass of the continuous phase: the mixture's friction power
    ''' 2*rhom*f*Um^3/D divided by rhoo*(1-Ew). An Ew of 1 divides by zero.
    ''' </summary>
    Public Function calcMeanEnergyDis(ByVal Um As Double, ByVal Ew As Double, ByVal rhoo As Double, ByVal muo As Double, ByVal rhow As Double, ByVal D_ As Double, ByVal Epr As Double) As Double
        Dim rhom As Double = rhoo * (1 - Ew) + rhow * Ew
        Dim mixViscosity As Double = calcMixViscosity(Ew, muo)
        Dim [ReM] As Double = rhom * Um * D_ / mixViscosity
        calcMeanEnergyDis = 2 * rhom * calcFrictionFactor2([ReM], Epr) * Um ^ 3 / (D_ * rhoo * (1 - Ew))
    End Function

    ''' <summary>
    ''' Friction velocity sqrt(tau/rhoo), where tau = 0.5*rhom*f*Um^2 is the same wall shear stress
    ''' that calcWSS returns.
    ''' </summary>
    Public Function calcFrictionVel(ByVal Um As Double, ByVal Ew As Double, ByVal rhoo As Double, ByVal muo As Double, ByVal rhow As Double, ByVal D_ As Double, ByVal Epr As Double) As Double
        Dim rhom As Double = rhoo * (1 - Ew) + rhow * Ew
        Dim mixViscosity As Double = calcMixViscosity(Ew, muo)
        Dim [ReM] As Double = rhom * Um * D_ / mixViscosity
        calcFrictionVel = (rhom * calcFrictionFactor2([ReM], Epr) / rhoo / 2) ^ 0.5 * Um
    End Function

    ''' <summary>
    ''' Maximum stable drop size from the dissipation E. The inertial size
    ''' 0.725*(Sig/rhoo)^0.6*E^-0.4 is compared with etk, a length built from the oil kinematic
    ''' viscosity and E; at a ratio of 1.3 or less a viscous formula replaces it, otherwise it is
    ''' kept. The result is then multiplied by (1+5.4*Ew), 1.54 for Ew 0.1, and by the
    ''' DROPLET_FACTOR parameter.
    ''' </summary>
    Public Function calcMaxDropSize(ByVal Sig As Double, ByVal rhoo As Double, ByVal muo As Double, ByVal rhow As Double, ByVal muw As Double, ByVal E As Double, ByVal Ew As Double) As Double
        Dim dm As Double
        Dim dm_tilde As Double
        Dim itc As Double = getParameter(NameList.DROPLET_FACTOR).getDoubleValue
        Dim etk As Double

        etk = ((muo / rhoo) ^ 3 / E) ^ 0.25
        dm = 0.725 * (Sig / rhoo) ^ 0.6 * E ^ (-0.4)
        If 1.3 < dm / etk And dm / etk < 13 Then
            dm = 0.725 * (Sig / rhoo) ^ 0.6 * E ^ (-0.4)
        ElseIf (dm / etk <= 1.3) Then
            dm = (48 * muo / (Math.PI ^ 2 * rhoo * (3 * rhow / rhoo + 2))) ^ (1 / 3) * (Sig / rhoo) ^ (1 / 3) * E ^ (-1 / 3)
        End If
        dm_tilde = dm * (1 + 5.4 * Ew) * itc
        calcMaxDropSize = dm_tilde
    End Function

    ''' <summary>
    ''' Terminal velocity of a drop of diameter d, found by bisecting on V minus the velocity that
    ''' the drag balance gives at V. The bracket runs from one tenth of the drag-free value (Cd = 1)
    ''' to 1.3 times the Stokes-law value and is halved until its half-width is at most 1e-7. Each
    ''' step tests the lower end against the midpoint; if no sign change ever appears, the lower end
    ''' keeps rising and the result approaches the upper end.
    ''' </summary>
    Public Function calcSettlingVel(ByVal d As Double, ByVal rhoo As Double, ByVal muo As Double, ByVal rhow As Double, ByVal muw As Double, ByVal Mo As Double, ByVal Bo As Double) As Double
        Dim g As Double = GRAVACCELERATION
        Dim Vlo As Double = Math.Sqrt(4 / 3 * d * g * Math.Abs(rhow - rhoo) / rhoo / 1)
        Dim V1 As Double = 0.1 * Vlo
        Dim V3 As Double = 1.3 * (d ^ 2 * Math.Abs(rhow - rhoo) * g / (18 * muo))
        Dim V2 As Double
        While Math.Abs((V3 - V1) / 2) > 0.0000001
            Dim Dv1 As Double = V1 - Math.Sqrt(4 / 3 * d * g * Math.Abs(rhow - rhoo) / rhoo / calcDragCoefficient(rhoo * V1 * d / muo, muo, muw, Mo, Bo))
            V2 = (V1 + V3) / 2
            Dim Dv2 As Double = V2 - Math.Sqrt(4 / 3 * d * g * Math.Abs(rhow - rhoo) / rhoo / calcDragCoefficient(rhoo * V2 * d / muo, muo, muw, Mo, Bo))
            If (Dv1 * Dv2) < 0 Then
                V3 = V2
            Else
                V1 = V2
            End If
        End While
        calcSettlingVel = V2
    End Function
    ''' <summary>
    ''' Same bisection as calcSettlingVel but with calcDragCoefficient2, so deformed drops get no
    ''' separate drag law.
    ''' </summary>
    Public Function calcSettlingVel2(ByVal d As Double, ByVal rhoo As Double, ByVal muo As Double, ByVal rhow As Double, ByVal muw As Double) As Double
        Dim g As Double = GRAVACCELERATION
        Dim Vlo As Double = Math.Sqrt(4 / 3 * d * g * Math.Abs(rhow - rhoo) / rhoo / 1)
        Dim V1 As Double = 0.1 * Vlo
        Dim V3 As Double = 1.3 * (d ^ 2 * Math.Abs(rhow - rhoo) * g / (18 * muo))
        Dim V2 As Double
        While Math.Abs((V3 - V1) / 2) > 0.0000001
            Dim Dv1 As Double = V1 - Math.Sqrt(4 / 3 * d * g * Math.Abs(rhow - rhoo) / rhoo / calcDragCoefficient2(rhoo * V1 * d / muo, muo, muw))
            V2 = (V1 + V3) / 2
            Dim Dv2 As Double = V2 - Math.Sqrt(4 / 3 * d * g * Math.Abs(rhow - rhoo) / rhoo / calcDragCoefficient2(rhoo * V2 * d / muo, muo, muw))
            If (Dv1 * Dv2) < 0 Then
                V3 = V2
            Else
                V1 = V2
            End If
        End While
        calcSettlingVel2 = V2
    End Function

    ''' <summary>
    ''' Water holdup of the oil-continuous mixture, corrected for drop slip in an inclined pipe.
    ''' With zero inclination it returns Ews unchanged. Otherwise it bisects the holdup between
    ''' 0.1*Ews and IP until the half-width is at most 1e-5 and returns the last midpoint.
    ''' Phase-swapped callers get the holdup of the dispersed oil instead.
    ''' </summary>
    Public Function calcWaterHoldup(ByVal Um As Double, ByVal Ews As Double, ByVal IP As Double, ByVal rhoo As Double, ByVal muo As Double, ByVal rhow As Double, ByVal muw As Double) As Double
        Dim g As Double = GRAVACCELERATION   'default value for gravity, m/s^2
        Dim D As Double = getParamValue(NameList.SECTION_DIAMETER)     ', m
        Dim pr As Double = getParamValue(NameList.PIPE_ROUGHNESS)    ', m
        Dim inclination As Double = getParameter(NameList.SECTION_INCLINATION).getDoubleValue * Math.PI / 180   ', degree -> rad
        Dim Tsi As Double = getParameter(NameList.OIL_WATER_INTERFACIAL_TENSION).getDoubleValue()   ', kg/s^2, i.e. N/m
        Dim Mo As Double = g * muo ^ 4 * Math.Abs(rhow - rhoo) / (rhoo ^ 2 * Tsi ^ 3)

        Dim m As Double = 7 / 2  'constant in Rosin-Rammler Distribution   
        ' z = 1.75^3.5, about 7.09. With m, this makes (ln 2 / z)^(1/m), used below, about 0.515,
        ' so the drop with half the volume in larger drops is roughly half the maximum size.
        Dim z As Double = (7 / 4) ^ m

        Dim Ews_solution As Double ' named as Ews, so before return, Ews is changed to be Ews_solution

        ''get the positive inclination value to determine the function formula
        Dim posIncl As Double
        ' The sign of the inclination is flipped when the argument passed as oil is the denser
        ' phase, as it is when oil-in-water callers swap the phases. The slip term's sign
        ' therefore depends on which phase is heavier, not on which one is named oil.
        If (rhoo < rhow) Then
            posIncl = inclination
        Else
            posIncl = -inclination
        End If
        inclination = posIncl


        If inclination = 0 Then
            Ews_solution = Ews
        Else
            Dim Ewsl, Ewsu, Ews_m, Dv1, Dv2, d_drop, u, d_max As Double

            Ewsl = Ews * 0.1    'Ews_lower_limit
            Ewsu = IP    'Ews_upper_limit

            'calculation of Ews and Ews value with BM method
            While Math.Abs((Ewsu - Ewsl) / 2) > 0.00001
                ' Residual at the lower end. The bracketed term simplifies to Um*(Ew -
                ' Ews)/(Ew*(1-Ew)); from it is subtracted the median drop's settling velocity
                ' times sin(inclination), hindered by (1-Ew)^n. The exponent n =
                ' 2.35*(2+0.175*S^0.75)/(1+0.175*S^0.75) falls from 4.7 at a drop Reynolds number
                ' S of 0 toward 2.35 for large S.
                d_drop = (Math.Log(1 / 2) / (-z)) ^ (1 / m) * calcMaxDropSize(Tsi, rhoo, muo, rhow, muw, calcMeanEnergyDis(Um, Ewsl, rhoo, muo, rhow, D, pr), Ewsl) 'dia according to Ewsl, CV according to dia
                u = g * d_drop ^ 2 * Math.Abs(rhow - rhoo) / Tsi 'Np Newton # (force distribution # ) decides the resistence coefficient: V = f(d) * f(Vs), Vs is modified velocity from acceleartion force due to density difference
                Dim S As Double = (rhoo * calcSettlingVel(d_drop, rhoo, muo, rhow, muw, Mo, u) * d_drop / muo)
                Dv1 = Um * ((Ewsl * (1 - Ews) - Ews * (1 - Ewsl)) / (Ewsl * (1 - Ewsl))) - calcSettlingVel(d_drop, rhoo, muo, rhow, muw, Mo, u) * (1 - Ewsl) ^ (2.35 * (2 + 0.175 * (S ^ 0.75)) / (1 + 0.175 * (S ^ 0.75))) * Math.Sin(inclination)
                ' Residual at the midpoint, using the same formula. A sign change between the
                ' lower end and the midpoint moves the upper end down; otherwise the lower end
                ' moves up.
                Ews_m = (Ewsl + Ewsu) / 2
                d_max = (Math.Log(1 / 2) / (-z)) ^ (1 / m) * calcMaxDropSize(Tsi, rhoo, muo, rhow, muw, calcMeanEnergyDis(Um, Ews_m, rhoo, muo, rhow, D, pr), Ews_m) 'Maxdia with Ews_middle
                u = g * d_max ^ 2 * Math.Abs(rhow - rhoo) / Tsi 'Np Newton # (force distribution # ) decides the resistence coefficient: V = f(d) * f(Vs), Vs is modified velocity from acceleartion force due to density difference
                Dim S_max As Double = (rhoo * calcSettlingVel(d_max, rhoo, muo, rhow, muw, Mo, u) * d_max / muo)
                Dv2 = Um * ((Ews_m * (1 - Ews) - Ews * (1 - Ews_m)) / (Ews_m * (1 - Ews_m))) - calcSettlingVel(d_max, rhoo, muo, rhow, muw, Mo, u) * (1 - Ews_m) ^ (2.35 * (2 + 0.175 * (S_max ^ 0.75)) / (1 + 0.175 * (S_max ^ 0.75))) * Math.Sin(inclination)
                If Dv1 * Dv2 < 0 Then
                    Ewsu = Ews_m
                Else
                    Ewsl = Ews_m
                End If
            End While
            Ews_solution = Ews_m
        End If
        Return Ews_solution
    End Function

    ''' <summary>
    ''' Water concentration near the bottom from a settling-mixing balance over six drop classes,
    ''' each with volume share Bz = 1/6. Each class gets a representative diameter, a settling
    ''' velocity, a ratio Pi = Vs*cos(Beta)/(Epw*Ust) and a weight exp(Pi)/Pk. The class terms are
    ''' summed. As every Pi tends to 0, Pk tends to 1 and the total tends to Ew, so without settling
    ''' the bottom sees the mean holdup.
    ''' </summary>
    Public Function calcWaterConc(ByVal Um As Double, ByVal Ew As Double, ByVal rhoo As Double, ByVal muo As Double, ByVal rhow As Double, ByVal muw As Double, ByVal Sig As Double, ByVal Beta As Double, ByVal D_ As Double, ByVal Epr As Double) As Double
        Dim g As Double = GRAVACCELERATION   'default value for gravity, m/s^2
        Dim Bo As Double = g * muo ^ 4 * Math.Abs(rhow - rhoo) / (rhoo ^ 2 * Sig ^ 3)
        Dim Ust As Double = calcFrictionVel(Um, Ew, rhoo, muo, rhow, D_, Epr)
        Dim E As Double = calcMeanEnergyDis(Um, Ew, rhoo, muo, rhow, D_, Epr)
        Dim m As Double = 7 / 2  'constant in Rosin-Rammler Distribution   
        Dim z As Double = (7 / 4) ^ m
        Dim d_max As Double = calcMaxDropSize(Sig, rhoo, muo, rhow, muw, E, Ew)
        Dim Bz As Double = 1 / 6

        ' Beta's magnitude is capped at this constant, which is below pi/2, so cos(Beta) stays
        ' positive.
        If Math.Abs(Beta) > 1.5664330036649106 Then
            Beta = 1.5664330036649106
        End If

        ' Each class diameter averages the diameters at two fractions inside one sixth of the
        ' cumulative volume range, found by inverting exp(-z*(d/d_max)^m). d1 works out to about
        ' 0.27*d_max and d6 to about 0.75*d_max.
        Dim d1 As Double = d_max / 2 * ((Math.Log(Bz / 2 * -0.5773502692 + 0.9166616666666667) / -z) ^ (1 / m) + (Math.Log(Bz / 2 * 0.5773502692 + 0.9166616666666667) / -z) ^ (1 / m))
        Dim d2 As Double = d_max / 2 * ((Math.Log(Bz / 2 * -0.5773502692 + 0.75) / -z) ^ (1 / m) + (Math.Log(Bz / 2 * 0.5773502692 + 0.75) / -z) ^ (1 / m))
        Dim d3 As Double = d_max / 2 * ((Math.Log(Bz / 2 * -0.5773502692 + 0.5833333333333333) / -z) ^ (1 / m) + (Math.Log(Bz / 2 * 0.5773502692 + 0.5833333333333333) / -z) ^ (1 / m))
        Dim d4 As Double = d_max / 2 * ((Math.Log(Bz / 2 * -0.5773502692 + 0.41666666666666663) / -z) ^ (1 / m) + (Math.Log(Bz / 2 * 0.5773502692 + 0.41666666666666663) / -z) ^ (1 / m))
        Dim d5 As Double = d_max / 2 * ((Math.Log(Bz / 2 * -0.5773502692 + 0.25) / -z) ^ (1 / m) + (Math.Log(Bz / 2 * 0.5773502692 + 0.25) / -z) ^ (1 / m))
        Dim d6 As Double = d_max / 2 * ((Math.Log(Bz / 2 * -0.5773502692 + 0.08333833333333333) / -z) ^ (1 / m) + (Math.Log(Bz / 2 * 0.5773502692 + 0.08333833333333333) / -z) ^ (1 / m))

        Dim Epw As Double = 0.255   'constant Epw for standard condition

        '' calculation of turbulent part concentration
        Dim u1 As Double = g * d1 ^ 2 * Math.Abs(rhow - rhoo) / Sig 'Np Newton # (force distribution # ) decides the resistence coefficient: V = f(d) * f(Vs), Vs is modified velocity from acceleartion force due to density difference
        ' For each class: u is the size-dependent group passed as Bo to the drag law, Vs the
        ' settling velocity, Pi the ratio of Vs*cos(Beta) to Epw*Ust, and Pk =
        ' 2*calcBesselFunctO1(Pi)/Pi. A friction velocity of zero makes Pi infinite.
        Dim Vs1 As Double = calcSettlingVel(d1, rhoo, muo, rhow, muw, Bo, u1)
        Dim Pi1 As Double = Vs1 * Math.Cos(Beta) / Epw / Ust
        Dim Pk1 As Double = 2 * calcBesselFunctO1(Pi1) / Pi1

        Dim u2 As Double = g * d2 ^ 2 * Math.Abs(rhow - rhoo) / Sig
        Dim Vs2 As Double = calcSettlingVel(d2, rhoo, muo, rhow, muw, Bo, u2)
        Dim Pi2 As Double = Vs2 * Math.Cos(Beta) / Epw / Ust
        Dim Pk2 As Double = 2 * calcBesselFunctO1(Pi2) / Pi2

        Dim u3 As Double = g * d3 ^ 2 * Math.Abs(rhow - rhoo) / Sig
        Dim Vs3 As Double = calcSettlingVel(d3, rhoo, muo, rhow, muw, Bo, u3)
        Dim Pi3 As Double = Vs3 * Math.Cos(Beta) / Epw / Ust
        Dim Pk3 As Double = 2 * calcBesselFunctO1(Pi3) / Pi3

        Dim u4 As Double = g * d4 ^ 2 * Math.Abs(rhow - rhoo) / Sig
        Dim Vs4 As Double = calcSettlingVel(d4, rhoo, muo, rhow, muw, Bo, u4)
        Dim Pi4 As Double = Vs4 * Math.Cos(Beta) / Epw / Ust
        Dim Pk4 As Double = 2 * calcBesselFunctO1(Pi4) / Pi4

        Dim u5 As Double = g * d5 ^ 2 * Math.Abs(rhow - rhoo) / Sig
        Dim Vs5 As Double = calcSettlingVel(d5, rhoo, muo, rhow, muw, Bo, u5)
        Dim Pi5 As Double = Vs5 * Math.Cos(Beta) / Epw / Ust
        Dim Pk5 As Double = 2 * calcBesselFunctO1(Pi5) / Pi5

        Dim u6 As Double = g * d6 ^ 2 * Math.Abs(rhow - rhoo) / Sig
        Dim Vs6 As Double = calcSettlingVel(d6, rhoo, muo, rhow, muw, Bo, u6)
        Dim Pi6 As Double = Vs6 * Math.Cos(Beta) / Epw / Ust
        Dim Pk6 As Double = 2 * calcBesselFunctO1(Pi6) / Pi6

        ' Each class share is that class's weight divided by one plus the summed weights, with
        ' both scaled by Bz*Ew/(1-Ew); the six shares add up to the bottom concentration.
        Dim Ck1 As Double = Bz * Ew / (1 - Ew) / Pk1 * Math.Exp(Pi1) * (1 + Bz * Ew / (1 - Ew) * (Math.Exp(Pi1) / Pk1 + Math.Exp(Pi2) / Pk2 + Math.Exp(Pi3) / Pk3 + Math.Exp(Pi4) / Pk4 + Math.Exp(Pi5) / Pk5 + Math.Exp(Pi6) / Pk6)) ^ -1
        Dim Ck2 As Double = Bz * Ew / (1 - Ew) / Pk2 * Math.Exp(Pi2) * (1 + Bz * Ew / (1 - Ew) * (Math.Exp(Pi1) / Pk1 + Math.Exp(Pi2) / Pk2 + Math.Exp(Pi3) / Pk3 + Math.Exp(Pi4) / Pk4 + Math.Exp(Pi5) / Pk5 + Math.Exp(Pi6) / Pk6)) ^ -1
        Dim Ck3 As Double = Bz * Ew / (1 - Ew) / Pk3 * Math.Exp(Pi3) * (1 + Bz * Ew / (1 - Ew) * (Math.Exp(Pi1) / Pk1 + Math.Exp(Pi2) / Pk2 + Math.Exp(Pi3) / Pk3 + Math.Exp(Pi4) / Pk4 + Math.Exp(Pi5) / Pk5 + Math.Exp(Pi6) / Pk6)) ^ -1
        Dim Ck4 As Double = Bz * Ew / (1 - Ew) / Pk4 * Math.Exp(Pi4) * (1 + Bz * Ew / (1 - Ew) * (Math.Exp(Pi1) / Pk1 + Math.Exp(Pi2) / Pk2 + Math.Exp(Pi3) / Pk3 + Math.Exp(Pi4) / Pk4 + Math.Exp(Pi5) / Pk5 + Math.Exp(Pi6) / Pk6)) ^ -1
        Dim Ck5 As Double = Bz * Ew / (1 - Ew) / Pk5 * Math.Exp(Pi5) * (1 + Bz * Ew / (1 - Ew) * (Math.Exp(Pi1) / Pk1 + Math.Exp(Pi2) / Pk2 + Math.Exp(Pi3) / Pk3 + Math.Exp(Pi4) / Pk4 + Math.Exp(Pi5) / Pk5 + Math.Exp(Pi6) / Pk6)) ^ -1
        Dim Ck6 As Double = Bz * Ew / (1 - Ew) / Pk6 * Math.Exp(Pi6) * (1 + Bz * Ew / (1 - Ew) * (Math.Exp(Pi1) / Pk1 + Math.Exp(Pi2) / Pk2 + Math.Exp(Pi3) / Pk3 + Math.Exp(Pi4) / Pk4 + Math.Exp(Pi5) / Pk5 + Math.Exp(Pi6) / Pk6)) ^ -1
        Dim Ckt As Double = Ck1 + Ck2 + Ck3 + Ck4 + Ck5 + Ck6

        Return Ckt
    End Function

    ''' <summary>
    ''' Sums seven terms of a power series in K, all positive and ending at K^13; K = 2 gives about
    ''' 1.5906. Every term has K as a factor, so K = 0 gives 0, and callers that divide it by K get
    ''' 0/0.
    ''' </summary>
    Public Function calcBesselFunctO1(ByVal K As Double) As Double
        'Bessel function of the first kind of order one
        calcBesselFunctO1 = K / 2 * (1 + K ^ 2 / 8 + K ^ 4 / 192 + K ^ 6 / 9216 + K ^ 8 / 737280 + K ^ 10 / 88473600 + K ^ 12 / 14863564800)
    End Function

    ''' <summary>
    ''' Turbulent radial velocity fluctuation near the wall, returned as Uf times an intensity Tu.
    ''' The eddy size l_t comes from the median drop diameter and the bottom concentration Cb and is
    ''' raised to at least d_max/2 plus the roughness term. The wall Reynolds number is floored at
    ''' 60, where TuMax is about 0.451. Tu rises linearly in ReT up to 5 and logarithmically beyond,
    ''' capped at TuMax; both pieces give 0.167 - 7.48/ReM at ReT = 5.
    ''' </summary>
    Public Function calcTurbRadVelFluct(ByVal Um As Double, ByVal Ew As Double, ByVal Cb As Double, ByVal rhoo As Double, ByVal muo As Double, ByVal rhow As Double, ByVal muw As Double, ByVal Sig As Double, ByVal D_ As Double, ByVal Epr As Double) As Double
        Dim Uf As Double = calcFrictionVel(Um, Ew, rhoo, muo, rhow, D_, Epr)
        Dim E As Double = calcMeanEnergyDis(Um, Ew, rhoo, muo, rhow, D_, Epr)
        Dim m As Double = 7 / 2  'constant in Rosin-Rammler Distribution 
        Dim z As Double = (7 / 4) ^ m
        Dim d_max As Double = calcMaxDropSize(Sig, rhoo, muo, rhow, muw, E, Ew)
        Dim dr As Double = (Math.Log(1 / 2) / (-z)) ^ (1 / m) * d_max
        Dim l_t As Double = dr * (0.74 / Cb) ^ (1 / 3) / 2
        Dim l_s As Double = Epr * 0.978 / 2
        Dim [ReM] As Double = rhoo * Uf * D_ / 2 / muo
        If [ReM] < 60 Then
            [ReM] = 60
        End If
        If l_t < d_max / 2 + l_s Then
            l_t = d_max / 2 + l_s
        End If
        Dim ReT As Double = l_t * rhoo * Uf / muo
        Dim Tu As Double
        If ReT <= 5 Then
            Tu = (0.167 - 7.48 / [ReM]) * ReT / 5
        Else
            Dim TuLog As Double = (0.39 - 13.38 / [ReM]) * Math.Log(ReT) + 14.05 / [ReM] - 0.46
            Dim TuMax As Double = 1.18 - 43.74 / [ReM]
            If TuLog < TuMax Then
                Tu = TuLog
            Else
                Tu = TuMax
            End If
        End If
        calcTurbRadVelFluct = Uf * Tu
    End Function

    ''' <summary>
    ''' Drop diameter at which drag from the turbulent fluctuation Ucr balances the drop's weight
    ''' across the pipe, found by bisecting on d - 3/4*rhoo/(drho*g*cos(Beta))*Cd*Ucr^2. The bracket
    ''' runs from 0.1 to 10 times a first guess that uses Cd = 1 and the friction velocity, and is
    ''' halved to a half-width of 1e-6; the midpoint is returned. Cb reaches the result only through
    ''' calcTurbRadVelFluct.
    ''' </summary>
    Public Function calcCritDropSizeGravity(ByVal Um As Double, ByVal Ew As Double, ByVal Cb As Double, ByVal rhoo As Double, ByVal muo As Double, ByVal rhow As Double, ByVal muw As Double, ByVal Sig As Double, ByVal Beta As Double, ByVal D_ As Double, ByVal Epr As Double) As Double
        Dim g As Double = GRAVACCELERATION   'default value for gravity, m/s^2
        Dim dcr0 As Double
        Dim dcr As Double
        Dim d1 As Double
        Dim d2 As Double
        If Math.Abs(Beta) > 1.5664330036649106 Then
            Beta = 1.5664330036649106
        End If
        dcr0 = .75 * rhoo / Math.Abs(rhow - rhoo) / g / Math.Cos(Beta) * 1 * calcFrictionVel(Um, Ew, rhoo, muo, rhow, D_, Epr) ^ 2
        d1 = 0.1 * dcr0
        d2 = 10 * dcr0
        Dim Ucr As Double = calcTurbRadVelFluct(Um, Ew, Cb, rhoo, muo, rhow, muw, Sig, D_, Epr)
        Dim Dv1 As Double
        Dim Dv2 As Double
        While Math.Abs((d2 - d1) / 2) > 0.000001
            Dv1 = d1 - 3 / 4 * rhoo / Math.Abs(rhow - rhoo) / g / Math.Cos(Beta) * calcDragCoefficient2(rhoo * Ucr * d1 / muo, muo, muw) * Ucr ^ 2
            dcr = (d1 + d2) / 2
            Dv2 = dcr - 3 / 4 * rhoo / Math.Abs(rhow - rhoo) / g / Math.Cos(Beta) * calcDragCoefficient2(rhoo * Ucr * dcr / muo, muo, muw) * Ucr ^ 2
            If Dv1 * Dv2 < 0 Then
                d2 = dcr
            Else
                d1 = dcr
            End If
        End While
        calcCritDropSizeGravity = dcr
    End Function

    ''' <summary>
    ''' Velocity at distance h from the wall, in wall units: ReL is the distance in viscous lengths
    ''' and PH the velocity as a multiple of Uf. PH equals ReL up to 0.5, follows a sixth-order
    ''' polynomial up to 150, and follows the log law 2.5*ln(ReL)+5.5 above 150; for example, 200
    ''' gives about 18.75.
    ''' </summary>
    Public Function calcBoundLayerVel(ByVal Uf As Double, ByVal rhoo As Double, ByVal muo As Double, ByVal h As Double) As Double
        Dim ReL As Double
        Dim PH As Double
        Dim Uc As Double
        ReL = h * rhoo * Uf / muo
        If ReL <= 0.5 Then
            PH = ReL
        Else
            PH = -5.7E-11 * ReL ^ 6 + 3.1E-08 * ReL ^ 5 - 6.6E-06 * ReL ^ 4 + 0.00071 * ReL ^ 3 - 0.041 * ReL ^ 2 + 1.21 * ReL
            If ReL > 150 Then
                PH = 2.5 * Math.Log(ReL) + 5.5
            End If
        End If
        Uc = Uf * PH
        Return Uc
    End Function

    ''' <summary>
    ''' Lift coefficient for a drop Reynolds number. Outside the range above 0.1 and up to 250 it is
    ''' fixed at 0.25; inside that range it follows a tanh correlation.
    ''' </summary>
    Public Function calcLiftCoefficient(ByVal Reph As Double) As Double
        If Reph > 250 Then
            calcLiftCoefficient = 0.25
        ElseIf Reph > 0.1 Then
            calcLiftCoefficient = 5.811 - 4.339 * Reph ^ 0.0429 * Math.Tanh(0.9395 * Reph ^ 0.3531 - 0.2966) + 0.0589 * Math.Tanh(-0.1137 * Reph + 0.25386)
        Else
            calcLiftCoefficient = 0.25
        End If
    End Function

    ''' <summary>
    ''' Diameter at which lift on a wall-attached drop balances its weight component across the pipe
    ''' plus the adhesion term Sig*sin(Theta)^2. It bisects between 0.005 and 2 times d_max to a
    ''' half-width tolerance of 1e-6. Lift uses the boundary layer velocity at the drop's mid-height
    ''' d/2 for a smooth wall, because roughness 0 is passed to the friction helpers. The result
    ''' never exceeds d_max.
    ''' </summary>
    Public Function calcDlift(ByVal Um As Double, ByVal Ew As Double, ByVal rhoo As Double, ByVal muo As Double, ByVal rhow As Double, ByVal muw As Double, ByVal Sig As Double, ByVal Beta As Double, ByVal D_ As Double, ByVal Theta As Double) As Double
        Dim g As Double = GRAVACCELERATION   'default value for gravity, m/s^2
        Dim Uf As Double = calcFrictionVel(Um, Ew, rhoo, muo, rhow, D_, 0)
        Dim E As Double = calcMeanEnergyDis(Um, Ew, rhoo, muo, rhow, D_, 0)
        Dim d_max As Double = calcMaxDropSize(Sig, rhoo, muo, rhow, muw, E, Ew)
        Dim dl As Double = d_max
        Dim d_1 As Double = 0.005 * dl
        Dim d_2 As Double = 2 * dl
        If Math.Abs(Beta) > 1.5664330036649106 Then
            Beta = 1.5664330036649106
        End If
        Dim Dv1 As Double
        Dim Dv2 As Double
        Dim d_m As Double
        While Math.Abs((d_2 - d_1) / 2) > 0.000001
            Dv1 = (d_1 * rhoo * calcLiftCoefficient(rhoo * calcBoundLayerVel(Uf, rhoo, muo, d_1 / 2) * d_1 / muo) * (calcBoundLayerVel(Uf, rhoo, muo, d_1 / 2)) ^ 2 / 8) - (d_1 ^ 2 * Math.Abs(rhow - rhoo) * g * Math.Cos(Beta) / 6) - (Sig * Math.Sin(Theta) ^ 2)
            d_m = (d_1 + d_2) / 2
            Dv2 = (d_m * rhoo * calcLiftCoefficient(rhoo * calcBoundLayerVel(Uf, rhoo, muo, d_m / 2) * d_m / muo) * (calcBoundLayerVel(Uf, rhoo, muo, d_m / 2)) ^ 2 / 8) - (d_m ^ 2 * Math.Abs(rhow - rhoo) * g * Math.Cos(Beta) / 6) - (Sig * Math.Sin(Theta) ^ 2)
            If Dv1 * Dv2 < 0 Then
                d_2 = d_m
            Else
                d_1 = d_m
            End If
        End While
        calcDlift = Math.Min(d_max, d_m)
    End Function

    ''' <summary>
    ''' Mixture velocity at which the gravity critical drop size equals the maximum drop size, found
    ''' by bisection with holdup and bottom concentration recomputed at each trial velocity. The
    ''' lower end is the larger of the densimetric floor 0.67*sqrt(drho*g*D/rhoo) and the velocity
    ''' that gives a mixture Reynolds number of 2100. With rhoo 850, drho 150, D 0.1 and g 9.81, the
    ''' densimetric floor is about 0.28. The upper end is SolverUmUpbound.
    ''' </summary>
    Public Function calcCritMixVelTurbulent(ByVal Ews As Double, ByVal IP As Double, ByVal rhoo As Double, ByVal muo As Double, ByVal rhow As Double, ByVal muw As Double, ByVal Sig As Double, ByVal Beta As Double, ByVal D_ As Double, ByVal Epr As Double) As Double
        Dim g As Double = GRAVACCELERATION   'default value for gravity, m/s^2
        Dim CalccritVel As Double
        Dim Vs_min1 As Double = 0.67 / Math.Sqrt(rhoo / (Math.Abs(rhow - rhoo)) / g / D_)
        Dim Vs_min2 As Double = 2100 / (rhoo * (1 - Ews) + rhow * Ews) / D_ * calcMixViscosity(Ews, muo)

        'TU-Dresden-Equation
        If Vs_min1 < Vs_min2 Then
            CalccritVel = Vs_min2
        Else : CalccritVel = Vs_min1
        End If

        Dim Vs_max As Double = SolverUmUpbound     'default value 100 m/s
        Dim Ew1 As Double
        Dim Ew2 As Double
        Dim Ewm1 As Double
        Dim Ewm2 As Double
        Dim Complex1 As Double 'F = f(Um)
        Dim Complex2 As Double
        Dim Vs_m As Double

        'calculation of critical velocity use BM method
        While Math.Abs((Vs_max - CalccritVel) / 2) > 0.001
            ' The residual is evaluated at the upper end and at the midpoint, and a sign change
            ' raises the lower end. About 16 halvings shrink the 100-wide bracket to 0.001. Each
            ' halving runs two holdup bisections, twelve settling-velocity bisections in
            ' calcWaterConc and two critical drop size bisections.
            Ew1 = calcWaterHoldup(Vs_max, Ews, IP, rhoo, muo, rhow, muw)
            Ewm1 = calcWaterConc(Vs_max, Ew1, rhoo, muo, rhow, muw, Sig, Beta, D_, Epr)
            Complex1 = calcCritDropSizeGravity(Vs_max, Ew1, Ewm1, rhoo, muo, rhow, muw, Sig, Beta, D_, Epr) - calcMaxDropSize(Sig, rhoo, muo, rhow, muw, calcMeanEnergyDis(Vs_max, Ew1, rhoo, muo, rhow, D_, Epr), Ew1)
            Vs_m = (CalccritVel + Vs_max) / 2
            Ew2 = calcWaterHoldup(Vs_m, Ews, IP, rhoo, muo, rhow, muw)
            Ewm2 = calcWaterConc(Vs_m, Ew2, rhoo, muo, rhow, muw, Sig, Beta, D_, Epr)
            Complex2 = calcCritDropSizeGravity(Vs_m, Ew2, Ewm2, rhoo, muo, rhow, muw, Sig, Beta, D_, Epr) - calcMaxDropSize(Sig, rhoo, muo, rhow, muw, calcMeanEnergyDis(Vs_m, Ew2, rhoo, muo, rhow, D_, Epr), Ew2)
            If Complex1 * Complex2 < 0 Then
                CalccritVel = Vs_m
            Else
                Vs_max = Vs_m
            End If
        End While
        ' Returns the last midpoint. If no sign change appears anywhere, the upper end keeps
        ' falling and the result approaches the lower floor.
        Return Vs_m
    End Function

    ''' <summary>
    ''' Velocity at which the gravity critical drop size equals the lift drop size from calcDlift,
    ''' searched between 0.01 and the turbulent critical velocity. The residual is evaluated at the
    ''' lower end and the midpoint, and a sign change lowers the upper end. The result is then
    ''' raised to at least the smaller of the densimetric and Reynolds-2100 floors, whereas
    ''' calcCritMixVelTurbulent starts from the larger one.
    ''' </summary>
    Public Function calcCritMixVelLift(ByVal Ews As Double, ByVal IP As Double, ByVal rhoo As Double, ByVal muo As Double, ByVal rhow As Double, ByVal muw As Double, ByVal Sig As Double, ByVal Beta As Double, ByVal D_ As Double, ByVal Epr As Double, ByVal Theta As Double) As Double 'Theta = contactangle between solid surface and oil-water interface
        Dim g As Double = GRAVACCELERATION   'default value for gravity, m/s^2
        Dim Vs_min1 As Double = 0.01
        Dim Vs_max As Double = calcCritMixVelTurbulent(Ews, IP, rhoo, muo, rhow, muw, Sig, Beta, D_, Epr)
        Dim Ew1 As Double
        Dim Ew2 As Double
        Dim ewm1 As Double
        Dim ewm2 As Double
        Dim Complex1 As Double 'F = f(Um)
        Dim Complex2 As Double
        Dim Vs_m As Double
        Dim CalccritVel1 As Double
        Dim Vs_min2 As Double
        Dim CalccritVel2 As Double

        While Math.Abs((Vs_min1 - Vs_max) / 2) > 0.001
            Ew1 = calcWaterHoldup(Vs_min1, Ews, IP, rhoo, muo, rhow, muw)
            ewm1 = calcWaterConc(Vs_min1, Ew1, rhoo, muo, rhow, muw, Sig, Beta, D_, Epr)
            Complex1 = calcCritDropSizeGravity(Vs_min1, Ew1, ewm1, rhoo, muo, rhow, muw, Sig, Beta, D_, Epr) - calcDlift(Vs_min1, Ew1, rhoo, muo, rhow, muw, Sig, Beta, D_, Theta)
            Vs_m = (Vs_max + Vs_min1) / 2
            Ew2 = calcWaterHoldup(Vs_m, Ews, IP, rhoo, muo, rhow, muw)
            ewm2 = calcWaterConc(Vs_m, Ew2, rhoo, muo, rhow, muw, Sig, Beta, D_, Epr)
            Complex2 = calcCritDropSizeGravity(Vs_m, Ew2, ewm2, rhoo, muo, rhow, muw, Sig, Beta, D_, Epr) - calcDlift(Vs_m, Ew2, rhoo, muo, rhow, muw, Sig, Beta, D_, Theta)
            If Complex1 * Complex2 < 0 Then
                Vs_max = Vs_m
            Else
                Vs_min1 = Vs_m
            End If
        End While
        CalccritVel1 = Vs_m

        Vs_min2 = 0.67 / Math.Sqrt(rhoo / (Math.Abs(rhow - rhoo)) / g / D_)
        CalccritVel2 = 2100 / (rhoo * (1 - Ews) + rhow * Ews) / D_ * calcMixViscosity(Ews, muo)
        Dim CalccritvelMin As Double = Math.Min(Vs_min2, CalccritVel2)
        Return Math.Max(CalccritVel1, CalccritvelMin)
    End Function

    ''' <summary>
    ''' Velocity at which the bottom water concentration equals the inversion point. The search runs
    ''' from the larger floor to SolverUmUpbound with the same bracket handling as
    ''' calcCritMixVelTurbulent and returns the last midpoint.
    ''' </summary>
    Public Function calcCritMixVelConc(ByVal Ews As Double, ByVal IP As Double, ByVal rhoo As Double, ByVal muo As Double, ByVal rhow As Double, ByVal muw As Double, ByVal Sig As Double, ByVal Beta As Double, ByVal D_ As Double, ByVal Epr As Double) As Double
        Dim g As Double = GRAVACCELERATION   'default value for gravity, m/s^2
        Dim CalccritVel As Double
        Dim Vs_min1 As Double = 0.67 / Math.Sqrt(rhoo / (Math.Abs(rhow - rhoo)) / g / D_)
        Dim Vs_min2 As Double = 2100 / (rhoo * (1 - Ews) + rhow * Ews) / D_ * calcMixViscosity(Ews, muo)

        If Vs_min1 < Vs_min2 Then
            CalccritVel = Vs_min2
        Else : CalccritVel = Vs_min1
        End If

        Dim Vs_max As Double = SolverUmUpbound 'default value, 100, m/s
        Dim Ew1 As Double
        Dim ewm1 As Double
        Dim Complex1 As Double
        Dim Vs_min1_half As Double
        Dim Ew2 As Double
        Dim ewm2 As Double
        Dim Complex2 As Double
        While Math.Abs((Vs_max - CalccritVel) / 2) > 0.001
            Ew1 = calcWaterHoldup(Vs_max, Ews, IP, rhoo, muo, rhow, muw)
            ewm1 = calcWaterConc(Vs_max, Ew1, rhoo, muo, rhow, muw, Sig, Beta, D_, Epr)
            ' Each residual is the bottom concentration minus the inversion point at that
            ' velocity.
            Complex1 = ewm1 - IP
            Vs_min1_half = (CalccritVel + Vs_max) / 2
            Ew2 = calcWaterHoldup(Vs_min1_half, Ews, IP, rhoo, muo, rhow, muw)
            ewm2 = calcWaterConc(Vs_min1_half, Ew2, rhoo, muo, rhow, muw, Sig, Beta, D_, Epr)
            Complex2 = ewm2 - IP
            If Complex1 * Complex2 < 0 Then
                CalccritVel = Vs_min1_half
            Else
                Vs_max = Vs_min1_half
            End If
        End While
        calcCritMixVelConc = Vs_min1_half
    End Function

    ''' <summary>
    ''' Velocity at which the maximum drop, settling at its terminal velocity, reaches the threshold
    ''' rhoo*Vs*d/muo*Bo^(1/6) = 7 used by calcDragCoefficient. The lower end is one tenth of the
    ''' smaller floor, and here the Reynolds floor divides by the plain oil viscosity. The residual
    ''' is evaluated at the lower end and the midpoint, and a sign change lowers the upper end.
    ''' </summary>
    Public Function calcCritMixVelDef(ByVal Ews As Double, ByVal IP As Double, ByVal rhoo As Double, ByVal muo As Double, ByVal rhow As Double, ByVal muw As Double, ByVal Sig As Double, ByVal Beta As Double, ByVal D_ As Double, ByVal Epr As Double) As Double
        Dim g As Double = GRAVACCELERATION   'default value for gravity, m/s^2
        Dim Bo As Double = g * muo ^ 4 * Math.Abs(rhow - rhoo) / (rhoo ^ 2 * Sig ^ 3)
        Dim CalccritVel As Double
        Dim Vs_min1 As Double = 0.67 / Math.Sqrt(rhoo / (Math.Abs(rhow - rhoo)) / g / D_)
        Dim Vs_min2 As Double = 2100 / (rhoo * (1 - Ews) + rhow * Ews) / D_ * muo
        'calculate the most largest drop size using the default velocity Vs min
        If Vs_min1 < Vs_min2 Then
            CalccritVel = Vs_min1 * 0.1
        Else
            CalccritVel = Vs_min2 * 0.1
        End If

        Dim Vs_max As Double = SolverUmUpbound    'default value 100 m/s
        Dim Ew1 As Double
        Dim dm1 As Double
        Dim Vs1 As Double
        Dim Rep1 As Double

        Dim Vs_min1_half As Double
        Dim Ew2 As Double
        Dim dm2 As Double
        Dim Vs2 As Double
        Dim Rep2 As Double

        While Math.Abs((Vs_max - CalccritVel) / 2) > 0.001
            Ew1 = calcWaterHoldup(CalccritVel, Ews, IP, rhoo, muo, rhow, muw)
            dm1 = calcMaxDropSize(Sig, rhoo, muo, rhow, muw, calcMeanEnergyDis(CalccritVel, Ew1, rhoo, muo, rhow, D_, Epr), Ew1)
            Vs1 = calcSettlingVel2(dm1, rhoo, muo, rhow, muw)
            ' Subtracting 7 makes the sign show which side of the deformation threshold the drop
            ' is on, so the product test finds the crossing.
            Rep1 = rhoo * Vs1 * dm1 / muo * Bo ^ (1 / 6) - 7
            Vs_min1_half = (CalccritVel + Vs_max) / 2
            Ew2 = calcWaterHoldup(Vs_min1_half, Ews, IP, rhoo, muo, rhow, muw)
            dm2 = calcMaxDropSize(Sig, rhoo, muo, rhow, muw, calcMeanEnergyDis(Vs_min1_half, Ew2, rhoo, muo, rhow, D_, Epr), Ew2)
            Vs2 = calcSettlingVel2(dm2, rhoo, muo, rhow, muw)
            Rep2 = rhoo * Vs2 * dm2 / muo * Bo ^ (1 / 6) - 7

            If Rep1 * Rep2 < 0 Then
                Vs_max = Vs_min1_half
            Else
                CalccritVel = Vs_min1_half
            End If
        End While
        calcCritMixVelDef = Vs_min1_half
    End Function
    ''' <summary>
    ''' Drop diameter that reaches the same deformation threshold of 7 at its own terminal velocity.
    ''' It searches from 0.01*dmax to 0.2*D to a half-width tolerance of 0.00001 and returns the
    ''' last midpoint.
    ''' </summary>
    Public Function calcDdef(ByVal dmax As Double, ByVal Ew As Double, ByVal rhoo As Double, ByVal muo As Double, ByVal rhow As Double, ByVal muw As Double, ByVal Sig As Double, ByVal Beta As Double, ByVal D_ As Double) As Double
        Dim g As Double = GRAVACCELERATION   'default value for gravity, m/s^2
        Dim Bo As Double = g * muo ^ 4 * Math.Abs(rhow - rhoo) / (rhoo ^ 2 * Sig ^ 3)
        Dim d1 As Double = 0.01 * dmax
        Dim d2 As Double = 0.2 * D_

        Dim Rep1 As Double
        Dim Rep2 As Double
        Dim dm As Double
        While Math.Abs((d2 - d1) / 2) > 0.00001
            Rep1 = rhoo * calcSettlingVel2(d1, rhoo, muo, rhow, muw) * d1 / muo * Bo ^ (1 / 6) - 7
            dm = (d1 + d2) / 2
            Rep2 = rhoo * calcSettlingVel2(dm, rhoo, muo, rhow, muw) * dm / muo * Bo ^ (1 / 6) - 7
            If Rep1 * Rep2 < 0 Then
                d2 = dm
            Else
                d1 = dm
            End If
        End While
        Return dm
    End Function

    ''' <summary>
    ''' Velocity at which the maximum drop size reaches 0.2*D. The search runs from the larger floor
    ''' up to a fixed 5 instead of SolverUmUpbound, so a root above 5 is not found; otherwise the
    ''' bracket handling matches calcCritMixVelTurbulent. calculating uses the same 0.2*D limit for
    ''' the droplet-scale mechanism.
    ''' </summary>
    Public Function calcCritMixVelDropSize(ByVal Ews As Double, ByVal IP As Double, ByVal rhoo As Double, ByVal muo As Double, ByVal rhow As Double, ByVal muw As Double, ByVal Sig As Double, ByVal Beta As Double, ByVal D_ As Double, ByVal Epr As Double) As Double
        Dim g As Double = GRAVACCELERATION
        Dim Bo As Double = g * muo ^ 4 * Math.Abs(rhow - rhoo) / (rhoo ^ 2 * Sig ^ 3)
        Dim CalccritVel As Double
        Dim Vs_min1 As Double = 0.67 / Math.Sqrt(rhoo / (Math.Abs(rhow - rhoo)) / g / D_)
        Dim Vs_min2 As Double = 2100 / (rhoo * (1 - Ews) + rhow * Ews) / D_ * calcMixViscosity(Ews, muo)
        If Vs_min1 < Vs_min2 Then
            CalccritVel = Vs_min2
        Else
            CalccritVel = Vs_min1
        End If
        Dim Vs_max As Double = 5
        Dim Ew1 As Double
        Dim Complex1 As Double
        Dim Vs_m As Double
        Dim Ew2 As Double
        Dim Complex2 As Double
        While Math.Abs((Vs_max - CalccritVel) / 2) > 0.001
            Ew1 = calcWaterHoldup(Vs_max, Ews, IP, rhoo, muo, rhow, muw)
            ' Each residual is the maximum drop size minus 0.2*D, evaluated at the upper end and
            ' at the midpoint.
            Complex1 = calcMaxDropSize(Sig, rhoo, muo, rhow, muw, calcMeanEnergyDis(Vs_max, Ew1, rhoo, muo, rhow, D_, Epr), Ew1) - 0.2 * D_
            Vs_m = (CalccritVel + Vs_max) / 2
            Ew2 = calcWaterHoldup(Vs_m, Ews, IP, rhoo, muo, rhow, muw)
            Complex2 = calcMaxDropSize(Sig, rhoo, muo, rhow, muw, calcMeanEnergyDis(Vs_m, Ew2, rhoo, muo, rhow, D_, Epr), Ew2) - 0.2 * D_
            If Complex1 * Complex2 < 0 Then
                CalccritVel = Vs_m
            Else
                Vs_max = Vs_m
            End If
        End While
        calcCritMixVelDropSize = Vs_m
    End Function


    ''' <summary>
    ''' Critical mixture velocity for water wetting by water-in-oil flow at cut Ews. It starts from
    ''' the larger of the drop-size and bottom-concentration velocities. A contact angle above 90
    ''' degrees uses the lift criterion alone. Otherwise it uses the turbulent criterion, raised to
    ''' the deformation velocity when that is larger and the section is below
    ''' inclinationStratifiedChurn, and then to at least the drop-size velocity. The answer is the
    ''' larger of the starting value and the chosen branch.
    ''' </summary>
    Public Function calcCritMixVel_WiO(ByVal Ews As Double, ByVal IP As Double) As Double
        Dim g As Double = GRAVACCELERATION
        Dim D As Double = getParameter(NameList.SECTION_DIAMETER).getDoubleValue()
        Dim pr As Double = getParameter(NameList.PIPE_ROUGHNESS).getDoubleValue()
        Dim inclination As Double = getParameter(NameList.SECTION_INCLINATION).getDoubleValue * Math.PI / 180
        Dim Theta As Double = getParameter(NameList.CONTACT_ANGLE).getDoubleValue * Math.PI / 180    'between solid and oil-water interface
        Dim rhoo As Double = getParameter(NameList.OIL_DENSITY).getDoubleValue()
        Dim muo As Double = getParameter(NameList.OIL_VISCOSITY).getDoubleValue()
        Dim rhow As Double = getParameter(NameList.WATER_DENSITY).getDoubleValue()
        Dim muw As Double = getParameter(NameList.WATER_VISCOSITY).getDoubleValue()
        Dim Tsi As Double = getParameter(NameList.OIL_WATER_INTERFACIAL_TENSION).getDoubleValue()

        Dim aveUm1 As Double = calcCritMixVelDropSize(Ews, IP, rhoo, muo, rhow, muw, Tsi, inclination, D, pr)
        Dim aveUm2 As Double = calcCritMixVelConc(Ews, IP, rhoo, muo, rhow, muw, Tsi, inclination, D, pr)   'max^width of water layer is ignored
        Dim aveUmmin As Double = Math.Max(aveUm2, aveUm1)    'i.e. the smaller one will be ignored
        Dim aveUm As Double

        ' calculation of critical velocity in horizontal 
        If Theta > Math.PI / 2 Then
            Dim aveUm_waterdroplet As Double = calcCritMixVelLift(Ews, IP, rhoo, muo, rhow, muw, Tsi, inclination, D, pr, Theta)
            aveUm = aveUm_waterdroplet  '' if the droplets accumulate at the bottom of pipe
        Else
            Dim aveUm_turb As Double = calcCritMixVelTurbulent(Ews, IP, rhoo, muo, rhow, muw, Tsi, inclination, D, pr)
            ' calculation of critical velocity in near horizontal
            If Math.Abs(inclination) < inclinationStratifiedChurn * Math.PI / 180 Then
                Dim aveUm_deformation As Double = calcCritMixVelDef(Ews, IP, rhoo, muo, rhow, muw, Tsi, inclination, D, pr)
                If aveUm_deformation > aveUm_turb Then
                    aveUm = aveUm_deformation  '' if inclination is smaller than those used to plot FLOW MAPS 
                Else : aveUm = aveUm_turb

                End If
            Else
                aveUm = aveUm_turb
            End If

            If aveUm < aveUm1 Then aveUm = aveUm1
        End If

        Return Math.Max(aveUmmin, aveUm)
    End Function

    'solve the flow pattern bound
    Public Function calcCritMixVel_WiOSemi(ByVal Ews As Double, ByVal IP As Double) As Double
        ' Semi-dispersed pattern boundary: the larger of the drop-size and concentration
        ' velocities. This is the starting value of calcCritMixVel_WiO without the turbulent,
        ' deformation or lift criteria, so it is never above calcCritMixVel_WiO.
        Dim g As Double = GRAVACCELERATION
        Dim D As Double = getParameter(NameList.SECTION_DIAMETER).getDoubleValue()
        Dim pr As Double = getParameter(NameList.PIPE_ROUGHNESS).getDoubleValue()
        Dim inclination As Double = getParameter(NameList.SECTION_INCLINATION).getDoubleValue * Math.PI / 180
        Dim rhoo As Double = getParameter(NameList.OIL_DENSITY).getDoubleValue()
        Dim muo As Double = getParameter(NameList.OIL_VISCOSITY).getDoubleValue()
        Dim rhow As Double = getParameter(NameList.WATER_DENSITY).getDoubleValue()
        Dim muw As Double = getParameter(NameList.WATER_VISCOSITY).getDoubleValue()
        Dim Tsi As Double = getParameter(NameList.OIL_WATER_INTERFACIAL_TENSION).getDoubleValue()

        Dim aveUmDropSize As Double = calcCritMixVelDropSize(Ews, IP, rhoo, muo, rhow, muw, Tsi, inclination, D, pr)
        Dim aveUmConc As Double = calcCritMixVelConc(Ews, IP, rhoo, muo, rhow, muw, Tsi, inclination, D, pr)   'max^width of water layer is ignored
        Return Math.Max(aveUmConc, aveUmDropSize)
    End Function

    '' This program calculates the aveUm of OiW dispersed flow pattern bound or wettability 
    Public Function calcCritMixVel_OiW(ByVal Ews As Double, ByVal IP As Double) As Double
        ' Oil-in-water counterpart of calcCritMixVel_WiO, calling the same helpers with the phases
        ' swapped. 1 - Ews goes in as the cut, 1 - IP as the inversion point, and the water
        ' density and viscosity take the oil slots; cut 0.7 and IP 0.4 pass 0.3 and 0.6. It takes
        ' the maximum of the drop-size, concentration, turbulent and, below
        ' inclinationStratifiedChurn, deformation velocities. It has no lift branch.
        Dim g As Double = GRAVACCELERATION
        Dim D As Double = getParameter(NameList.SECTION_DIAMETER).getDoubleValue()
        Dim pr As Double = getParameter(NameList.PIPE_ROUGHNESS).getDoubleValue()
        Dim inclination As Double = getParameter(NameList.SECTION_INCLINATION).getDoubleValue * Math.PI / 180
        Dim rhoo As Double = getParameter(NameList.OIL_DENSITY).getDoubleValue()
        Dim muo As Double = getParameter(NameList.OIL_VISCOSITY).getDoubleValue()
        Dim rhow As Double = getParameter(NameList.WATER_DENSITY).getDoubleValue()
        Dim muw As Double = getParameter(NameList.WATER_VISCOSITY).getDoubleValue()
        Dim Tsi As Double = getParameter(NameList.OIL_WATER_INTERFACIAL_TENSION).getDoubleValue()

        Dim Ewp As Double = 1 - Ews 'water volume fraction in the droplets
        Dim OiW_Oil As Double = 1 - IP 'oil volume fraction in the droplets

        Dim NormalVel2 As Double
        Dim NormalVel1 As Double = calcCritMixVelDropSize(Ewp, OiW_Oil, rhow, muw, rhoo, muo, Tsi, inclination, D, pr)
        Dim NormalVel3 As Double = calcCritMixVelConc(Ewp, OiW_Oil, rhow, muw, rhoo, muo, Tsi, inclination, D, pr)
        'calculate the critical drop concentration from maximum drop size
        NormalVel2 = Math.Max(NormalVel3, NormalVel1)
        Dim NormalVel5 As Double = calcCritMixVelTurbulent(Ewp, OiW_Oil, rhow, muw, rhoo, muo, Tsi, inclination, D, pr)
        Dim NormalVel4 As Double
        'calculation flow pattern transition at hor, nearly hor and downward pipe
        If Math.Abs(inclination) < inclinationStratifiedChurn * Math.PI / 180 Then
            Dim NormalVel6 As Double = calcCritMixVelDef(Ewp, OiW_Oil, rhow, muw, rhoo, muo, Tsi, inclination, D, pr)
            If NormalVel6 > NormalVel5 Then
                NormalVel4 = NormalVel6
            Else
                NormalVel4 = NormalVel5
            End If
        Else
            NormalVel4 = NormalVel5
        End If
        'calculating the flow pattern transition of OiW disperssed flow
        calcCritMixVel_OiW = Math.Max(NormalVel2, NormalVel4)
    End Function


    'This function will be used to plot the flow pattern transition line
    Public Function calcCritMixVel_OiWSemi(ByVal Ews As Double, ByVal IP As Double) As Double
        ' Uses only the drop-size and concentration velocities of calcCritMixVel_OiW, with the
        ' same phase swap. getPlotSeriesforFlowMap and calculating use it as the oil-in-water
        ' dispersion boundary.
        Dim g As Double = GRAVACCELERATION
        Dim D As Double = getParameter(NameList.SECTION_DIAMETER).getDoubleValue()
        Dim pr As Double = getParameter(NameList.PIPE_ROUGHNESS).getDoubleValue()
        Dim inclination As Double = getParameter(NameList.SECTION_INCLINATION).getDoubleValue * Math.PI / 180
        Dim rhoo As Double = getParameter(NameList.OIL_DENSITY).getDoubleValue()
        Dim muo As Double = getParameter(NameList.OIL_VISCOSITY).getDoubleValue()
        Dim rhow As Double = getParameter(NameList.WATER_DENSITY).getDoubleValue()
        Dim muw As Double = getParameter(NameList.WATER_VISCOSITY).getDoubleValue()
        Dim Tsi As Double = getParameter(NameList.OIL_WATER_INTERFACIAL_TENSION).getDoubleValue()

        Dim Ewp As Double = 1 - Ews 'water volume fraction in the droplets
        Dim OiW_Oil As Double = 1 - IP 'oil volume fraction in the droplets

        Dim NormalVel2 As Double
        Dim NormalVel1 As Double = calcCritMixVelDropSize(Ewp, OiW_Oil, rhow, muw, rhoo, muo, Tsi, inclination, D, pr)
        Dim NormalVel3 As Double = calcCritMixVelConc(Ewp, OiW_Oil, rhow, muw, rhoo, muo, Tsi, inclination, D, pr)
        'calculate the critical drop concentration from maximum drop size
        NormalVel2 = Math.Max(NormalVel3, NormalVel1)

        'calculating the flow pattern transition of OiW disperssed flow
        calcCritMixVel_OiWSemi = NormalVel2
    End Function


    '' calculate water layer thickness for inverted flows
    Public Function calcWaterLayerThickness2(ByVal Um As Double, ByVal Ews As Double, ByVal IP As Double) As Double
        ' Water layer thickness under a water-in-oil dispersion. Above the concentration critical
        ' velocity, it chooses a critical drop size dc, takes the volume share of drops larger
        ' than dc times the holdup as the layer's area fraction, and bisects for the height of the
        ' circular segment with that area. At or below that velocity it falls back to the
        ' stratified solution from calcWaterLayerThickness.
        Dim D As Double = getParameter(NameList.SECTION_DIAMETER).getDoubleValue()
        Dim pr As Double = getParameter(NameList.PIPE_ROUGHNESS).getDoubleValue()
        Dim inclination As Double = getParameter(NameList.SECTION_INCLINATION).getDoubleValue * Math.PI / 180
        Dim rhoo As Double = getParameter(NameList.OIL_DENSITY).getDoubleValue()
        Dim muo As Double = getParameter(NameList.OIL_VISCOSITY).getDoubleValue()
        Dim rhow As Double = getParameter(NameList.WATER_DENSITY).getDoubleValue()
        Dim muw As Double = getParameter(NameList.WATER_VISCOSITY).getDoubleValue()
        Dim Tsi As Double = getParameter(NameList.OIL_WATER_INTERFACIAL_TENSION).getDoubleValue()
        Dim Ew As Double = calcWaterHoldup(Um, Ews, IP, rhoo, muo, rhow, muw)
        Dim Ewm As Double = calcWaterConc(Um, Ew, rhoo, muo, rhow, muw, Tsi, inclination, D, pr)
        Dim E As Double = calcMeanEnergyDis(Um, Ew, rhoo, muo, rhow, D, pr)

        Dim m As Double = 7 / 2  'constant in Rosin-Rammler Distribution   
        Dim z As Double = (7 / 4) ^ m
        Dim d_max As Double = calcMaxDropSize(Tsi, rhoo, muo, rhow, muw, E, Ew)
        Dim dc As Double
        Dim dcr As Double = calcCritDropSizeGravity(Um, Ew, Ewm, rhoo, muo, rhow, muw, Tsi, inclination, D, pr)
        Dim d_DropSize As Double = 0.2 * D
        Dim dc_deformation As Double
        Dim Um_def As Double = calcCritMixVelDef(Ews, IP, rhoo, muo, rhow, muw, Tsi, inclination, D, pr)
        Dim Um_turb As Double = calcCritMixVelTurbulent(Ews, IP, rhoo, muo, rhow, muw, Tsi, inclination, D, pr)
        Dim Um_DropSize As Double = calcCritMixVelDropSize(Ews, IP, rhoo, muo, rhow, muw, Tsi, inclination, D, pr)
        Dim Um_Conc As Double = calcCritMixVelConc(Ews, IP, rhoo, muo, rhow, muw, Tsi, inclination, D, pr)
        ' Choice of dc: the deformation size when Um lies between the turbulent and deformation
        ' velocities and the section is below inclinationStratifiedChurn; 0.2*D when Um lies
        ' between the turbulent and drop-size velocities; the gravity critical size otherwise.
        If Um > Um_Conc Then
            If Um_turb < Um And Um < Um_def And Math.Abs(inclination) < inclinationStratifiedChurn * Math.PI / 180 Then
                ''' Dc calculation for only inverted disperssed flow which covers high viscosity and emulsion viscosity calculation models!

                'Calculates the critical droplet size Dc
                Dim g As Double = GRAVACCELERATION
                Dim Bo As Double = g * muo ^ 4 * Math.Abs(rhow - rhoo) / (rhoo ^ 2 * Tsi ^ 3)
                Dim d0 As Double = dcr ' deterimination of diameter range, default CritDropsize value
                Dim d_def As Double = 0.1 * d0   'default value for minmum dia of maximum dia
                Dim Rep1 As Double
                Dim Rep2 As Double
                Dim d_m As Double
                ' Bisection for the deformation size between 0.1*dcr and dcr on the threshold of
                ' 7, to a half-width of 0.00001, testing the lower end against the midpoint.
                While Math.Abs((d0 - d_def) / 2) > 0.00001
                    Rep1 = rhoo * calcSettlingVel2(d_def, rhoo, muo, rhow, muw) * d_def / muo * Bo ^ (1 / 6) - 7
                    d_m = (d_def + d0) / 2
                    Rep2 = rhoo * calcSettlingVel2(d_m, rhoo, muo, rhow, muw) * d_m / muo * Bo ^ (1 / 6) - 7
                    If Rep1 * Rep2 < 0 Then
                        d0 = d_m
                    ElseIf Rep1 * Rep2 > 0 Then
                        d_def = d_m
                    Else
                        If Rep1 = 0 Then
                            d_def = d_m
                        Else
                            d0 = d_m
                        End If
                    End If
                End While
                dc_deformation = d_m
                dc = dc_deformation
            ElseIf Um_turb < Um And Um < Um_DropSize Then
                dc = d_DropSize
            Else
                dc = dcr
            End If

            'Calculate normalized velocity by max droplet velocity (Ust)
            Dim Umax As Double = Math.Exp(-z * (dc / d_max) ^ m) * Ew
            ' Umax is the volume share exp(-z*(dc/d_max)^m) of drops larger than dc, times the
            ' holdup; dc = d_max leaves about 0.00083 of Ew. Am, the pipe area times that share,
            ' is the target area of the water segment.
            Dim Am As Double = Math.PI * D ^ 2 / 4 * Umax
            'Iteration method to calculate water layer thickness in a circular flow section
            'Calculate the area of the circuaar segment with height h and radius r from the central angle 
            'It has many solutions acoording to the definiotion of central angle, the smallest one is adpted
            Dim d_low As Double = 0.00001
            ' The height bracket runs from 0.00001 to D/4, so a layer thicker than a quarter of
            ' the diameter cannot be returned. The residual is the segment area formula used by
            ' llMomentum minus Am, evaluated at the upper end and the midpoint. A sign change
            ' raises the lower end; equal signs lower the upper end.
            Dim d_up As Double = getParamValue(NameList.SECTION_DIAMETER) / 4
            Dim d_z As Double
            Dim Dv1 As Double
            Dim Dv2 As Double
            While Math.Abs((d_up - d_low) / 2) > 0.00001
                Dv1 = D ^ 2 / 4 * (Math.Acos(1 - 2 * d_up / D) - (1 - 2 * d_up / D) * Math.Sin(Math.Acos(1 - 2 * d_up / D))) - Am
                d_z = (d_low + d_up) / 2
                Dv2 = D ^ 2 / 4 * (Math.Acos(1 - 2 * d_z / D) - (1 - 2 * d_z / D) * Math.Sin(Math.Acos(1 - 2 * d_z / D))) - Am
                If Dv1 * Dv2 < 0 Then           ''' If the product < 0, it means that 0 appears in that interval
                    d_low = d_z
                ElseIf Dv1 * Dv2 > 0 Then
                    d_up = d_z
                Else                            ''' For the case that one of the results is 0
                    If (Dv1 = 0) Then
                        d_up = d_z
                    Else
                        d_low = d_z
                    End If
                End If
            End While
            calcWaterLayerThickness2 = d_z
        Else
            calcWaterLayerThickness2 = calcWaterLayerThickness()
        End If
    End Function


    ''' <summary>
    ''' Main calculation; it writes results into parameters instead of returning them. After the
    ''' base steps and the optional inversion point computation, it branches on water cut. Below the
    ''' inversion point it computes droplet sizes and critical velocities, classifies wetting, maps
    ''' the mechanism to a flow pattern and fills in flow dynamics for that pattern. At or above it,
    ''' it sets water wetting, blanks the droplet outputs, and uses the oil-in-water boundary to
    ''' choose dispersed or churn flow versus stratified flow.
    ''' </summary>
    Public Overrides Overloads Sub calculating()
        MyBase.checkOilWaterDensity()
        MyBase.calculating()
        Trace.WriteLine("Calculation of oil-water flow started.", TraceEventType.Start.ToString())

        Dim idp As Integer = getParameter("Inversion Point Input").getIntegerValue
        ' With option 1, the inversion point is replaced by calcPhaseInversion before anything
        ' reads it, consistent with setLogicOfInversionPoint making it an output.
        If idp = 1 Then getParameter(NameList.OIL_WATER_INVERSION_POINT).setValue(calcPhaseInversion(), True, True, False, False)
        Dim i As Double = getParameter(NameList.OIL_WATER_INVERSION_POINT).getDoubleValue

        Dim rhoo As Double = getParameter(NameList.OIL_DENSITY).getDoubleValue()
        Dim muo As Double = getParameter(NameList.OIL_VISCOSITY).getDoubleValue()
        Dim rhow As Double = getParameter(NameList.WATER_DENSITY).getDoubleValue()
        Dim muw As Double = getParameter(NameList.WATER_VISCOSITY).getDoubleValue()
        Dim inclination As Double = getParameter(NameList.SECTION_INCLINATION).getDoubleValue * Math.PI / 180  'pipe inclination

        ' Mixture velocity and water cut are read directly from their parameters, so they reflect
        ' the last syncVelocityRelateParameters run.
        Dim aveUm As Double = getParameter(NameList.MIXTURE_VELOCITY).getDoubleValue
        Dim WaterIn As Double = getParameter(NameList.WATER_CUT).getDoubleValue
        If WaterIn < i Then

            Dim D As Double = getParameter(NameList.SECTION_DIAMETER).getDoubleValue()
            Dim pr As Double = getParameter(NameList.PIPE_ROUGHNESS).getDoubleValue()
            Dim Tsi As Double = getParameter(NameList.OIL_WATER_INTERFACIAL_TENSION).getDoubleValue()
            ' This local holdup hides the Ew field, so every Ew in this branch, including the
            ' stratified holdup output, is this slip-corrected value.
            Dim Ew As Double = calcWaterHoldup(aveUm, WaterIn, i, rhoo, muo, rhow, muw)

            ' Utp is the mixture Reynolds number, and UtpEps is the mixture velocity divided by
            ' the densimetric velocity sqrt(drho*g*D/rhoo). Their thresholds below, 0.67 and 2100,
            ' match the floors the critical velocity searches start from. With rhoo 850, drho 150,
            ' D 0.1, g 9.81 and Um 1, UtpEps is about 2.4.
            Dim Utp As Double = aveUm * D * (rhoo * (1 - Ew) + rhow * Ew) / calcMixViscosity(Ew, muo)
            Dim UtpEps As Double = Math.Sqrt(rhoo / Math.Abs(rhow - rhoo) / GRAVACCELERATION / D) * aveUm
            Dim E As Double = calcMeanEnergyDis(aveUm, Ew, rhoo, muo, rhow, D, pr)
            Dim dm As Double = calcMaxDropSize(Tsi, rhoo, muo, rhow, muw, E, Ew)
            getParameter(NameList.MAXIMUM_DROPLET_SIZE).setValue(dm, True, True, False, False)

            Dim Ewm As Double = calcWaterConc(aveUm, Ew, rhoo, muo, rhow, muw, Tsi, inclination, D, pr)
            getParameter(NameList.WATER_CONCENTRATION_BOTTOM).setValue(Ewm, True, True, False, False)
            Dim dc_gravity As Double

            dc_gravity = calcCritDropSizeGravity(aveUm, Ew, Ewm, rhoo, muo, rhow, muw, Tsi, inclination, D, pr)
            getParameter(NameList.CRITICAL_DROPLET_SIZE).setValue(dc_gravity, True, True, False, False)
            Dim d_def As Double = calcDdef(dm, Ew, rhoo, muo, rhow, muw, Tsi, inclination, D)
            getParameter(NameList.DEFORMATION_DROPLET_SIZE).setValue(d_def, True, True, False, False)
            Dim dc_turb As Double
            ' Below inclinationStratifiedChurn, the smaller of the gravity and deformation sizes
            ' becomes the turbulent criterion; near-vertical sections use the gravity size alone.
            If Math.Abs(inclination) < Math.PI * inclinationStratifiedChurn / 180 Then
                dc_turb = Math.Min(dc_gravity, d_def)
            Else
                dc_turb = dc_gravity
            End If
            Dim dl As Double = calcDlift(aveUm, Ew, rhoo, muo, rhow, muw, Tsi, inclination, D, getParameter(NameList.CONTACT_ANGLE).getDoubleValue * Math.PI / 180)
            getParameter(NameList.LIFT_DROPLET_SIZE).setValue(dl, True, True, False, False)
            ' Each reported critical velocity is raised to at least the drop-size velocity, so
            ' none falls below the velocity at which d_max reaches 0.2*D.
            Dim aveUm_CritMixDropSize As Double = calcCritMixVelDropSize(WaterIn, i, rhoo, muo, rhow, muw, Tsi, inclination, D, pr)
            Dim aveUm_Critturb As Double = Math.Max(calcCritMixVelTurbulent(WaterIn, i, rhoo, muo, rhow, muw, Tsi, inclination, D, pr), aveUm_CritMixDropSize)
            getParameter(NameList.CRITICAL_MIXTURE_VELOCITY_DROPLET_ENTRAINMENT).setValue(aveUm_Critturb, True, True, False, False)
            Dim aveUm_Critdef As Double = Math.Max(calcCritMixVelDef(WaterIn, i, rhoo, muo, rhow, muw, Tsi, inclination, D, pr), aveUm_CritMixDropSize)
            getParameter(NameList.CRITICAL_MIXTURE_VELOCITY_DROPLET_DEFORMATION).setValue(aveUm_Critdef, True, True, False, False)
            Dim theta As Double = getParameter(NameList.CONTACT_ANGLE).getDoubleValue * Math.PI / 180    'between solid and oil-water interface
            Dim aveUm_Critlift As Double = Math.Max(calcCritMixVelLift(WaterIn, i, rhoo, muo, rhow, muw, Tsi, inclination, D, pr, theta), aveUm_CritMixDropSize)
            getParameter(NameList.CRITICAL_MIXTURE_VELOCITY_DROPLET_REENTRAINMENT).setValue(aveUm_Critlift, True, True, False, False)
            Dim aveUm_CritDropSize As Double = Math.Max(calcCritMixVelConc(WaterIn, i, rhoo, muo, rhow, muw, Tsi, inclination, D, pr), aveUm_CritMixDropSize)
            getParameter(NameList.CRITICAL_MIXTURE_VELOCITY_DROPLET_CONCENTRATION).setValue(aveUm_CritDropSize, True, True, False, False)


            'Wetting phase calculation
            If UtpEps < 0.67 Then
                ' The wetting tests in this If chain run in order and the first match wins:
                ' velocity below the densimetric threshold, laminar mixture, drops above 0.2*D,
                ' and bottom concentration at or above the inversion point. All four give water
                ' wetting. Only when none of them holds do the droplet size comparisons decide
                ' between water and oil wetting.
                getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_WATERWETTING, True, True, False, False)
                getParameter(NameList.PHASE_WETTING_MECHANISM).setValue(NameList.PW_MECHANISM_WATER_ACCUMULATION, True, True, False, False)
            ElseIf Utp < 2100 Then
                getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_WATERWETTING, True, True, False, False)
                getParameter(NameList.PHASE_WETTING_MECHANISM).setValue(NameList.PW_MECHANISM_LAMINAR_FLOW, True, True, False, False)
            ElseIf dm > 0.2 * D Then
                getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_WATERWETTING, True, True, False, False)
                getParameter(NameList.PHASE_WETTING_MECHANISM).setValue(NameList.PW_MECHANISM_DROPLET_SCALE, True, True, False, False)
            ElseIf Ewm >= i Then
                getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_WATERWETTING, True, True, False, False)
                getParameter(NameList.PHASE_WETTING_MECHANISM).setValue(NameList.PW_MECHANISM_BOTTOM_COALESCENCE, True, True, False, False)
            Else
                ' With a contact angle above 90 degrees, oil wets when the gravity critical size
                ' exceeds the lift size: by re-entrainment if both the lift and critical sizes lie
                ' within d_max, and by entrainment otherwise. If not, drops deposit and water
                ' wets. At 90 degrees or less, water wets by deposition when dc_turb is within
                ' d_max, and oil wets by entrainment otherwise.
                If getParameter(NameList.CONTACT_ANGLE).getDoubleValue > 90 Then
                    If dc_gravity > dl Then
                        getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_OILWETTING, True, True, False, False)
                        If dl < dm And dc_gravity <= dm Then
                            getParameter(NameList.PHASE_WETTING_MECHANISM).setValue(NameList.PW_MECHANISM_DROPLET_REENTRAINMENT, True, True, False, False)
                        Else
                            getParameter(NameList.PHASE_WETTING_MECHANISM).setValue(NameList.PW_MECHANISM_DROPLET_ENTRAINMENT, True, True, False, False)
                        End If
                    Else
                        getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_WATERWETTING, True, True, False, False)
                        getParameter(NameList.PHASE_WETTING_MECHANISM).setValue(NameList.PW_MECHANISM_DROPLET_DEPOSITION, True, True, False, False)
                    End If
                Else
                    If dc_turb <= dm Then
                        getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_WATERWETTING, True, True, False, False)
                        getParameter(NameList.PHASE_WETTING_MECHANISM).setValue(NameList.PW_MECHANISM_DROPLET_DEPOSITION, True, True, False, False)
                    Else
                        getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_OILWETTING, True, True, False, False)
                        getParameter(NameList.PHASE_WETTING_MECHANISM).setValue(NameList.PW_MECHANISM_DROPLET_ENTRAINMENT, True, True, False, False)
                    End If
                End If
            End If

            Dim aveUmCrit As Double = calcCritMixVel_WiO(WaterIn, i)
            ' The critical flow rate set next is this velocity times the pipe area times 86400
            ' seconds per day; for D = 0.1 m and 1 m/s that is about 678.6 m3 per day.
            getParameter(NameList.CRITICAL_MIXTURE_VELOCITY).setValue(aveUmCrit, True, True, False, False)

            '' change Usm to Um for output
            getParameter(NameList.CRITICAL_MIXTURE_FLOW_RATE).setValue(aveUmCrit * Math.PI * getParameter(NameList.SECTION_DIAMETER).getDoubleValue() ^ 2 / 4 * 3600 * 24, True, True, False, False)


            ''''''''''''''''''''Calculation of the water in oil flow pattern
            Dim mech As String = getParameter(NameList.PHASE_WETTING_MECHANISM).getStringValue
            ' The mechanism is read back from its parameter and mapped to a pattern. The four
            ' water-accumulating mechanisms give churn above inclinationStratifiedChurn and
            ' stratified below it; deposition gives semi-dispersed; entrainment and re-entrainment
            ' give dispersed. Any other string leaves the flow pattern parameter as it was.
            If mech.Equals(NameList.PW_MECHANISM_BOTTOM_COALESCENCE) Or mech.Equals(NameList.PW_MECHANISM_DROPLET_SCALE) Or mech.Equals(NameList.PW_MECHANISM_LAMINAR_FLOW) Or
                 mech.Equals(NameList.PW_MECHANISM_WATER_ACCUMULATION) Then
                If Math.Abs(inclination) > inclinationStratifiedChurn * Math.PI / 180 Then
                    getParameter(NameList.FLOW_PATTERN).setValue(NameList.FLOW_PATTERN_WATER_IN_OIL_CHURN, True, True, False, False)
                Else
                    getParameter(NameList.FLOW_PATTERN).setValue(NameList.FLOW_PATTERN_STRATIFIED, True, True, False, False)
                End If
            ElseIf mech.Equals(NameList.PW_MECHANISM_DROPLET_DEPOSITION) Then
                getParameter(NameList.FLOW_PATTERN).setValue(NameList.FLOW_PATTERN_WATER_IN_OIL_SEMI_DISPERSED, True, True, False, False)
            ElseIf mech.Equals(NameList.PW_MECHANISM_DROPLET_ENTRAINMENT) Or mech.Equals(NameList.PW_MECHANISM_DROPLET_REENTRAINMENT) Then
                getParameter(NameList.FLOW_PATTERN).setValue(NameList.FLOW_PATTERN_WATER_IN_OIL_DISPERSED, True, True, False, False)
            End If

            Dim currentFlowPattern As String = getParameter(NameList.FLOW_PATTERN).getStringValue
            Dim wettingChar As String = getParameter(NameList.WETTING_PHASE).getStringValue
            ' Dispersed, semi-dispersed and churn water-in-oil patterns report the homogeneous
            ' pressure gradient and the slip-corrected holdup. With water wetting, it adds a layer
            ' from calcWaterLayerThickness2, the homogeneous wall shear stress and a layer
            ' velocity, and blanks the bottom concentration. With oil wetting, it blanks the layer
            ' outputs and reports the bottom concentration instead.
            If currentFlowPattern.Equals(NameList.FLOW_PATTERN_WATER_IN_OIL_DISPERSED) Or currentFlowPattern.Equals(NameList.FLOW_PATTERN_WATER_IN_OIL_SEMI_DISPERSED) Or currentFlowPattern.Equals(NameList.FLOW_PATTERN_WATER_IN_OIL_CHURN) Then

                ''' Calculation of flow dynamics parameters in the inverted oil-water flow
                Dim dpgdz As Double = calcPressureDrop2(aveUm, WaterIn, i, rhoo, muo, rhow, muw, inclination)
                getParameter(NameList.PRESSURE_GRADIENT).setValue(dpgdz, True, True, False, False)
                getParameter(NameList.WATER_HOLDUP).setValue(Ew, True, True, False, False)
                ''' If water in oil flow has water layer at bottom .....
                If wettingChar.Equals(NameList.PHASE_WETTING_WATERWETTING) Then
                    Dim hw As Double = calcWaterLayerThickness2(aveUm, WaterIn, i)
                    getParameter(NameList.WATER_LAYER_THICKNESS).setValue(hw, True, True, False, False)

                    ' Here TauW and UW come from calcWSS and from the wall-law profile at half the
                    ' layer height, using a zero-roughness friction velocity, not from llMomentum.
                    TauW = calcWSS(aveUm, WaterIn, i, rhoo, muo, rhow, muw)
                    getParameter(NameList.WSS_IN_WATER_LAYER).setValue(TauW, True, True, False, False)
                    Dim Ust As Double = calcFrictionVel(aveUm, Ew, rhoo, muo, rhow, D, 0)
                    UW = calcBoundLayerVel(Ust, rhoo, muo, hw / 2)
                    getParameter(NameList.WATER_LAYER_VELOCITY).setValue(UW, True, True, False, False)
                    getParameter(NameList.WATER_CONCENTRATION_BOTTOM).setValue(Double.NaN, True, True, False, False)
                Else
                    getParameter(NameList.WSS_IN_WATER_LAYER).setValue(Double.NaN, True, True, False, False)
                    getParameter(NameList.WATER_LAYER_VELOCITY).setValue(Double.NaN, True, True, False, False)
                    getParameter(NameList.WATER_LAYER_THICKNESS).setValue(Double.NaN, True, True, False, False)

                    getParameter(NameList.WATER_CONCENTRATION_BOTTOM).setValue(Ewm, True, True, False, False)

                End If
            ElseIf currentFlowPattern.Equals(NameList.FLOW_PATTERN_STRATIFIED) Then
                ' Stratified case: solve for the height, then call llMomentum at that height so
                ' its fields describe the answer rather than the Solver's last trial, and only
                ' then read the pressure gradient, UW and TauW.
                Dim hw As Double = calcWaterLayerThickness()
                getParameter(NameList.WATER_LAYER_THICKNESS).setValue(hw, True, True, False, False)
                llMomentum(hw)
                Dim dpgdz As Double = DPtotal_stratified
                getParameter(NameList.PRESSURE_GRADIENT).setValue(dpgdz, True, True, False, False)
                getParameter(NameList.WATER_LAYER_VELOCITY).setValue(UW, True, True, False, False)
                getParameter(NameList.WSS_IN_WATER_LAYER).setValue(TauW, True, True, False, False)
                getParameter(NameList.WATER_HOLDUP).setValue(Ew, True, True, False, False)
                getParameter(NameList.WATER_CONCENTRATION_BOTTOM).setValue(Double.NaN, True, True, False, False)

            End If

            '''''''''End of calculating all flow characteristic when EwS < IP '''''''''''''''''''''''''''''

        Else
            'set phase wetting as water-wetting, pw mechanism as water-continuous...
            getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_WATERWETTING, True, True, False, False)
            'set all variables related to phase wetting as NaN
            getParameter(NameList.CRITICAL_MIXTURE_VELOCITY).setValue(Double.NaN, True, True, False, False)
            getParameter(NameList.CRITICAL_MIXTURE_FLOW_RATE).setValue(Double.NaN, True, True, False, False)
            ' On this side no wetting transition is computed: the mechanism is fixed to
            ' water-continuous and the critical velocities, flow rate and droplet sizes are set to
            ' NaN.
            getParameter(NameList.PHASE_WETTING_MECHANISM).setValue(NameList.PW_MECHANISM_WATER_CONTINUOUS, True, True, False, False)
            getParameter(NameList.MAXIMUM_DROPLET_SIZE).setValue(Double.NaN, True, True, False, False)
            getParameter(NameList.CRITICAL_DROPLET_SIZE).setValue(Double.NaN, True, True, False, False)
            getParameter(NameList.DEFORMATION_DROPLET_SIZE).setValue(Double.NaN, True, True, False, False)
            getParameter(NameList.DEFORMATION_DROPLET_SIZE).setValue(Double.NaN, True, True, False, False)
            getParameter(NameList.LIFT_DROPLET_SIZE).setValue(Double.NaN, True, True, False, False)
            getParameter(NameList.CRITICAL_MIXTURE_VELOCITY_DROPLET_ENTRAINMENT).setValue(Double.NaN, True, True, False, False)
            getParameter(NameList.CRITICAL_MIXTURE_VELOCITY_DROPLET_DEFORMATION).setValue(Double.NaN, True, True, False, False)
            getParameter(NameList.CRITICAL_MIXTURE_VELOCITY_DROPLET_REENTRAINMENT).setValue(Double.NaN, True, True, False, False)
            getParameter(NameList.CRITICAL_MIXTURE_VELOCITY_DROPLET_CONCENTRATION).setValue(Double.NaN, True, True, False, False)
            '' whether to Calculate the oil in water flowb pattern or not
            Dim aveUm_lowerlim As Double = calcCritMixVel_OiWSemi(WaterIn, i)
            ' The flow is treated as oil-in-water dispersed, or churn in near-vertical sections,
            ' when the mixture velocity exceeds calcCritMixVel_OiWSemi or the section is steeper
            ' than inclinationStratifiedChurn; otherwise it is stratified.
            If aveUm > aveUm_lowerlim Or Math.Abs(inclination) > inclinationStratifiedChurn * Math.PI / 180 Then
                '' set the ocw thickness = D when the flow pattern is dispersed or core flow and save conmputing resource!
                getParameter(NameList.WATER_LAYER_THICKNESS).setValue(getParameter(NameList.SECTION_DIAMETER).getDoubleValue, True, True, False, False)

                'dpgdz
                Dim dpgdz As Double = calcPressureDrop2(aveUm, 1 - WaterIn, i, rhow, muw, rhoo, muo, inclination)
                ' The calls around here swap the phases: 1 - WaterIn goes in as the dispersed cut
                ' and the water properties take the oil slots, so calcWaterHoldup returns the oil
                ' holdup and the Ew field becomes one minus it. UW = Um*WaterIn/Ew is the water's
                ' in-situ velocity; Um 2, cut 0.7 and Ew 0.72 give about 1.94.
                getParameter(NameList.PRESSURE_GRADIENT).setValue(dpgdz, True, True, False, False)
                TauW = calcWSS(aveUm, 1 - WaterIn, i, rhow, muw, rhoo, muo)
                getParameter(NameList.WSS_IN_WATER_LAYER).setValue(TauW, True, True, False, False)
                Ew = 1 - calcWaterHoldup(aveUm, 1 - WaterIn, i, rhow, muw, rhoo, muo)
                getParameter(NameList.WATER_HOLDUP).setValue(Ew, True, True, False, False)

                'UW
                UW = aveUm * WaterIn / Ew
                getParameter(NameList.WATER_LAYER_VELOCITY).setValue(UW, True, True, False, False)
                getParameter(NameList.WATER_CONCENTRATION_BOTTOM).setValue(Double.NaN, True, True, False, False)

                If Math.Abs(inclination) > inclinationStratifiedChurn * Math.PI / 180 Then
                    getParameter(NameList.FLOW_PATTERN).setValue(NameList.FLOW_PATTERN_OIL_IN_WATER_CHURN, True, True, False, False)
                Else : getParameter(NameList.FLOW_PATTERN).setValue(NameList.FLOW_PATTERN_OIL_IN_WATER_DISPERSED, True, True, False, False)
                End If

            Else  '' for flow  pattern is CCF
                ' Oil-in-water stratified case, with the same solve-then-llMomentum order as the
                ' water-in-oil one. Here Ew is the field, so the reported holdup is the layer area
                ' fraction from llMomentum.
                getParameter(NameList.FLOW_PATTERN).setValue(NameList.FLOW_PATTERN_STRATIFIED, True, True, False, False)

                Dim hw As Double = calcWaterLayerThickness()
                getParameter(NameList.WATER_LAYER_THICKNESS).setValue(hw, True, True, False, False)
                llMomentum(hw)
                Dim dpgdz As Double = DPtotal_stratified
                getParameter(NameList.PRESSURE_GRADIENT).setValue(dpgdz, True, True, False, False)

                getParameter(NameList.WATER_LAYER_VELOCITY).setValue(UW, True, True, False, False)
                getParameter(NameList.WSS_IN_WATER_LAYER).setValue(TauW, True, True, False, False)
                getParameter(NameList.WATER_HOLDUP).setValue(Ew, True, True, False, False)
                getParameter(NameList.WATER_CONCENTRATION_BOTTOM).setValue(Double.NaN, True, True, False, False)
            End If
        End If

        Dim msg As String

        ' afterCalculation runs before the completion messages are traced.
        afterCalculation()
        msg = String.Format(Messages.TRACE_MODEL_CALCULATION_DONE, DisplayName)
        Trace.WriteLine(msg, TraceEventType.Stop.ToString())
        Trace.WriteLine(msg, TraceEventType.Information.ToString())
    End Sub

    ''' <summary>
    ''' Runs the base post-processing and then traces completion; calculating calls it once at its
    ''' end.
    ''' </summary>
    Public Overrides Sub afterCalculation()
        MyBase.afterCalculation()
        Trace.WriteLine("Calculation of oil-water flow is done.", TraceEventType.Stop.ToString())
    End Sub

    ''' <summary>
    ''' A change to any of the four velocity-related parameters resyncs the other pair, so both
    ''' input modes read consistent values afterwards.
    ''' </summary>
    Public Sub onParamValueChanged(ByRef sender As AbstractParameter) Implements ParameterValueChangeListener.onParamValueChanged
        If sender.ParamName = NameList.WATER_CUT _
            Or sender.ParamName = NameList.MIXTURE_VELOCITY _
            Or sender.ParamName = NameList.SUPERFICIAL_OIL_VELOCITY _
            Or sender.ParamName = NameList.SUPERFICIAL_WATER_VELOCITY Then
            syncVelocityRelateParameters()
        End If
    End Sub

    Public Sub markOutOfSoftLimits(ByVal resultOfCheck As String) Implements ParameterValueChangeListener.markOutOfSoftLimits
    End Sub


    ''' <summary>
    ''' Creates a new model and attaches it to the given parent case, or to this model's case when
    ''' parent is Nothing.
    ''' </summary>
    Public Overrides Function newClone(ByRef parent As AbstractModel) As AbstractModel
        Dim newModelInScopeNow As New OilWaterWWFlow()
        If parent Is Nothing Then
            newModelInScopeNow.setCorrosionCase(getCorrosionCase())
        Else
            newModelInScopeNow.setCorrosionCase(parent)
        End If
        Return newModelInScopeNow
    End Function

    Public Overrides Function getDescId() As String
        Return NameList.OIL_WATER_FLOW_DESC
    End Function

    ''' <summary>
    ''' Solver callback: result is the trial water layer height. Every call overwrites the shared
    ''' llMomentum fields, so after a solve they hold the values for the last trial height.
    ''' </summary>
    Public Function getFunctionValue(ByVal result As Double, ByVal p() As Double, ByVal inputName As String) As Double Implements Solvable.getFunctionValue
        Dim h As Double = result
        llMomentum(h)
        Return funcF
    End Function


End Class
