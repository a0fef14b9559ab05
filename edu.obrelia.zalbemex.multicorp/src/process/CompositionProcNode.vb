' Builds a three-step tree node. The first two children are fixed as done, and the Calculate child
' starts in progress, bound to this node's model. The node's completion checks ignore mModel and
' read the case's chemistry model instead, while its own displayed state follows mModel.
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.process
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.controller

Namespace process
    Public Class CompositionProcNode
        Inherits ModelNode

        Private mSelectPHTYpe As ProcessNode

        Private mInputs As ProcessNode

        Private mCalculate As ModelNode

        Public Sub New(ByVal modelName As String, ByVal nodeTxt As String)
            MyBase.New(modelName, nodeTxt)
        End Sub

        Public Overrides Sub buildSubProcs()
            mSelectPHTYpe = New ProcessNode("Select pH type")
            mSelectPHTYpe.setState(AbstractModel.ModelState.Done)

            mInputs = New ProcessNode("Inputs")
            mInputs.setState(AbstractModel.ModelState.Done)


            mCalculate = New CalculateNode(mModel, "Calculate")
            mCalculate.setState(AbstractModel.ModelState.InProgress)

            Nodes.Add(mSelectPHTYpe)
            Nodes.Add(mInputs)
            Nodes.Add(mCalculate)
        End Sub

        Public Overrides Function areAllPreProcsDone() As Boolean
            ' The chemistry model is looked up from the case on every call, so the answer follows
            ' whichever model the case holds at that moment.
            Return DataController.getCorrosionCase().getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL).arePreprocsDone()
        End Function

        Public Overrides Function areAllSubProcsDone() As Boolean
            Return DataController.getCorrosionCase().getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL).areSubProcsDone()
        End Function


        Public Overrides Sub identifyNodeState()
            ' When mModel is Nothing the node keeps whatever state it already had.
            If Not mModel Is Nothing Then
                setState(mModel.CurrentState)
            End If
        End Sub
    End Class
End Namespace
