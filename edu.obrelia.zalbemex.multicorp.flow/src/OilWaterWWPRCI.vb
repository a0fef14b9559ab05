Imports Microsoft.VisualBasic.ControlChars

Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.observer
Imports edu.obrelia.zalbemex.modeling.controller
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.util.plot
Imports edu.obrelia.zalbemex.util.units
Imports edu.obrelia.zalbemex
Imports edu.obrelia.zalbemex.modeling.globalresources.NameList
Imports edu.obrelia.zalbemex.modeling.globalresources

<Serializable()>
Public Class OilWaterWWPRCI
    Inherits AbstractLiquidFlowModel
    Implements ParameterValueChangeListener, Solvable

    ''' <summary>
    ''' In degrees. Above this inclination, churn is assumed in the flow-map and
    ''' critical-velocity branches. Comparisons convert it to radians.
    ''' </summary>
    Private inclinationStratifiedChurn As Double = 85

    ''' <summary>
    ''' Upper bracket, in m/s, of the mixture-velocity bisections; a critical velocity above it
    ''' cannot be found.
    ''' </summary>
    Dim SolverUmUpbound As Double = 100

#Region "Variables"
    ''' <summary>
    ''' These fields are shared state written by llMomentum and read after it returns.
    ''' </summary>
    Private UW As Double 'Velocity at bottom water layer
    Private UO As Double 'Velocity at top oil layer
    Private DW As Double 'Width at bottom water layer
    Protected TauW As Double 'wall shear stress at bottom water layer
    Private TauO As Double 'wall shear stress at top oil layer
    ''' <summary>
    ''' Valid only after calcWSSfromFlowPattern has handled a stratified case in the current
    ''' calculation.
    ''' </summary>
    Private DPtotal_stratified As Double
    Private Ew As Double
    ''' <summary>
    ''' Residual returned to the Solver; the equilibrium water layer height is where it is zero.
    ''' </summary>
    Protected funcF As Double 'This is to validate the two-layer momentum model

    Public Enum pressureDropRiseOptions
        Dissmiss
        Input
    End Enum
    Public Enum OilType
        Crude_Oil
        Condensate
        Refined_Oil
    End Enum
    Public Enum FlowMapStyle
        OilWater
        Mixture
    End Enum
    ''' <summary>
    ''' OilWater plots superficial velocities; Mixture plots water cut in percent against
    ''' mixture velocity.
    ''' </summary>
    Private mFlowMapStyle As FlowMapStyle = FlowMapStyle.OilWater
#End Region

#Region "Constructors"
    Public Sub New(ByVal c As AbstractCase)
        MyBase.new(c)
        mModelName = NameList.MODEL_NAME_OIL_WATER_WW_PRCI
    End Sub

    ''' <summary>
    ''' Used by newClone, which attaches the case afterwards.
    ''' </summary>
    Public Sub New()
        MyBase.new()
        mModelName = NameList.MODEL_NAME_OIL_WATER_WW_PRCI
    End Sub

    Public Overrides Function getFlowType() As Integer
        Return 2 'water wetting phase oil-water flow
    End Function
#End Region

    Public Property FlowMapType As FlowMapStyle
        Get
            Return mFlowMapStyle
        End Get
        Set(value As FlowMapStyle)
            mFlowMapStyle = value
        End Set
    End Property

#Region "Input / Output"
    ''' <summary>
    ''' Volume-weighted by the cut. A cut of 0.2 with densities 850 and 1000 gives 880.
    ''' </summary>
    Public Overrides Function getMixtureDensity() As Double
        Dim oilDensity As Double = getParameter(OIL_DENSITY).getDoubleValue
        Dim waterDensity As Double = getParameter(WATER_DENSITY).getDoubleValue
        Return (1 - getWaterCut()) * oilDensity + getWaterCut() * waterDensity
    End Function

    ''' <summary>
    ''' The inversion point role is settled before the flow outputs are hidden. Both the group
    ''' and each enabled, visible output in it are hidden.
    ''' </summary>
    Public Overrides Sub setInputsAndOutputs()
        MyBase.setInputsAndOutputs()
        setLogicOfInversionPoint()

        getParamGroup(FLOW_OUTPUT).setVisibility(False)
        Dim outputList As ArrayList = getParamGroup(FLOW_OUTPUT).getAllParameters()
        Dim outputParam As AbstractParameter
        For Each outputParam In outputList
            If outputParam.IsEnabled And outputParam.IsVisible Then
                outputParam.setVisibility(False)
            End If
        Next
    End Sub

    ''' <summary>
    ''' According to choice made by user in Virtual Input parameter,
    ''' to be determined as input or output.
    ''' </summary>
    Private Sub setLogicOfInversionPoint()
        ' The parameter must be an OptionParameter or CType throws. Values other than 0 and 1
        ' leave the role unchanged.
        Dim reg_option As OptionParameter = CType(getParameter("Inversion Point Input"), OptionParameter)
        Dim reg_param As Parameter = CType(getParameter(OIL_WATER_INVERSION_POINT), Parameter)
        Select Case reg_option.getIntegerValue
            Case 1 'calculate
                reg_param.setAsOutput(True)
            Case 0 'input
                reg_param.setAsInput()
            Case Else
        End Select
    End Sub
#End Region

#Region "Calculation"

    ''' <summary>
    ''' Calculates the fluid properties when they are to be calculated,
    ''' then the velocities and flow rates.
    ''' </summary>
    Public Overrides Sub calculateParameters()
        ' Option 1 means the properties are computed from correlations. Both are refreshed
        ' before velocities and flow rates.
        If getParameter(WATER_PROPERTIES_INPUT).getIntegerValue = 1 Then
            calcWaterDensityAndViscosity()
        End If

        If getParameter(OIL_PROPERTIES_INPUT).getIntegerValue = 1 Then
            calcOilDensityAndViscosity()
        End If

        MyBase.calcVelAndFlowRate()
    End Sub

    ''' <summary>
    ''' Keeps the pair not chosen as input consistent with the pair that is. With usw = 0.3 and
    ''' uso = 0.7 the cut becomes 0.3 and the mixture velocity 1.0. Both zero gives a NaN cut.
    ''' </summary>
    Private Sub syncVelocityRelateParameters()

        Select Case getParameter(VELOCITY_INPUT_TYPE).getIntegerValue
            Case VelTypes.MIXTURE_VEL 'mixture velocity and water cut
                getParameter(SUPERFICIAL_WATER_VELOCITY).setValue(getParameter(MIXTURE_VELOCITY).getDoubleValue * getParameter(WATER_CUT).getDoubleValue, True, True, False, False)
                getParameter(SUPERFICIAL_OIL_VELOCITY).setValue(getParameter(MIXTURE_VELOCITY).getDoubleValue * (1 - getParameter(WATER_CUT).getDoubleValue), True, True, False, False)
            Case VelTypes.OIL_WATER_VEL 'superficial velocities
                getParameter(WATER_CUT).setValue(getParameter(SUPERFICIAL_WATER_VELOCITY).getDoubleValue / (getParameter(SUPERFICIAL_WATER_VELOCITY).getDoubleValue + getParameter(SUPERFICIAL_OIL_VELOCITY).getDoubleValue), True, True, False, False)
                getParameter(MIXTURE_VELOCITY).setValue(getParameter(SUPERFICIAL_WATER_VELOCITY).getDoubleValue + getParameter(SUPERFICIAL_OIL_VELOCITY).getDoubleValue, True, True, False, False)
        End Select
    End Sub

    ''' <summary>
    ''' When the input is superficial velocities the cut is derived, and both zero gives NaN. An
    ''' input type other than 0 or 1 returns 0.
    ''' </summary>
    Public Overrides Function getWaterCut() As Double
        Dim result As Double
        Select Case getParameter(VELOCITY_INPUT_TYPE).getIntegerValue
            Case VelTypes.MIXTURE_VEL 'mixture velocity and water cut
                result = getParameter(WATER_CUT).getDoubleValue
            Case VelTypes.OIL_WATER_VEL 'superficial velocities
                Dim usv As Double = getParameter(SUPERFICIAL_WATER_VELOCITY).getDoubleValue
                Dim uso As Double = getParameter(SUPERFICIAL_OIL_VELOCITY).getDoubleValue
                result = usv / (uso + usv)
        End Select

        Return result
    End Function

    Public Function getMixtureVelocity() As Double
        Dim result As Double
        Select Case getParameter(VELOCITY_INPUT_TYPE).getIntegerValue
            Case VelTypes.MIXTURE_VEL 'mixture velocity and water cut
                result = getParameter(MIXTURE_VELOCITY).getDoubleValue
            Case VelTypes.OIL_WATER_VEL 'superficial velocities
                result = getParameter(SUPERFICIAL_WATER_VELOCITY).getDoubleValue + getParameter(SUPERFICIAL_OIL_VELOCITY).getDoubleValue
        End Select

        Return result
    End Function


    ''' <summary>
    ''' Mixture input: Um = 2 with a cut of 0.25 gives 0.5 m/s.
    ''' </summary>
    Public Overrides Function getSuperficialWaterVelocity() As Double
        Dim result As Double
        Select Case getParameter(VELOCITY_INPUT_TYPE).getIntegerValue
            Case VelTypes.MIXTURE_VEL 'mixture velocity and water cut
                result = getParameter(MIXTURE_VELOCITY).getDoubleValue * getParameter(WATER_CUT).getDoubleValue
            Case VelTypes.OIL_WATER_VEL 'superficial velocities
                result = getParameter(SUPERFICIAL_WATER_VELOCITY).getDoubleValue
        End Select

        Return result
    End Function

    Public Overrides Function getSuperficialOilVelocity() As Double
        Dim result As Double
        Select Case getParameter(VELOCITY_INPUT_TYPE).getIntegerValue
            Case VelTypes.MIXTURE_VEL 'mixture velocity and water cut
                result = getParameter(MIXTURE_VELOCITY).getDoubleValue * (1 - getParameter(WATER_CUT).getDoubleValue)
            Case VelTypes.OIL_WATER_VEL 'superficial velocities
                result = getParameter(SUPERFICIAL_OIL_VELOCITY).getDoubleValue
        End Select

        Return result
    End Function
#End Region

#Region "Calculation Related"
    ''' <summary>
    ''' IP = 0.5 - 0.1088*log10(muo/muw). Equal viscosities give 0.5, and oil ten times more
    ''' viscous gives 0.3912. A non-positive ratio gives NaN.
    ''' </summary>
    Public Function calcPhaseInversion() As Double
        Dim muo As Double = CDbl(getParamValue(OIL_VISCOSITY))
        Dim muw As Double = CDbl(getParamValue(WATER_VISCOSITY))
        Dim IP As Double = 1 / 2 - 0.1088 * Math.Log10(muo / muw)
        Return IP
    End Function

    ''' <summary>
    ''' Creates the flow characteristics for the current pipe section.
    ''' </summary>
    Private Sub calFlowCharacteristic()
        ' Built from the current section and run in calculating only after all outputs are
        ' set.
        mFlowCharacteristics = New SinglePhaseCharacteristics(Me, mCorrosionCase.getCurrentSection)
    End Sub

    ''' <summary>
    ''' Set flow pattern to be stratified flow, phase wetting as water wetting.
    ''' </summary>
    Private Sub calFlowPattern()
        ' Forces stratified flow and water wetting regardless of the inputs.
        getParameter(FLOW_PATTERN).setValue(FLOW_PATTERN_STRATIFIED, True, True, False, False)
        getParameter(WETTING_PHASE).setValue(PHASE_WETTING_WATERWETTING, True, True, False, False)
    End Sub

#Region "Plots"
#Region "PhaseWetting Plot"
    ''' <summary>
    ''' Builds the phase-wetting map over a width by height grid. The x axis is water cut in
    ''' percent, bounded by Umlb and Umub. The y axis is mixture velocity, bounded by Ewslb and
    ''' Ewsub. These names are the reverse of what Um and Ews hold inside the loop.
    ''' </summary>
    Public Overrides Function getPlotSeries() As ArrayList
        Dim ModerateWWbound As Integer = 4
        Dim MinimumWWbound As Integer = 100
        Dim width As Integer
        Dim height As Integer
        ' Any unrecognised resolution setting falls back to medium. Every branch keeps width
        ' and height at 100 or more, which the (width - 1) and (height - 1) divisors need.
        Select Case CInt(DataController.getSettingValueByName("Flow Map Resolution"))
            Case 0
                width = 100 'low
                height = 100
            Case 1
                width = 200 'medium
                height = 150
            Case 2
                width = 400 'high
                height = 300
            Case Else
                width = 200 'medium
                height = 150
        End Select

        Dim Um As Double
        Dim Ews As Double
        Dim IP As Double = getParameter(OIL_WATER_INVERSION_POINT).getDoubleValue
        Dim rhoo As Double = getParameter(OIL_DENSITY).getDoubleValue
        Dim muo As Double = getParameter(OIL_VISCOSITY).getDoubleValue
        Dim rhow As Double = getParameter(WATER_DENSITY).getDoubleValue
        Dim muw As Double = getParameter(WATER_VISCOSITY).getDoubleValue
        Dim Sig As Double = getParameter(OIL_WATER_INTERFACIAL_TENSION).getDoubleValue
        Dim D As Double = getParameter(SECTION_DIAMETER).getDoubleValue
        Dim Epr As Double = getParameter(PIPE_ROUGHNESS).getDoubleValue
        Dim Beta As Double = getParameter(SECTION_INCLINATION).getDoubleValue * Math.PI / 180
        Dim pipeW As Integer = getParameter("Internal Pipe Wettability").getIntegerValue

        Dim rP As String = getParameter("Range Parameter").getStringValue
        Dim rPupb As Double = getParameter("Upper Bound").getDoubleValue
        Dim rPlob As Double = getParameter("Lower Bound").getDoubleValue
        Dim Umlb As Double = getParameter("X Lower Bound").getDoubleValue
        Dim Umub As Double = getParameter("X Upper Bound").getDoubleValue
        Dim Ewslb As Double = getParameter("Y Lower Bound").getDoubleValue

        Dim Ewsub As Double = getParameter("Y Upper Bound").getDoubleValue

        ' Lower bounds at or below 0.1 are snapped to 0, so the map starts at the axis origin.
        If Umlb <= 0.1 Then
            Umlb = 0
        End If
        If Ewslb <= 0.1 Then
            Ewslb = 0
        End If

        'Array lists to store flow patterns
        Dim PWWa As New ArrayList
        Dim PWWma As New ArrayList
        Dim PWOa As New ArrayList
        Dim WtoMOWa As New ArrayList
        Dim MOtoOWa As New ArrayList
        Dim OWWa As New ArrayList
        Dim outOfBound As New ArrayList
        Dim SArray As ArrayList = New ArrayList
        Dim xArr(width - 1) As Double
        Dim yArr(height - 1) As Double

        ' The x upper bound is widened so the operating cut is always inside the map. A cut of
        ' 0.35 gives 35.0 + 1 = 36, and a smaller Umub is raised to 36.
        Umub = Math.Max(Math.Round(getParameter(WATER_CUT).getDoubleValue * 100, 1) + 1, Umub)

        Dim PWres As Integer
        For j As Integer = 0 To height - 1
            ' With y bounds 0 to 5 and height 150, the row step is 5/149, about 0.0336 m/s.
            Um = Ewslb + (Ewsub - Ewslb) / (height - 1) * j

            ' The lists are recreated for every row. Each row therefore adds its own series,
            ' named with the row index j, and the series count grows with height.
            PWWa = New ArrayList
            PWWma = New ArrayList
            PWOa = New ArrayList
            WtoMOWa = New ArrayList
            MOtoOWa = New ArrayList
            OWWa = New ArrayList
            outOfBound = New ArrayList
            For i As Integer = 0 To width - 1
                ' The percent is converted to a fraction. With bounds 0 to 100 and width 200,
                ' column 199 gives Ews = 1.0.
                Ews = (Umlb + (Umub - Umlb) / (width - 1) * i) / 100

                ' Range mode sends each point through calcPhaseWettingRange, which unpacks u
                ' and l by position as Um, Ews, IP, rhoo, muo, rhow, muw, Sig, D, Epr, Beta,
                ' pipeW. These lists must be built in exactly that order. Only IP, rhoo, muo,
                ' rhow and Sig can take the range bounds; every other entry has the same value
                ' at both ends.
                If rP.Length > 0 Then
                    Dim pname As New List(Of String)
                    Dim pupb As New List(Of Double)
                    Dim plob As New List(Of Double)
                    If True Then
                        pname.Add("Um")
                        pupb.Add(Um)
                        plob.Add(Um)
                    End If

                    If True Then
                        pname.Add("Ews")
                        pupb.Add(Ews)
                        plob.Add(Ews)
                    End If

                    If True Then
                        pname.Add("IP")
                        If rP = OIL_WATER_INVERSION_POINT Then
                            pupb.Add(rPupb)
                            plob.Add(rPlob)
                        Else
                            pupb.Add(IP)
                            plob.Add(IP)
                        End If

                    End If

                    If True Then
                        pname.Add("rhoo")
                        If rP = OIL_DENSITY Then
                            pupb.Add(rPupb)
                            plob.Add(rPlob)
                        Else
                            pupb.Add(rhoo)
                            plob.Add(rhoo)
                        End If
                    End If

                    If True Then
                        pname.Add("muo")
                        If rP = OIL_VISCOSITY Then
                            pupb.Add(rPupb)
                            plob.Add(rPlob)
                        Else
                            pupb.Add(muo)
                            plob.Add(muo)
                        End If
                    End If

                    If True Then
                        pname.Add("rhow")
                        If rP = WATER_DENSITY Then
                            pupb.Add(rPupb)
                            plob.Add(rPlob)
                        Else
                            pupb.Add(rhow)
                            plob.Add(rhow)
                        End If
                    End If

                    If True Then
                        pname.Add("muw")
                        pupb.Add(muw)
                        plob.Add(muw)
                    End If

                    If True Then
                        pname.Add("Sig")
                        If rP = OIL_WATER_INTERFACIAL_TENSION Then
                            pupb.Add(rPupb)
                            plob.Add(rPlob)
                        Else
                            pupb.Add(Sig)
                            plob.Add(Sig)
                        End If
                    End If

                    If True Then
                        pname.Add("D")
                        pupb.Add(D)
                        plob.Add(D)
                    End If

                    If True Then
                        pname.Add("Epr")
                        pupb.Add(Epr)
                        plob.Add(Epr)
                    End If

                    If True Then
                        pname.Add("Beta")
                        pupb.Add(Beta)
                        plob.Add(Beta)
                    End If

                    If True Then
                        ' pipeW travels as a Double in the list and is turned back into an
                        ' Integer by CInt in calcPhaseWettingRange.
                        pname.Add("pipeW")
                        pupb.Add(pipeW)
                        plob.Add(pipeW)
                    End If
                    PWres = calcPhaseWettingRange(pname, pupb, plob)
                Else
                    PWres = calcPhaseWetting(Um, Ews, IP, rhoo, muo, rhow, muw, Sig, D, Epr, Beta, pipeW)(0)
                End If

                ' Points use the same grid formulas as Um and Ews but keep the cut in percent
                ' to match the x axis. Codes 3 to 5 come only from range mode.
                Select Case PWres
                    Case 0
                        PWWa.Add(New Point2D((Umlb + i * (Umub - Umlb) / (width - 1)), (Ewslb + j * (Ewsub - Ewslb) / (height - 1))))
                    Case 1
                        PWWma.Add(New Point2D((Umlb + i * (Umub - Umlb) / (width - 1)), (Ewslb + j * (Ewsub - Ewslb) / (height - 1))))
                    Case 2
                        PWOa.Add(New Point2D((Umlb + i * (Umub - Umlb) / (width - 1)), (Ewslb + j * (Ewsub - Ewslb) / (height - 1))))
                    Case 3
                        WtoMOWa.Add(New Point2D((Umlb + i * (Umub - Umlb) / (width - 1)), (Ewslb + j * (Ewsub - Ewslb) / (height - 1))))
                    Case 4
                        MOtoOWa.Add(New Point2D((Umlb + i * (Umub - Umlb) / (width - 1)), (Ewslb + j * (Ewsub - Ewslb) / (height - 1))))
                    Case 5
                        OWWa.Add(New Point2D((Umlb + i * (Umub - Umlb) / (width - 1)), (Ewslb + j * (Ewsub - Ewslb) / (height - 1))))
                    Case Else
                        outOfBound.Add(New Point2D((Umlb + i * (Umub - Umlb) / (width - 1)), (Ewslb + j * (Ewsub - Ewslb) / (height - 1))))
                End Select

            Next
            If PWWa.Count > 0 Then
                Dim series1 As New Series(PWWa, PHASE_WETTING_WATERWETTING + j.ToString)
                series1.LineColor = System.Drawing.Color.Crimson
                SArray.Add(series1)
            End If

            If PWWma.Count > 0 Then
                Dim series2 As New Series(PWWma, PHASE_WETTING_MODERATE_WATERWETTING + j.ToString)
                series2.LineColor = System.Drawing.Color.Yellow
                SArray.Add(series2)
            End If
            If PWOa.Count > 0 Then
                Dim series3 As New Series(PWOa, PHASE_WETTING_OILWETTING + j.ToString)
                series3.LineColor = System.Drawing.Color.YellowGreen
                SArray.Add(series3)
            End If

            If WtoMOWa.Count > 0 Then
                Dim series4 As New Series(WtoMOWa, WATER_TO_MODERATE_OIL_WETTING + j.ToString)
                series4.LineColor = System.Drawing.Color.DarkOrange
                SArray.Add(series4)
            End If
            If MOtoOWa.Count > 0 Then
                Dim series5 As New Series(MOtoOWa, MODERATE_OIL_TO_OIL_WETTING + j.ToString)
                series5.LineColor = System.Drawing.Color.PaleTurquoise
                SArray.Add(series5)
            End If
            If OWWa.Count > 0 Then
                Dim series6 As New Series(OWWa, WATER_TO_OIL_WETTING + j.ToString)
                series6.LineColor = System.Drawing.Color.MediumPurple
                SArray.Add(series6)
            End If

            If outOfBound.Count > 0 Then
                Dim series7 As New Series(outOfBound, "Error" + j.ToString)
                series7.LineColor = System.Drawing.Color.DarkSlateGray
                SArray.Add(series7)
            End If


        Next
        Dim Umc As Double = getParameter(MIXTURE_VELOCITY).getDoubleValue
        Dim wcc As Double = getParameter(WATER_CUT).getDoubleValue * 100

        ' The operating point is added only when it falls inside both axis ranges. The cut is
        ' scaled by 100 to match the x axis.
        If (Umc >= Ewslb) AndAlso (Umc <= Ewsub) AndAlso (wcc >= Umlb) AndAlso wcc <= Umub Then
            Dim controlSeriesArray As New ArrayList
            controlSeriesArray.Add(New Point2D(wcc, Umc))
            Dim controlSeries As New Series(controlSeriesArray, CONTROL_POINT)
            controlSeries.LineColor = System.Drawing.Color.DarkSlateGray
            SArray.Add(controlSeries)
        End If

        Return SArray
    End Function
