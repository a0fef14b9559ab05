' Callback contract for listeners told that a prerequisite model's state changed.
Imports edu.obrelia.zalbemex.modeling.observer

Namespace observer
Public Interface PrereqModelStateListener
    Inherits IListener
    Sub onPrereqModelStateChanged()
End Interface
End Namespace
