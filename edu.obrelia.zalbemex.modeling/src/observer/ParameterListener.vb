' Callback receiving the parameter whose value changed, passed by reference.
Namespace observer
Public Interface ParameterListener
    Inherits IListener
    Sub updateOnParamValueChanged(ByRef sender As param.AbstractParameter)
End Interface
End Namespace
