Namespace observer
''' <summary>
''' this interface is to be listened to the self changing on the flow type by user
''' </summary>
''' <remarks></remarks>
Public Interface FlowTypeChangeListener
    Inherits OptionChangeListener
    ''' <summary>
    ''' Inherits OptionChangeListener, so implementers must also handle onOptionChange.
    ''' </summary>
    Sub onFlowTypeChanged()
End Interface
End Namespace
