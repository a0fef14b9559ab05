Namespace observer
''' <summary>
''' this event is to notify the listeners registered on model when model's states changes
''' </summary>
''' <remarks></remarks>
Public Interface ModelStateListener
    Inherits IListener
    ''' <summary>
    ''' Same signature as FlowModelStateListener.onModelStateChanged, so one method can implement
    ''' both.
    ''' </summary>
    Sub onModelStateChanged(ByVal sender As basemodel.AbstractModel)
End Interface
End Namespace
