' Builds the post-processing tree node with Load, Select Data and Display steps whose states come
' from the result model. It listens for output-loaded and analysis-type events. On either event it
' asks the model to recompute its state and then recomputes the node's own. A step shows its own
' state only when the step before it is not NO_DONE; otherwise it shows NO_START.
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.observer
Imports edu.obrelia.zalbemex.modeling.process
Imports edu.obrelia.zalbemex.multicorp.postprocessing

Namespace process
    Public Class PostProcNode
        Inherits ModelNode
        Implements OutputResultListener, AnalysisTypeListener

        Private mLoad As ProcessNode
        Private mSelectParameters As ProcessNode
        Private mDisplayGraph As ProcessNode

        Public Sub New(ByVal modelName As String, ByVal nodeTxt As String)
            MyBase.New(modelName, nodeTxt)
        End Sub

        Public ReadOnly Property resultModel() As CorrosionResult
            Get
                ' CType throws InvalidCastException when mModel is not a CorrosionResult, so every
                ' state read below requires a result model.
                Return CType(mModel, CorrosionResult)
            End Get
        End Property

        Public Overrides Sub buildSubProcs()

            mLoad = New ProcessNode("Load")
            mSelectParameters = New ProcessNode("Select Data")
            mDisplayGraph = New ProcessNode("Display")

            Nodes.Add(mLoad)
            Nodes.Add(mSelectParameters)
            Nodes.Add(mDisplayGraph)

            identifyNodeState()
        End Sub

        Public Sub onOutputDataLoaded() Implements OutputResultListener.onOutputDataLoaded
            ' identifyState runs first so that the node reads the refreshed model state.
            mModel.identifyState()
            identifyNodeState()
        End Sub

        Public Sub onAnalysisTypeChanged() Implements AnalysisTypeListener.onAnalysisTypeChanged
            mModel.identifyState()
            identifyNodeState()
        End Sub

        Public Overrides Sub identifyNodeState()
            Dim loadState As AbstractModel.ModelState
            Dim selectParamState As AbstractModel.ModelState
            Dim displayState As AbstractModel.ModelState

            'this is the node state for graph selection
            setState(mModel.CurrentState)
            loadState = resultModel.getLoadState()
            selectParamState = resultModel.getParameterSelectionState()
            displayState = resultModel.getDisplayState()

            ' For example, with loading DONE, selection NO_DONE and display DONE, Display still
            ' shows NO_START because selection is not finished.
            If mModel.CurrentState = AbstractModel.ModelState.NO_START Then
                mLoad.setState(AbstractModel.ModelState.NO_START)
                mSelectParameters.setState(AbstractModel.ModelState.NO_START)
                mDisplayGraph.setState(AbstractModel.ModelState.NO_START)
            Else
                mLoad.setState(loadState)
                If loadState = AbstractModel.ModelState.NO_DONE Then
                    mSelectParameters.setState(AbstractModel.ModelState.NO_START)
                    mDisplayGraph.setState(AbstractModel.ModelState.NO_START)
                Else
                    mSelectParameters.setState(selectParamState)
                    If selectParamState = AbstractModel.ModelState.NO_DONE Then
                        mDisplayGraph.setState(AbstractModel.ModelState.NO_START)
                    Else
                        mDisplayGraph.setState(displayState)
                    End If
                End If
            End If

            ' The model re-evaluates its state after the child states are set. The node's own
            ' state was read before this call, so it reflects the earlier value.
            mModel.identifyState()
        End Sub

        Public Overrides Function areAllPreProcsDone() As Boolean
            Return mModel.arePreprocsDone()
        End Function

        Public Overrides Function areAllSubProcsDone() As Boolean
            Return mModel.areSubProcsDone()
        End Function
    End Class
End Namespace
