' Shows a two-step tree node for the model named at construction. It has a fixed-done Inputs child
' and a Calculate child whose state mirrors that model. buildSubProcs must run before
' identifyNodeState, which writes to the Calculate child that buildSubProcs creates.
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.process
Imports edu.obrelia.zalbemex.modeling.controller

Namespace process
    Partial Public Class CondensationProcNode
        Inherits ModelNode

        ''' <summary>The condensation model whose state the node shows.</summary>
        Private mCorrosionCase As AbstractModel
        Private mInputs As ProcessNode
        Private mCalculate As ProcessNode

        Public Sub New(ByVal modelName As String, ByVal nodeTxt As String)
            MyBase.New(modelName, nodeTxt)
            mCorrosionCase = DataController.getCorrosionCase().getModel(modelName)
        End Sub


        Public Overrides Sub buildSubProcs()
            mInputs = New ModelNode(mModel, "Inputs")
            mInputs.setState(AbstractModel.ModelState.Done)

            mCalculate = New ModelNode(mModel, "Calculate")
            mCalculate.setState(mCorrosionCase.CurrentState)

            Nodes.Add(mInputs)
            Nodes.Add(mCalculate)
        End Sub

        Public Overrides Sub identifyNodeState()
            ' Calculate is NO_START while the model has not started, NO_DONE until its calculation
            ' is done, then DONE. VB names are case-insensitive, so DONE and Done are the same
            ' enum member.
            setState(mCorrosionCase.CurrentState)

            If mCorrosionCase.CurrentState = AbstractModel.ModelState.NO_START Then
                mCalculate.setState(AbstractModel.ModelState.NO_START)
            ElseIf Not mCorrosionCase.IsCalculationDone Then
                mCalculate.setState(AbstractModel.ModelState.NO_DONE)
            Else
                mCalculate.setState(AbstractModel.ModelState.DONE)
            End If
        End Sub
    End Class
End Namespace
