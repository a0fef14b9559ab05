' Three trace listeners send System.Diagnostics trace output to different sinks.
' MConsoleTraceListener prints to the console, with the amount of detail set by Flags.DEBUG_LEVEL.
' MPanelTraceListener forwards strings, and Exception objects with their category and stack trace,
' to a TraceWriter passed to its constructor, but only while its Enabled flag is set.
' MulticorpTraceListener turns each message and its category into a TraceMessage, stores it in its
' own TraceCollectionWriter and raises a received event for subscribers.
Namespace tracer

Public Class MConsoleTraceListener
    Inherits AbstractTraceListener

    ''' <summary>
    ''' Unlike the WriteLine overloads, this prints whatever the debug level is.
    ''' </summary>
    Public Overrides Sub Write(message As String)
        Console.Write(message)
    End Sub

    Public Overrides Sub WriteLine(message As String)
        ' Level 0 and any level other than 1 or 2 print nothing; level 2 prefixes time of day and
        ' milliseconds, comma-separated.
        Select Case Flags.DEBUG_LEVEL
            Case 0
                'do nothing
            Case 1
                Console.WriteLine(message)
            Case 2
                Console.WriteLine(TimeOfDay + "," + Date.Now.Millisecond.ToString + "," + message)
        End Select

    End Sub

    Public Overrides Sub WriteLine(message As String, marks As String)

        ' At level 2 the marks text is placed directly before the message, with no separator.
        Select Case Flags.DEBUG_LEVEL
            Case 0
                'do nothing
            Case 1
                Console.WriteLine(message)
            Case 2
                Console.WriteLine(TimeOfDay + "," + Date.Now.Millisecond.ToString + "," + marks + message)
        End Select

    End Sub

    ''' <summary>
    ''' This method is used to output indention structure to the console
    ''' </summary>
    ''' <param name="message"></param>
    ''' <param name="indetLevel">to print message with mark at the beginning repeatly; e.g. String.Length = indetLevel</param>
    ''' <param name="mark">String to be printed at the beginning</param>
    Public Overloads Sub WriteLine(message As String, mark As String, indetLevel As Integer)
        Dim indention As String = ""
        ' The loop runs indetLevel+1 times: indetLevel 2 with mark "-" gives "---"; the indention
        ' appears only at level 2.
        For i = 0 To indetLevel
            indention += mark
        Next
        Select Case Flags.DEBUG_LEVEL
            Case 0
                'do nothing
            Case 1
                Console.WriteLine(message)
            Case 2
                Console.WriteLine(TimeOfDay + "," + Date.Now.Millisecond.ToString + "," + indention + message)
        End Select

    End Sub

    Public Overrides Sub Close()
        MyBase.Close()
    End Sub

End Class

''' <summary>
''' This class uses a TraceWriter
''' </summary>
''' <remarks></remarks>
Public Class MPanelTraceListener
    Inherits System.Diagnostics.TraceListener

    ''' <summary>
    ''' Receives all output, so it must be set before any write while Enabled.
    ''' </summary>
    Private tracer As TraceWriter
    Public Sub New(ByVal p As TraceWriter)
        Me.tracer = p
        Enabled = True
    End Sub

    Public Overrides Sub Write(ByVal message As String)
        If Enabled Then
            tracer.printInfo(message)
        End If
    End Sub

    Public Overrides Sub WriteLine(ByVal message As String)
        If (Enabled) Then
            tracer.printInfo(message)
        End If
    End Sub

    Public Overloads Overrides Sub WriteLine(ByVal o As Object, ByVal category As String)
        Try
            ' Only Exception objects are printed; any other object is ignored without output.
            If (Not (TypeOf o Is Exception)) Then
                Return
            End If
            Dim ex As Exception = CType(o, Exception)
            If (ex Is Nothing) Then
                Return
            End If
            Dim str As String = (category & vbCrLf & " because of " & ex.Message & vbCrLf & ex.StackTrace)
            If (Enabled) Then
                tracer.printInfo(str)
            End If
        Catch printEx As Exception
            ' Print failures are reported through the global Trace instead of propagating to the
            ' caller.
            System.Diagnostics.Trace.WriteLine("Failed to print trace information." & vbCrLf & printEx.StackTrace)
        End Try
    End Sub

    Public Overrides Sub Write(ByVal o As Object, ByVal category As String)
        Try
            If (Not (TypeOf o Is Exception)) Then
                Return
            End If
            Dim ex As Exception = CType(o, Exception)
            If (ex Is Nothing) Then
                Return
            End If
            ' Same text as the WriteLine overload but on one line, joined with spaces instead of
            ' line breaks.
            Dim str As String = (category & " because of " & ex.Message & " " & ex.StackTrace)
            If (Enabled) Then
                tracer.printInfo(str)
            End If
        Catch printEx As Exception
            System.Diagnostics.Trace.WriteLine("Failed to print trace information." & vbCrLf & printEx.StackTrace)
        End Try
    End Sub

    Private _Enabled As Boolean

    Public Property Enabled As Boolean
        Get
            Return _Enabled
        End Get
        Set(value As Boolean)
            _Enabled = value
        End Set
    End Property
End Class


'''<summary>
''' MulticorpTraceListener records trace messages. To print messages, this class uses TraceCollectionWriter.print.
''' </summary>
Public Class MulticorpTraceListener
    Inherits AbstractTraceListener

    ''' <summary>
    ''' Shared, so constructing any instance turns it on for all of them.
    ''' </summary>
    Private Shared _Enabled As Boolean
    Private mModel As basemodel.AbstractModel
    ''' <summary>
    ''' Each instance keeps its own collection, separate from the one owned by TraceManager.
    ''' </summary>
    Dim traceOutputWriter As New TraceCollectionWriter
    Private mMaxMessagesSave As Integer = 1000
    Private mMessageIteration As Integer = 0

    Public Shared Property Enabled As Boolean
        Get
            Return _Enabled
        End Get
        Set(value As Boolean)
            _Enabled = value
        End Set
    End Property

    Sub New()
        Enabled = True
    End Sub

    ''' <summary>
    ''' Messages written without a category are treated as Verbose.
    ''' </summary>
    Public Overloads Overrides Sub Write(ByVal message As String)
        WriteLine(message, TraceEventType.Verbose.ToString)

    End Sub


    Public Overloads Overrides Sub Write(ByVal message As String, category As String)
        WriteLine(message, category)
    End Sub

    Public Overloads Overrides Sub WriteLine(ByVal message As String)
        WriteLine(message, TraceEventType.Verbose.ToString)
    End Sub


    Public Overloads Overrides Sub WriteLine(ByVal message As String, category As String)
        Try
            ' The category must parse as a TraceEventType name such as "Error"; otherwise
            ' Enum.Parse throws and the empty Catch drops the message. Only types accepted by
            ' getEventVisibility are kept, and the stored and raised messages are separate
            ' TraceMessage objects, each re-typed from keywords in the text.
            If getEventVisibility(CType([Enum].Parse(GetType(TraceEventType), category), TraceEventType)) Then
                traceOutputWriter.print(New TraceMessage(message, CType([Enum].Parse(GetType(TraceEventType), category), TraceEventType)))
                raiseMessageReceivedEvent(Me, New TraceEventArg(New TraceMessage(message, CType([Enum].Parse(GetType(TraceEventType), category), TraceEventType))))
            End If
        Catch ex As Exception
        End Try
    End Sub


    Public Overrides Sub Close()
        MyBase.Close()
    End Sub

End Class

End Namespace
