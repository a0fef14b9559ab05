Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.observer
Imports edu.obrelia.zalbemex.modeling.process
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.multicorp.factory
Imports edu.obrelia.zalbemex.multicorp.process

Public Class ProcessNodeTests

    ''' <summary>Told after the tree's nodes, so it sees their markers once the run is done.</summary>
    Private Class Listener
        Implements SimulationStateListener
        Public Model As CorrosionModel, Done As Boolean
        Public Sub onSimulationStateChange() Implements SimulationStateListener.onSimulationStateChange
            Done = Done Or Model.SimulationState = CorrosionModel.SIMULATION_STATE.DONE
        End Sub
    End Class

    ''' <summary>Each step's marker, then its sub-steps' (0 not started, 1 needs input, 2 done).</summary>
    Private Shared Function markers(ByVal tv As TreeView) As String
        Return String.Join(" ", tv.Nodes.Cast(Of ProcessNode).Select(Function(n) n.getState() & ":" & String.Concat(n.Nodes.Cast(Of ProcessNode).Select(Function(c) c.getState()))))
    End Function

    ''' <summary>
    ''' The step tree of a top-of-line case (every step has its model) in a shown TreeView: the
    ''' markers follow the models before input, after a pipe section and the pre-calculation,
    ''' and after a steady-state run (the run's updates come through the tree's thread).
    ''' </summary>
    <Fact>
    Public Sub TreeFollowsTheCaseThroughARun()
        edu.obrelia.zalbemex.MulticorpRunner.initialize()
        Dim cc = CType(CaseFactory.getCaseFactory().createModel(), AbstractCase)
        cc.selectCorrosionType(2)
        cc.selectFlowType(3, False)
        cc.getParameter(NameList.TOTAL_PRESSURE).setValue(10.0)
        cc.getParameter(NameList.TEMPERATURE).setValue(60.0)
        Dim tv As New TreeView()
        tv.CreateControl()
        For Each n As ProcessNode In {New GeneralInputProcNode("", "General"),
                New CompositionProcNode(NameList.MODEL_TYPE_CHEMISTRY_MODEL, "Composition"),
                New FlowProcNode(NameList.MODEL_TYPE_FLOW_MODEL, "Flow"),
                New CondensationProcNode(NameList.MODEL_TYPE_CONDENSATION, "Condensation"),
                New PipeLineProcNode(NameList.MODEL_TYPE_PIPELINE, "Line"),
                New SimulationProcNode(NameList.MODEL_TYPE_CORROSION_MODEL, "Simulation"),
                New PostProcNode(NameList.MODEL_TYPE_CORROSION_RESULT, "Results")}
            tv.Nodes.Add(n)
            n.buildSubProcs()
            n.identifyNodeState()
        Next
        Assert.Equal("2:222 1:221 0:20 2:21 0:020 0:2220 0:000", markers(tv))

        cc.getModel(NameList.MODEL_TYPE_PIPELINE).addSection()
        cc.preCalculate()
        Assert.Equal("2:222 2:222 2:22 2:22 1:221 1:2221 0:000", markers(tv))

        Dim l As New Listener With {.Model = cc.getModel(NameList.MODEL_TYPE_CORROSION_MODEL)}
        l.Model.registerListener(l)
        l.Model.startSimulation()
        Dim timeout = Date.Now.AddMinutes(1)
        Do Until l.Done OrElse Date.Now > timeout
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        ' Data loaded; selecting and displaying it is left to the results window.
        Assert.Equal("2:222 2:222 2:22 2:22 1:221 2:2222 1:210", markers(tv))
    End Sub
End Class
