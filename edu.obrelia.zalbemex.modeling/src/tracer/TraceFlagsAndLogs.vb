' Trace listeners that turn trace output into typed messages for the application.
' AbstractTraceListener keeps a visibility switch per TraceEventType, all on at construction, with
' methods that toggle groups of event types, and it exposes OnMessageReceived for subscribers.
' ArchiveListener forwards every message as an event, taking the category as the event type.
' ProbeLogListener appends only Transfer messages to a log file and then forwards them. Flags
' holds a shared debug level.
Imports System.IO
Imports System.Windows.Forms


Namespace tracer

Public MustInherit Class AbstractTraceListener
    Inherits TraceListener
    ''' <summary>
    ''' Holds one entry for each value the TraceEventType enum defines, so a lookup with a defined
    ''' type finds its key.
    ''' </summary>
    Private mEventVisibility As Dictionary(Of System.Diagnostics.TraceEventType, Boolean) = New Dictionary(Of System.Diagnostics.TraceEventType, Boolean)()

    Public Sub New()
        buildEventVisibility()
    End Sub

    Private Sub buildEventVisibility()
        For Each traceEvent As System.Diagnostics.TraceEventType In [Enum].GetValues(GetType(System.Diagnostics.TraceEventType))
            mEventVisibility.Add(traceEvent, True)
        Next
    End Sub

    Private Sub setEventVisibility(t As System.Diagnostics.TraceEventType, b As Boolean)
        If (mEventVisibility.ContainsKey(t)) Then
            mEventVisibility(t) = b
        End If
    End Sub

    Public Function getEventVisibility(t As System.Diagnostics.TraceEventType) As Boolean
        ' Types not in the map report False; known types return their stored switch.
        Dim b As Boolean = False
        If (mEventVisibility.ContainsKey(t)) Then
            mEventVisibility.TryGetValue(t, b)
        End If
        Return b
    End Function

    Public Function getVisibleEvents() As List(Of System.Diagnostics.TraceEventType)
        Return (From kvp In mEventVisibility Where kvp.Value.Equals(True) Select kvp.Key).ToList
    End Function

    ''' <summary>
    ''' Start, Stop, Resume and Suspend form the activity group and are switched together.
    ''' </summary>
    Public Sub ActivityTracing(enabled As Boolean)
        setEventVisibility(System.Diagnostics.TraceEventType.Start, enabled)
        setEventVisibility(System.Diagnostics.TraceEventType.Stop, enabled)
        setEventVisibility(System.Diagnostics.TraceEventType.Resume, enabled)
        setEventVisibility(System.Diagnostics.TraceEventType.Suspend, enabled)
    End Sub

    Public Sub EnableDebugTracing(enabled As Boolean)
        setEventVisibility(System.Diagnostics.TraceEventType.Verbose, enabled)
    End Sub

    Public Sub EnableInformationTracing(enabled As Boolean)
        setEventVisibility(System.Diagnostics.TraceEventType.Information, enabled)
    End Sub

    ''' <summary>
    ''' Transfer is the type that ProbeLogListener writes to its file.
    ''' </summary>
    Public Sub EnableDeepTracing(enabled As Boolean)
        setEventVisibility(System.Diagnostics.TraceEventType.Transfer, enabled)
    End Sub

    Public Sub EnableErrorTracing(enabled As Boolean)
        setEventVisibility(System.Diagnostics.TraceEventType.Error, enabled)
    End Sub

    Public Sub EnableWarningTracing(enabled As Boolean)
        setEventVisibility(System.Diagnostics.TraceEventType.Warning, enabled)
    End Sub

    Public Event OnMessageReceived(sender As Object, e As TraceEventArg)
    Public Sub raiseMessageReceivedEvent(sender As Object, e As TraceEventArg)
        RaiseEvent OnMessageReceived(sender, e)
    End Sub

End Class

Public Class ArchiveListener
    Inherits AbstractTraceListener

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides Sub Write(message As String)
        ' Plain writes default to the Verbose category so that they parse to a valid event type.
        WriteLine(message, System.Diagnostics.TraceEventType.Verbose.ToString)
    End Sub

    Public Overrides Sub Write(message As String, category As String)
        WriteLine(message, category)
    End Sub

    Public Overrides Sub WriteLine(message As String)
        WriteLine(message, System.Diagnostics.TraceEventType.Verbose.ToString)
    End Sub

    ''' <summary>
    ''' The category must match a TraceEventType name exactly, since Enum.Parse is case-sensitive
    ''' here. A category such as "Debug" fails to parse, and the message is dropped without notice.
    ''' </summary>
    Public Overrides Sub WriteLine(message As String, category As String)
        Try
            raiseMessageReceivedEvent(Me, New TraceEventArg(New TraceMessage(message, CType([Enum].Parse(GetType(System.Diagnostics.TraceEventType), category), System.Diagnostics.TraceEventType))))
        Catch ex As Exception

        End Try
    End Sub

    Public Overrides Sub Close()
        MyBase.Close()
    End Sub

End Class

Public Class ProbeLogListener
    Inherits AbstractTraceListener

    Private fileWriter As StreamWriter

    Public Sub New(filePath As String)
        ' An existing log is appended to rather than overwritten.
        If File.Exists(filePath) Then
            fileWriter = New StreamWriter(filePath, True)
        Else
            fileWriter = New StreamWriter(filePath)
        End If
        EnableDebugTracing(True)
    End Sub

    Public Overrides Sub Write(message As String)
        WriteLine(message, System.Diagnostics.TraceEventType.Verbose.ToString)
    End Sub

    Public Overrides Sub Write(message As String, category As String)
        WriteLine(message, category)
    End Sub

    Public Overrides Sub WriteLine(message As String)
        WriteLine(message, System.Diagnostics.TraceEventType.Verbose.ToString)
    End Sub

    Public Overrides Sub WriteLine(message As String, category As String)
        ' Only Transfer messages are logged and forwarded, and flushing after each line keeps the
        ' file current. A category that cannot be parsed throws here, since this override has no
        ' handler.
        If ([Enum].Parse(GetType(System.Diagnostics.TraceEventType), category) = System.Diagnostics.TraceEventType.Transfer) Then
            fileWriter.WriteLine(message)
            fileWriter.Flush()
            raiseMessageReceivedEvent(Me, New TraceEventArg(New TraceMessage(message, CType([Enum].Parse(GetType(System.Diagnostics.TraceEventType), category), System.Diagnostics.TraceEventType))))
        End If
    End Sub

    ''' <summary>
    ''' Flushes pending text, then closes the writer after the base close.
    ''' </summary>
    Public Overrides Sub Close()
        MyBase.Close()
        fileWriter.Flush()
        fileWriter.Close()
    End Sub

End Class

Public Class Flags
    ''' <summary>
    ''' Shared across the application; starts at 0.
    ''' </summary>
    Public Shared DEBUG_LEVEL As Integer = 0
End Class

End Namespace
