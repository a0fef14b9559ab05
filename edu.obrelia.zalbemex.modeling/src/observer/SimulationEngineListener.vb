' Callback contract for listeners told that the simulation engine changed.
Namespace observer
Public Interface SimulationEngineListener
    Inherits IListener
    Sub onSimulationEngineChanged()
End Interface
End Namespace
