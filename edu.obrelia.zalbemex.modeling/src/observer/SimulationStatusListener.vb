' Callback for showing a simulation status message, with a timeout defaulting to zero.
Namespace observer
Public Interface SimulationStatusListener
    Inherits IListener

    Sub showStatus(ByVal msg As String, Optional ByVal timeout As Integer = 0)
End Interface
End Namespace
