' Callbacks for a changed parameter, passed by reference, and for marking a soft-limit check
' result string.
Imports edu.obrelia.zalbemex.modeling.observer
Imports edu.obrelia.zalbemex.modeling.param
Namespace observer
Public Interface ParameterValueChangeListener
    Inherits IListener
    Sub onParamValueChanged(ByRef sender As AbstractParameter)
    Sub markOutOfSoftLimits(ByVal resultOfCheck As String)
End Interface
End Namespace
