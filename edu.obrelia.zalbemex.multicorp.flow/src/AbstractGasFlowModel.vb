' Gas-phase flow model base that turns the case's gas flow rate, temperature, total pressure and
' current section area into an in-situ gas velocity, and turns a per-metre pressure-drop parameter
' into a pressure change over the section's step length in bar. Both pressure-drop routines read
' the current section from the shared case and cast it to PipeSection, so a case whose current
' section is another type throws at the cast. The older routine instead derives the per-metre
' gradient itself from stratified layer geometry, a blended friction factor and an elevation term.
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.util.units
Imports edu.obrelia.zalbemex.multicorp.linetopography
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.modeling.param

<Serializable>
Public MustInherit Class AbstractGasFlowModel
    Inherits FlowModel

    Protected Sub New()
        MyBase.New()
    End Sub

    Protected Sub New(ByVal cc As AbstractCase)
        MyBase.New(cc)
    End Sub


    ''' <summary>
    ''' Returns True so callers treat gas models as log-scaled, whereas the liquid base class
    ''' returns False.
    ''' </summary>
    Public Overrides Function IsLogScale() As Boolean
        Return True
    End Function

    ''' <returns>vel in m/s</returns>
    Public Function calcGasVelocity() As Double
        Dim flowRate As Double = getParameter(NameList.GAS_FLOW_RATE).getDoubleValue() 'MMSCFD
        Dim tTempParam As Parameter = mCorrosionCase.getParameter(NameList.TEMPERATURE)
        Dim temp = tTempParam.getModelValue(Unit.KELVIN, False)

        Dim sectionArea As Double = mCorrosionCase.getCurrentSection().calculateArea()

        Dim press As Double = mCorrosionCase.getParameter(NameList.TOTAL_PRESSURE).getDoubleValue()
        ' The rate per minute (times 1e6, divided by 1440) is scaled from the 1.01325 and 298.15 K
        ' reference to the case temperature in kelvin and the total pressure, which must share the
        ' unit of 1.01325. It is then divided by area and by 60 to give a per-second value.
        ' Example: 1 MMSCFD at 298.15 K and 1.01325 with area 1 gives 694.44/60 = 11.574, then
        ' about 0.3277 m/s after the division below. Zero pressure or area yields Infinity, not an
        ' exception, since these are Double divisions.
        Dim velocity As Double = flowRate * 1000000 / (24.0 * 60) *
            1.01325 / 298.15 * temp / press / sectionArea / 60
        ' Divides by cubic feet per cubic metre, so the cubic-feet based rate becomes metres per
        ' second.
        velocity = velocity / 35.31467011169671
        Return velocity
    End Function

    Public Overrides Function calcPressureDrop() As Double
        Dim tPipe As PipeSection = CType(mCorrosionCase.getCurrentSection(), PipeSection)
        Dim tLength = tPipe.getStepLength()
        ' The per-metre drop times the step length gives pascals, and dividing by 100000 gives
        ' bar. For example, 200 Pa/m over 50 m is 10000 Pa, or 0.1 bar.
        Dim dp As Double = getParameter(NameList.PRESSURE_DROP).getDoubleValue()  'pa m-1
        Dim dP_Total As Double = dp * tLength ' pa
        Return dP_Total / 100000 ' bars
    End Function

    Public Function calcPressureDrop_old() As Double
        'Find pressure drop 
        'General Model:
        'dP/dL = -(f/2)(rho)(V^2)/D_h - (rho)g*sin(theta)
        'In D_h = 4 * A / L_w:
        'A: Cross sectional area of the gas phase         [m^2]
        'L_w: Wetted perimeter of the gas phase           [m]

        'Find cross sectional area, Wetted and inter-facial perimeter

        Dim pipe_diameter As Double = mCorrosionCase.getCurrentSection().getDiameter()
        Dim Area As Double = mCorrosionCase.getCurrentSection().calculateArea()
        Dim TopographyCurrentPipeSection As PipeSection =
                CType(mCorrosionCase.getCurrentSection(), PipeSection)

        Dim ReynoldsG As Double = (getParameter(NameList.GAS_DENSITY).getDoubleValue() /
            getParameter(NameList.GAS_VISCOSITY).getDoubleValue())
        Dim gasVel As Double = getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue()
        Dim gasLayerThickness As Double = mFlowCharacteristics.getLiquidLayerThickness()
        Dim gasHoldup As Double = mFlowCharacteristics.getLiquidHoldUp()
        Dim waterVel As Double = getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue()
        Dim hydraulicLiquidDiameter = mFlowCharacteristics.getHydraulicLiqDiameter()
        ' x maps layer thickness onto -1..1 across the diameter. The Atan expression plus pi/2
        ' equals Acos(x), so r runs from pi at zero thickness to 0 at full diameter. At x = ±1 the
        ' division gives ±Infinity and Atan returns ±pi/2, so the end points still evaluate.
        Dim x As Double = 2.0 * gasLayerThickness * (1.0 / pipe_diameter) - 1
        Dim r As Double = Math.Atan(-x / Math.Sqrt(-x ^ 2 + 1)) + 2 * Math.Atan(1)
        Dim Ag As Double = 1.0 / (1.0 / pipe_diameter) * r
        Dim Si As Double = 1.0 / (1.0 / pipe_diameter) * Math.Sqrt(1.0 - x ^ 2)
        Dim Sg As Double = (r - x * Si * (1.0 / pipe_diameter)) *
            (1.0 / Math.PI)
        Dim dh_g As Double = ((4.0 * Area * Sg) / (Si + Ag))
        dh_g = ((4.0 * Area) / (Si + Ag))
        Dim lambdaig As Double = (1.0 / Si)
        Dim lambdag As Double = 1.0 / (Area * Sg)
        Dim gas_perimeter_wetted = ((pipe_diameter) ^ 2 / 4) * (r - x * Math.Sqrt(1 - x ^ 2))
        ' Dividing by (1 - holdup) and by holdup turns superficial velocities into average phase
        ' velocities, so a holdup of exactly 0 or 1 makes one of them Infinity.
        Dim velGAS As Double = gasVel / (1 - gasHoldup) ' avg gas velocity
        Dim velLIQUID As Double = waterVel / gasHoldup ' avg liquid velocity

        Dim Re As Double = pipe_diameter * velGAS * ReynoldsG 'G denotes gas

        Dim rhoMixture As Double = getParameter(NameList.WATER_DENSITY).getDoubleValue()
        Dim gasDensity As Double = getParameter(NameList.GAS_DENSITY).getDoubleValue()
        Dim momentumFlux As Double = velLIQUID ^ 2 * rhoMixture / GRAVACCELERATION /
            pipe_diameter / (rhoMixture - gasDensity)
        ' Calculate e(feng's)
        Dim fengExpression As Double = (0.52 * (gasHoldup ^ 0.374) + (0.26 * (momentumFlux ^ 0.58)))
        ' The weight is capped at 1 so f_total stays a blend of the Haaland and interfacial
        ' factors. For example, holdup 0.5 and flux 1 give 0.401 + 0.26 = 0.661, which is left
        ' unchanged.
        If (fengExpression > 1) Then
            fengExpression = 1
        End If
        Dim hydraulicL As Double = (2.3 * gasHoldup / 4.0) / fengExpression
        Dim Frougsection As Double = 0.0625 * Math.Log10(15 / Re + hydraulicL / 3.715) ^ (-2)

        '******************************************************************************************************** 
        '                          friction factor for inclined pipe flow
        '******************************************************************************************************** 
        Dim pipeR As Double = TopographyCurrentPipeSection.getPipeRoughness()
        Dim f_Haaland As Double =
            TopographyCurrentPipeSection.calcFrictionFactor(Re, pipeR)

        Dim f_total As Double = (1.0 - fengExpression) * f_Haaland +
                                fengExpression * Frougsection

        '********************************************************************************************
        Dim dl As Double = TopographyCurrentPipeSection.getStepLength()

        Dim inclinationAngle As Double = TopographyCurrentPipeSection.getInclination()

        'Pressure drop components

        Dim dp_friction As Double =
            f_total * gasDensity * velGAS ^ 2 / 2

        Dim dp_friction_GAS As Double =
            Frougsection * gasDensity * (velGAS - velLIQUID) ^ 2

        ' Inclination is in degrees and is converted to radians. An upward slope makes this term
        ' negative, as the friction terms are, so the sum is a signed change in which losses are
        ' negative.
        Dim dp_elevation As Double =
            -gasDensity * GRAVACCELERATION * Math.Sin(inclinationAngle * Math.PI / 180)

        Dim dpdx_friction As Double = -dp_friction * Ag / gas_perimeter_wetted
        Dim dpdx_frictionGAS As Double = -dp_friction_GAS * Si / gas_perimeter_wetted


        Dim pressureChangeOverLength As Double = dp_elevation + dpdx_friction + dpdx_frictionGAS
        ' The summed per-metre gradient is scaled by the step length, then converted from pascals
        ' to bar.
        Dim PressureChangeLocal As Double = pressureChangeOverLength * dl
        Return PressureChangeLocal / 100000
    End Function

End Class
