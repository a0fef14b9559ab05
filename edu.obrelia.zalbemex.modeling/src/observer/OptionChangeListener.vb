' Callback for an option change, identified by a message ID and index.
Namespace observer
Public Interface OptionChangeListener
    Inherits IListener
    Sub onOptionChange(ByVal msgID As String, ByVal index As Integer)
End Interface
End Namespace