#End Region

    ''' <summary>
    ''' Returns the title of the plot.
    ''' </summary>
    ''' <returns>Plot title</returns>
    Public Overrides Function getPlotName() As String
        If mFlowMapStyle = FlowMapStyle.Mixture Then
            Return FLOW_REGIME_MAP & " (" & SUPERFICIAL_OIL_VELOCITY & " vs. " & SUPERFICIAL_WATER_VELOCITY & ")"
        Else
            Return PHASE_WETTING_MAP & " (" & MIXTURE_VELOCITY & " vs. " & WATER_CUT & ")"
        End If

    End Function

    ''' <summary>
    ''' Returns the name of the x axis.
    ''' </summary>
    Public Overrides Function getPlotXAxisName() As String
        If mFlowMapStyle = FlowMapStyle.Mixture Then
            Return getParameter(SUPERFICIAL_WATER_VELOCITY).toCommentsString(Unit.METER_PER_SECOND)
        Else
            Return getParameter(WATER_CUT).toCommentsString(Unit.PERCENTAGE)
        End If
    End Function

    Public Overrides Function getPlotYAxisName() As String
        If mFlowMapStyle = FlowMapStyle.Mixture Then
            Return getParameter(SUPERFICIAL_OIL_VELOCITY).toCommentsString(Unit.METER_PER_SECOND)
        Else
            Return getParameter(MIXTURE_VELOCITY).toCommentsString(Unit.METER_PER_SECOND)
        End If
    End Function

    ''' <summary>
    ''' Mixture style puts water cut on x, matching the (Ews*100, Um) points of
    ''' getPlotSeriesforFlowMap.
    ''' </summary>
    Public Overrides Function getPlotXAxisParam() As AbstractParameter
        If mFlowMapStyle = FlowMapStyle.Mixture Then
            Return getParameter(WATER_CUT)
        Else
            Return getParameter(SUPERFICIAL_WATER_VELOCITY)
        End If
    End Function

    ''' <summary>
    ''' Mixture style puts mixture velocity on y.
    ''' </summary>
    Public Overrides Function getPlotYAxisParam() As AbstractParameter
        If mFlowMapStyle = FlowMapStyle.Mixture Then
            Return getParameter(MIXTURE_VELOCITY)
        Else
            Return getParameter(SUPERFICIAL_OIL_VELOCITY)
        End If
    End Function

    ''' <summary>
    ''' Traces the flow-map boundaries by sweeping water cut. Below IP it uses the water-in-oil
    ''' critical velocities, above IP the oil-in-water semi-dispersed ones, and it adds a
    ''' vertical line at IP. Points above CDbound are dropped. A stop request returns an empty
    ''' list.
    ''' </summary>
    Private Function getPlotSeriesforFlowMap(ByVal fms As FlowMapStyle) As ArrayList

        Dim seriesList As New ArrayList
        Dim SDD As New ArrayList
        Dim SSD As New ArrayList
        Dim SD As New ArrayList
        Dim CD As New ArrayList
        Dim OWWa As New ArrayList
        Dim ODW As New ArrayList
        Dim WISD As New ArrayList
        Dim IP As Double = getParameter(OIL_WATER_INVERSION_POINT).getDoubleValue
        Dim Beta As Double = getParameter(SECTION_INCLINATION).getDoubleValue * Math.PI / 180
        Dim Ews As Double
        Dim Um As Double
        ' CDbound caps the velocity axis at 8 m/s and is also the top of the IP line.
        Dim CDbound As Double = 8
        Dim dws As Double = 0.0025
        Dim dwm As Double = 0.01
        Dim dos As Double = 0.01

        System.Diagnostics.Trace.WriteLine("Calculation Of phase wetting bound In oil-water flow has started", TraceEventType.Information.ToString)

        ' With IP = 0.4 this visits 0.0025, 0.0125 and so on up to 0.3925, which is 40 cuts.
        ' With IP at or below 0.005 there are no iterations.
        For Ews = dws To IP - 0.0025 Step dwm
            ' The stop flag is cleared before returning, so the next map is not cancelled as
            ' soon as it starts.
            If FlowModel.StopFlowMapCalculation Then
                FlowModel.StopFlowMapCalculation = False
                Me.notifyFlowMapStatusListenerToShow("Flow map calculation Is stopped! Choose a Flow map To recalculate.", FlowCalculationStause.PHASE_WETTING_BOUND_CALCULATION_STOPPED)
                System.Diagnostics.Trace.Write("Flow map calculation Is stopped! Choose a Flow map To recalculate.", TraceEventType.Warning.ToString)
                Return New ArrayList
            End If
            Me.notifyFlowMapProgressListenerToUpdate(Ews, 1)
            Me.notifyFlowMapStatusListenerToShow("Calculating phase wetting And flow pattern bounds For water cut" & Ews.ToString, FlowCalculationStause.PHASE_WETTING_BOUND_CALCULATION)

            Um = calcCritMixVel_WiO(Ews, IP)


            'only separates churn from none churn here,
            'no plotting ssd purely due to simplicity
            If Math.Abs(Beta) > inclinationStratifiedChurn * Math.PI / 180 Then
                If Um <= CDbound Then
                    If fms = FlowMapStyle.Mixture Then
                        ODW.Add(New Point2D(Ews * 100, Um))
                    Else
                        ' The OilWater style plots superficial velocities (Ews*Um, (1 -
                        ' Ews)*Um). Ews = 0.2 and Um = 3 give (0.6, 2.4).
                        ODW.Add(New Point2D(Ews * Um, (1 - Ews) * Um))
                    End If
                End If
            Else
                'Plot the corresponding points
                Dim UmSSD As Double = calcCritMixVel_WiOSemi(Ews, IP) 'V_o_c
                ' Two curves are drawn only when the semi-dispersed velocity lies below the
                ' fully dispersed one and within CDbound. Otherwise a single curve at Um is
                ' drawn.
                If UmSSD < Um And UmSSD <= CDbound Then
                    If fms = FlowMapStyle.Mixture Then
                        SSD.Add(New Point2D(Ews * 100, UmSSD))
                        If Um <= CDbound Then
                            SDD.Add(New Point2D(Ews * 100, Um))
                        End If
                    Else
                        SSD.Add(New Point2D(Ews * UmSSD, (1 - Ews) * UmSSD))
                        If Um <= CDbound Then
                            SDD.Add(New Point2D(Ews * Um, (1 - Ews) * Um))
                        End If
                    End If
                Else
                    If Um <= CDbound Then
                        If fms = FlowMapStyle.Mixture Then
                            SD.Add(New Point2D(Ews * 100, Um))
                        Else
                            SD.Add(New Point2D(Ews * Um, (1 - Ews) * Um))
                        End If
                    End If
                End If
            End If
        Next

        ' Above IP the sweep starts 0.005 past IP and stops at 0.995 in steps of 0.01.
        For Ews = IP + 0.005 To 0.995 Step dos
            If FlowModel.StopFlowMapCalculation Then
                FlowModel.StopFlowMapCalculation = False
                Me.notifyFlowMapStatusListenerToShow("Flow map calculation Is stopped! Choose a Flow map To recalculate.", FlowCalculationStause.PHASE_WETTING_BOUND_CALCULATION_STOPPED)
                System.Diagnostics.Trace.Write("Flow map calculation Is stopped! Choose a Flow map To recalculate.", TraceEventType.Warning.ToString)
                Return New ArrayList
            End If
            Me.notifyFlowMapProgressListenerToUpdate(Ews, 1)
            Me.notifyFlowMapStatusListenerToShow("Calculating flow pattern bound For water cut" & Ews.ToString, FlowCalculationStause.PHASE_WETTING_BOUND_CALCULATION)

            Um = calcCritMixVel_OiWSemi(Ews, IP)

            'Plot the corresponding points
            If Math.Abs(Beta) > inclinationStratifiedChurn * Math.PI / 180 Then
                If Um <= CDbound Then
                    If fms = FlowMapStyle.Mixture Then
                        WISD.Add(New Point2D(Ews * 100, Um))
                    Else
                        WISD.Add(New Point2D(Ews * Um, (1 - Ews) * Um))
                    End If
                End If
            Else
                If Um <= CDbound Then
                    If fms = FlowMapStyle.Mixture Then
                        CD.Add(New Point2D(Ews * 100, Um))
                    Else
                        CD.Add(New Point2D(Ews * Um, (1 - Ews) * Um))
                    End If
                End If
            End If

        Next

        'Deal with water in oil wetting
        For Ews = 0.1 To CDbound Step 0.2
            'Plot points
            If fms = FlowMapStyle.Mixture Then
                ' The loop variable is reused here as mixture velocity, from 0.1 to 7.9 in
                ' steps of 0.2. In the OilWater style the IP line runs through the origin with
                ' slope (1 - IP)/IP.
                OWWa.Add(New Point2D(IP * 100, Ews))
            Else
                OWWa.Add(New Point2D(IP * Ews, (1 - IP) * Ews))
            End If
        Next

        'Plot CD and SD
        notifyFlowMapProgressListenerToUpdate(1, 1)
        If SDD.Count > 0 Then

            Dim seriesSDD As New Series(SDD, W_IN_O_SDD, Series.SeriesStyle.Discrete_Points)
            seriesSDD.LineColor = System.Drawing.Color.HotPink
            seriesList.Add(seriesSDD)
        End If
        If SSD.Count > 0 Then
            Dim seriesSSD As New Series(SSD, W_IN_O_SSD, Series.SeriesStyle.Discrete_Points)
            seriesSSD.LineColor = System.Drawing.Color.Green
            seriesList.Add(seriesSSD)
        End If
        If SD.Count > 0 Then
            Dim seriesSD As New Series(SD, W_IN_O_SD, Series.SeriesStyle.Discrete_Points)
            seriesSD.LineColor = System.Drawing.Color.Red
            seriesList.Add(seriesSD)
        End If
        If CD.Count > 0 Then
            Dim seriesCD As New Series(CD, W_IN_O_CD, Series.SeriesStyle.Discrete_Points)
            seriesCD.LineColor = System.Drawing.Color.Brown
            seriesList.Add(seriesCD)
        End If
        If ODW.Count > 0 Then
            Dim seriesO_in_W As New Series(ODW, O_IN_W, Series.SeriesStyle.Discrete_Points)
            seriesO_in_W.LineColor = System.Drawing.Color.Gray
            seriesList.Add(seriesO_in_W)
        End If
        If WISD.Count > 0 Then
            Dim seriesW_in_O As New Series(WISD, O_IN_W_C, Series.SeriesStyle.Discrete_Points)
            seriesW_in_O.LineColor = System.Drawing.Color.DarkGray
            seriesList.Add(seriesW_in_O)
        End If
        If OWWa.Count > 0 Then
            Dim seriesOW_WO As New Series(OWWa, O_IN_W_W_IN_O, Series.SeriesStyle.Discrete_Points)
            seriesOW_WO.LineColor = System.Drawing.Color.Blue
            seriesList.Add(seriesOW_WO)
        End If
        'Plot Operating Condition Point.
        Dim POCp As New ArrayList
        ' The operating point is always added last, in the same coordinates as the curves for
        ' the chosen style.
        If fms = FlowMapStyle.OilWater Then
            POCp.Add(New Point2D(getSuperficialWaterVelocity, getSuperficialOilVelocity))
        Else
            POCp.Add(New Point2D(getWaterCut() * 100, getMixtureVelocity))
        End If
        Dim POI As New Series(POCp, OPERATING_CONDITION, Series.SeriesStyle.Discrete_Points)
        POI.LineColor = System.Drawing.Color.Black
        seriesList.Add(POI)
        Return seriesList
    End Function


#End Region

