' Callbacks for listeners told when an insulation layer is added or deleted.
Namespace observer
Public Interface InsulationLayerListener
    Inherits IListener
    Sub onInsulationLayerAdded()
    Sub onInsulationLayerDeleted()
End Interface
End Namespace
