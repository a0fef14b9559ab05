' Owns the central trace collection and a named set of trace listeners, each also added to the
' global Trace.Listeners. Messages raised by the archive listener registered in the constructor
' are appended to the collection, which is written to its file after every 1000 messages or
' whenever SaveCollection is called, and reloaded by ReadCollection.
Namespace tracer
Public Class TraceManager

    Private WithEvents collectionWriter As tracer.TraceCollectionWriter
    Private mTraceListeners As Dictionary(Of String, AbstractTraceListener)

    Public ReadOnly Property Collection As tracer.TraceCollectionWriter
        Get
            Return collectionWriter
        End Get
    End Property

    Public Sub New()
        collectionWriter = New tracer.TraceCollectionWriter
        mTraceListeners = New Dictionary(Of String, AbstractTraceListener)
        Dim ArchiveLister As New tracer.ArchiveListener

        AddHandler ArchiveLister.OnMessageReceived, AddressOf Me.MessageAdded
        addTraceListener("ArchiveListener", ArchiveLister)
    End Sub

    Public Sub addTraceListener(ByVal name As String, ByVal listener As AbstractTraceListener)
        ' Dictionary.Add throws on a duplicate name before the global registration, so a name is
        ' never registered twice.
        mTraceListeners.Add(name, listener)
        System.Diagnostics.Trace.Listeners.Add(mTraceListeners(name))
    End Sub

    Public Function getTraceListener(ByVal name As String) As AbstractTraceListener
        Return mTraceListeners.Item(name)
    End Function

    Public Sub removeTraceListener(ByVal name As String)
        ' Item throws KeyNotFoundException for an unknown name, so callers must pass a registered
        ' one.
        Dim listener As tracer.AbstractTraceListener = mTraceListeners.Item(name)
        If listener IsNot Nothing Then
            listener.Close()
            System.Diagnostics.Trace.Listeners.Remove(listener)
            mTraceListeners.Remove(name)
        End If
    End Sub

    Private Sub MessageAdded(ByVal sender As Object, ByVal e As TraceEventArg)
        collectionWriter.print(e.Item)
        autoSave()
    End Sub

    Private mMaxMessagesSave As Integer = 1000
    Private mMessageIteration As Integer = 0

    Private Sub autoSave()
        mMessageIteration += 1
        ' Counts messages: the 1000th triggers a save and resets to zero, so saves happen at
        ' messages 1000, 2000, and so on.
        If mMessageIteration >= mMaxMessagesSave Then
            mMessageIteration = 0
            SaveCollection()
        End If
    End Sub

    Public Sub SaveCollection()
        Try
            collectionWriter.Serialize()
            Trace.WriteLine("Successfully saved trace collection to trace file.")
        Catch ex As Exception
            ' Save failures are traced as Error instead of thrown to the caller.
            Trace.WriteLine("Failed to save trace collection to trace file: " + ex.Message, TraceEventType.Error.ToString)
        End Try
    End Sub

    Public Sub ReadCollection()
        Try
            collectionWriter.Deserialize()
            Trace.WriteLine("Successfully read in trace collection from trace file.")
        Catch ex As Exception
            Trace.WriteLine("Failed to read trace collection from trace file: " + ex.Message, TraceEventType.Error.ToString)
        End Try
    End Sub

End Class
End Namespace
