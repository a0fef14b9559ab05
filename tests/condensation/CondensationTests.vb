Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.multicorp.composition
Imports edu.obrelia.zalbemex.multicorp.condensation
Imports edu.obrelia.zalbemex.multicorp.corrcase

Public Class CondensationTests
    Private cc As CorrosionCase

    ''' <summary>
    ''' A new case turned top-of-line (corrosion type 2) with gas-water flow (flow type 3), which
    ''' joins the condensation model to the case's pipeline: 60 C, 10 bar (1 bar CO2, 8 bar CH4),
    ''' the pipe in air at tOut, with the MEG fraction given in the liquid at the bottom. The case's
    ''' pre-calculations run.
    ''' </summary>
    Private Function model(tOut As Double, Optional meg As Double = 0) As CondensationModel
        cc = AppTests.newCase()
        cc.selectFlowType(3, False)
        cc.selectCorrosionType(2)
        cc.getParameter(NameList.TEMPERATURE).setValue(60.0, False)
        cc.getParameter(NameList.TOTAL_PRESSURE).setValue(10.0, False)
        cc.getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL).getParameter(NameList.CH4_GAS_CONTENT).setValue(8.0, False)
        Dim cm As CondensationModel = cc.getModel(NameList.MODEL_TYPE_CONDENSATION)
        cm.getParameter(NameList.ENVIRONMENT_TYPE).setValue(2, False)
        cm.getParameter(NameList.OUTSIDE_TEMPERATURE).setValue(tOut, False)
        cm.getParameter(NameList.MEG_DEG).setValue(meg, False)
        cc.preCalculate()
        Return cm
    End Function

    Private Shared Function value(cm As AbstractModel, name As String) As Double
        Return cm.getParameter(name).getDoubleValue()
    End Function

    <Fact>
    Public Sub ColderOutsideCondensesMore()
        Assert.True(value(model(0.0), NameList.CONDENSATION_RATE) > 1.1 * value(model(20.0), NameList.CONDENSATION_RATE))
    End Sub

    <Fact>
    Public Sub MegAtTheBottomCondensesAtTheTop()
        Dim cm = model(10.0, 0.5)
        Assert.True(value(cm, NameList.MEG_CONDENSATION_RATE) > 0)
        Assert.InRange(value(cm, NameList.MEG_CONTENT_TOP), 0.0001, 1)
    End Sub

    <Fact>
    Public Sub TopOfLineCompositionAtMeanTemperature()
        Dim cm = model(10.0)
        Dim tlc As CompositionModel = cm.getComposition()
        Assert.Equal(60.0, value(cc, NameList.TEMPERATURE))
        ' The same top-of-line calculation at the mean of interface and gas temperature (at the gas
        ' temperature the pH differs in the second decimal).
        cc.getParameter(NameList.TEMPERATURE).setValue((value(cm, NameList.INTERFACE_TEMPERATURE) + 60.0) / 2, False)
        Dim ref As CompositionModel = cc.getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL).Clone(cc, True)
        ref.TLCCalculate()
        Assert.Equal(value(ref, NameList.PH), value(tlc, NameList.PH), 6)
    End Sub

    <Fact>
    Public Sub InsulationLowersHeatLoss()
        Dim cm = model(10.0)
        Dim before = cm.calculateHeatLoss()
        Assert.InRange(before, 100, 10000)
        cm.addInsulationLayer()
        cm.calculating()
        Assert.True(cm.calculateHeatLoss() < 0.8 * before)
    End Sub

    ''' <summary>Modified Rackett (eq105) at the temperature given: octane at 330 K holds about 676 kg/m3.</summary>
    <Fact>
    Public Sub LiquidDensityFollowsTemperature()
        Assert.InRange(CDbl(New condRateDiff().c8h18LiquidDensity(330)) * 114.231, 665, 690)
    End Sub
End Class
