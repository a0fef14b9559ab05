Namespace observer
' <summary>
' Listeners should implement this interface to be able to rely on property change from 
' parameter to reflect data manipulation.
' </summary>
' <remarks></remarks>
Public Interface ParameterTypeChangeListener
    Inherits IListener

    ''' <summary>
    ''' set control of this param to current mode
    ''' </summary>
    ''' <remarks></remarks>
    Sub setAsOutput()
    ''' <summary>
    ''' set control of this param to current mode
    ''' </summary>
    ''' <remarks></remarks>
    Sub setAsInput()
    ''' <summary>
    ''' Unlike setAsInput and setAsOutput, setVisibility takes no value and has no opposite call.
    ''' </summary>
    Sub setVisibility()
End Interface
End Namespace
