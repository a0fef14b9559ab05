Imports edu.obrelia.zalbemex.freecorp.corrosion.steadystate
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.observer
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.multicorp.factory
Imports edu.obrelia.zalbemex.multicorp.postprocessing

''' <summary>
''' Free corrosion as the program runs it: a new case from CaseFactory (steady state; the
''' transient model picked from the offered simulation types), water set on the case and its
''' composition, a listener registered, then startSimulation.
''' </summary>
Public Class FreecorpTests

    Private Class Listener
        Implements SimulationDataListener, SimulationDoneListener
        Public ReadOnly Done As New Threading.ManualResetEvent(False)
        Public Updates As Integer
        Public Sub clearData() Implements SimulationDataListener.clearData
        End Sub
        Public Sub onRetriveDataFromCorrSim() Implements SimulationDataListener.onRetriveDataFromCorrSim
            Updates += 1
        End Sub
        Public Sub onSimulationFinished() Implements SimulationDoneListener.onSimulationFinished
            Done.Set()
        End Sub
    End Class

    ''' <summary>2 bar with 1 bar CO2; T in C, Fe2+ in ppm(w).</summary>
    Private Shared Function run(pH As Double, Optional transient As Boolean = False, Optional T As Double = 25, Optional fe As Double = 0) As AbstractCase
        edu.obrelia.zalbemex.MulticorpRunner.initialize()
        Dim cc = CType(CaseFactory.getCaseFactory().createModel(), AbstractCase)
        Dim chem = cc.getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL)
        cc.getParameter(NameList.TOTAL_PRESSURE).setValue(2.0)
        cc.getParameter(NameList.TEMPERATURE).setValue(T)
        chem.getParameter(NameList.CO2_GAS_CONTENT).setValue(1.0)
        chem.getParameter(NameList.WATER_SPEC_FE2).setValue(fe)
        chem.getParameter(NameList.PH).setValue(pH)
        If transient Then
            Dim simu = CType(cc.getParameter(NameList.SIMU_TYPE), OptionParameter)
            cc.selectSimulationType(Array.IndexOf(simu.getOptions(), NameList.SIMU_TYPE_OPTIONS(5)), False)
            cc.getModel(NameList.MODEL_TYPE_CORROSION_MODEL).getParameter(NameList.SIMU_DURATION).setValue(10.0)
        End If
        cc.preCalculate()
        Dim m = CType(cc.getModel(NameList.MODEL_TYPE_CORROSION_MODEL), CorrosionModel)
        Dim l As New Listener()
        m.registerListener(l)
        m.startSimulation()
        Assert.True(l.Done.WaitOne(60000))
        Assert.True(l.Updates > 0)
        Return cc
    End Function

    ''' <summary>
    ''' Mixed potential: the bisection's potential balances the anodic and cathodic curves; more
    ''' acid water corrodes faster. The 600-point sweep reaches SteadyStateModelResult.
    ''' </summary>
    <Fact>
    Public Sub SteadyStateRateRisesAsPhFalls()
        Dim rates As New List(Of Double)
        For Each pH In {4.0, 6.0}
            Dim cc = run(pH)
            Dim ss = CType(cc.getModel(NameList.MODEL_TYPE_CORROSION_MODEL), SteadyStateModel)
            Dim E = ss.CorrosionPotential, ia = ss.GetAnodicReactionCurve(1).getCurrentDensity(E)
            Assert.InRange(E, -0.7, -0.3)
            Assert.InRange(ss.CorrosionLimitC / ia, 0.999, 1.001)
            rates.Add(ss.getParameter(NameList.CORROSION_RATE).getDoubleValue())
            Dim iron = CType(CorrosionResultManager.getInstance(), SteadyStateModelResult).getDataset(NameList.STEADYSTATE_OPTION_NODE_IRON_DISSOLUTION, 0, CorrosionResult.ANALYSIS_TYPE.STEADY_STATE)
            Assert.Equal(600, iron.getNofPoints())
            ' Out of its hard limits an input is refused and the model keeps its value.
            Assert.Throws(Of OutOfHardLimitsException)(Sub() ss.getParameter(NameList.TEMPERATURE).setValue(300.0))
            Assert.Equal(25.0, ss.getParameter(NameList.TEMPERATURE).getDoubleValue())
        Next
        Assert.InRange(rates(1), 0.1, 10)
        Assert.True(rates(0) > 1.2 * rates(1))
    End Sub

    ''' <summary>
    ''' Supersaturated water (pH 6.6, 80 C, 50 ppm Fe2+): an FeCO3 layer grows, so porosity and
    ''' rate fall over 10 h. From the first step the surface pH lies above the bulk pH.
    ''' </summary>
    <Fact>
    Public Sub TransientRateFallsAsLayerGrows()
        Dim cc = run(6.6, True, 80, 50)
        Dim r = CType(cc.getModel(NameList.MODEL_TYPE_CORROSION_RESULT), FreePostProcessingResult)
        Dim first = r.getLoopResult(0), last = r.getLoopResult(r.getNumOfLoops() - 1)
        Assert.InRange(last.Simulation_Time, 600, 700)
        Assert.True(first.PHValue(2) > first.PHValue(0))
        Assert.True(last.Porosity(2) < first.Porosity(2))
        Assert.True(last.Corrosion_Rate < first.Corrosion_Rate / 2)
        Assert.True(last.Corrosion_Potential <> first.Corrosion_Potential)
        Dim fe = r.getFreecorpConcentrationOnLayer(2, NameList.WATER_SPEC_FE2).getYValues()
        Assert.NotEqual(fe(0), fe(fe.Count - 1))
    End Sub
End Class
