' Declares the calls a simulation must support: preparing it, then starting, pausing, continuing,
' stopping, aborting and finishing it.
Imports edu.obrelia.zalbemex.modeling.basemodel


Namespace basemodel
Public Interface simulateBehavior

    Function prepareSimulation() As Boolean
    Sub startSimulation()
    Sub pauseSimulation()
    Sub continueSimulation()
    Sub stopSimulation()
    Sub abortSimulation()
    Sub simulationfinished()
    Sub updateStatesWhenSimulation()

End Interface
End Namespace
