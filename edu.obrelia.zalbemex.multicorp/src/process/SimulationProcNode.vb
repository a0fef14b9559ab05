' Shows a corrosion simulation as a tree node with Parameters, Output Options, Inputs and Run
' child nodes, and keeps their states matched to the model. Notifications about simulation state
' and about varying-parameter selection both end in identifyNodeState, which reads the model.
' buildSubProcs must run first, because identifyNodeState sets states on the child nodes it
' creates.
Imports edu.obrelia.zalbemex.modeling.process
Imports edu.obrelia.zalbemex.modeling.observer
Imports edu.obrelia.zalbemex.multicorp.basemodel

Namespace process
Public Class SimulationProcNode
    Inherits ModelNode
    Implements SimulationStateListener, VaryingParameterSelectionListener
    Private mSetSimulationDura As ProcessNode
    Private mSetParameters As ProcessNode
    Private mSetOutput As ProcessNode
    Private mSetInput As ProcessNode
    Private mRunSimulation As ProcessNode
    Private mSimulate As ProcessNode

    Sub New(ByVal modelName As String, ByVal nodeTxt As String)
        MyBase.New(modelName, nodeTxt)
    End Sub

    ''' <summary>
    ''' Casts the inherited model on each read, and CType throws if the model is not a
    ''' CorrosionModel.
    ''' </summary>
    Public ReadOnly Property simModel() As CorrosionModel
        Get
            Return CType(mModel, CorrosionModel)
        End Get
    End Property

    Public Overrides Sub buildSubProcs()
        mSetParameters = New ProcessNode("Parameters")
        mSetOutput = New ProcessNode("Output Options")
        mSetInput = New ProcessNode("Inputs")
        ' Inputs is marked Done once here, and identifyNodeState never changes it.
        mSetInput.setState(modeling.basemodel.AbstractModel.ModelState.Done)

        mRunSimulation = New ProcessNode("Run")
        Me.Nodes.Add(mSetParameters)
        Me.Nodes.Add(mSetOutput)
        Me.Nodes.Add(mSetInput)
        Me.Nodes.Add(mRunSimulation)
    End Sub

    Private Delegate Sub setSimulationStateSafely()

    Public Sub onSimulationStateChange() Implements SimulationStateListener.onSimulationStateChange

        ' A notification may arrive on a worker thread, so this re-enters the handler on the
        ' TreeView's UI thread and returns; the marking and identifyNodeState then run once, on
        ' that thread.
        If TreeView.InvokeRequired Then
            TreeView.Invoke(New setSimulationStateSafely(AddressOf onSimulationStateChange))
            Return
        Else
            Dim stateChk As Object = CType(mModel, CorrosionModel).SimulationState
            ' Maps each of the four simulation states to a mark number, and any other state leaves
            ' the mark unchanged.
            If stateChk = CorrosionModel.SIMULATION_STATE.Running Then
                markState(3)
            ElseIf stateChk = CorrosionModel.SIMULATION_STATE.Paused Then
                markState(4)
            ElseIf stateChk = CorrosionModel.SIMULATION_STATE.Stopped Then
                markState(1)
            ElseIf stateChk = CorrosionModel.SIMULATION_STATE.Finished Then
                markState(2)
            End If

        End If

        identifyNodeState()

    End Sub

    Public Sub onVaryingParameterSelectionChanged() Implements VaryingParameterSelectionListener.onVaryingParameterSelectionChanged
        identifyNodeState()
    End Sub

    Public Overrides Sub identifyNodeState()
        setState(mModel.CurrentState)
        Dim pState = simModel.makeParameterState
        Dim oState = simModel.makeOptionState
        mSetParameters.setState(pState)
        mSetOutput.setState(oState)
        ' Run copies the model when its current state is 0. Otherwise Run is Locked if either
        ' state is 1, for example pState 1 with oState 0. Only when neither is 1 does Run take the
        ' simulation state as an integer.
        If mModel.CurrentState = 0 Then
            mRunSimulation.setState(mModel.CurrentState)
        ElseIf oState = 1 Or pState = 1 Then
            mRunSimulation.setState(modeling.basemodel.AbstractModel.ModelState.Locked)
        Else
            mRunSimulation.setState(CInt(simModel.SimulationState))
        End If
    End Sub

End Class
End Namespace
