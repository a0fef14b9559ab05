' Builds a three-step tree node for the named model: Add Section, Inputs and Calculate. The step
' states are derived from the model's start, input and calculation flags. The constructor binds
' the model and registers as its listener, and buildSubProcs refreshes the states at once.
Imports edu.obrelia.zalbemex.modeling.process
Imports edu.obrelia.zalbemex.modeling.controller
Imports edu.obrelia.zalbemex.modeling.basemodel

Namespace process
    Public Class PipeLineProcNode
        Inherits ModelNode

        Private mInput As ProcessNode
        Private mSection As ProcessNode
        Private mCalculate As CalculateNode

        Public Sub New(ByVal modelName As String, ByVal nodeTxt As String)
            MyBase.New(nodeTxt)
            mModel = DataController.getCorrosionCase().getModel(modelName)
            mModel.registerListener(Me)
        End Sub

        Public Overrides Sub buildSubProcs()
            mSection = New ModelNode(mModel, "Add Section")
            mInput = New ModelNode(mModel, "Inputs")
            mInput.setState(AbstractModel.ModelState.Done)

            mCalculate = New CalculateNode(mModel, "Calculate")

            Nodes.Add(mSection)
            Nodes.Add(mInput)
            Nodes.Add(mCalculate)

            ' Called last because it sets states on the children created above.
            identifyNodeState()
        End Sub

        Public Overrides Sub identifyNodeState()
            setState(mModel.CurrentState)
            ' The states cascade. A model that has not started gives NO_START for both steps.
            ' Incomplete input gives Section NO_DONE and keeps Calculate at NO_START. Only
            ' complete input lets Calculate show NO_DONE or DONE. Inputs is never changed after
            ' being set done.
            If mModel.CurrentState = AbstractModel.ModelState.NO_START Then
                mSection.setState(AbstractModel.ModelState.NO_START)
                mCalculate.setState(AbstractModel.ModelState.NO_START)
            ElseIf Not mModel.IsImputComplete Then
                mSection.setState(AbstractModel.ModelState.NO_DONE)
                mCalculate.setState(AbstractModel.ModelState.NO_START)
            Else
                mSection.setState(AbstractModel.ModelState.DONE)
                If Not mModel.IsCalculationDone Then
                    mCalculate.setState(AbstractModel.ModelState.NO_DONE)
                Else
                    mCalculate.setState(AbstractModel.ModelState.DONE)
                End If
            End If
        End Sub

    End Class
End Namespace
