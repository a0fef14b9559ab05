Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.multicorp.composition
Imports edu.obrelia.zalbemex.multicorp.condensation
Imports edu.obrelia.zalbemex.multicorp.flow
Imports edu.obrelia.zalbemex.multicorp.linetopography
Imports edu.obrelia.zalbemex.util.units

Public Class CondensationTests
    Private cc As MulticorpCase
    Private comp As CompositionModel

    Private Shared Sub param(g As AbstractModel, name As String, u As Unit, units As Unit(), v As Double)
        Dim p As New Parameter(g, name, u, -1000.0, 1000.0, v, units)
    End Sub

    ''' <summary>
    ''' A top-of-line case (type 2) at 60 C, 10 bar (1 bar CO2, 8 bar CH4) with gas-water flow, joined
    ''' as CorrosionCase.onCorrosionTypeChanged joins it: the pipeline's groups imported into the
    ''' flow and condensation models. Air outside at tOut.
    ''' </summary>
    Private Function model(tOut As Double) As CondensationModel
        cc = New MulticorpCase()
        cc.getParameter(NameList.CORROSION_TYPE).setValue(2, False)
        cc.getParameter(NameList.TEMPERATURE).setValue(60.0, False)
        cc.getParameter(NameList.TOTAL_PRESSURE).setValue(10.0, False)
        comp = New CompositionModel()
        comp.readDefaultValue()
        comp.setCorrosionCase(cc)
        comp.getParameter(NameList.CH4_GAS_CONTENT).setValue(8.0, False)
        comp.doCalculation()
        Dim line As New PipeLine()
        Dim pp As New ParamGroup(line, "Pipe Properties"), soil As New ParamGroup(line, "Soil Properties")
        Dim env As New ParamGroup(line, "Outside Environment"), ins As New ParamTable(line, NameList.INSULATION)
        param(pp, NameList.SECTION_DIAMETER, Unit.METER, Unit.length_units, 0.2)
        param(pp, NameList.SECTION_INCLINATION, Unit.DEGREE, Unit.inclination_units, 0)
        param(pp, NameList.PIPE_ROUGHNESS, Unit.METER, Unit.length_units, 0.00005)
        param(pp, NameList.PIPE_THICKNESS, Unit.METER, Unit.length_units, 0.01)
        param(pp, NameList.PIPE_CONDUCTIVITY, Unit.W_M_K, Unit.conductivity_units, 50)
        param(soil, NameList.BURIAL_RATIO, Unit.NULL, Unit.no_units, 0)
        param(soil, NameList.SOIL_THICKNESS, Unit.METER, Unit.length_units, 1)
        param(soil, NameList.SOIL_CONDUCTIVITY, Unit.W_M_K, Unit.conductivity_units, 1)
        Dim air As New OptionParameter(env, NameList.ENVIRONMENT_TYPE, NameList.ENVIRONMENT_TYPE_OPTIONS)
        air.setOption(2)
        env.addParameter(air)
        param(env, NameList.OUTSIDE_TEMPERATURE, Unit.CELSIUS, Unit.temperature_units, tOut)
        param(env, NameList.CURRENT_WIND_VELOCITY, Unit.METER_PER_SECOND, Unit.velocity_units, 1)
        Dim layer As New ParamRow(ins, "Layer")
        param(layer, NameList.INSULATION_THICKNESS, Unit.METER, Unit.length_units, 0.02)
        param(layer, NameList.INSULATION_CONDUCTIVITY, Unit.W_M_K, Unit.conductivity_units, 0.2)
        ins.ProtoRow = layer
        For Each g As ParamGroup In {pp, soil, env, ins}
            line.addParamGroup(g)
        Next
        Dim flow As New GasLiquidFlow()
        flow.readDefaultValue()
        flow.setCorrosionCase(cc)
        flow.importParamGroups(line, "Pipe Properties")
        flow.doCalculation()
        Dim cm As New CondensationModel()
        cm.readDefaultValue()
        cm.setCorrosionCase(cc)
        For Each g As String In {"Pipe Properties", "Insulation", "Soil Properties", "Outside Environment"}
            cm.importParamGroups(line, g)
        Next
        cm.calculating()
        Return cm
    End Function

    Private Shared Function value(cm As AbstractModel, name As String) As Double
        Return cm.getParameter(name).getDoubleValue()
    End Function

    <Fact>
    Public Sub CalculatingSolvesInterfaceTemperatureAndRates()
        Dim cm = model(10.0)
        Assert.InRange(value(cm, NameList.INTERFACE_TEMPERATURE), 10.5, 59.5)
        Assert.InRange(value(cm, NameList.CONDENSATION_RATE), 0.01, 5)
        Assert.Contains(cm.getParameter(NameList.CONDENSATION_REGIME).getStringValue(), NameList.CONDENSATION_REGIME_OPTIONS)
        ' The maximum droplet is of the capillary length of water, about a millimetre.
        Assert.InRange(value(cm, NameList.MAX_DROPLET), 0.0002, 0.005)
        Assert.InRange(cm.calculateHeatLoss(), 100, 10000)
    End Sub

    <Fact>
    Public Sub ColderOutsideCondensesMore()
        Assert.True(value(model(0.0), NameList.CONDENSATION_RATE) > 1.1 * value(model(20.0), NameList.CONDENSATION_RATE))
    End Sub

    <Fact>
    Public Sub TopOfLineCompositionAtMeanTemperature()
        Dim cm = model(10.0)
        Dim tlc As CompositionModel = cm.getComposition()
        Assert.Equal(60.0, value(cc, NameList.TEMPERATURE))
        ' The same top-of-line calculation at the mean of interface and gas temperature (at the gas
        ' temperature the pH differs in the second decimal).
        cc.getParameter(NameList.TEMPERATURE).setValue((value(cm, NameList.INTERFACE_TEMPERATURE) + 60.0) / 2, False)
        Dim ref As CompositionModel = comp.Clone(cc, True)
        ref.TLCCalculate()
        Assert.Equal(value(ref, NameList.PH), value(tlc, NameList.PH), 6)
    End Sub

    <Fact>
    Public Sub InsulationLowersHeatLoss()
        Dim cm = model(10.0)
        Dim bare = cm.calculateHeatLoss()
        cm.addInsulationLayer()
        cm.calculating()
        Assert.True(cm.calculateHeatLoss() < 0.8 * bare)
    End Sub

    ''' <summary>Modified Rackett (eq105) at the temperature given: octane at 330 K holds about 676 kg/m3.</summary>
    <Fact>
    Public Sub LiquidDensityFollowsTemperature()
        Assert.InRange(CDbl(New condRateDiff().c8h18LiquidDensity(330)) * 114.231, 665, 690)
    End Sub
End Class
