' Callback contract for showing a status message, with an optional timeout.
Namespace observer
Public Interface FlowMapStatusListener
    Inherits IListener
    '-----------FLOWMAP STATUS-------------
    Sub showStatus(ByVal msg As String, Optional ByVal timeout As Integer = 0)
End Interface
End Namespace
