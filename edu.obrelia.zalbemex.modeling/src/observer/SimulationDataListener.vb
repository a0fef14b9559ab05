' Callbacks for clearing held simulation data and for the onRetriveDataFromCorrSim retrieval step.
Namespace observer
Public Interface SimulationDataListener
    Inherits IListener
    Sub clearData()
    Sub onRetriveDataFromCorrSim()
End Interface
End Namespace
