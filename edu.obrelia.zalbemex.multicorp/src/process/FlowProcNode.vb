' Builds a tree node for the flow model whose Calculate child exists only while the case's flow
' type is not NONE. buildSubProcs adds Inputs and then delegates to buildCalculationNode. That
' method can be called again after the flow type changes, to add or drop Calculate. The state and
' completion checks read the flow type on each call, and updateModelRef passes through to
' Calculate when it exists.
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.process
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.controller

Namespace process
    Public Class FlowProcNode
        Inherits ModelNode

        Private mInputs As ModelNode

        Private mCalculate As ModelNode


        Public Sub New(ByVal modelName As String, ByVal nodeTxt As String)
            MyBase.New(modelName, nodeTxt)
        End Sub


        Public Overrides Sub buildSubProcs()
            mInputs = New ModelNode(mModel, "Inputs")
            mInputs.setState(AbstractModel.ModelState.Done)

            Nodes.Add(mInputs)

            buildCalculationNode()
        End Sub

        Public Sub buildCalculationNode()

            ' Flow type NONE removes the Calculate step: this node is set to Done, and mCalculate
            ' leaves the tree and the model's listeners before it is dropped. Any other type creates
            ' it once, bound to the flow model, and adds it only if absent. Repeated calls therefore
            ' never add a duplicate.
            Dim currentFlowType As Integer = DataController.getCorrosionCase().getParameter(NameList.FLOW_TYPE).getIntegerValue()
            If currentFlowType = basemodel.AbstractCase.FlowTypeEnum.NONE Then
                setState(AbstractModel.ModelState.Done)
                If Nodes.Contains(mCalculate) Then
                    Nodes.Remove(mCalculate)
                End If
                If Not mModel Is Nothing Then
                    mModel.removeListener(mCalculate)
                End If
                mCalculate = Nothing
            Else
                If mCalculate Is Nothing Then
                    ' Calculate is bound to the case's flow model, looked up when it is created,
                    ' not to mModel.
                    mCalculate = New CalculateNode(DataController.getCorrosionCase().getModel(NameList.MODEL_TYPE_FLOW_MODEL), "Calculate")
                End If
                If Not Nodes.Contains(mCalculate) Then
                    Nodes.Add(mCalculate)
                End If
            End If
        End Sub

        Public Overrides Sub updateModelRef()
            MyBase.updateModelRef()
            ' Skipped once flow type NONE has dropped the Calculate node.
            If Not mCalculate Is Nothing Then
                mCalculate.updateModelRef()
            End If
        End Sub

        Public Overrides Function areAllPreProcsDone() As Boolean
            ' With flow type NONE, preprocessing always reports not done, whatever the model says.
            If DataController.getCorrosionCase().getParameter(NameList.FLOW_TYPE).getIntegerValue() = basemodel.AbstractCase.FlowTypeEnum.NONE Then
                Return False
            Else
                Return mModel.arePreprocsDone()
            End If
        End Function

        Public Overrides Function areAllSubProcsDone() As Boolean
            Return mModel.areSubProcsDone()
        End Function


        Public Overrides Sub identifyNodeState()
            setState(mModel.CurrentState)
            ' Calculate is only touched when the flow type is not NONE. buildCalculationNode must
            ' therefore have run since the type last left NONE; otherwise mCalculate is Nothing
            ' here and the call throws NullReferenceException. The child's state follows the same
            ' NO_START, NO_DONE, DONE order as the other nodes.
            If DataController.getCorrosionCase().getParameter(NameList.FLOW_TYPE).getIntegerValue() <> basemodel.AbstractCase.FlowTypeEnum.NONE Then
                If mModel.CurrentState = AbstractModel.ModelState.NO_START Then
                    mCalculate.setState(AbstractModel.ModelState.NO_START)
                ElseIf Not mModel.IsCalculationDone Then
                    mCalculate.setState(AbstractModel.ModelState.NO_DONE)
                Else
                    mCalculate.setState(AbstractModel.ModelState.DONE)
                End If
            End If
        End Sub
    End Class
End Namespace
