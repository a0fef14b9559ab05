' Builds the case-level tree node with three parameter selectors for corrosion, flow and
' simulation type. The node binds to the corrosion case itself and registers as its listener. It
' marks each selector in progress while its parameter is still at its unselected value, and done
' otherwise. The update methods relabel a selector from the option table indexed by the
' parameter's current value, falling back to the default label for the to-select option. They need
' buildSubProcs to have run first, since they write to the selectors it creates.
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.observer
Imports edu.obrelia.zalbemex.modeling.controller
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.modeling.process

Namespace process
    Public Class GeneralInputProcNode
        Inherits ModelNode

        Private mSelectFlowType As ProcessNode
        Private mSelectFlowDefaultText As String = "Select Flow"

        Private mSelectCorrosionType As ProcessNode
        Private mSelectCorrosionDefaultText As String = "Select Corrosion"

        Private mSelectSimulationType As ProcessNode
        Private mSelectSimulationDefaultText As String = "Select Simulation"

        Public Sub New(ByVal modelName As String, ByVal nodeTxt As String)
            ' Uses the text-only base constructor, then sets the default text, the model and the
            ' listener registration here rather than through a model name.
            MyBase.New(nodeTxt)

            mDefaultText = nodeTxt
            mModel = DataController.getCorrosionCase()
            mModel.registerListener(Me)
        End Sub

        Public Overrides Sub buildSubProcs()

            setState(AbstractModel.ModelState.InProgress)

            mSelectFlowType = New ParamNode(mModel.getParameter(NameList.FLOW_TYPE), mSelectFlowDefaultText, Nothing)
            ' Flow type counts as unselected at NONE, while corrosion and simulation type count as
            ' unselected at 0.
            If mModel.getParameter(NameList.FLOW_TYPE).getIntegerValue() = basemodel.AbstractCase.FlowTypeEnum.NONE Then
                mSelectFlowType.setState(AbstractModel.ModelState.InProgress)
            Else
                mSelectFlowType.setState(AbstractModel.ModelState.Done)
            End If

            mSelectCorrosionType = New ParamNode(mModel.getParameter(NameList.CORROSION_TYPE), mSelectCorrosionDefaultText, Nothing)
            If mModel.getParameter(NameList.CORROSION_TYPE).getIntegerValue() = 0 Then
                mSelectCorrosionType.setState(AbstractModel.ModelState.InProgress)
            Else
                mSelectCorrosionType.setState(AbstractModel.ModelState.Done)
            End If

            mSelectSimulationType = New ParamNode(mModel.getParameter(NameList.SIMU_TYPE), mSelectSimulationDefaultText, Nothing)
            If mModel.getParameter(NameList.SIMU_TYPE).getIntegerValue() = 0 Then
                mSelectSimulationType.setState(AbstractModel.ModelState.InProgress)
            Else
                mSelectSimulationType.setState(AbstractModel.ModelState.Done)
            End If


            ' The children are appended in corrosion, flow, simulation order, which differs from
            ' the order in which they were created above.
            Nodes.Add(mSelectCorrosionType)
            Nodes.Add(mSelectFlowType)
            Nodes.Add(mSelectSimulationType)

        End Sub

        Public Overrides Function areAllSubProcsDone() As Boolean
            Return mModel.areSubProcsDone()
        End Function

        Public Overrides Function areAllPreProcsDone() As Boolean
            Return mModel.arePreprocsDone()
        End Function

        Public Overrides Sub identifyNodeState()
            setState(mModel.CurrentState)
        End Sub

        Public Sub updateCorrosionTypeText()
            ' The parameter's integer value is used directly as an index into the option table, so
            ' value 0 picks the first option and a value outside the table's range throws.
            updateNodeText(mSelectCorrosionType, NameList.CORROSION_TYPE_OPTIONS(mModel.getCorrosionCase().getParameter(NameList.CORROSION_TYPE).getIntegerValue()))
        End Sub

        Public Sub updateFlowTypeText()
            updateNodeText(mSelectFlowType, NameList.FLOW_TYPE_OPTIONS(mModel.getCorrosionCase().getParameter(NameList.FLOW_TYPE).getIntegerValue()))
        End Sub

        Public Sub updateSimulationTypeText()
            updateNodeText(mSelectSimulationType, NameList.SIMU_TYPE_OPTIONS(mModel.getCorrosionCase().getParameter(NameList.SIMU_TYPE).getIntegerValue()))
        End Sub

        Private Sub updateNodeText(ByVal node As ProcessNode, ByVal txt As String)
            ' Any text other than TO_SELECT replaces the label; TO_SELECT calls resetTextToDefault
            ' on the node instead.
            If txt <> NameList.TO_SELECT Then
                node.Text = txt
            Else
                node.resetTextToDefault()
            End If
        End Sub
    End Class
End Namespace
