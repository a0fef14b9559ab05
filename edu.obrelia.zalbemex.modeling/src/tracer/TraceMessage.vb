' One trace entry with its text, event type and creation time; the type is inferred from keywords
' in the text, and the public properties round-trip through XML serialization.
Namespace tracer
Public Class TraceMessage
    Public Sub New()
        MyBase.New
        Time = DateTime.Now
        EventType = TraceEventType.Verbose
    End Sub

    Public Sub New(ByVal msg As String)
        Me.New()
        Message = msg
        autoEventType()
    End Sub

    ''' <summary>
    ''' autoEventType runs again after t is set, so keywords win: ("Load failed", Information) ends
    ''' as Error.
    ''' </summary>
    Public Sub New(ByVal msg As String, ByVal t As TraceEventType)
        Me.New(msg)
        EventType = t
        autoEventType()
    End Sub

    Public Property EventType As TraceEventType

    Public Property Message As String
    Public Property Time As DateTime

    Private Sub autoEventType()
        If Message.ToLower.Contains("warning") Then
            EventType = TraceEventType.Warning
        End If
        If Message.ToLower.Contains("error") Or Message.ToLower.Contains("failed") Then
            EventType = TraceEventType.Error
        End If
    End Sub

End Class
End Namespace
