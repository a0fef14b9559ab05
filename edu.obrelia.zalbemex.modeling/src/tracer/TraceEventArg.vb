' Event argument wrapping a single TraceMessage for trace-added events.
Namespace tracer
Public Class TraceEventArg

    Public Sub New(ByVal t As TraceMessage)
        Item = t
    End Sub

    Public Property Item As TraceMessage

End Class

End Namespace
