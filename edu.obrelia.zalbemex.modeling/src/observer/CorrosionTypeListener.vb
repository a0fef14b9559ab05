' Callback contract for listeners told that the corrosion type changed.
Namespace observer
Public Interface CorrosionTypeListener
    Inherits IListener
    Sub onCorrosionTypeChanged()
End Interface
End Namespace
