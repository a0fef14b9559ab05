' Base for oil-water liquid flow models. Subclasses supply superficial oil and water velocities
' and the mixture density, which the older pressure-drop routine combines with the current pipe
' section's diameter, roughness, step length and inclination. The current routine instead scales a
' per-metre pressure-drop parameter by step length and returns bar. convertLiqVel turns a velocity
' into a daily volumetric rate using the case's section diameter.
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.util.units
Imports edu.obrelia.zalbemex.multicorp.linetopography
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.multicorp.basemodel

<Serializable>
Partial Public MustInherit Class AbstractLiquidFlowModel
    Inherits FlowModel
    ' pressure drop from oil and water 
    Public MustOverride Function getSuperficialOilVelocity() As Double
    Public MustOverride Function getSuperficialWaterVelocity() As Double
    Public MustOverride Function getMixtureDensity() As Double

    Protected Sub New()
        MyBase.New()
    End Sub

    Protected Sub New(ByVal cc As AbstractCase)
        MyBase.New(cc)
    End Sub

    Public Overrides Function IsLogScale() As Boolean
        Return False
    End Function

    ''' <param name="velocity">Velocity in M/S</param>
    ''' <returns>Volumetric flow rate in M^3/D</returns>
    Public Function convertLiqVel(ByVal velocity As Double) As Double
        Dim diameter As Double =
            mCorrosionCase.getParameter(NameList.SECTION_DIAMETER).getModelValue(Unit.METER, False)
        ' Area comes from the SECTION_DIAMETER parameter in metres rather than from the section
        ' object. For example, 1 m/s in a 0.1 m pipe is 0.007854 m^3/s, about 678.6 m^3/d.
        Dim area As Double = Math.PI * diameter ^ 2 / 4
        Dim vol_flow_rate As Double = velocity * area
        Dim answer As Double =
            Unit.METER_3_PER_DAY.convertFrom(vol_flow_rate, Unit.METER_3_PER_SECOND, False)
        Return answer
    End Function

    Public Overrides Function calcPressureDrop() As Double
        Dim tPipe As PipeSection = CType(mCorrosionCase.getCurrentSection(), PipeSection)
        Dim tLength = tPipe.getStepLength()
        ' Same conversion as the gas model: Pa/m times step length, then divided by 100000 to give
        ' bar.
        Dim dp As Double = getParameter(NameList.PRESSURE_DROP).getDoubleValue()  'pa m-1
        Dim dP_Total As Double = dp * tLength ' pa
        Return dP_Total / 100000 ' bars
    End Function

    Public Function calcPressureDrop_old() As Double

        Dim velocityL As Double = getSuperficialOilVelocity()
        Dim velocityW As Double = getSuperficialWaterVelocity()
        Dim wc As Double = getWaterCut()
        Dim mixtureViscosity As Double
        Dim k As Double = getMixtureDensity()
        ' A log-linear blend by water cut, equal to waterVisc^wc times oilVisc^(1-wc). For
        ' example, wc 0.5 with 0.001 and 0.01 gives about 0.00316. Both viscosities must be
        ' positive for Log to give a finite result.
        mixtureViscosity = Math.Exp(wc * Math.Log(getParameter(NameList.WATER_VISCOSITY).getDoubleValue()) +
                                    (1 - wc) * Math.Log(getParameter(NameList.OIL_VISCOSITY).getDoubleValue()))
        Dim densityOverViscosity As Double = k / mixtureViscosity
        Dim f As Double
        Dim reynoldsNumber As Double
        Dim area As Double
        Dim tPipe As PipeSection = CType(mCorrosionCase.getCurrentSection(), PipeSection)
        area = tPipe.calculateArea()
        Dim diameter As Double = CType(tPipe, AbstractModel).getParameter(NameList.SECTION_DIAMETER).getDoubleValue()
        ' The Reynolds number uses the combined superficial velocity of both liquids, with mixture
        ' density divided by the blended viscosity.
        reynoldsNumber = diameter * (velocityW + velocityL) * densityOverViscosity
        Dim roughness As Double = tPipe.getPipeRoughness()

        ' Calculate friction factor
        f = tPipe.calcFrictionFactor(reynoldsNumber, roughness)
        Dim dp_friction As Double = f * k * (velocityW + velocityL) ^ 2 / 2
        Dim stepLength As Double = tPipe.getStepLength()
        Dim inclination As Double = tPipe.getInclination()
        Dim dp_elevation As Double = -k * GRAVACCELERATION * stepLength *
                                        Math.Sin(inclination * Math.PI / 180)
        Dim dp_momentum As Double = -2 * f * stepLength * k * (velocityW + velocityL) ^ 2 / diameter

        ' The elevation and momentum terms already include the step length, so their sum is a
        ' signed pressure change in pascals before the bar conversion.
        Dim answer As Double = dp_elevation + dp_momentum
        Return answer / 100000 'Convert to bars
    End Function
End Class
