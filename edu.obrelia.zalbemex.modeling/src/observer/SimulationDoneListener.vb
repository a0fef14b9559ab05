' Callback contract for listeners told that a simulation has finished.
Namespace observer
Public Interface SimulationDoneListener
    Inherits IListener

    Sub onSimulationFinished()

End Interface
End Namespace
