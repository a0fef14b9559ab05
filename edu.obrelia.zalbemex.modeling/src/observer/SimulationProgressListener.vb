' Callback reporting simulation progress as a value out of a maximum.
Namespace observer
Public Interface SimulationProgressListener
    Inherits IListener

    Sub updateOnProgressChange(ByVal value As Double, ByVal max As Double)

End Interface
End Namespace
