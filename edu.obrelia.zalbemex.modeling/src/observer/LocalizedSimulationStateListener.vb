' Callback contract for listeners told that localized simulation state changed.
Namespace observer
Public Interface LocalizedSimulationStateListener
    Inherits IListener
    Sub onLocalizedSimulationStateChange()
End Interface
End Namespace
