Namespace observer
''' <summary>
''' An interface for listener by GUI to listen (1) simulation when its state is changed
''' (2) Progress in flow map simulation
''' </summary>
Public Interface SimulationStateListener
    Inherits IListener
    ''' <summary>
    ''' Carries no arguments; the new state is not passed.
    ''' </summary>
    Sub onSimulationStateChange()
End Interface
End Namespace
