Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.util.units

Namespace basemodel

    ''' <summary>
    ''' Run states, preparation and the UI hints every corrosion model answers. The values follow
    ''' the process-node markers (0 not started, 1 needs input, 2 done, 3 running, 4 paused) and
    ''' AbstractModel.ModelState, so a state can be shown as a marker as it is.
    ''' </summary>
    Partial Public MustInherit Class CorrosionModel

        Public Enum SIMULATION_STATE
            NOT_READY = 0
            READY = 1
            DONE = 2
            FINISHED = DONE
            SUCCESS = DONE
            RUNNING = 3
            [RESUME] = RUNNING
            PAUSED = 4
            PAUSE = PAUSED
            DEPARTED = 5
            STOPPED = 6
            IDLE = STOPPED
        End Enum

        ''' <summary>Model state (mState) of a corrosion model, on the same scale.</summary>
        Public Enum STATE
            CANNOT_RUN = 0
            READY = 1
            VALUE_CHANGED = 1
            DONE = 2
            IN_PROGRESS = 3
            PAUSED = 4
        End Enum

        ''' <summary>The thread a model runs its simulate on.</summary>
        <NonSerialized()> Protected thdRunSimu As System.Threading.Thread

        ''' <summary>
        ''' Checks that the model can run and takes what it needs from the case; False stops the
        ''' start.
        ''' </summary>
        Public Overridable Function prepareSimulation() As Boolean Implements simulateBehavior.prepareSimulation
            Return isReadyForSimulation()
        End Function

        ''' <summary>True when the case allows this corrosion model to run.</summary>
        Public Overridable Function isCorrosionPossible(Optional ByVal showError As Boolean = True) As Boolean
            Return True
        End Function

        ''' <summary>True when the last run ended with its results.</summary>
        Public Overridable Function wasSimulationSuccess() As Boolean
            Return mSimuState = SIMULATION_STATE.DONE
        End Function

        ''' <summary>Marker of the parameter step: nothing to select by default.</summary>
        Public Overridable Function makeParameterState() As AbstractModel.ModelState
            Return AbstractModel.ModelState.VALID
        End Function

        ''' <summary>Marker of the output-option step: nothing to select by default.</summary>
        Public Overridable Function makeOptionState() As AbstractModel.ModelState
            Return AbstractModel.ModelState.VALID
        End Function

        ''' <summary>Fills the output option list; a model with options overrides it.</summary>
        Public Overridable Sub makeOutputOptionList()
        End Sub

        Public Overridable Function useCreateCaseButton() As Boolean
            Return True
        End Function

        Public Overridable Function useOutputButton() As Boolean
            Return True
        End Function

        Public Overridable Function useSelectParamButton() As Boolean
            Return False
        End Function

        ''' <summary>The temperature the model runs at: the case temperature by default.</summary>
        Public Overridable Function getTemperatureParameter() As Parameter
            Return mCorrosionCase.getParameter(NameList.TEMPERATURE)
        End Function

        Public Overridable Function getTemperatureKelvin() As Double
            Return getTemperatureParameter().getModelValue(Unit.KELVIN, False)
        End Function

    End Class
End Namespace
