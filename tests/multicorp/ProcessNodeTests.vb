Imports edu.obrelia.zalbemex.modeling.controller
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.process
Imports edu.obrelia.zalbemex.multicorp.composition
Imports edu.obrelia.zalbemex.multicorp.process

Public Class ProcessNodeTests

    ''' <summary>Markers: 0 not started, 1 needs input, 2 done.</summary>
    <Fact>
    Public Sub StepsShowTheStatesOfTheCaseModels()
        Dim cc As New MulticorpCase()
        cc.getParameter(NameList.TOTAL_PRESSURE).setValue(10.0, False)
        DataController.setCorrosionCase(cc)
        cc.identifyState()
        Dim general As New GeneralInputProcNode("", "General")
        general.buildSubProcs()
        Dim selectCorrosion = CType(general.Nodes(0), ProcessNode)
        Assert.Equal(1, selectCorrosion.getState())
        ' Choosing a corrosion type, as the case announces it.
        Dim corrosionType = cc.getParameter(NameList.CORROSION_TYPE)
        corrosionType.setValue(1, False)
        corrosionType.HasUseInput = True
        corrosionType.notifyParamInputStateListeners(True)
        Assert.Equal(2, selectCorrosion.getState())

        Dim comp As New CompositionModel()
        comp.readDefaultValue()
        comp.setCorrosionCase(cc)
        comp.listenToPrerequisiteModels()
        comp.identifyState()
        Dim node As New CompositionProcNode(NameList.MODEL_TYPE_CHEMISTRY_MODEL, "Composition")
        node.buildSubProcs()
        Dim calculate = CType(node.Nodes(2), ProcessNode)
        node.identifyNodeState() : calculate.identifyNodeState()
        Assert.Equal({1, 1}, {node.getState(), calculate.getState()})
        comp.doCalculation()
        node.identifyNodeState() : calculate.identifyNodeState()
        Assert.Equal({2, 2}, {node.getState(), calculate.getState()})
    End Sub
End Class
