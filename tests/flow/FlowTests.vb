Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.multicorp.flow
Imports edu.obrelia.zalbemex.util.plot
Imports N = edu.obrelia.zalbemex.modeling.globalresources.NameList

''' <summary>
''' Each test builds a fresh case through run, sets the flow inputs on the case's flow model and
''' reads the derived parameters back through v and s. No state is shared between runs, so one test
''' can compare several cases side by side.
''' </summary>
Public Class FlowTests
    ''' <summary>
    ''' A new case at 10 bar with the flow type selected as the program selects it (the case joins
    ''' the flow model and its pipeline); inputs go to the flow model, then preCalculate runs.
    ''' </summary>
    Private Shared Function run(flowType As Integer, ParamArray inputs As Object()) As FlowModel
        ' Each call makes a new case, so a test that calls run three times compares three
        ' independent cases.
        Dim cc = AppTests.newCase()
        cc.getParameter(N.TOTAL_PRESSURE).setValue(10.0, False)
        ' Flow types 1 to 4 go through the case's normal selection call; any higher number takes
        ' the option-and-handler path below.
        If flowType <= 4 Then
            cc.selectFlowType(flowType, False)
        Else
            ' Wall-wetting flows: options the new case leaves disabled, joined by the case's own handler.
            CType(cc.getParameter(N.FLOW_TYPE), OptionParameter).CurrentOption = flowType
            cc.onFlowTypeChanged()
        End If
        Dim m As FlowModel = cc.getModel(N.MODEL_TYPE_FLOW_MODEL)
        ' Inputs are read as name/value pairs: entry i is a parameter name and entry i + 1 its
        ' value. For example, (SUPERFICIAL_WATER_VELOCITY, 0.5) sets one parameter, so callers
        ' pass an even number of entries.
        For i = 0 To inputs.Length - 1 Step 2
            m.getParameter(inputs(i)).setValue(inputs(i + 1), False)
        Next
        ' The pre-calculation runs only after every input is set, so the returned model's outputs
        ' reflect all of them.
        cc.preCalculate()
        Return m
    End Function

    ''' <summary>
    ''' v and s shorten the asserts by reading any model's parameter as a number or as text.
    ''' </summary>
    Private Shared Function v(m As AbstractModel, name As String) As Double
        Return m.getParameter(name).getDoubleValue()
    End Function
    Private Shared Function s(m As AbstractModel, name As String) As String
        Return m.getParameter(name).getStringValue()
    End Function

    <Fact>
    Public Sub WaterFlowWallShearRisesWithRate()
        ' Only the water velocity differs between these two runs, and it is four times higher in
        ' the second.
        Dim slow = run(1, N.SUPERFICIAL_WATER_VELOCITY, 0.5)
        Dim fast = run(1, N.SUPERFICIAL_WATER_VELOCITY, 2.0)
        Assert.InRange(v(slow, N.WATER_DENSITY), 990, 1005)
        Assert.InRange(v(slow, N.WATER_VISCOSITY), 0.0008, 0.001)
        Assert.InRange(v(slow, N.WSS_IN_WATER_LAYER), 0.3, 1.5)
        ' Four times the velocity must give more than five times the wall shear, so the assert
        ' requires the shear to rise faster than linearly.
        Assert.True(v(fast, N.WSS_IN_WATER_LAYER) > 5 * v(slow, N.WSS_IN_WATER_LAYER))
        ' With no flow the shear must be exactly zero, not merely small.
        Assert.Equal(0.0, v(run(1, N.SUPERFICIAL_WATER_VELOCITY, 0.0), N.WSS_IN_WATER_LAYER))
    End Sub

    <Fact>
    Public Sub OilWaterStratifiedAtLowAndDispersedAtHighMixtureVelocity()
        ' Oil-water (type 2): the mixture velocity is 0.1 + 0.4 = 0.5 here and 2 + 8 = 10 in the
        ' high run.
        Dim low = run(2, N.SUPERFICIAL_WATER_VELOCITY, 0.1, N.SUPERFICIAL_OIL_VELOCITY, 0.4)
        Assert.Equal(N.FLOW_PATTERN_STRATIFIED, s(low, N.FLOW_PATTERN))
        Assert.InRange(v(low, N.WATER_LAYER_THICKNESS), 0.001, 0.05)
        ' A falling pressure (negative gradient) must drive both layers forward.
        Assert.True(v(low, N.PRESSURE_GRADIENT) < 0 AndAlso v(low, N.WATER_LAYER_VELOCITY) > 0 AndAlso v(low, N.OIL_LAYER_VELOCITY) > 0)
        Dim high = run(2, N.SUPERFICIAL_WATER_VELOCITY, 2.0, N.SUPERFICIAL_OIL_VELOCITY, 8.0)
        Assert.Equal(N.FLOW_PATTERN_WATER_IN_OIL_DISPERSED, s(high, N.FLOW_PATTERN))
        Assert.Equal(N.PHASE_WETTING_OILWETTING, s(high, N.WETTING_PHASE))
        ' The map style is set after the run; getPlotSeries then yields three pattern regions and,
        ' last, the operating point.
        low.FlowMapType = FlowModel.FlowMapStyle.VSW_VS_VSO
        Dim map = low.getPlotSeries()
        Assert.Equal({N.W_IN_O, N.O_IN_W, N.O_IN_W_W_IN_O, N.OPERATING_CONDITION}, map.Cast(Of Series).Select(Function(x) x.Name))
        Assert.All(map.Cast(Of Series), Sub(x) Assert.True(x.getNofPoints() > 0))
        ' The operating point plots oil velocity on x and water on y, so the low run (vso 0.4, vsw
        ' 0.1) gives (0.4, 0.1).
        Assert.Equal({0.4, 0.1}, {CDbl(map(3).getXValues()(0)), CDbl(map(3).getYValues()(0))})
    End Sub

    <Fact>
    Public Sub GasWaterPatternsAndFlowMap()
        ' Gas-water (type 3): gas velocity 1 against 30 at the same water velocity of 0.01.
        Dim strat = run(3, N.SUPERFICIAL_GAS_VELOCITY, 1.0, N.SUPERFICIAL_WATER_VELOCITY, 0.01)
        Assert.Equal(N.FLOW_PATTERN_STRATIFIED_SMOOTH, strat.getFlowPattern())
        Dim mist = run(3, N.SUPERFICIAL_GAS_VELOCITY, 30.0, N.SUPERFICIAL_WATER_VELOCITY, 0.01)
        Assert.Equal(N.FLOW_PATTERN_ANNULAR_MIST, mist.getFlowPattern())
        For Each m In {strat, mist}
            Assert.InRange(v(m, N.LIQUID_HOLDUP), 0.0001, 0.5)
            Assert.True(v(m, N.WSS_IN_WATER_LAYER) > 0 AndAlso v(m, N.PRESSURE_GRADIENT) < 0)
        Next
        ' Thirty times the gas velocity must raise the water-layer shear more than a hundredfold.
        Assert.True(v(mist, N.WSS_IN_WATER_LAYER) > 100 * v(strat, N.WSS_IN_WATER_LAYER))
        Dim map = mist.getPlotSeries().Cast(Of Series).ToList()
        Assert.True(map.Count >= 4)
        Assert.Equal(N.OPERATING_CONDITION, map.Last.Name)
        ' Here x is the gas velocity and y the water velocity, so the point is (30, 0.01).
        Assert.Equal({30.0, 0.01}, {CDbl(map.Last.getXValues()(0)), CDbl(map.Last.getYValues()(0))})
        ' The panel is placed in a small host with its container set before the target; the host
        ' is enlarged before the graph is captured.
        Dim host As New Panel With {.Size = New Size(200, 100)}
        Dim panel As New Draw2DPanel(Nothing, mist.IsLogScale(), False, True, True, GraphicToolBar.NO_BUTTONS)
        host.Controls.Add(panel)
        panel.PanelContainer = host
        panel.setTarget(New List(Of Drawable2D) From {New ScatterPlot(map.ToArray(), mist.getPlotXAxisName(), mist.getPlotYAxisName())})
        host.Size = New Size(640, 480)
        Dim canvas = panel.getGraph()
        Dim bmp As New Bitmap(canvas.Width, canvas.Height)
        canvas.DrawToBitmap(bmp, New Rectangle(0, 0, bmp.Width, bmp.Height))
        ' Every second pixel in each direction is sampled, so a W x H bitmap gives (W \ 2) x (H \
        ' 2) samples. At 640 x 480 that is 76800, and more than 500 non-white samples shows that
        ' the plot was drawn.
        Dim inked = Aggregate x In Enumerable.Range(0, bmp.Width \ 2), y In Enumerable.Range(0, bmp.Height \ 2)
                    Where bmp.GetPixel(2 * x, 2 * y).ToArgb() <> Color.White.ToArgb() Into Count()
        Assert.True(inked > 500, inked & " inked")
    End Sub

    <Fact>
    Public Sub GasOilWaterRunsOilWaterAndGasWaterSteps()
        ' Gas-oil-water (type 4) returns a ThreePhaseFlow, which holds a liquid-liquid step and a
        ' gas-liquid step with their own flow patterns.
        Dim m As ThreePhaseFlow = run(4, N.SUPERFICIAL_GAS_VELOCITY, 1.0,
                                      N.SUPERFICIAL_WATER_VELOCITY, 0.05, N.SUPERFICIAL_OIL_VELOCITY, 0.05)
        Assert.Equal(N.FLOW_PATTERN_STRATIFIED, m.getLiquidLiquidModel().getFlowPattern())
        Assert.Equal(N.FLOW_PATTERN_STRATIFIED_SMOOTH, m.getFlowPattern())
        Assert.Equal(N.PHASE_WETTING_WATERWETTING, s(m, N.WETTING_PHASE))
        ' A stratified liquid pair under stratified gas is expected to give the three-layer
        ' characteristics.
        Assert.IsType(Of ThreeLayerStratifiedFlow)(m.getFlowCharacteristics())
        Assert.InRange(v(m, N.WATER_LAYER_THICKNESS), 0.001, 0.1)
        Assert.InRange(v(m, N.MIXTURE_DENSITY), 900, 1000)
    End Sub

    <Fact>
    Public Sub WallWettingFollowsFlow()
        ' Oil-water (5), then gas-oil-water (6): slow flow wets the wall with water, fast with oil.
        Dim slow = run(5, N.SUPERFICIAL_WATER_VELOCITY, 0.05, N.SUPERFICIAL_OIL_VELOCITY, 0.45)
        ' Both oil-water runs keep a 10% water cut (0.05 of 0.5, then 0.2 of 2.0), so only the
        ' fourfold mixture velocity changes the wetting.
        Dim fast = run(5, N.SUPERFICIAL_WATER_VELOCITY, 0.2, N.SUPERFICIAL_OIL_VELOCITY, 1.8)
        Assert.Equal(N.PW_MECHANISM_DROPLET_ENTRAINMENT, s(fast, N.PHASE_WETTING_MECHANISM))
        Dim slow3 = run(6, N.SUPERFICIAL_GAS_VELOCITY, 1.0, N.SUPERFICIAL_WATER_VELOCITY, 0.05, N.SUPERFICIAL_OIL_VELOCITY, 0.5)
        ' In the three-phase pair, water stays at 0.05 while gas goes from 1 to 10 and oil from
        ' 0.5 to 2.0.
        Dim fast3 = run(6, N.SUPERFICIAL_GAS_VELOCITY, 10.0, N.SUPERFICIAL_WATER_VELOCITY, 0.05, N.SUPERFICIAL_OIL_VELOCITY, 2.0)
        ' The expected values are in the same order as the runs.
        Assert.Equal({N.PHASE_WETTING_WATERWETTING, N.PHASE_WETTING_OILWETTING, N.PHASE_WETTING_WATERWETTING, N.PHASE_WETTING_OILWETTING},
                     {slow, fast, slow3, fast3}.Select(Function(m) s(m, N.WETTING_PHASE)))
    End Sub
End Class
