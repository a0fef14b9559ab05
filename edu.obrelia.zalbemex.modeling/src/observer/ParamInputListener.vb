' Callback reporting whether the user supplied parameter input or not.
Namespace observer
Public Interface ParamInputListener
    Inherits IListener
    Sub onGetUserInput(ByVal didUserInput As Boolean)
End Interface
End Namespace
