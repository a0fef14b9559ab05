' Callback contract for listeners told that the simulation type changed.
Namespace observer
Public Interface SimulationTypeListener
    Inherits IListener
    Sub onSimulationTypeChanged()

End Interface
End Namespace