#Region "Water Layer Thickness Projection Related Functions"
    ''' <summary>
    ''' Two-layer momentum balance for a stratified flow with a water layer of height h at the
    ''' bottom, where h lies strictly between 0 and Dpipe. It writes UW, UO, DW, TauW, TauO, Ew,
    ''' DPtotal_stratified and funcF as side effects. Every reader of those fields needs a call
    ''' for the current h first.
    ''' </summary>
    Protected Sub llMomentum(ByVal h As Double)
        'Solve water layer velocity UW, oil layer velocity UO, water-oil interfacial layer velocity,
        'and DW (Width of water layer), DO (width of pipe ), Ew (liquid holdup in the water layer),
        'DPwf/dx for this two-layer momentum model of stratified flow.

        Dim Dpipe As Double = CDbl(getParamValue(SECTION_DIAMETER))
        Dim Beta As Double = CDbl(getParamValue(SECTION_INCLINATION) * Math.PI / 180)
        Dim Uso As Double = getSuperficialOilVelocity()
        Dim Usw As Double = getSuperficialWaterVelocity()
        Dim rhoO As Double = CDbl(getParamValue(OIL_DENSITY))
        Dim muO As Double = CDbl(getParamValue(OIL_VISCOSITY))
        Dim rhoW As Double = CDbl(getParamValue(WATER_DENSITY))
        Dim muW As Double = CDbl(getParamValue(WATER_VISCOSITY))
        'Solve Water layer thickness as we are corvering to a two-layer model
        Dim Pheta As Double = Dpipe * Math.Acos(1 - 2 * h / Dpipe) 'Wetted perimeter between two phases
        Dim PerimO As Double = Math.PI * Dpipe - Pheta
        Dim PerimW As Double = Dpipe * Math.Sin(Pheta / Dpipe)
        Dim Areatotal As Double = Math.PI * Dpipe ^ 2 / 4
        Dim AreaW As Double = Dpipe ^ 2 / 4 * (Pheta / Dpipe - Math.Cos(Pheta / Dpipe) * Math.Sin(Pheta / Dpipe))
        Dim AreaO As Double = Areatotal - AreaW
        'Solve Eh for swdd model only, averaged water holdup for a two-layer model
        Ew = AreaW / Areatotal

        'Discharge Velocities
        'Solve the flow velocity of two phases, and potentially hydraulic diameters with assumptions.
        'This is to do because when different velocities or same velocities are 
        'assumed to be the layer thickness, the override function must be written
        'respectively.
        UW = Usw * Areatotal / AreaW
        UO = Uso * Areatotal / AreaO

        Dim [DO] As Double

        ' The interface chord is added to the hydraulic perimeter of the faster layer only
        ' when its velocity exceeds the other by more than 10%. Within that band neither layer
        ' counts the interface. The same 1.1 factor drives the interfacial shear branches
        ' below, so the two tests must change together.
        If UW > UO * 1.1 Then
            DW = 4 * AreaW / (Pheta + PerimW)
            [DO] = 4 * AreaO / PerimO
        ElseIf UO > UW * 1.1 Then
            DW = 4 * AreaW / Pheta
            [DO] = 4 * AreaO / (PerimO + PerimW)
        Else
            DW = 4 * AreaW / Pheta
            [DO] = 4 * AreaO / PerimO
        End If

        If DW > Dpipe Then
            DW = Dpipe
        End If

        If [DO] > Dpipe Then
            [DO] = Dpipe
        End If

        'Solve Reynolds number for two phases in order to calculate their respective frication factors and wall shear stresses
        Dim tauI As Double
        Dim ReW As Double = rhoW * UW * DW / muW
        Dim ReO As Double = rhoO * UO * [DO] / muO
        Dim fW As Double = MyBase.calcFrictionFactor(ReW)
        Dim fO As Double = MyBase.calcFrictionFactor(ReO)
        TauW = 0.5 * rhoW * fW * UW ^ 2
        TauO = 0.5 * rhoO * fO * UO ^ 2

        ' Interfacial shear takes the density and friction factor of the faster layer. Its
        ' sign comes from (UO - UW), so it opposes the relative motion. Inside the 10% band it
        ' is zero, which keeps tauI consistent with the hydraulic diameters chosen above.
        If UW > UO * 1.1 Then
            tauI = fW
            tauI = 0.5 * rhoW * tauI * (UO - UW) * Math.Abs(UO - UW)
        ElseIf UO > UW * 1.1 Then
            tauI = fO
            tauI = 0.5 * rhoO * tauI * (UO - UW) * Math.Abs(UO - UW)
        Else
            tauI = 0
        End If

        Dim G As Double = (rhoO - rhoW) * GRAVACCELERATION * Math.Sin(Beta)
        ' This is the pressure gradient of the water layer: friction on the wetted arc less
        ' the interface term, plus hydrostatic head. For stratified flow it becomes
        ' PRESSURE_GRADIENT, so its sign convention is the reported one.
        Dim DpdxW_f As Double = (-(TauW * Pheta - tauI * PerimW) / AreaW)
        Dim DpdxW_g As Double = -(rhoW * GRAVACCELERATION * Math.Sin(Beta))
        DPtotal_stratified = DpdxW_f + DpdxW_g
        ' The oil and water layer momentum equations are combined so that the common pressure
        ' gradient cancels. funcF is zero at the equilibrium water layer thickness, and the
        ' Solver drives it there through getFunctionValue.
        funcF = TauO * PerimO / AreaO + tauI * PerimW * (1 / AreaO + 1 / AreaW) - TauW * Pheta / AreaW + G
    End Sub

    ''' <summary>
    ''' Finds the water layer height at which funcF is zero. The bracket is 0.00001 to
    ''' 0.99999*Dpipe, which keeps AreaW and AreaO nonzero inside llMomentum. Below
    ''' FlowBoundary.cutoffInclination a single solve runs directly on that bracket. Otherwise
    ''' the range is first scanned in steps of Dpipe/1000, and the solve is narrowed to the
    ''' first interval found.
    ''' </summary>
    Public Function calcWaterLayerThickness() As Double
        'Solve for water layer thickness.
        Dim answer As Double
        Dim solver As New Solver(Me)
        Dim Dpipe As Double = CDbl(getParamValue(SECTION_DIAMETER))
        Dim Beta As Double = CDbl(getParamValue(SECTION_INCLINATION) * Math.PI / 180)
        Dim defaultWaterLayerThickness As Double
        If (Math.Abs(Beta) >= 0) And (Math.Abs(Beta) < FlowBoundary.cutoffInclination / 180 * Math.PI) Then
            'When the pipe is horizontal, the solution for this function might not exist within the range of 0 to D 
            'When the pipe is horizontal, it will find a solution in a very small interval because of the absolute value function.  
            'The current solution to this problem is specifying the range manually.
            solver.lowbound = 0.00001
            solver.upbound = 0.99999 * Dpipe
            answer = solver.getSingleSolution()
        Else

            solver.NofMaxSolutions = 1
            solver.RootFinderStepIncrement = Dpipe / 1000
            'The lowerbound should always be 0, and the upperbound should always be Dpipe, solving for water layer thickness
            solver.lowbound = 0.00001
            solver.upbound = 0.99999 * Dpipe
            Dim falseposarray() As Double
            solver.findNumberofSolutions(falseposarray, "Nothing", "Nothing")
            ' Only the first interval is used, because NofMaxSolutions is 1.
            solver.lowbound = solver.LowIntervals(0)  'we can only find one solution, either a real solution or a false positive.
            solver.upbound = solver.HighIntervals(0)
            answer = solver.getSingleSolution()
        End If

        Return answer

    End Function


    ''' <summary>
    ''' Option 0 raises the viscosity as muo*(1 - Ew)^-2.5, so Ew = 0.2 gives about 1.75*muo and
    ''' Ew = 1 gives infinity. Any other option returns the continuous-phase viscosity
    ''' unchanged. The Ew parameter hides the Ew field inside this function.
    ''' </summary>
    Public Function calcMixViscosity(ByVal Ew As Double, ByVal muo As Double) As Double
        'Find mixture viscosity in the oil_in_water and semi_dispersed model
        Dim muMix As Double
        Dim itype As Integer = CType(getParameter(EMULSION_VISCOSITY_CALCULATION), OptionParameter).CurrentOption
        If itype = 0 Then
            muMix = muo * (1 - Ew) ^ (-2.5)
        Else
            muMix = muo
        End If

        Return muMix
    End Function

    ''' <summary>
    ''' <BR> Adapted From  : Pan 1996 </BR>
    ''' Estimate the oil_in_water and semi_dispersed flow pressure drop at one point using model of Pan et al (1996)
    ''' </summary>
    ''' <param name="Um">mixture velocity (m/s)</param>
    ''' <param name="Ews">water superficial fraction</param>
    ''' <param name="IP">oil_water phase invertion fraction</param>
    ''' <param name="rhoo">oil density (kg/m^3)</param>
    ''' <param name="muo">oil viscosity (pa.s)</param>
    ''' <param name="rhow">water density (kg/m^3)</param>
    ''' <param name="muw">water viscosity (pa.s)</param>
    ''' <param name="Beta"> Pipe inclination (rad)</param>
    ''' <returns>pressure drop (pa)</returns>
    Public Function calcPressureDrop2(ByVal Um As Double, ByVal Ews As Double, ByVal IP As Double, ByVal rhoo As Double, ByVal muo As Double,
                                ByVal rhow As Double, ByVal muw As Double, ByVal Beta As Double) As Double
        ' Homogeneous model. Friction is -2*rhoM*f*Um^2/D and gravity is -rhoM*g*sin(Beta).
        ' With rhoM = 900, f = 0.005, Um = 2 and D = 0.1 the friction term is -360 Pa/m.
        Dim g As Double = GRAVACCELERATION
        Dim DPtotal As Double
        Dim dp_dxf As Double
        Dim dp_dxg As Double
        Dim D As Double = CDbl(getParamValue(SECTION_DIAMETER))
        Dim Epr As Double = CDbl(getParamValue(PIPE_ROUGHNESS))
        Dim Sig As Double = getParameter(OIL_WATER_INTERFACIAL_TENSION).getDoubleValue

        'Solving water holdup and mixture density
        Dim Ew1 As Double = calcWaterHoldup(Um, Ews, IP, rhoo, muo, rhow, muw)
        Dim rhoM1 As Double = rhoo * (1 - Ew1) + rhow * Ew1
        Dim muMix As Double = calcMixViscosity(Ew1, muo)
        Dim Re As Double = rhoM1 * Um * D / muMix
        dp_dxf = -2 * rhoM1 * calcFrictionFactor2(Re, Epr) * Um ^ 2 / D
        dp_dxg = -rhoM1 * g * Math.Sin(Beta)
        DPtotal = dp_dxf + dp_dxg

        Return DPtotal
    End Function

    ''' <summary>
    ''' <BR> Adapted From  : Pan 1996. </BR>
    ''' <BR> Date : 01/24/2009 </BR>
    ''' Find wall shear stress at one point of the oil_in_water and semi dispersed flow.
    ''' <BR><BR> This function was refactored on 06/06/2007 (original function name: TauSD)
    ''' </summary>
    ''' <param name="Um">mixture velocity (m/s)</param>
    ''' <param name="Ews">water superficial fraction</param>
    ''' <param name="IP">oil-water phase inversion fraction</param>
    ''' <param name="rhoo">oil density (kg/m^3)</param>
    ''' <param name="muo">oil viscosity (pa.s)</param>
    ''' <param name="rhow">water denistiy (kg/m^3)</param>
    ''' <param name="muw">water viscosity (pa.s)</param>
    ''' <returns>wall shear stress Taw (pa)</returns>
    Public Function calcWSS(ByVal Um As Double, ByVal Ews As Double, ByVal IP As Double, ByVal rhoo As Double, ByVal muo As Double,
                                ByVal rhow As Double, ByVal muw As Double) As Double
        Dim Taw As Double
        Dim D As Double = CDbl(getParamValue(SECTION_DIAMETER))
        Dim Epr As Double = CDbl(getParamValue(PIPE_ROUGHNESS))
        Dim Sig As Double = getParameter(OIL_WATER_INTERFACIAL_TENSION).getDoubleValue
        Dim Ew1 As Double = calcWaterHoldup(Um, Ews, IP, rhoo, muo, rhow, muw)
        Dim rhoM1 As Double = rhoo * (1 - Ew1) + rhow * Ew1
        Dim muMix As Double = calcMixViscosity(Ew1, muo)
        Dim Re As Double = rhoM1 * Um * D / muMix

        ' Homogeneous wall shear of 1/2*rhoM*f*Um^2. The same values as calcPressureDrop2 give
        ' 9 Pa.
        Taw = 1 / 2 * rhoM1 * calcFrictionFactor2(Re, Epr) * Um ^ 2
        Return Taw

    End Function

    ''' <summary>
    ''' <BR> Adapted From  : Xu 1998 </BR>
    ''' <BR> Date : 02/07/2009 </BR>
    ''' Calculate the drag coefficient 
    ''' <BR><BR> the original function was named fBoD
    ''' </summary>
    ''' <param name="Reps">particle reynolds number</param>
    ''' <param name="muo">oil viscosity (Pa.s)</param>
    ''' <param name="muw">water viscosity (Pa.s)</param>
    ''' <param name="Mo">Morton number</param>
    ''' <param name="Bo">Bond number</param>
    ''' <returns>drag coefficient </returns>
    Public Function calcDragCoefficient(ByVal Reps As Double, ByVal muo As Double, ByVal muw As Double, ByVal Mo As Double, ByVal Bo As Double) As Double
        ' The base drag is 24/Re*(1 + 0.15Re^0.687); Re = 100 gives about 1.09. When
        ' Re*Mo^(1/6) exceeds 7 the drop is treated as deformed: the drag is multiplied by
        ' 1.275*sqrt(Bo) and capped at 8/3. Re = 0 gives infinite drag.
        Dim CD As Double

        CD = 24 / Reps * (1 + 0.15 * Reps ^ 0.687)

        If Reps * Mo ^ (1 / 6) > 7 Then
            CD = 24 / Reps * (1 + 0.15 * Reps ^ 0.687) * (1.275 * Bo ^ (1 / 2))
            If CD > 8 / 3 Then
                CD = 8 / 3
            End If
        End If


        Return CD

    End Function

    Public Function calcDragCoefficient2(ByVal Reps As Double, ByVal muo As Double, ByVal muw As Double) As Double
        Dim CD As Double

        CD = 24 / Reps * (1 + 0.15 * Reps ^ 0.687)

        Return CD

    End Function

    ''' <summary>
    ''' Laminar 16/Re below 1900. Above 2200, the smooth power law when Epr is 0, otherwise the
    ''' explicit rough-pipe form divided by 4. In between, a straight line joins the two, giving
    ''' exactly fLam at 1900 and fTurb at 2200. The relative roughness uses the section
    ''' diameter, not any diameter passed to callers. A smooth pipe at Re = 1e5 gives 0.0046.
    ''' </summary>
    Public Function calcFrictionFactor2(ByVal Re As Double, ByVal Epr As Double) As Double
        'Find friction factor for one phase flow in a pipe
        Dim D As Double = getParameter(SECTION_DIAMETER).getDoubleValue
        Dim ff As Double
        Dim fLam As Double = 16 / Re
        Dim fTurb As Double
        If Epr = 0 Then
            fTurb = 0.046 / (Re ^ (1 / 5))
        Else
            fTurb = ((-2 * Math.Log10(Epr / D / 3.7 - 4.518 / Re * Math.Log10(6.9 / Re + (Epr / D / 3.7) ^ (1.11)))) ^ (-2)) / 4
        End If
        If Re < 1900 Then
            ff = fLam
        ElseIf Re > 2200 Then
            ff = fTurb
        Else
            ff = (fTurb - fLam) / 300 * Re - ((fTurb - fLam) / 300 * 1900 - fLam)
        End If

        Return ff
    End Function

    ''' <summary>
    ''' Mean energy dissipation per unit mass of oil, 2*rhoMix*f*Um^3/(D*rhoo*(1 - Ew)). With a
    ''' mixture density of 900, f = 0.005, Um = 2, D = 0.1, rhoo = 850 and Ew = 0.1 it is about
    ''' 0.94 W/kg. Ew = 1 divides by zero.
    ''' </summary>
    Public Function calcMeanEnergyDis(ByVal Um As Double, ByVal Ew As Double, ByVal rhoo As Double, ByVal muo As Double, ByVal rhow As Double,
                                ByVal D_ As Double, ByVal Epr As Double) As Double
        Dim rhoMix As Double
        Dim muMix As Double
        Dim ReMix As Double
        Dim fMix As Double
        Dim epsilon_tm As Double
        rhoMix = rhoo * (1 - Ew) + rhow * Ew
        muMix = calcMixViscosity(Ew, muo)
        ReMix = rhoMix * Um * D_ / muMix
        fMix = calcFrictionFactor2(ReMix, Epr)
        epsilon_tm = 2 * rhoMix * fMix * Um ^ 3 / (D_ * rhoo * (1 - Ew))

        Return epsilon_tm
    End Function

    ''' <summary>
    ''' Friction velocity Um*sqrt(rhoMix*f/(2*rhoo)). With equal densities, f = 0.005 and Um = 2
    ''' it is 0.1 m/s.
    ''' </summary>
    Public Function calcFrictionVel(ByVal Um As Double, ByVal Ew As Double, ByVal rhoo As Double, ByVal muo As Double, ByVal rhow As Double,
                                ByVal D_ As Double, ByVal Epr As Double) As Double

        Dim rhoMix As Double
        Dim muMix As Double
        Dim UI As Double
        rhoMix = rhoo * (1 - Ew) + rhow * Ew
        muMix = calcMixViscosity(Ew, muo)
        Dim [ReM] As Double = rhoMix * Um * D_ / muMix
        Dim fm As Double = calcFrictionFactor2([ReM], Epr)
        UI = Math.Sqrt(rhoMix * fm / rhoo / 2) * Um

        Return UI
    End Function

    ''' <summary>
    ''' The inertial size 0.725*(Sig/rhoo)^0.6*E^-0.4 is replaced by the viscous form when it is
    ''' within 1.3 times the Kolmogorov scale dcrit. It is then enlarged by (1 + 5.4Ew) and
    ''' DROPLET_FACTOR. With Sig = 0.03, rhoo = 850 and E = 1 the inertial size is about 1.55
    ''' mm, and Ew = 0.1 multiplies it by 1.54.
    ''' </summary>
    Public Function calcMaxDropSize(ByVal Sig As Double, ByVal rhoo As Double, ByVal muo As Double,
                                ByVal rhow As Double, ByVal muw As Double, ByVal E As Double, ByVal Ew As Double) As Double
        Dim dmax As Double
        Dim dmax_bot As Double
        Dim droplet_factor As Double = getParameter(NameList.DROPLET_FACTOR).getDoubleValue

        Dim dcrit As Double 'Calculate critical sweetening off diameters
        dcrit = (muo / rhoo) ^ 3 / E
        dcrit = dcrit ^ 0.25
        dmax_bot = 0.725 * (Sig / rhoo) ^ 0.6 * E ^ (-0.4)

        If dmax_bot / dcrit <= 1.3 Then
            dmax_bot = (48 * muo / (Math.PI ^ 2 * rhoo * (3 * rhow / rhoo + 2))) ^ (1 / 3) * (Sig / rhoo) ^ (1 / 3) * E ^ (-1 / 3)
        End If

        ' Calculate the maximum diameter of water drops
        dmax = dmax_bot * (1 + 5.4 * Ew) * droplet_factor

        Return dmax

    End Function

    ''' <summary>
    ''' Bisection for the terminal velocity v that satisfies v = sqrt(4/3*d*g*|rhow -
    ''' rhoo|/rhoo/CD(Re)). The bracket is 0.1 times the CD = 1 velocity up to 1.3 times the
    ''' Stokes velocity, with a tolerance of 1e-7 m/s on the half-width. When the bracket starts
    ''' narrower than that, the loop is skipped and 0 is returned, as it is when the densities
    ''' are equal.
    ''' </summary>
    Public Function calcSettlingVel(ByVal d As Double, ByVal rhoo As Double, ByVal muo As Double, ByVal rhow As Double, ByVal muw As Double,
                                    ByVal Mo As Double, ByVal Bo As Double) As Double

        'Solve settling-sweetening_off velocity
        Dim g As Double = GRAVACCELERATION

        Dim vt1 As Double = Math.Sqrt(4 / 3 * d * g * Math.Abs(rhow - rhoo) / rhoo / 1)
        Dim v1 As Double = 0.1 * vt1
        Dim v9 As Double = 1.3 * (d ^ 2 * Math.Abs(rhow - rhoo) * g / (18 * muo))


        ''  ''use bisection method ''  ''
        Dim f1 As Double
        Dim f2 As Double
        Dim v3 As Double
        Do While Math.Abs((v9 - v1) / 2) > 0.0000001

            f1 = v1 - Math.Sqrt(4 / 3 * d * g * Math.Abs(rhow - rhoo) / rhoo / calcDragCoefficient(rhoo * v1 * d / muo, muo, muw, Mo, Bo))
            v3 = (v1 + v9) / 2
            f2 = v3 - Math.Sqrt(4 / 3 * d * g * Math.Abs(rhow - rhoo) / rhoo / calcDragCoefficient(rhoo * v3 * d / muo, muo, muw, Mo, Bo))

            If f1 * f2 < 0 Then
                v9 = v3
            Else
                v1 = v3
            End If
        Loop

        Return v3

    End Function

    ''' <summary>
    ''' This variant uses the drag without the deformation term. The bracket is 0.01 to 2 times
    ''' the Stokes velocity and the stop rule is a 2% relative width. A 100 micron drop with a
    ''' density difference of 150 in 0.005 Pa.s oil has a Stokes velocity of about 1.6e-4 m/s.
    ''' </summary>
    Public Function calcSettlingVel2(ByVal d As Double, ByVal rhoo As Double, ByVal muo As Double, ByVal rhow As Double, ByVal muw As Double) As Double

        Dim g As Double = GRAVACCELERATION

        Dim v1_Initial As Double = d ^ 2 * Math.Abs(rhow - rhoo) * g / (18 * muo)
        Dim v1 As Double = 0.01 * v1_Initial
        Dim v9 As Double = 2 * v1_Initial
        'use bisection method

        Dim f1 As Double
        Dim f2 As Double
        Dim v3 As Double
        Do While Math.Abs((v9 - v1) / v1) > 0.02

            f1 = v1 - Math.Sqrt(4 / 3 * d * g * Math.Abs(rhow - rhoo) / rhoo / calcDragCoefficient2(rhoo * v1 * d / muo, muo, muw))
            v3 = (v1 + v9) / 2
            f2 = v3 - Math.Sqrt(4 / 3 * d * g * Math.Abs(rhow - rhoo) / rhoo / calcDragCoefficient2(rhoo * v3 * d / muo, muo, muw))

            If f1 * f2 < 0 Then
                v9 = v3
            Else
                v1 = v3
            End If
        Loop

        calcSettlingVel2 = v3

    End Function

    ''' <summary>
    ''' Water holdup found by bisection between 0.1*Ews and IP. The balance compares the slip
    ''' implied by holdup v against cut Ews, Um*(v(1-Ews) - Ews(1-v))/(v(1-v)), with the
    ''' hindered settling of a representative drop along the pipe axis. When the loop body never
    ''' runs, 0 is returned.
    ''' </summary>
    Public Function calcWaterHoldup(ByVal Um As Double, ByVal Ews As Double, ByVal IP As Double, ByVal rhoo As Double, ByVal muo As Double,
                                    ByVal rhow As Double, ByVal muw As Double) As Double
        Dim g As Double = GRAVACCELERATION
        Dim D As Double = CDbl(getParamValue(SECTION_DIAMETER))
        Dim Epr As Double = CDbl(getParamValue(PIPE_ROUGHNESS))
        Dim Beta As Double = getParameter(SECTION_INCLINATION).getDoubleValue * Math.PI / 180
        Dim Sig As Double = getParameter(OIL_WATER_INTERFACIAL_TENSION).getDoubleValue
        Dim Mo As Double = g * muo ^ 4 * Math.Abs(rhow - rhoo) / (rhoo ^ 2 * Sig ^ 3)
        Dim Bo1 As Double
        Dim Bexp As Double = 3.5
        Dim EpsilonM As Double = 1.75 ^ Bexp

        ' The inclination sign is flipped when oil is the denser phase, so that sin(Beta)
        ' below always refers to the sinking phase moving along the pipe.
        If rhoo < rhow Then
            Bo1 = Beta
        Else
            Bo1 = -Beta
        End If
        Beta = Bo1

        ' A horizontal pipe has no axial settling term, so holdup equals the cut with no
        ' bisection. This is an exact comparison with zero, so any nonzero angle takes the
        ' bisection path.
        If Beta = 0 Then
            calcWaterHoldup = Ews
        Else
            Dim v9 As Double = Ews * 0.1
            Dim v1 As Double = IP
            Dim f1 As Double
            Dim f2 As Double
            Dim dmax As Double
            Dim Re As Double
            Dim Bo As Double
            Dim v31 As Double

            Do While Math.Abs((v1 - v9) / 2) > 0.00001

                ' The representative drop is the size at which exp(-EpsilonM*(d/dmax)^3.5)
                ' equals 0.5. With EpsilonM = 1.75^3.5, about 7.09, that factor is about
                ' 0.514, so the drop is roughly half of dmax.
                dmax = (Math.Log(0.5) / -EpsilonM) ^ (1 / Bexp) * calcMaxDropSize(Sig, rhoo, muo, rhow, muw, calcMeanEnergyDis(Um, v9, rhoo, muo, rhow, D, Epr), v9)
                Bo = g * dmax ^ 2 * Math.Abs(rhow - rhoo) / Sig
                Re = rhoo * calcSettlingVel(dmax, rhoo, muo, rhow, muw, Mo, Bo) * dmax / muo
                ' The exponent 2.35*(2 + 0.175Re^0.75)/(1 + 0.175Re^0.75) runs from 4.7 at Re
                ' = 0 down toward 2.35 at large Re. It scales the settling velocity by (1 - v)
                ' raised to that power.
                f1 = Um * ((v9 * (1 - Ews) - Ews * (1 - v9)) / (v9 * (1 - v9))) - calcSettlingVel(dmax, rhoo, muo, rhow, muw, Mo, Bo) * (1 - v9) ^ (2.35 * (2 + 0.175 * Re ^ 0.75) / (1 + 0.175 * Re ^ 0.75)) * Math.Sin(Beta)

                v31 = (v9 + v1) / 2
                dmax = (Math.Log(0.5) / -EpsilonM) ^ (1 / Bexp) * calcMaxDropSize(Sig, rhoo, muo, rhow, muw, calcMeanEnergyDis(Um, v31, rhoo, muo, rhow, D, Epr), v31)
                Bo = g * dmax ^ 2 * Math.Abs(rhow - rhoo) / Sig
                Re = rhoo * calcSettlingVel(dmax, rhoo, muo, rhow, muw, Mo, Bo) * dmax / muo
                f2 = Um * ((v31 * (1 - Ews) - Ews * (1 - v31)) / (v31 * (1 - v31))) - calcSettlingVel(dmax, rhoo, muo, rhow, muw, Mo, Bo) * (1 - v31) ^ (2.35 * (2 + 0.175 * Re ^ 0.75) / (1 + 0.175 * Re ^ 0.75)) * Math.Sin(Beta)

                If f1 * f2 < 0 Then
                    v1 = v31
                Else
                    v9 = v31
                End If
            Loop

            calcWaterHoldup = v31

        End If

    End Function

    ''' <summary>
    ''' Bottom water concentration summed over six drop-size classes of width dw. Each class
    ''' balances settling, Vt*cos(Beta), against turbulent mixing scaled by Uf*UI. The total
    ''' stays below 1 for 0 &lt; Ew &lt; 1. At Ew = 1 it divides by zero.
    ''' </summary>
    Public Function calcWaterConc(ByVal Um As Double, ByVal Ew As Double, ByVal rhoo As Double, ByVal muo As Double, ByVal rhow As Double,
                                    ByVal muw As Double, ByVal Sig As Double, ByVal Beta As Double, ByVal D_ As Double, ByVal Epr As Double) As Double

        Dim g As Double = GRAVACCELERATION
        Dim Mo As Double = g * muo ^ 4 * Math.Abs(rhow - rhoo) / (rhoo ^ 2 * Sig ^ 3)
        'Solve friction velocity and the mean energy dissipation rate
        Dim UI As Double
        Dim EI As Double
        UI = calcFrictionVel(Um, Ew, rhoo, muo, rhow, D_, Epr)
        EI = calcMeanEnergyDis(Um, Ew, rhoo, muo, rhow, D_, Epr)
        Dim Bexp As Double = 3.5
        Dim EpsilonM As Double = 1.75 ^ Bexp
        Dim dmax As Double = calcMaxDropSize(Sig, rhoo, muo, rhow, muw, EI, Ew)
        Dim dw As Double = 1 / 6 'width of each of the six droplet size classes

        ' The inclination is clamped just short of vertical so cos(Beta), and with it each
        ' Reti, stays positive. A zero Reti would make Y_cK = 0/0.
        If Math.Abs(Beta) > 1.5664330036649106 Then '89.75 degrees
            Beta = 1.5664330036649106
        End If

        'Mean droplet diameter of each size class
        Dim dmax_c1 As Double = dmax / 2 * ((Math.Log(dw / 2 * (-0.5773502692) + 0.9166616666666667) / (-EpsilonM)) ^ (1 / Bexp) + (Math.Log(dw / 2 * 0.5773502692 + 0.9166616666666667) / (-EpsilonM)) ^ (1 / Bexp))
        Dim dmax_c2 As Double = dmax / 2 * ((Math.Log(dw / 2 * (-0.5773502692) + 0.75) / (-EpsilonM)) ^ (1 / Bexp) + (Math.Log(dw / 2 * 0.5773502692 + 0.75) / (-EpsilonM)) ^ (1 / Bexp))
        Dim dmax_c3 As Double = dmax / 2 * ((Math.Log(dw / 2 * (-0.5773502692) + 0.5833333333333333) / (-EpsilonM)) ^ (1 / Bexp) + (Math.Log(dw / 2 * 0.5773502692 + 0.5833333333333333) / (-EpsilonM)) ^ (1 / Bexp))
        Dim dmax_c4 As Double = dmax / 2 * ((Math.Log(dw / 2 * (-0.5773502692) + 0.41666666666666663) / (-EpsilonM)) ^ (1 / Bexp) + (Math.Log(dw / 2 * 0.5773502692 + 0.41666666666666663) / (-EpsilonM)) ^ (1 / Bexp))
        Dim dmax_c5 As Double = dmax / 2 * ((Math.Log(dw / 2 * (-0.5773502692) + 0.25) / (-EpsilonM)) ^ (1 / Bexp) + (Math.Log(dw / 2 * 0.5773502692 + 0.25) / (-EpsilonM)) ^ (1 / Bexp))
        Dim dmax_c6 As Double = dmax / 2 * ((Math.Log(dw / 2 * (-0.5773502692) + 0.08333833333333333) / (-EpsilonM)) ^ (1 / Bexp) + (Math.Log(dw / 2 * 0.5773502692 + 0.08333833333333333) / (-EpsilonM)) ^ (1 / Bexp))

        Dim Bo1, Bo2, Bo3, Bo4, Bo5, Bo6 As Double
        Dim Vt1, Vt2, Vt3, Vt4, Vt5, Vt6 As Double
        Dim Reti1, Reti2, Reti3, Reti4, Reti5, Reti6 As Double
        Dim Y_cK1, Y_cK2, Y_cK3, Y_cK4, Y_cK5, Y_cK6 As Double
        Dim Cb1, Cb2, Cb3, Cb4, Cb5, Cb6 As Double
        Dim Uf As Double = 0.255

        'First class
        Bo1 = g * dmax_c1 ^ 2 * Math.Abs(rhow - rhoo) / Sig
        Vt1 = calcSettlingVel(dmax_c1, rhoo, muo, rhow, muw, Mo, Bo1)
        Reti1 = Vt1 * Math.Cos(Beta) / Uf / UI
        Y_cK1 = 2 * calcBesselFunctO1(Reti1) / Reti1

        'Second class
        Bo2 = g * dmax_c2 ^ 2 * Math.Abs(rhow - rhoo) / Sig
        Vt2 = calcSettlingVel(dmax_c2, rhoo, muo, rhow, muw, Mo, Bo2)
        Reti2 = Vt2 * Math.Cos(Beta) / Uf / UI
        Y_cK2 = 2 * calcBesselFunctO1(Reti2) / Reti2

        'Third class
        Bo3 = g * dmax_c3 ^ 2 * Math.Abs(rhow - rhoo) / Sig
        Vt3 = calcSettlingVel(dmax_c3, rhoo, muo, rhow, muw, Mo, Bo3)
        Reti3 = Vt3 * Math.Cos(Beta) / Uf / UI
        Y_cK3 = 2 * calcBesselFunctO1(Reti3) / Reti3

        'Fourth class
        Bo4 = g * dmax_c4 ^ 2 * Math.Abs(rhow - rhoo) / Sig
        Vt4 = calcSettlingVel(dmax_c4, rhoo, muo, rhow, muw, Mo, Bo4)
        Reti4 = Vt4 * Math.Cos(Beta) / Uf / UI
        Y_cK4 = 2 * calcBesselFunctO1(Reti4) / Reti4

        'Fifth class
        Bo5 = g * dmax_c5 ^ 2 * Math.Abs(rhow - rhoo) / Sig
        Vt5 = calcSettlingVel(dmax_c5, rhoo, muo, rhow, muw, Mo, Bo5)
        Reti5 = Vt5 * Math.Cos(Beta) / Uf / UI
        Y_cK5 = 2 * calcBesselFunctO1(Reti5) / Reti5

        'Sixth class
        Bo6 = g * dmax_c6 ^ 2 * Math.Abs(rhow - rhoo) / Sig
        Vt6 = calcSettlingVel(dmax_c6, rhoo, muo, rhow, muw, Mo, Bo6)
        Reti6 = Vt6 * Math.Cos(Beta) / Uf / UI
        Y_cK6 = 2 * calcBesselFunctO1(Reti6) / Reti6

        ' sumK normalises the classes, so Cb = x/(1 + x) with x = dw*Ew/(1 - Ew)*sumK. For
        ' example, x = 3 gives Cb = 0.75.
        Dim sumK As Double = Math.Exp(Reti1) / Y_cK1 + Math.Exp(Reti2) / Y_cK2 + Math.Exp(Reti3) / Y_cK3 + Math.Exp(Reti4) / Y_cK4 + Math.Exp(Reti5) / Y_cK5 + Math.Exp(Reti6) / Y_cK6

        Cb1 = dw * Ew / (1 - Ew) / Y_cK1 * Math.Exp(Reti1) * (1 + dw * Ew / (1 - Ew) * sumK) ^ (-1)
        Cb2 = dw * Ew / (1 - Ew) / Y_cK2 * Math.Exp(Reti2) * (1 + dw * Ew / (1 - Ew) * sumK) ^ (-1)
        Cb3 = dw * Ew / (1 - Ew) / Y_cK3 * Math.Exp(Reti3) * (1 + dw * Ew / (1 - Ew) * sumK) ^ (-1)
        Cb4 = dw * Ew / (1 - Ew) / Y_cK4 * Math.Exp(Reti4) * (1 + dw * Ew / (1 - Ew) * sumK) ^ (-1)
        Cb5 = dw * Ew / (1 - Ew) / Y_cK5 * Math.Exp(Reti5) * (1 + dw * Ew / (1 - Ew) * sumK) ^ (-1)
        Cb6 = dw * Ew / (1 - Ew) / Y_cK6 * Math.Exp(Reti6) * (1 + dw * Ew / (1 - Ew) * sumK) ^ (-1)

        Dim Cb As Double = Cb1 + Cb2 + Cb3 + Cb4 + Cb5 + Cb6
        Return Cb

    End Function

    ''' <summary>
    ''' Single-size version using d50 = dmax/2: Cb = 1/(1 + Y_cK*(1 - Ew)/Ew*exp(-Reti)). Fast
    ''' settling, with a large Reti, pushes Cb toward 1. In double arithmetic Ew = 0 gives Cb =
    ''' 0.
    ''' </summary>
    Public Function calcWaterConcSingle(ByVal Um As Double, ByVal Ew As Double, ByVal rhoo As Double, ByVal muo As Double, ByVal rhow As Double,
                                    ByVal muw As Double, ByVal Sig As Double, ByVal Beta As Double, ByVal D_ As Double, ByVal Epr As Double) As Double

        Dim g As Double = GRAVACCELERATION
        Dim UI As Double
        Dim EI As Double
        Dim dmax As Double

        UI = calcFrictionVel(Um, Ew, rhoo, muo, rhow, D_, Epr)
        EI = calcMeanEnergyDis(Um, Ew, rhoo, muo, rhow, D_, Epr)
        dmax = calcMaxDropSize(Sig, rhoo, muo, rhow, muw, EI, Ew)

        Dim d50 As Double = dmax / 2

        If Math.Abs(Beta) > 1.5664330036649106 Then '89.75 degrees
            Beta = 1.5664330036649106
        End If

        Dim Vs As Double
        Dim Reti1 As Double
        Dim Y_cK As Double
        Dim Cb As Double

        Dim Uf As Double = 0.255
        Vs = calcSettlingVel2(d50, rhoo, muo, rhow, muw)

        Reti1 = Vs * Math.Cos(Beta) / Uf / UI

        Y_cK = 2 * calcBesselFunctO1(Reti1) / Reti1

        Cb = (1 + Y_cK * (1 - Ew) / Ew * Math.Exp(-Reti1)) ^ (-1)

        calcWaterConcSingle = Cb
    End Function

    ''' <summary>
    ''' These are the first four terms of the modified Bessel series for I1, so accuracy falls
    ''' as K grows. At K = 1 it gives about 0.565. 2*I1(K)/K tends to 1 as K tends to 0.
    ''' </summary>
    Public Function calcBesselFunctO1(ByVal K As Double) As Double
        Return K / 2 * (1 + (K ^ 2) / 8 + (K ^ 4) / 192 + (K ^ 6) / 9216)
    End Function

    ''' <summary>
    ''' Radial velocity fluctuation of the median drop as a fraction uf2 of the friction
    ''' velocity. Cb = 0 makes d50 infinite.
    ''' </summary>
    Public Function calcTurbRadVelFluct(ByVal Um As Double, ByVal Ew As Double, ByVal Cb As Double, ByVal rhoo As Double, ByVal muo As Double,
                                    ByVal rhow As Double, ByVal muw As Double, ByVal Sig As Double, ByVal D_ As Double, ByVal Epr As Double) As Double

        'Solve friction velocity,energy dissipation rate,
        'Kolomogorov length scale and turbulence Shmidt number
        Dim UI As Double
        Dim EI As Double

        UI = calcFrictionVel(Um, Ew, rhoo, muo, rhow, D_, Epr)
        EI = calcMeanEnergyDis(Um, Ew, rhoo, muo, rhow, D_, Epr)

        'First thing to calculate the drop size
        Dim EpsilonM As Double = 1.75 ^ 3.5

        Dim dmaxBot As Double = calcMaxDropSize(Sig, rhoo, muo, rhow, muw, EI, Ew)
        Dim dmax As Double = (Math.Log(0.5) / -EpsilonM) ^ (1 / 3.5) * dmaxBot
        'End of first

        Dim d50 As Double = dmax * (0.74 / Cb) ^ (1 / 3) / 2

        Dim delta As Double = Epr * 0.978 / 2
        'Assume the surface roughness is negligible...probably a bad assumption. 
        'Model conditions
        Dim ReI As Double = rhoo * UI * D_ / 2 / muo 'D_ as a function of bubble diameter
        ' The wall Reynolds number is floored at 60, which bounds the 7.48/ReI, 13.38/ReI and
        ' 43.74/ReI terms.
        If ReI < 60 Then
            ReI = 60
        End If


        'limitation of sweetening_off phases is not considered, but should be fine as Cb should always less than 0.74

        'PRCI model gives unreasonable answer (negative velocity for larger particle, so instead of using the 
        'model, we made an assumption of zero rotational velocity for larger particles
        If d50 < dmaxBot / 2 + delta Then
            d50 = dmaxBot / 2 + delta
        End If

        Dim Rep As Double = d50 * rhoo * UI / muo
        Dim uf2 As Double
        If Rep <= 5 Then
            uf2 = (0.167 - 7.48 / ReI) * Rep / 5 'use when Rep<5

        Else
            Dim tempuf1 As Double = (0.39 - 13.38 / ReI) * Math.Log(Rep) + 14.05 / ReI - 0.46
            Dim tempuf2 As Double = 1.18 - 43.74 / ReI
            ' Above Rep = 5 the logarithmic fit is capped at 1.18 - 43.74/ReI.
            If tempuf1 < tempuf2 Then
                uf2 = tempuf1
            Else
                uf2 = tempuf2
            End If
        End If

        calcTurbRadVelFluct = UI * uf2

    End Function

    ''' <summary>
    ''' Critical size 0.75*rhoo*UI^2/(|rhow - rhoo|*g*cos(Beta)). The clamp keeps cos(Beta)
    ''' above zero for vertical pipes.
    ''' </summary>
    Public Function calcCritDropSizeGravityBrauner(ByVal Um As Double, ByVal Ew As Double, ByVal rhoo As Double, ByVal muo As Double, ByVal rhow As Double,
                                    ByVal muw As Double, ByVal Beta As Double, ByVal D_ As Double, ByVal Epr As Double) As Double

        Dim g As Double = GRAVACCELERATION

        If Math.Abs(Beta) > 1.5664330036649106 Then '89.75 degrees
            Beta = 1.5664330036649106
        End If


        calcCritDropSizeGravityBrauner = 0.75 * rhoo / Math.Abs(rhow - rhoo) / g / Math.Cos(Beta) * 1 * calcFrictionVel(Um, Ew, rhoo, muo, rhow, D_, Epr) ^ 2 '(Continuous phase density is assumed to be rhoo)

    End Function

    ''' <summary>
    ''' Critical size sqrt(0.4*Sig/(|rhow - rhoo|*g*cos(b))). Here b is |Beta| below 45 degrees
    ''' and 90 degrees minus |Beta| above, so cos(b) never falls under cos 45. Sig = 0.03 and a
    ''' density difference of 150 in a horizontal pipe give about 2.9 mm.
    ''' </summary>
    Public Function calcCritDropSizeDefBrauner(ByVal Sig As Double, ByVal rhoo As Double, ByVal rhow As Double, ByVal Beta As Double) As Double

        Dim g As Double = GRAVACCELERATION

        If Math.Abs(Beta) < Math.PI / 4 Then
            Dim Beta2 As Double = Math.Abs(Beta)
            calcCritDropSizeDefBrauner = (0.4 * Sig / Math.Abs(rhow - rhoo) / g / Math.Cos(Beta2)) ^ (1 / 2)
        Else
            Dim Beta2 As Double = Math.PI / 2 - Math.Abs(Beta)
            calcCritDropSizeDefBrauner = (0.4 * Sig / Math.Abs(rhow - rhoo) / g / Math.Cos(Beta2)) ^ (1 / 2)
        End If

    End Function

    ''' <summary>
    ''' Wall-law velocity from the wall Reynolds number: linear up to 0.5, a fitted polynomial
    ''' to 150, then 2.5*ln + 5.5. A negative value takes the linear branch.
    ''' </summary>
    Public Function calcBoundLayerVel(ByVal Uf As Double, ByVal rhoo As Double, ByVal muo As Double, ByVal h As Double) As Double
        'This function calculates an estimate of the viscous sublayer and
        ' transitional  layer velocities

        Dim bVel As Double
        Dim ReWallFunction As Double = h * rhoo * Uf / muo
        If ReWallFunction <= 0.5 Then
            bVel = ReWallFunction
        ElseIf ReWallFunction >= 0.5 And ReWallFunction <= 150 Then
            bVel = -0.000000000057 * (ReWallFunction ^ 6) + 0.000000031 * (ReWallFunction ^ 5) - 0.0000066 * (ReWallFunction ^ 4) + 0.00071 * (ReWallFunction ^ 3) - 0.041 * (ReWallFunction ^ 2) + 1.21 * ReWallFunction
        ElseIf ReWallFunction > 150 Then
            bVel = 2.5 * Math.Log(ReWallFunction) + 5.5
        End If

        Return Uf * bVel

    End Function

    Public Function calcLiftCoefficient(ByVal Reph As Double) As Double

        Dim CL As Double

        If Reph > 250 Then
            CL = 0.25
        ElseIf Reph > 0.1 Then
            CL = 5.811 - 4.339 * (Reph ^ 0.0429) * Math.Tanh(0.9395 * Reph ^ 0.3531 - 0.2966) + 0.0589 * Math.Tanh(-0.1137 * Reph + 0.25386)
        Else
            CL = 0.25  'formular is not applicapble for Reph < 0.1 .. chose 0.25 instead
        End If

        Return CL

    End Function


    ''' <summary>
    ''' Bisection for the drop size at which lift in the wall layer balances buoyancy plus the
    ''' Sig*sin(Theta)^2 adhesion term. The bracket is 0.005 to 2 times dmax, and the friction
    ''' velocity is taken for a smooth pipe. The result is capped at dmax.
    ''' </summary>
    Public Function calcDlift(ByVal Um As Double, ByVal Ew As Double, ByVal rhoo As Double, ByVal muo As Double, ByVal rhow As Double,
                                    ByVal muw As Double, ByVal Sig As Double, ByVal Beta As Double, ByVal D_ As Double, ByVal Theta As Double) As Double

        Dim g As Double = GRAVACCELERATION

        Dim UI As Double
        Dim EI As Double
        Dim Uf As Double

        UI = calcFrictionVel(Um, Ew, rhoo, muo, rhow, D_, 0)
        EI = calcMeanEnergyDis(Um, Ew, rhoo, muo, rhow, D_, 0)

        'First find the maximum drop size at wall surface
        Dim dmax As Double = calcMaxDropSize(Sig, rhoo, muo, rhow, muw, EI, Ew)

        Dim L_2 As Double = dmax  'just for convenience, L_2 is the half boundary layer thickness
        Dim L1 As Double = 0.005 * L_2
        Dim L3 As Double = 2 * L_2

        If Math.Abs(Beta) > 1.5664330036649106 Then '89.75 degrees
            Beta = 1.5664330036649106
        End If
        ''use bisection method ''
        Dim f1 As Double
        Dim f2 As Double
        Dim L2 As Double

        Do While Math.Abs((L3 - L1) / 2) > 0.000001

            f1 = L1 * rhoo * calcLiftCoefficient(rhoo * calcBoundLayerVel(UI, rhoo, muo, L1 / 2) * L1 / muo) * calcBoundLayerVel(UI, rhoo, muo, L1 / 2) ^ 2 / 8 - L1 ^ 2 * Math.Abs(rhow - rhoo) * g * Math.Cos(Beta) / 6 - Sig * Math.Sin(Theta) ^ 2
            L2 = (L1 + L3) / 2
            f2 = L2 * rhoo * calcLiftCoefficient(rhoo * calcBoundLayerVel(UI, rhoo, muo, L2 / 2) * L2 / muo) * calcBoundLayerVel(UI, rhoo, muo, L2 / 2) ^ 2 / 8 - L2 ^ 2 * Math.Abs(rhow - rhoo) * g * Math.Cos(Beta) / 6 - Sig * Math.Sin(Theta) ^ 2

            If f1 * f2 < 0 Then
                L3 = L2
            Else
                L1 = L2
            End If
        Loop

        calcDlift = Math.Min(dmax, L2)

    End Function

    ''' <summary>
    ''' <BR> Adapted From  : Zeng 2008 </BR>
    ''' <BR> Date : 09/29/2008 </BR>
    ''' Find critical water_in_oil_turblent phases transitional point.
    ''' </summary>
    ''' <param name="Ews">water superficial fraction</param>
    ''' <param name="IP">oil_water phase invertion fraction</param>
    ''' <param name="rhoo">oil_density (kg/m^3)</param>
    ''' <param name="muo">oil viscosity (pa.s)</param>
    ''' <param name="rhow">water density(kg/m^3)</param>
    ''' <param name="muw">waterr viscosity (pa.s)</param>
    ''' <param name="Sig">oil_water interfacial tension (N/m)</param>
    ''' <param name="Beta">pipe inclination (rad)</param>
    ''' <param name="D_">Diameter of the pipe(m)</param>
    ''' <param name="Epr">Pipe roughness</param>
    ''' <returns>Um (m/s), Critical mixture velocity at which oil_in_water phases from and completely dispersed to water_in_oil_turblent pattern</returns>
    Public Function calcCritMixVelTurbulent(ByVal Ews As Double, ByVal IP As Double, ByVal rhoo As Double, ByVal muo As Double, ByVal rhow As Double, ByVal muw As Double,
                                    ByVal Sig As Double, ByVal Beta As Double, ByVal D_ As Double, ByVal Epr As Double) As Double

        Dim g As Double = GRAVACCELERATION

        Dim VT1 As Double 'Assume water_in_oil_complete dispersed phases starts collapsing
        Dim VT2 As Double
        ' VT1 = 0.67*sqrt(|rhow - rhoo|*g*D/rhoo). With a density difference of 150, rhoo =
        ' 850 and D = 0.1 m this is about 0.28 m/s.
        VT1 = 0.67 / Math.Sqrt(rhoo / Math.Abs(rhow - rhoo) / g / D_) 'Equation 11_14
        'Solve for flowrate to make sure no need to be coected no matter what velocity distribution is assumed
        VT2 = 2100 / (rhoo * (1 - Ews) + rhow * Ews) / D_ * calcMixViscosity(Ews, muo)
        If VT1 < VT2 Then
            VT1 = VT2
        End If
        'Solve for Um
        Dim v9 As Double = SolverUmUpbound
        Dim v1 As Double = VT1
        'calcWaterHoldup function is not based on transitional Reynolds number.

        Dim f1 As Double
        Dim Ew1 As Double
        Dim Cw1 As Double

        Dim f2 As Double
        Dim Ew2 As Double
        Dim Cw2 As Double

        Dim v3 As Double

        Do While Math.Abs((v9 - v1) / 2) > 0.001

            Ew1 = calcWaterHoldup(v9, Ews, IP, rhoo, muo, rhow, muw)

            Cw1 = calcWaterConc(v9, Ew1, rhoo, muo, rhow, muw, Sig, Beta, D_, Epr) ' oil_in_water criterion

            v3 = (v1 + v9) / 2

            Ew2 = calcWaterHoldup(v3, Ews, IP, rhoo, muo, rhow, muw)

            Cw2 = calcWaterConc(v3, Ew2, rhoo, muo, rhow, muw, Sig, Beta, D_, Epr) ' oil_in_water criterion

            If f1 * f2 < 0 Then
                v1 = v3
            Else
                v9 = v3
            End If
        Loop

        calcCritMixVelTurbulent = v3

    End Function

    ''' <summary>
    ''' <BR> Adapted From  : Zeng 2008 </BR>
    ''' <BR> Date : 09/29/2008 </BR>
    ''' Find critical water_in_oil_turblent phases transitional point.
    ''' </summary>
    ''' <param name="Ews">water superficial fraction</param>
    ''' <param name="IP">oil_water phase invertion fraction</param>
    ''' <param name="rhoo">oil_density (kg/m^3)</param>
    ''' <param name="muo">oil viscosity (pa.s)</param>
    ''' <param name="rhow">water density(kg/m^3)</param>
    ''' <param name="muw">waterr viscosity (pa.s)</param>
    ''' <param name="Sig">oil_water interfacial tension (N/m)</param>
    ''' <param name="Beta">pipe inclination (rad)</param>
    ''' <param name="D_">Diameter of the pipe(m)</param>
    ''' <param name="Epr">Pipe roughness</param>
    ''' <returns> Critical mixture velocity at which oil_in_water phases from and completely dispersed to water_in_oil_turblent pattern</returns>
    Public Function calcCritMixVelLift(ByVal Ews As Double, ByVal IP As Double, ByVal rhoo As Double, ByVal muo As Double, ByVal rhow As Double, ByVal muw As Double,
                           ByVal Sig As Double, ByVal Beta As Double, ByVal D_ As Double, ByVal Epr As Double, ByVal Theta As Double) As Double

        Dim g As Double = GRAVACCELERATION

        Dim VT1, VT2, VT3, VT4 As Double
        Dim Ewi2, Cwi2 As Double
        Dim f1, f2 As Double
        Dim v4 As Double
        Dim Ewi4, Cwi4 As Double


        ''Use bisection technique to solve for the velocity ''

        'Assume water_in_oil_complete dispersed phases starts collapsing
        VT4 = calcCritMixVelTurbulent(Ews, IP, rhoo, muo, rhow, muw, Sig, Beta, D_, Epr)
        VT2 = 0.01

        'Solve for flowrate

        Do While Math.Abs((VT2 - VT4) / 2) > 0.001

            Ewi2 = calcWaterHoldup(VT2, Ews, IP, rhoo, muo, rhow, muw)

            Cwi2 = calcWaterConc(VT2, Ewi2, rhoo, muo, rhow, muw, Sig, Beta, D_, Epr) ' oil_in_water criterion 

            v4 = (VT4 + VT2) / 2

            Ewi4 = calcWaterHoldup(v4, Ews, IP, rhoo, muo, rhow, muw)

            Cwi4 = calcWaterConc(v4, Ewi4, rhoo, muo, rhow, muw, Sig, Beta, D_, Epr) ' oil_in_water criterion

            If f1 * f2 < 0 Then
                VT4 = v4
            Else
                VT2 = v4
            End If
        Loop

        'End solving for the velocity 

        VT1 = 0.67 / Math.Sqrt(rhoo / Math.Abs(rhow - rhoo) / g / D_) 'Equation 11_14
        'Solve for flowrate to make sure no need to be coected no matter what velocity distribution is assumed
        VT2 = 2100 / (rhoo * (1 - Ews) + rhow * Ews) / D_ * calcMixViscosity(Ews, muo)

        VT3 = Math.Min(VT1, VT2)
        ' The result is never below the smaller of the gravity-based and Reynolds-based
        ' velocities.
        calcCritMixVelLift = Math.Max(v4, VT3)

    End Function

    ''' <summary>
    ''' Bisection for the mixture velocity at which the bottom water concentration from
    ''' calcWaterConc equals IP. The bracket is max(VT1, VT2) to SolverUmUpbound. Each step
    ''' solves the holdup twice by its own nested bisections, so this dominates the run time of
    ''' the flow map. Without a crossing in the bracket the result approaches the lower end.
    ''' </summary>
    Public Function calcCritMixVelConc(ByVal Ews As Double, ByVal IP As Double, ByVal rhoo As Double,
                                       ByVal muo As Double, ByVal rhow As Double, ByVal muw As Double, ByVal Sig As Double,
                                       ByVal Beta As Double, ByVal D_ As Double, ByVal Epr As Double) As Double

        Dim g As Double = GRAVACCELERATION

        Dim VT1 As Double 'Assume water_in_oil_complete dispersed phases starts collapsing
        Dim VT2 As Double

        VT1 = 0.67 / Math.Sqrt(rhoo / Math.Abs(rhow - rhoo) / g / D_) 'Equation 11_14

        VT2 = 2100 / (rhoo * (1 - Ews) + rhow * Ews) / D_ * calcMixViscosity(Ews, muo)
        If VT1 < VT2 Then
            VT1 = VT2
        End If
        'Solve for Um
        Dim v9 As Double = SolverUmUpbound
        Dim v1 As Double = VT1
        'calcWaterHoldup function is not based on transitional Reynolds number.

        Dim Ew1 As Double
        Dim Cw1 As Double

        Dim Ew2 As Double
        Dim Cw2 As Double

        Dim v3 As Double

        Do While Math.Abs((v9 - v1) / 2) > 0.001

            Ew1 = calcWaterHoldup(v9, Ews, IP, rhoo, muo, rhow, muw)

            Cw1 = calcWaterConc(v9, Ew1, rhoo, muo, rhow, muw, Sig, Beta, D_, Epr) - IP ' oil_in_water criterion

            v3 = (v1 + v9) / 2

            Ew2 = calcWaterHoldup(v3, Ews, IP, rhoo, muo, rhow, muw)

            Cw2 = calcWaterConc(v3, Ew2, rhoo, muo, rhow, muw, Sig, Beta, D_, Epr) - IP ' oil_in_water criterion

            If Cw1 * Cw2 < 0 Then
                v1 = v3
            Else
                v9 = v3
            End If
        Loop

        calcCritMixVelConc = v3
    End Function

    ''' <summary>
    ''' <BR> Last Modified : 05/06/2007</BR>
    ''' <BR> Last Modified : 01/15/2009</BR>
    ''' Find critical water_in_oil phases transitional point.
    ''' </summary>
    ''' <param name="Ews">water superficial fraction</param>
    ''' <param name="IP">oil_water phase invertion fraction</param>
    ''' <param name="rhoo">oil_density (kg/m^3)</param>
    ''' <param name="muo">oil viscosity (pa.s)</param>
    ''' <param name="rhow">water density(kg/m^3)</param>
    ''' <param name="muw">waterr viscosity (pa.s)</param>
    ''' <param name="Sig">oil_water interfacial tension (N/m)</param>
    ''' <param name="Beta">pipe inclination (rad)</param>
    ''' <param name="D_">Diameter of the pipe(m)</param>
    ''' <param name="Epr">Pipe roughness</param>
    ''' <returns> Critical mixture velocity at which oil_in_water phases from and completely dispersed to water_in_oil pattern</returns>
    Public Function calcCritMixVelDef(ByVal Ews As Double, ByVal IP As Double, ByVal rhoo As Double,
                                      ByVal muo As Double, ByVal rhow As Double, ByVal muw As Double, ByVal Sig As Double,
                                      ByVal Beta As Double, ByVal D_ As Double, ByVal Epr As Double) As Double

        ' Bisection for the mixture velocity at which the largest drop's settling Reynolds
        ' number times Mo^(1/6) equals 7. That is the same threshold calcDragCoefficient uses
        ' for deformed drops. Without a crossing the result approaches SolverUmUpbound.
        Dim g As Double = GRAVACCELERATION
        Dim Mo As Double = g * muo ^ 4 * Math.Abs(rhow - rhoo) / (rhoo ^ 2 * Sig ^ 3)

        Dim Vd1 As Double 'Assume water_in_oil_complete dispersed phases starts collapsing
        Dim Vd2 As Double

        Dim VT1 As Double = 0.67 / Math.Sqrt(rhoo / Math.Abs(rhow - rhoo) / g / D_) 'Equation 11_14
        ' Unlike the sibling functions, this Reynolds-based velocity uses the oil viscosity
        ' directly rather than calcMixViscosity. The lower bracket is one tenth of the smaller
        ' of VT1 and VT2.
        Dim VT2 As Double = 2100 / (rhoo * (1 - Ews) + rhow * Ews) / D_ * muo 'replace it by the future instance of reynolds number

        If VT1 < VT2 Then
            Vd1 = VT1 * 0.1
        Else
            Vd1 = VT2 * 0.1
        End If

        'Solve for Um
        Dim v9 As Double = SolverUmUpbound 'Assume water_in_oil_complete dispersed phases starts collapsing
        Dim v1 As Double = Vd1

        Dim Ew1 As Double
        Dim dmax1 As Double
        Dim Vs1 As Double
        Dim ReT1 As Double

        Dim Ew2 As Double
        Dim dmax2 As Double
        Dim Vs2 As Double
        Dim ReT2 As Double

        Dim v3 As Double

        Do While Math.Abs((v9 - v1) / 2) > 0.001

            Ew1 = calcWaterHoldup(v1, Ews, IP, rhoo, muo, rhow, muw)
            dmax1 = calcMaxDropSize(Sig, rhoo, muo, rhow, muw, calcMeanEnergyDis(v1, Ew1, rhoo, muo, rhow, D_, Epr), Ew1)
            Vs1 = calcSettlingVel2(dmax1, rhoo, muo, rhow, muw)
            ReT1 = rhoo * Vs1 * dmax1 / muo * Mo ^ (1 / 6) - 7

            v3 = (v1 + v9) / 2
            Ew2 = calcWaterHoldup(v3, Ews, IP, rhoo, muo, rhow, muw)

            dmax2 = calcMaxDropSize(Sig, rhoo, muo, rhow, muw, calcMeanEnergyDis(v3, Ew2, rhoo, muo, rhow, D_, Epr), Ew2)
            Vs2 = calcSettlingVel2(dmax2, rhoo, muo, rhow, muw)
            ReT2 = rhoo * Vs2 * dmax2 / muo * Mo ^ (1 / 6) - 7

            If ReT1 * ReT2 < 0 Then
                v9 = v3
            Else
                v1 = v3
            End If
        Loop

        calcCritMixVelDef = v3

    End Function

    ''' <summary>
    ''' <BR> Last Modified : 09/20/2007</BR>
    ''' <BR> Last Modified : 01/15/2009</BR>
    ''' Find maximum droplet size for crited water_in_oil transitional velocity for the flow layer.
    ''' </summary>
    ''' <param name="dmax">Maximum droplet size (m)</param>
    ''' <param name="Ew">liquid holdup in the flow pattern for wall-all treatment(%)</param>
    ''' <param name="rhoo">oil density (kg/m^3)</param>
    ''' <param name="muo">oil viscosity (pa.s)</param>
    ''' <param name="rhow">water density(kg/m^3)</param>
    ''' <param name="muw">water viscosity (pa.s)</param>
    ''' <param name="Sig">Interfacial tension between water and oil (N/m)</param>
    ''' <param name="beta">Pipe segment inclination (radian)</param>
    ''' <param name="D_">Diameter hydraulic of the pipe (m)</param>
    ''' <returns> Droplet diameter at the critical water-in-oil transitional velocity. (m) </returns>
    Public Function calcDdef(ByVal dmax As Double, ByVal Ew As Double, ByVal rhoo As Double, ByVal muo As Double, ByVal rhow As Double,
                             ByVal muw As Double, ByVal Sig As Double, ByVal Beta As Double, ByVal D_ As Double) As Double

        ' Bisection for the drop size at which the settling Reynolds number times Mo^(1/6)
        ' equals 7, bracketed by 0.01*dmax and 0.2*D_. Ew and Beta are not read.
        Dim g As Double = GRAVACCELERATION
        Dim Mo As Double = g * muo ^ 4 * Math.Abs(rhow - rhoo) / (rhoo ^ 2 * Sig ^ 3)
        Dim d1 As Double = 0.01 * dmax
        Dim d9 As Double = 0.2 * D_

        Dim f1 As Double
        Dim f2 As Double
        Dim d3 As Double

        Do While Math.Abs((d9 - d1) / 2) > 0.00001

            f1 = rhoo * calcSettlingVel2(d1, rhoo, muo, rhow, muw) * d1 / muo * (Mo ^ (1 / 6)) - 7
            d3 = (d1 + d9) / 2
            f2 = rhoo * calcSettlingVel2(d3, rhoo, muo, rhow, muw) * d3 / muo * (Mo ^ (1 / 6)) - 7

            If f1 * f2 < 0 Then
                d9 = d3
            Else
                d1 = d3
            End If
        Loop

        Return d3

    End Function


    ''' <summary>
    ''' <BR> Last Modified : 12/13/2008</BR>
    ''' Find critical water_in_oil phases transitional point.
    ''' </summary>
    ''' <param name="Ews">water superficial fraction</param>
    ''' <param name="IP">oil_water phase invertion fraction</param>
    ''' <param name="rhoo">oil_density (kg/m^3)</param>
    ''' <param name="muo">oil viscosity (pa.s)</param>
    ''' <param name="rhow">water density(kg/m^3)</param>
    ''' <param name="muw">waterr viscosity (pa.s)</param>
    ''' <param name="Sig">oil_water interfacial tension (N/m)</param>
    ''' <param name="Beta">pipe inclination (rad)</param>
    ''' <param name="D_">Diameter of the pipe(m)</param>
    ''' <param name="Epr">Pipe roughness</param>
    ''' <returns>Critical mixture velocity at which oil_in_water phases from and completely dispersed to water_in_oil pattern</returns>
    Public Function calcCritMixVelDropSize(ByVal Ews As Double, ByVal IP As Double, ByVal rhoo As Double,
                                       ByVal muo As Double, ByVal rhow As Double, ByVal muw As Double, ByVal Sig As Double,
                                       ByVal Beta As Double, ByVal D_ As Double, ByVal Epr As Double) As Double

        ' Bisection for the mixture velocity at which dmax shrinks to 0.2*D. The bracket is
        ' max(VT1, VT2) to 5 m/s. Without a crossing the result approaches the lower end.
        Dim g As Double = GRAVACCELERATION

        Dim Mo As Double = g * muo ^ 4 * Math.Abs(rhow - rhoo) / (rhoo ^ 2 * Sig ^ 3)

        Dim VT1 As Double 'Assume water_in_oil_complete dispersed phases starts collapsing
        Dim VT2 As Double

        VT1 = 0.67 / Math.Sqrt(rhoo / Math.Abs(rhow - rhoo) / g / D_) 'Equation 11_14
        'Solve for flowrate to make sure no need to be coected no matter what velocity distribution is assumed
        VT2 = 2100 / (rhoo * (1 - Ews) + rhow * Ews) / D_ * calcMixViscosity(Ews, muo)

        If VT1 < VT2 Then
            VT1 = VT2
        End If
        'Solve for Um
        Dim v9 As Double = 5 'Assume maximum drop size is zero at rho_w/rho_0*lamda_w*pow(Mo,1.0/6.0)=7
        Dim v1 As Double = VT1
        'calcWaterHoldup function is not based on transitional Reynolds number.

        Dim Ew1 As Double
        Dim dmax1 As Double

        Dim Ew2 As Double
        Dim dmax2 As Double
        Dim v3 As Double

        Do While Math.Abs((v9 - v1) / 2) > 0.001

            Ew1 = calcWaterHoldup(v9, Ews, IP, rhoo, muo, rhow, muw)

            dmax1 = calcMaxDropSize(Sig, rhoo, muo, rhow, muw, calcMeanEnergyDis(v9, Ew1, rhoo, muo, rhow, D_, Epr), Ew1) - 0.2 * D_ ' oil_in_water criterion


            v3 = (v1 + v9) / 2

            Ew2 = calcWaterHoldup(v3, Ews, IP, rhoo, muo, rhow, muw)

            dmax2 = calcMaxDropSize(Sig, rhoo, muo, rhow, muw, calcMeanEnergyDis(v3, Ew2, rhoo, muo, rhow, D_, Epr), Ew2) - 0.2 * D_ ' oil_in_water criterion


            If dmax1 * dmax2 < 0 Then
                v1 = v3
            Else
                v9 = v3
            End If
        Loop

        calcCritMixVelDropSize = v3
    End Function

    ''' <summary>
    ''' <BR> Adapted From  : Obtained from Zha 2006 </BR>
    ''' <BR> Last Modified : 01/15/2009</BR>
    ''' Solve for critical water_in_oil transitional velocity in 
    ''' water_in_oil oil_in_water_semi_dispersed flow pattern
    ''' <BR><BR> This funciton was refactored on 12/20/2007, original name: GvtW.
    ''' </summary>
    ''' <param name="Ews">water superficial fraction</param>
    ''' <param name="IP">oil_water phase invertion fraction</param>
    ''' <returns> Um (m/s), Critical mixture velocity at which oil_in_water phases from and completely dispersed to water_in_oil pattern</returns>
    Public Function calcCritMixVel_WiO(ByVal Ews As Double, ByVal IP As Double) As Double

        ' A contact angle above 90 degrees selects the lift-based velocity. Otherwise the
        ' larger of the deformation and turbulent velocities is used; the deformation velocity
        ' only applies below the churn inclination, and the result is floored at the drop-size
        ' velocity. The final Max keeps the result at or above both the drop-size and
        ' concentration velocities.
        Dim g As Double = GRAVACCELERATION
        Dim D_ As Double = getParameter(SECTION_DIAMETER).getDoubleValue
        Dim Epr As Double = getParameter(PIPE_ROUGHNESS).getDoubleValue
        Dim Beta As Double = getParameter(SECTION_INCLINATION).getDoubleValue * Math.PI / 180
        Dim Theta As Double = getParameter(CONTACT_ANGLE).getDoubleValue * Math.PI / 180
        Dim rhoo As Double = getParameter(OIL_DENSITY).getDoubleValue
        Dim muo As Double = getParameter(OIL_VISCOSITY).getDoubleValue
        Dim rhow As Double = getParameter(WATER_DENSITY).getDoubleValue
        Dim muw As Double = getParameter(WATER_VISCOSITY).getDoubleValue
        Dim Sig As Double = getParameter(OIL_WATER_INTERFACIAL_TENSION).getDoubleValue
        Dim VT1, VT2, VT3, VT4, VT6, VT7, VTDEF As Double


        VT6 = calcCritMixVelDropSize(Ews, IP, rhoo, muo, rhow, muw, Sig, Beta, D_, Epr)
        VT7 = calcCritMixVelConc(Ews, IP, rhoo, muo, rhow, muw, Sig, Beta, D_, Epr)

        VT3 = Math.Max(VT7, VT6)

        'Calculate transitional velocity in two_layer momentum phases
        If Theta > Math.PI / 2 Then
            VT4 = calcCritMixVelLift(Ews, IP, rhoo, muo, rhow, muw, Sig, Beta, D_, Epr, Theta)
            VTDEF = VT4
        Else
            VT2 = calcCritMixVelTurbulent(Ews, IP, rhoo, muo, rhow, muw, Sig, Beta, D_, Epr)
            'relatively low watercut

            'calculate transitional velocity in dispersed model
            If Math.Abs(Beta) < inclinationStratifiedChurn * Math.PI / 180 Then

                VT1 = calcCritMixVelDef(Ews, IP, rhoo, muo, rhow, muw, Sig, Beta, D_, Epr)

                If VT1 > VT2 Then
                    VTDEF = VT1
                Else
                    VTDEF = VT2
                End If
            Else
                VTDEF = (VT2)
            End If
            'calculate dmax >0.1*D_
            If VTDEF < VT6 Then
                VTDEF = VT6
            End If
        End If

        calcCritMixVel_WiO = Math.Max(VT3, VTDEF)

    End Function

    ''' <summary>
    ''' Calculate Critical mixture velocity at which oil_in_water phases from and completely dispersed to water_in_oil_semi_dispersed pattern
    ''' </summary>
    ''' <param name="Ews">water superficial fraction</param>
    ''' <param name="IP">oil_water phase invertion fraction</param>
    ''' <returns> Um (m/s), Critical mixture velocity at which oil_in_water phases from and completely dispersed to water_in_oil pattern</returns>
    Public Function calcCritMixVel_WiOSemi(ByVal Ews As Double, ByVal IP As Double) As Double

        Dim g As Double = GRAVACCELERATION
        Dim D_ As Double = getParameter(SECTION_DIAMETER).getDoubleValue
        Dim Epr As Double = getParameter(PIPE_ROUGHNESS).getDoubleValue
        Dim Beta As Double = getParameter(SECTION_INCLINATION).getDoubleValue * Math.PI / 180
        Dim rhoo As Double = getParameter(OIL_DENSITY).getDoubleValue
        Dim muo As Double = getParameter(OIL_VISCOSITY).getDoubleValue
        Dim rhow As Double = getParameter(WATER_DENSITY).getDoubleValue
        Dim muw As Double = getParameter(WATER_VISCOSITY).getDoubleValue
        Dim Sig As Double = getParameter(OIL_WATER_INTERFACIAL_TENSION).getDoubleValue
        Dim VT6, VT7 As Double

        VT6 = calcCritMixVelDropSize(Ews, IP, rhoo, muo, rhow, muw, Sig, Beta, D_, Epr)
        VT7 = calcCritMixVelConc(Ews, IP, rhoo, muo, rhow, muw, Sig, Beta, D_, Epr)
        calcCritMixVel_WiOSemi = Math.Max(VT7, VT6)

    End Function

    ''' <summary>
    ''' Calculate Critical mixture velocity for the oil_in_water side, with the roles of oil and water exchanged.
    ''' </summary>
    ''' <param name="Ews">water superficial fraction</param>
    ''' <param name="IP">oil_water phase invertion fraction</param>
    ''' <returns> Um (m/s), Critical mixture velocity</returns>
    Public Function calcCritMixVel_OiW(ByVal Ews As Double, ByVal IP As Double) As Double

        ' The oil-in-water side reuses the water-in-oil functions with the phases swapped:
        ' dispersed fraction 1 - Ews, inversion point 1 - IP, and water properties in the oil
        ' slots. For example, Ews = 0.7 and IP = 0.4 become 0.3 and 0.6.
        Dim g As Double = GRAVACCELERATION
        Dim D_ As Double = getParameter(SECTION_DIAMETER).getDoubleValue
        Dim Epr As Double = getParameter(PIPE_ROUGHNESS).getDoubleValue
        Dim Beta As Double = getParameter(SECTION_INCLINATION).getDoubleValue * Math.PI / 180
        Dim rhoo As Double = getParameter(OIL_DENSITY).getDoubleValue
        Dim muo As Double = getParameter(OIL_VISCOSITY).getDoubleValue
        Dim rhow As Double = getParameter(WATER_DENSITY).getDoubleValue
        Dim muw As Double = getParameter(WATER_VISCOSITY).getDoubleValue
        Dim Sig As Double = getParameter(OIL_WATER_INTERFACIAL_TENSION).getDoubleValue
        Dim Eos As Double = 1 - Ews
        Dim IPo As Double = 1 - IP
        Dim VTDEF, VT3 As Double

        Dim VT6 As Double = calcCritMixVelDropSize(Eos, IPo, rhow, muw, rhoo, muo, Sig, Beta, D_, Epr)
        Dim VT7 As Double = calcCritMixVelConc(Eos, IPo, rhow, muw, rhoo, muo, Sig, Beta, D_, Epr)
        VT3 = Math.Max(VT7, VT6)

        Dim VT2 As Double = calcCritMixVelTurbulent(Eos, IPo, rhow, muw, rhoo, muo, Sig, Beta, D_, Epr)
        If Math.Abs(Beta) < inclinationStratifiedChurn * Math.PI / 180 Then
            Dim VT1 As Double = calcCritMixVelDef(Eos, IPo, rhow, muw, rhoo, muo, Sig, Beta, D_, Epr)
            If VT1 > VT2 Then
                VTDEF = VT1
            Else
                VTDEF = VT2
            End If
        Else
            VTDEF = VT2
        End If

        Return Math.Max(VT3, VTDEF)

    End Function

    ''' <summary>
    ''' Calculate Critical mixture velocity for the oil_in_water_semi_dispersed pattern, with the roles of oil and water exchanged.
    ''' </summary>
    ''' <param name="Ews">water superficial fraction</param>
    ''' <param name="IP">oil_water phase invertion fraction</param>
    ''' <returns> Um (m/s), Critical mixture velocity</returns>
    Public Function calcCritMixVel_OiWSemi(ByVal Ews As Double, ByVal IP As Double) As Double

        ' The same phase swap as calcCritMixVel_OiW, keeping only the drop-size and
        ' concentration bounds.
        Dim g As Double = GRAVACCELERATION
        Dim D_ As Double = getParameter(SECTION_DIAMETER).getDoubleValue
        Dim Epr As Double = getParameter(PIPE_ROUGHNESS).getDoubleValue
        Dim Beta As Double = getParameter(SECTION_INCLINATION).getDoubleValue * Math.PI / 180
        Dim rhoo As Double = getParameter(OIL_DENSITY).getDoubleValue
        Dim muo As Double = getParameter(OIL_VISCOSITY).getDoubleValue
        Dim rhow As Double = getParameter(WATER_DENSITY).getDoubleValue
        Dim muw As Double = getParameter(WATER_VISCOSITY).getDoubleValue
        Dim Sig As Double = getParameter(OIL_WATER_INTERFACIAL_TENSION).getDoubleValue
        Dim Eos As Double = 1 - Ews
        Dim IPo As Double = 1 - IP

        Dim VT6 As Double = calcCritMixVelDropSize(Eos, IPo, rhow, muw, rhoo, muo, Sig, Beta, D_, Epr)
        Dim VT7 As Double = calcCritMixVelConc(Eos, IPo, rhow, muw, rhoo, muo, Sig, Beta, D_, Epr)
        Return Math.Max(VT7, VT6)

    End Function

    ''' <summary>
    ''' Notes on using the Pan (1996) model for water layer thickness calculation:
    ''' Pan's model could have discontinuities in the case of little amount of water in pipe.  In this case, holdup could be high enough to form dispersion, but according to the critirion for no dispersed flow at low flow rate, at a given flow rate, the water layer thickness could be estimated as zero.  Some adjusments to Pan's model remove this discrepancy.
    ''' The criteria to deciede if at a given flow state, there is water layer, or the layer is partially or fully converted are:
    ''' 1-Tulin has disturbance wave model for transitional flow between stratified and none stratified.  In this transition increasing flowrate (or weber number) will change the flow pattern from stratified flow to "Partially" dispersed.  If liquid deposition velocity calculated from droplet transport theory is higher than Tulin's deposition velocity, the flow pattern is "partially" dispersed, otherwise it is "Fully dispersed".
    ''' 2-Pan's pure turbulent validity region sets limitation for the two flow velocities (ratio).  This limitaion also restores the liquid layer thickness.
    ''' 3-In the turbulent inversion model the inversion limitation is expressed in terms of oil turbulent velocity is a minimum, at such minimum velocity inversion can happen at the lowest water cut.  This considered for low water cuts.
    ''' The correction first runs Pan's model with the flow velocities and inversion point, and gets the thickness and Phase distribution (Ew).  
    ''' 1-	If these thickness and the corresponding Ew at the given velocities of flowrate are lower the Tulin's limitations, the "Partially" dispersed corresponds to the existing water layer thickness and Ew.  
    ''' 2-	At high Ew  (lower Uw or high watercut), if the existing thickness and corresponding Ew are related to turbulent transition of Pan's model limitation the layer thickness and Ew are cut to the limit deemed by Pan's hypothesis.
    ''' 3.	In low inclination pipe segments, if oil velocity (or water cut) are lower than limited by the turbulent inversion model, the layer thickness and Ew do not change even if these are critical at the limitation.  This limitation is for low water cut only.
    ''' </summary>
    ''' <param name="Um"></param>
    ''' <param name="Ews"></param>
    ''' <param name="IP"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function calcWaterLayerThickness2(ByVal Um As Double, ByVal Ews As Double, ByVal IP As Double) As Double

        Dim D_ As Double = getParameter(SECTION_DIAMETER).getDoubleValue
        Dim Epr As Double = getParameter(PIPE_ROUGHNESS).getDoubleValue
        Dim Beta As Double = getParameter(SECTION_INCLINATION).getDoubleValue * Math.PI / 180
        Dim rhoo As Double = getParameter(OIL_DENSITY).getDoubleValue
        Dim muo As Double = getParameter(OIL_VISCOSITY).getDoubleValue
        Dim rhow As Double = getParameter(WATER_DENSITY).getDoubleValue
        Dim muw As Double = getParameter(WATER_VISCOSITY).getDoubleValue
        Dim Sig As Double = getParameter(OIL_WATER_INTERFACIAL_TENSION).getDoubleValue
        Dim Ewp As Double = calcWaterHoldup(Um, Ews, IP, rhoo, muo, rhow, muw)
        Dim Cwc As Double = calcWaterConc(Um, Ewp, rhoo, muo, rhow, muw, Sig, Beta, D_, Epr)
        Dim Edis As Double = calcMeanEnergyDis(Um, Ewp, rhoo, muo, rhow, D_, Epr)
        Dim Bo As Double = 3.5
        Dim EpsilonM As Double = 1.75 ^ Bo
        Dim dmax As Double = calcMaxDropSize(Sig, rhoo, muo, rhow, muw, Edis, Ewp)
        Dim dinst As Double
        Dim dplast As Double
        Dim ddef As Double

        Dim uilimit As Double
        Dim dlimit As Double
        dlimit = 0.2 * D_
        uilimit = calcCritMixVelDef(Ews, IP, rhoo, muo, rhow, muw, Sig, Beta, D_, Epr)
        Dim uicri_turb As Double = calcCritMixVelTurbulent(Ews, IP, rhoo, muo, rhow, muw, Sig, Beta, D_, Epr)
        Dim uivd_c As Double = calcCritMixVelDropSize(Ews, IP, rhoo, muo, rhow, muw, Sig, Beta, D_, Epr)
        Dim uicri_Semi As Double = calcCritMixVelConc(Ews, IP, rhoo, muo, rhow, muw, Sig, Beta, D_, Epr)

        'Partial dispersed : weber_number >= crit_weber_number
        If Um > uicri_Semi Then
            If (uicri_turb < Um) And (Um < uilimit) And (Math.Abs(Beta) < inclinationStratifiedChurn * Math.PI / 180) Then
                'the equation in the turbulent inversion model does not require that oil velocity
                'be checked to make sure the flowrate not collapsing.
                'Calculate the max droplet size
                Dim g As Double = GRAVACCELERATION
                Dim Mo As Double = g * muo ^ 4 * Math.Abs(rhow - rhoo) / (rhoo ^ 2 * Sig ^ 3)
                Dim d9 As Double = dplast
                Dim d1 As Double = 0.1 * dplast

                Dim f1 As Double
                Dim f2 As Double
                Dim d3 As Double

                Do While Math.Abs((d9 - d1) / 2) > 0.00001

                    f1 = rhoo * calcSettlingVel2(d1, rhoo, muo, rhow, muw) * d1 / muo * (Mo ^ (1 / 6)) - 7
                    d3 = (d1 + d9) / 2
                    f2 = rhoo * calcSettlingVel2(d3, rhoo, muo, rhow, muw) * d3 / muo * (Mo ^ (1 / 6)) - 7

                    If f1 * f2 < 0 Then
                        d9 = d3
                    ElseIf f1 * f2 > 0 Then
                        d1 = d3
                    ElseIf f1 = 0 Then
                        d1 = d3
                    Else
                        d9 = d3
                    End If
                Loop

                'Perform more research here, eventually
                'this should be equated to the maximum 
                'water droplet diameter that could be 
                'supported by the flowrate.
                'This deposition velocity is the velocity
                'at which droplets begin to settle in the
                'core and begin dropping out of suspension.
                'When found, this velocity leads to the 
                'diameter ( dinst ).
                ddef = d3
                dinst = ddef
            ElseIf (uicri_turb < Um) And (Um < uivd_c) Then
                dinst = dlimit
            Else
                dinst = dplast
            End If

            ' Water held in drops larger than dinst, taken from the
            ' exp(-EpsilonM*(d/dmax)^3.5) size distribution times the holdup. Aa is the
            ' matching cross-section area.
            Dim Ewblimit As Double = Math.Exp(-EpsilonM * (dinst / dmax) ^ Bo) * Ewp 'Saturation
            Dim Aa As Double = Math.PI * D_ ^ 2 / 4 * Ewblimit
            Dim c As Double = 0.00001
            Dim d As Double = CDbl(getParamValue(SECTION_DIAMETER) / 4)
            Dim p1 As Double
            Dim p2 As Double
            Dim p3 As Double
            ' Bisection on height for the circular segment whose area equals Aa, between
            ' 0.00001 and D/4. The result always lies in that range, even when Aa exceeds the
            ' area of a D/4 segment.
            Do While Math.Abs((d - c) / 2) > 0.00001

                p1 = D_ ^ 2 / 4 * (Math.Acos(1 - 2 * d / D_) - (1 - 2 * d / D_) * Math.Sin(Math.Acos(1 - 2 * d / D_))) - Aa
                p3 = (c + d) / 2
                p2 = D_ ^ 2 / 4 * (Math.Acos(1 - 2 * p3 / D_) - (1 - 2 * p3 / D_) * Math.Sin(Math.Acos(1 - 2 * p3 / D_))) - Aa

                If p1 * p2 < 0 Then
                    c = p3
                ElseIf p1 * p2 > 0 Then
                    d = p3
                ElseIf p1 = 0 Then
                    d = p3
                Else
                    c = p3
                End If
            Loop
            Return p3
        Else
            Return calcWaterLayerThickness()
        End If
    End Function

    ''' <summary>
    ''' Calculates the possible phase wetting conditions based on operation conditions.
    ''' <BR> </BR>
    ''' <BR> Adapted From  : Obtained from Zha 2006 </BR>
    ''' </summary>
    ''' <param name="Um">Mixture velocity (m/s)</param>
    ''' <param name="Ews">water superficial fraction</param>
    ''' <param name="IP">oil_water phase invertion fraction</param>
    ''' <param name="rhoo">oil density (kg/m^3)</param>
    ''' <param name="muo">oil viscosity (pa.s)</param>
    ''' <param name="rhow">water density(kg/m^3)</param>
    ''' <param name="muw">waterr viscosity (pa.s)</param>
    ''' <param name="Sig">oil-_water interfacial tension (N/m)</param>
    ''' <param name="D_">Diameter of the pipe (m)</param>
    ''' <param name="Epr">Pipe roughness (m)</param>
    ''' <param name="Beta">pipe inclination (radian)</param>
    ''' <param name="pipeW">Pie wall wettability</param>
    ''' <returns>an array of integers, with phase wetting condition in the index 0, and the mechanism at index 1</returns>
    ''' <remarks></remarks>
    Public Function calcPhaseWetting(ByVal Um As Double, ByVal Ews As Double, ByVal IP As Double, ByVal rhoo As Double, ByVal muo As Double,
                        ByVal rhow As Double, ByVal muw As Double, ByVal Sig As Double, ByVal D As Double, ByVal Epr As Double,
                                    ByVal Beta As Double, ByVal pipeW As Integer) As Integer()

        ' Checks are tried in order and the first match wins, so reordering the ElseIf chain
        ' changes the results. Index 0 is the wetting code: 0 water, 1 moderate water, 2 oil.
        ' Index 1 is the mechanism code read by setPhaseWettingAndMechanism, where 6 falls
        ' into its droplet entrainment branch. A cut at or above IP is always water wetting
        ' with mechanism 5.
        Dim result(1) As Integer

        If Ews < IP Then

            ' Calculate the transitional points for determining the mechanisms of phase wetting
            Dim reMix As Double = Um * D * (rhoo * (1 - Ews) + rhow * Ews) / calcMixViscosity(Ews, muo)
            ' frM = Um*sqrt(rhoo/(|rhow - rhoo|*g*D)). With Um = 1 m/s, rhoo = 850, rhow =
            ' 1000 and D = 0.1 m this is about 2.40. frIP also divides by cos(Beta), so it
            ' grows with inclination.
            Dim frM As Double = Math.Sqrt(rhoo / Math.Abs(rhow - rhoo) / GRAVACCELERATION / D) * Um
            Dim frIP As Double = Math.Sqrt(rhoo / Math.Abs(rhow - rhoo) / GRAVACCELERATION / D / Math.Cos(Beta)) * Um

            'Note that froude number is the only dimensionless
            'value applicable to all two-phase flow
            'calculations in this paper

            Dim AD_water As Double = calcMeanEnergyDis(Um, Ews, rhoo, muo, rhow, D, Epr) 'Equation 11_15

            Dim Dwmax As Double = calcMaxDropSize(Sig, rhoo, muo, rhow, muw, AD_water, Ews) 'Equation 11_14

            Dim ConWThreshold As Double = calcWaterConcSingle(Um, Ews, rhoo, muo, rhow, muw, Sig, Beta, D, Epr) 'Equation 11_17

            Dim ConWcri As Double = Math.Min(calcCritDropSizeGravityBrauner(Um, Ews, rhoo, muo, rhow, muw, Beta, D, Epr), calcCritDropSizeDefBrauner(Sig, rhoo, rhow, Beta))

            ' frM is compared with 1 and frIP with 5/4. Flow below either is treated as water
            ' wetting, through water accumulation or bottom coalescence respectively.
            Dim FrIP_criI As Double = 1 'Equation 11_10
            Dim FrIP_criII As Double = 5 / 4 'Equation 11_12
            Dim ReI_cri As Double = 2100
            Dim Ews_w As Double = 0.055
            'oil wetting but with a lower boundary

            'First check out dispersed flow
            If (frM < FrIP_criI) Then
                result(0) = 0 'water wetting
                result(1) = 0 'water accumulation
            ElseIf (frIP < FrIP_criII) Then
                result(0) = 0
                result(1) = 1 'bottom coalescence
            ElseIf (reMix < ReI_cri) Then
                result(0) = 0
                result(1) = 2 'laminar flow
            ElseIf (Dwmax > 0.1 * D) Then
                'Droplet entrainment detected
                'If the threshold concentration is still not met
                'then no moderate wetting phenomenon occurs
                'even after the little portion 
                'due to high value of water holdup
                If (Math.Abs(Beta) > 85 / 180 * Math.PI) Then
                    result(0) = 1 'moderate water wetting
                Else
                    result(0) = 0
                End If
                result(1) = 3
            ElseIf (ConWThreshold >= IP) Then
                If (Math.Abs(Beta) > 85 / 180 * Math.PI) Then
                    result(0) = 1
                Else
                    result(0) = 0
                End If
                result(1) = 1
            ElseIf pipeW = 0 Then 'we assume all phases will negatively wetting the pipe wall surface
                ' VB And binds tighter than Or. The test reads: cut at or above Ews_w, or
                ' (largest drop at least the critical size and inclination at most 85
                ' degrees). A cut of 5.5% or more therefore always gives moderate wetting
                ' here.
                If Ews >= Ews_w Or Dwmax >= ConWcri And Math.Abs(Beta) <= 85 / 180 * Math.PI Then  'if true, droplet deposition is dominant which implies negatively wetting the pipe surface
                    result(0) = 1
                    result(1) = 4 'droplet deposition
                Else
                    result(0) = 2 'oil wetting
                    result(1) = 6
                End If
            Else
                result(0) = 2
                result(1) = 6
            End If
        Else
            ' Water is the continuous phase
            result(0) = 0
            result(1) = 5 'water continuous
        End If
        Return result
    End Function

    ''' <summary>
    ''' Finds the mixture velocity at which the phase wetting changes from water wetting.
    ''' </summary>
    Public Function calcCritWWVel(ByVal Ews As Double, ByVal IP As Double, ByVal rhoo As Double, ByVal muo As Double,
                        ByVal rhow As Double, ByVal muw As Double, ByVal Sig As Double, ByVal D As Double, ByVal Epr As Double,
                                    ByVal Beta As Double, ByVal pipeW As Integer) As Double
        ' The coarse scan steps Um up by 0.1 from 0.01 until wetting leaves water wetting,
        ' then steps back one coarse step. The fine scan then steps by 0.01 and returns the
        ' first Um that is not water wetting. Each scan throws after 200 steps, which limits
        ' the coarse scan to about 20 m/s. At a cut at or above IP, 1e6 stands for a velocity
        ' that is never reached, because calcPhaseWetting always returns water wetting there.
        Dim Um As Double
        If Ews < IP Then
            Dim UmStart As Double = 0.01
            Dim coarseStep As Double = 0.1
            Dim fineStep As Double = 0.01
            Um = UmStart
            Dim wetting As Integer = 0
            Dim phaseW() As Integer
            Dim iter As Integer = 0
            Do While wetting = 0
                iter += 1
                If iter > 200 Then
                    Throw New Exception("Excessive iteration in calculating critical water-wetting velocity.")
                End If
                phaseW = calcPhaseWetting(Um, Ews, IP, rhoo, muo, rhow, muw, Sig, D, Epr, Beta, pipeW)
                If phaseW(0) = 0 Then
                    Um += coarseStep
                Else
                    Um -= coarseStep
                End If
                wetting = phaseW(0)
            Loop
            wetting = 0
            iter = 0
            Do While wetting = 0
                iter += 1
                If iter > 200 Then
                    Throw New Exception("Excessive iteration in calculating critical water-wetting velocity.")
                End If
                phaseW = calcPhaseWetting(Um, Ews, IP, rhoo, muo, rhow, muw, Sig, D, Epr, Beta, pipeW)
                If phaseW(0) = 0 Then
                    Um += fineStep
                End If
                wetting = phaseW(0)
            Loop
        Else
            Um = 1000000.0
        End If
        Return Um
    End Function

    ''' <summary>
    ''' If the parameter of pipe wettability is "Unknown", then we will need to presume that at the given flow patterns, both negative and positive 
    ''' wetting is possible.  In this case there will be another parameter type, "Range Parameter", which will be a variable parameter along a given
    ''' range defined by lower and upper bounds.  In this case, we can create two "state" point, one has all the values at their lower bounds, and 
    ''' all variable parameters including the "Range Parameter" be at their lower bounds, the second state point will be the same but all variable 
    ''' parameters to be set at there upper bounds.  We can calculate the phase wetting state at the two points, and based on the ranking defined
    ''' below, we can state the phase wetting condition that is applicapble to all the internal states given the variable range.
    ''' </summary>
    ''' <param name="params"></param>
    ''' <param name="u"></param>
    ''' <param name="l"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function calcPhaseWettingRange(ByVal params As List(Of String), ByVal u As List(Of Double), ByVal l As List(Of Double)) As Integer
        ' Evaluates wetting at the all-upper and all-lower states and combines them into the
        ' codes listed below. u and l must follow the index order built in getPlotSeries.
        Dim phaseWsu As Integer = calcPhaseWetting(u(0), u(1), u(2), u(3), u(4), u(5), u(6), u(7), u(8), u(9), u(10), CInt(u(11)))(0)
        Dim phaseWsl As Integer = calcPhaseWetting(l(0), l(1), l(2), l(3), l(4), l(5), l(6), l(7), l(8), l(9), l(10), CInt(l(11)))(0)
        If (phaseWsu = 0 And phaseWsl = 0) Then
            Return 0
        ElseIf (phaseWsu = 1 And phaseWsl = 1) Then
            Return 1
        ElseIf (phaseWsu = 2 And phaseWsl = 2) Then
            Return 2
        ElseIf (phaseWsu = 0 And phaseWsl = 1) Or (phaseWsu = 1 And phaseWsl = 0) Then
            Return 3
        ElseIf (phaseWsu = 1 And phaseWsl = 2) Or (phaseWsu = 2 And phaseWsl = 1) Then
            Return 4
        ElseIf (phaseWsu = 0 And phaseWsl = 2) Or (phaseWsu = 2 And phaseWsl = 0) Then
            Return 5
        Else
            Return 6
        End If

        'return 0 -- water wetting 
        'return 1 -- water wetting but with a moderate film thickness 
        'return 2 -- oil wetting
        'return 3 -- in transition from water wetting to moderate oil wetting 
        'return 4 -- in transition from moderate oil wetting to oil wetting
        'return 5 -- in transition from water wetting to oil wetting
        'return 6 -- do not exists 
    End Function


    ''' <summary>
    ''' Determines the flow pattern code (see getFlowPatternLabel) from the operating conditions.
    ''' </summary>
    Public Function calcFlowPattern(ByVal Um As Double, ByVal Ews As Double, ByVal IP As Double, ByVal rhoo As Double, ByVal muo As Double,
                        ByVal rhow As Double, ByVal muw As Double, ByVal Sig As Double, ByVal D As Double, ByVal Epr As Double,
                                    ByVal Beta As Double, ByVal pipeW As Integer) As Integer
        ' Returns the codes mapped by getFlowPatternLabel. The stratified test comes first and
        ' needs frIP <= 5/4 and an inclination under 45 degrees. After that the cut against IP
        ' decides which phase is continuous. The drop-size threshold here is 0.2*D, while
        ' calcPhaseWetting uses 0.1*D.
        Dim result As Integer

        ' Calculate the transitional points for determining the mechanisms of phase wetting
        Dim reMixw As Double = Um * D * (rhoo * (1 - Ews) + rhow * Ews) / calcMixViscosity(Ews, muo)
        ' On the water-continuous side, the effective viscosity treats oil fraction 1 - Ews as
        ' dispersed in water.
        Dim reMixok As Double = Um * D * (rhoo * (1 - Ews) + rhow * Ews) / calcMixViscosity(1 - Ews, muw)
        Dim frIP As Double = Math.Sqrt(rhoo / Math.Abs(rhow - rhoo) / GRAVACCELERATION / D / Math.Cos(Beta)) * Um

        Dim AD_water As Double = calcMeanEnergyDis(Um, Ews, rhoo, muo, rhow, D, Epr) 'Equation 11_15

        Dim Dwmax As Double = calcMaxDropSize(Sig, rhoo, muo, rhow, muw, AD_water, Ews) 'Equation 11_14

        Dim ConWThreshold As Double = calcWaterConcSingle(Um, Ews, rhoo, muo, rhow, muw, Sig, Beta, D, Epr) 'Equation 11_17

        Dim ConWcri As Double = Math.Min(calcCritDropSizeGravityBrauner(Um, Ews, rhoo, muo, rhow, muw, Beta, D, Epr), calcCritDropSizeDefBrauner(Sig, rhoo, rhow, Beta))

        Dim AD_oil As Double = calcMeanEnergyDis(Um, (1 - Ews), rhow, muw, rhoo, D, Epr) ' Equation 11_15

        Dim Dwmax_ko As Double = calcMaxDropSize(Sig, rhow, muw, rhoo, muo, AD_oil, (1 - Ews)) ' Equation 11_14

        Dim ConOThreshold As Double = calcWaterConcSingle(Um, (1 - Ews), rhow, muw, rhoo, muo, Sig, Beta, D, Epr) 'Equation 11_17

        Dim ConWcrio As Double = Math.Min(calcCritDropSizeGravityBrauner(Um, (1 - Ews), rhow, muw, rhoo, muo, Beta, D, Epr), calcCritDropSizeDefBrauner(Sig, rhow, rhoo, Beta))

        Dim FrIP_criI As Double = 5 / 4

        Dim ReI_cri As Double = 2100

        'First check out dispersed flow
        If (frIP <= FrIP_criI) And (Math.Abs(Beta) < Math.PI / 4) Then
            result = 0 'stratified
        ElseIf Ews < IP Then
            'dispersed flow detected
            If (reMixw < ReI_cri) Or (Dwmax > 0.2 * D) Or (ConWThreshold >= IP) Then
                If (Math.Abs(Beta) > 85 / 180 * Math.PI) Then
                    result = 5 'water in oil churn, exists 85~90 degree
                Else
                    result = 1 'water in oil semi dispersed
                End If
            Else
                If pipeW = 0 Then
                    If (Dwmax < ConWcri) Or (Math.Abs(Beta) > 85 / 180 * Math.PI) Then
                        result = 2 'water in oil dispersed
                    Else
                        result = 1
                    End If
                Else
                    result = 2
                End If
            End If
        Else
            'dispersed flow detected
            If (reMixok < ReI_cri) Or (Dwmax_ko > 0.2 * D) Or (ConOThreshold >= 1 - IP) Then
                If (Math.Abs(Beta) > 85 / 180 * Math.PI) Then 'Exists for 85~90 degree.
                    result = 6 'oil in water churn
                Else
                    result = 3 'oil in water semi dispersed
                End If
            Else
                If (Dwmax_ko < ConWcrio) Or (Math.Abs(Beta) > 85 / 180 * Math.PI) Then
                    result = 4 'oil in water dispersed
                Else
                    result = 3
                End If
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Any wetting code other than 0 or 1 maps to oil wetting. Any mechanism code outside 0 to
    ''' 5, including the 6 from calcPhaseWetting, maps to droplet entrainment. The array needs
    ''' at least two entries.
    ''' </summary>
    Protected Sub setPhaseWettingAndMechanism(ByVal phaseW() As Integer)
        If phaseW(0) = 0 Then
            getParameter(WETTING_PHASE).setValue(PHASE_WETTING_WATERWETTING, True, True, False, False)
        ElseIf phaseW(0) = 1 Then
            getParameter(WETTING_PHASE).setValue(PHASE_WETTING_MODERATE_WATERWETTING, True, True, False, False)
        Else
            getParameter(WETTING_PHASE).setValue(PHASE_WETTING_OILWETTING, True, True, False, False)
        End If

        If phaseW(1) = 0 Then
            getParameter(PHASE_WETTING_MECHANISM).setValue(PW_MECHANISM_WATER_ACCUMULATION, True, True, False, False)
        ElseIf phaseW(1) = 1 Then
            getParameter(PHASE_WETTING_MECHANISM).setValue(PW_MECHANISM_BOTTOM_COALESCENCE, True, True, False, False)
        ElseIf phaseW(1) = 2 Then
            getParameter(PHASE_WETTING_MECHANISM).setValue(PW_MECHANISM_LAMINAR_FLOW, True, True, False, False)
        ElseIf phaseW(1) = 3 Then
            getParameter(PHASE_WETTING_MECHANISM).setValue(PW_MECHANISM_DROPLET_SCALE, True, True, False, False)
        ElseIf phaseW(1) = 4 Then
            getParameter(PHASE_WETTING_MECHANISM).setValue(PW_MECHANISM_DROPLET_DEPOSITION, True, True, False, False)
        ElseIf phaseW(1) = 5 Then
            getParameter(PHASE_WETTING_MECHANISM).setValue(PW_MECHANISM_WATER_CONTINUOUS, True, True, False, False)
        Else
            getParameter(PHASE_WETTING_MECHANISM).setValue(PW_MECHANISM_DROPLET_ENTRAINMENT, True, True, False, False)
        End If
    End Sub

    ''' <summary>
    ''' Codes outside 0 to 5 fall through to oil-in-water churn.
    ''' </summary>
    Protected Function getFlowPatternLabel(ByVal flowP As Integer) As String
        If flowP = 0 Then
            Return FLOW_PATTERN_STRATIFIED
        ElseIf flowP = 1 Then
            Return FLOW_PATTERN_WATER_IN_OIL_SEMI_DISPERSED
        ElseIf flowP = 2 Then
            Return FLOW_PATTERN_WATER_IN_OIL_DISPERSED
        ElseIf flowP = 3 Then
            Return FLOW_PATTERN_OIL_IN_WATER_SEMI_DISPERSED
        ElseIf flowP = 4 Then
            Return FLOW_PATTERN_OIL_IN_WATER_DISPERSED
        ElseIf flowP = 5 Then
            Return FLOW_PATTERN_WATER_IN_OIL_CHURN
        Else
            Return FLOW_PATTERN_OIL_IN_WATER_CHURN
        End If
    End Function

    ''' <summary>
    ''' Stratified flow solves the layer height and runs llMomentum, which also refreshes
    ''' DPtotal_stratified for calculating. Other patterns use a homogeneous mixture: oil is
    ''' continuous when the cut is at or below IP, otherwise water, with 1/2*rhom*f*um^2. This
    ''' reads WATER_CUT and MIXTURE_VELOCITY straight from the parameters, not through the
    ''' input-type getters.
    ''' </summary>
    Public Function calcWSSfromFlowPattern(ByVal flowpattern As String) As Double
        Dim defTauW As Double
        If flowpattern = FLOW_PATTERN_STRATIFIED Then

            Dim hW As Double = calcWaterLayerThickness()
            llMomentum(hW)
            defTauW = TauW

        Else

            Dim deltaIP As Double = getParameter(OIL_WATER_INVERSION_POINT).getDoubleValue
            Dim wc As Double = getParameter(WATER_CUT).getDoubleValue
            Dim um As Double = getParameter(MIXTURE_VELOCITY).getDoubleValue
            Dim rhoo As Double = getParameter(OIL_DENSITY).getDoubleValue
            Dim rhow As Double = getParameter(WATER_DENSITY).getDoubleValue
            Dim rhom As Double = rhoo * (1 - wc) + rhow * wc
            Dim D_ As Double = getParameter(SECTION_DIAMETER).getDoubleValue
            Dim Rm As Double
            If wc <= deltaIP Then
                Dim muo As Double = getParameter(OIL_VISCOSITY).getDoubleValue
                Rm = um * D_ * rhom / calcMixViscosity(wc, muo)
            Else
                Dim muw As Double = getParameter(WATER_VISCOSITY).getDoubleValue
                Rm = um * D_ * rhom / calcMixViscosity(1 - wc, muw)
            End If

            defTauW = 0.5 * rhom * MyBase.calcFrictionFactor(Rm) * um ^ 2
        End If

        Return defTauW
    End Function


    ''' <summary>
    ''' Returns {velocity, wall shear}: water layer velocity and shear for stratified flow,
    ''' otherwise mixture velocity and homogeneous shear.
    ''' </summary>
    Public Function calcFlowCharfromFlowPattern(ByVal flowpattern As String) As Double()
        Dim defFlChar(1) As Double
        If flowpattern = FLOW_PATTERN_STRATIFIED Then
            Dim hW As Double = calcWaterLayerThickness()
            llMomentum(hW)
            defFlChar(0) = UW
            defFlChar(1) = TauW
        Else

            Dim deltaIP As Double = getParameter(OIL_WATER_INVERSION_POINT).getDoubleValue
            Dim wc As Double = getParameter(WATER_CUT).getDoubleValue
            Dim um As Double = getParameter(MIXTURE_VELOCITY).getDoubleValue
            Dim rhoo As Double = getParameter(OIL_DENSITY).getDoubleValue
            Dim rhow As Double = getParameter(WATER_DENSITY).getDoubleValue
            Dim rhom As Double = rhoo * (1 - wc) + rhow * wc
            Dim D_ As Double = getParameter(SECTION_DIAMETER).getDoubleValue
            Dim Rm As Double

            If wc <= deltaIP Then
                Dim muo As Double = getParameter(OIL_VISCOSITY).getDoubleValue
                Rm = um * D_ * rhom / calcMixViscosity(wc, muo)
            Else
                Dim muw As Double = getParameter(WATER_VISCOSITY).getDoubleValue
                Rm = um * D_ * rhom / calcMixViscosity(1 - wc, muw)
            End If

            defFlChar(0) = um
            defFlChar(1) = 0.5 * rhom * MyBase.calcFrictionFactor(Rm) * um ^ 2
        End If

        Return defFlChar
    End Function

#End Region

#End Region

#Region "Calculation Function"
    ''' <summary>
    ''' Hard limits: a water fraction under 0.05% or a total superficial velocity over 100 m/s
    ''' throws. For example, usv = 0.0004 with uso = 1 gives 0.0004 and throws. The 100 m/s cap
    ''' equals SolverUmUpbound, the top of the mixture-velocity bisections.
    ''' </summary>
    Public Overrides Sub autoCalculate()
        MyBase.autoCalculate()
        Dim usv As Double = getParameter(SUPERFICIAL_WATER_VELOCITY).getDoubleValue
        Dim uso As Double = getParameter(SUPERFICIAL_OIL_VELOCITY).getDoubleValue

        If usv / (usv + uso) < 0.0005 Then
            Throw New OutOfHardLimitsException("Superficial water velocity or superficial oil velocity may be too low.")
        End If

        If usv + uso > 100 Then
            Throw New OutOfHardLimitsException("Superficial water velocity or superficial oil velocity may be too high.")
        End If
    End Sub

    ''' <summary>
    ''' Calculations in this function are dependent on the order.
    ''' </summary>
    ''' 
    Public Overrides Sub calculating()
        ' The steps here depend on their order. The inversion point is refreshed first,
        ' because everything below reads it. Phase wetting is set before the flow pattern. The
        ' wall shear is computed before the pressure gradient, because the stratified pressure
        ' gradient is the DPtotal_stratified value that llMomentum leaves behind inside
        ' calcWSSfromFlowPattern.
        Me.checkOilWaterDensity()

        MyBase.calculating()
        System.Diagnostics.Trace.WriteLine("Calculation of oil-water flow started.", TraceEventType.Start.ToString)

        Dim regoption As Integer = getParameter("Inversion Point Input").getIntegerValue


        ' if regime map is calculated
        If regoption = 1 Then
            ' Option 1 means the inversion point is calculated, matching
            ' setLogicOfInversionPoint, which then marks it as an output.
            getParameter(OIL_WATER_INVERSION_POINT).setValue(calcPhaseInversion, True, True, False, False)
        End If

        Dim IP As Double = getParameter(OIL_WATER_INVERSION_POINT).getDoubleValue
        Dim rhoo As Double = getParameter(OIL_DENSITY).getDoubleValue
        Dim muo As Double = getParameter(OIL_VISCOSITY).getDoubleValue
        Dim rhow As Double = getParameter(WATER_DENSITY).getDoubleValue
        Dim muw As Double = getParameter(WATER_VISCOSITY).getDoubleValue
        Dim Sig As Double = getParameter(OIL_WATER_INTERFACIAL_TENSION).getDoubleValue
        Dim pipeW As Integer = getParameter("Internal Pipe Wettability").getIntegerValue
        Dim D As Double = getParameter(SECTION_DIAMETER).getDoubleValue
        Dim Beta As Double = getParameter(SECTION_INCLINATION).getDoubleValue * Math.PI / 180
        Dim Epr As Double = getParameter(PIPE_ROUGHNESS).getDoubleValue
        Dim Um As Double = getParameter(MIXTURE_VELOCITY).getDoubleValue
        Dim Ews As Double = getParameter(WATER_CUT).getDoubleValue

        'Determine Phase Wetting Mechanism and calculate Flow pattern
        Dim phaseW() As Integer = calcPhaseWetting(Um, Ews, IP, rhoo, muo, rhow, muw, Sig, D, Epr, Beta, pipeW)
        setPhaseWettingAndMechanism(phaseW)
        Dim iFP As Integer = calcFlowPattern(Um, Ews, IP, rhoo, muo, rhow, muw, Sig, D, Epr, Beta, pipeW)
        getParameter(FLOW_PATTERN).setValue(getFlowPatternLabel(iFP), True, True, False, False)
        '----------------------------------------------------------
        'Calculate WSS regardless of flow pattern.
        'Calculate Pressure Drop with the selected index.
        '-------------------------------------------------

        Dim flowPat As String = getParameter(FLOW_PATTERN).getStringValue
        TauW = calcWSSfromFlowPattern(flowPat)
        getParameter(WSS_IN_WATER_LAYER).setValue(TauW, True, True, False, False)

        ' For stratified flow this reads DPtotal_stratified from the llMomentum call made by
        ' calcWSSfromFlowPattern just above. Moving this block above that call would report
        ' the value from an earlier solve.
        If flowPat = FLOW_PATTERN_STRATIFIED Then
            getParameter(PRESSURE_GRADIENT).setValue(DPtotal_stratified, True, True, False, False)
        Else
            Dim PressureDrop As Double = calcPressureDrop2(Um, Ews, IP, rhoo, muo, rhow, muw, Beta)
            getParameter(PRESSURE_GRADIENT).setValue(PressureDrop, True, True, False, False)
        End If

        ' Same definitions as reMix and frM in calcPhaseWetting, so the reported numbers match
        ' the ones that drove the classification.
        Dim [Rem] As Double = Um * D * (rhoo * (1 - Ews) + rhow * Ews) / calcMixViscosity(Ews, muo)
        getParameter(OIL_WATER_REYNOLDS_NUMBER).setValue([Rem], True, True, False, False)
        Dim Frem As Double = Math.Sqrt(rhoo / Math.Abs(rhow - rhoo) / GRAVACCELERATION / D) * Um
        getParameter(OIL_WATER_FROUDE_NUMBER).setValue(Frem, True, True, False, False)


        Dim AD_water As Double = calcMeanEnergyDis(Um, Ews, rhoo, muo, rhow, D, Epr) 'Equation 11_15
        Dim Dwmax As Double = calcMaxDropSize(Sig, rhoo, muo, rhow, muw, AD_water, Ews) 'Equation 11_14
        'Water concentration at the bottom of the pipe
        Dim ConW As Double
        ' The bottom concentration is only computed for oil wetting; any water-wetting result
        ' reports full water, 1.
        If getParameter(WETTING_PHASE).getStringValue = PHASE_WETTING_OILWETTING Then
            ConW = calcWaterConcSingle(Um, Ews, rhoo, muo, rhow, muw, Sig, Beta, D, Epr)
        Else
            ConW = 1
        End If
        getParameter(WATER_CONCENTRATION_BOTTOM).setValue(ConW, True, True, False, False)
        '-------------
        calFlowCharacteristic()
        ' check if the test is done and turn on other 
        ' output as well as invisible output
        afterCalculation()
        Dim aTextBuffer As String = String.Format(Messages.TRACE_MODEL_CALCULATION_DONE, DisplayName)
        System.Diagnostics.Trace.WriteLine(aTextBuffer, TraceEventType.Stop.ToString)
        System.Diagnostics.Trace.WriteLine(aTextBuffer, TraceEventType.Information.ToString)
    End Sub

    Public Overrides Sub afterCalculation()
        MyBase.afterCalculation()
    End Sub
#End Region

#Region "Listeners"
    ''' <summary>
    ''' A change to any of the four velocity inputs resyncs the dependent pair according to
    ''' VELOCITY_INPUT_TYPE.
    ''' </summary>
    Public Overloads Sub onParamValueChanged(ByRef sender As AbstractParameter) Implements ParameterValueChangeListener.onParamValueChanged
        If sender.ParamName = WATER_CUT Or sender.ParamName = MIXTURE_VELOCITY _
     Or sender.ParamName = SUPERFICIAL_OIL_VELOCITY Or sender.ParamName = SUPERFICIAL_WATER_VELOCITY Then


            syncVelocityRelateParameters()
        End If

    End Sub

    Public Sub markOutOfSoftLimits(ByVal resultOfCheck As String) Implements ParameterValueChangeListener.markOutOfSoftLimits

    End Sub
#End Region

    ''' <summary>
    ''' Attaches the clone to the given parent, or to this model's case when parent is Nothing.
    ''' </summary>
    Public Overrides Function newClone(ByRef parent As edu.obrelia.zalbemex.modeling.basemodel.AbstractModel) As edu.obrelia.zalbemex.modeling.basemodel.AbstractModel
        Dim obj As New OilWaterWWPRCI
        If parent Is Nothing Then
            obj.setCorrosionCase(getCorrosionCase)
        Else
            obj.setCorrosionCase(parent)
        End If

        Return obj
    End Function

    Public Overrides Function getDescId() As String
        Return NameList.OIL_WATER_FLOW_DESC_PRCI
    End Function

    ''' <summary>
    ''' Solver callback. The result argument is the trial water layer height; p and inputName
    ''' are not read. Each call overwrites the llMomentum fields, so after a solve they hold the
    ''' last trial's values. This is why calcWSSfromFlowPattern calls llMomentum again with the
    ''' solved height.
    ''' </summary>
    Public Overridable Function getFunctionValue(ByVal result As Double, ByVal p() As Double, ByVal inputName As String) As Double _
        Implements Solvable.getFunctionValue
        Dim hW As Double = result
        llMomentum(hW)
        Return funcF
    End Function

End Class
